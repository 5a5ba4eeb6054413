' Connects the add-in to Excel's lifecycle and ribbon, and runs a set of worksheet tools on the
' active workbook. The constructor applies the saved culture before the designer components load.
' AddinInitialize fills the global Excel and assembly references and reads settings.
' AddinStartupComplete reads Excel's decimal separator, shows the current VAT rate and starts the
' background licence check, and AddinBeginShutdown undoes this in reverse. The ribbon handlers
' convert VAT, copy formulas, turn formulas into values, lock formula cells, list formulas or
' circular references on new sheets, and open the main form on one tab. The VAT rates are a
' "|"-separated setting, and the chosen rate lives in CurrMwst. Most handlers run under On Error
' Resume Next, so a failing step is skipped rather than ending the handler.
Imports System.Windows.Forms
Imports Microsoft.Office.Interop
Imports AddinExpress.MSO

Partial Public Class AddinModule

    'This module implements the add-in's events

    Public Shared ReadOnly Property CurrentInstance() As AddinModule
        Get
            ' Gives shared code the running module without passing a reference around; the base
            ' class instance is returned as this type.
            Return AddinExpress.MSO.ADXAddinModule.CurrentInstance
        End Get
    End Property

    ''' <summary>
    ''' Typed view of the host object, so Excel members can be reached without casting at every
    ''' call.
    ''' </summary>
    Public ReadOnly Property ExcelApp() As Excel._Application
        Get
            Return HostApplication
        End Get
    End Property

    Public Sub New()
        MyBase.New()

        ' Visual styles are enabled before any form exists, so all later dialogs use them.
        Application.EnableVisualStyles()

        ' The saved language is applied before InitializeComponent, so the designer resources load
        ' in that culture. When nothing is stored, the defaults are "0" and "de-DE".
        CurrLang = GetSetting(txtApp, txtSect, "CurrLang", "0")
        LangCode = GetSetting(txtApp, txtSect, "LangCode", "de-DE")
        My.Application.ChangeUICulture(LangCode)
        My.Application.ChangeCulture(LangCode)

        Call InitializeComponent()
    End Sub

    ''' <summary>
    ''' Resets the current VAT rate to the first stored rate and shows it as the menu caption. For
    ''' example, the default "19%|16%|7%" gives CurrMwst = "19%".
    ''' </summary>
    Public Sub DoUpdateStuff()

        On Error Resume Next

        Dim varMwst As Object
        Dim strMwst As String = GetSetting(txtApp, txtSect, "MwstSaetze", "19%|16%|7%")
        ' A blank stored value falls back to the default list, so there is always a first entry to
        ' read.
        If strMwst = "" Then
            strMwst = "19%|16%|7%"
        End If

        varMwst = Split(strMwst, "|")
        CurrMwst = varMwst(0)

        rpuMwst.Caption = CurrMwst
        ' MyRibbon is set only in OnRibbonLoaded. Before that it is Nothing, and the failing call
        ' is skipped by Resume Next.
        MyRibbon.Invalidate()

    End Sub

    ''' <summary>
    ''' Runs on a background thread started in AddinStartupComplete, so licence setup does not hold
    ''' up Excel's UI thread.
    ''' </summary>
    Private Sub bgwInitLICCheck_DoWork(ByVal sender As System.Object, ByVal e As System.ComponentModel.DoWorkEventArgs) Handles bgwInitLICCheck.DoWork
        InitLICChecker()
    End Sub

    Private Sub AddinModule_AddinInitialize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.AddinInitialize
        On Error Resume Next

        Dim strTmp As String

        ' Both globals refer to the same Excel application object; the tool handlers use
        ' gobjExcel.
        gobjApplication = ExcelApp
        gobjExcel = ExcelApp
        gobjAssy = System.Reflection.Assembly.GetExecutingAssembly
        gstrProgID = GetProgID()
        ' Produces "/32 Bit" or "/64 Bit" from the host's bitness.
        gstrOffBitness = "/" & IIf(HostBitness = ADXHostBitness.adxHostBitness32, "32", "64") & " Bit"

        gobjExcel.EnableEvents = True

        strTmp = AppDataPath()

        strTmp = GetSetting(txtApp, txtSect, "CurrLang", "0")
        ' Val turns the stored text into a number, so "1" gives 1 and text that is not numeric
        ' gives 0.
        CurrLang = Val(strTmp)
        strTmp = GetSetting(txtApp, txtSect, "DoProto", "0")
        ' Protocol logging is on only when the setting is exactly "1".
        DoProto = strTmp = "1"
        Call GetTitleText()

        ' The startup log line carries the add-in's and the hosting process's product names and
        ' versions.
        strTmp = My.Application.Info.ProductName & " " & My.Application.Info.Version.ToString & ", " & Application.ProductName & " " & Application.ProductVersion

        Call WriteLOG("Startup: " & strTmp, False)

        GlobalResources.InitGlobalResources()

        Call GetTitleText()

    End Sub
    Private Sub AddinModule_AddinStartupComplete(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.AddinStartupComplete
        On Error Resume Next

        ' The decimal separator is read once here. rbtnMwst_Clicked later uses it to normalise a
        ' rate the user types in.
        gstrDecChar = gobjExcel.International(Excel.XlApplicationInternational.xlDecimalSeparator)

        ' The VAT caption is set only after startup completes, when the ribbon has been loaded and
        ' can be invalidated.
        Call DoUpdateStuff()

        bgwInitLICCheck.RunWorkerAsync()

    End Sub

    Private Sub AddinModule_AddinBeginShutdown(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.AddinBeginShutdown
        On Error Resume Next

        ' Free any resources held onto
        Call ResetLICChecker()

        MyRibbon = Nothing

        ' The "^" marker is written before CloseLOG, since nothing can be logged afterwards.
        WriteLOG("^", False)
        Call CloseLOG()
        gobjApplication = Nothing
        gobjExcel = Nothing
        gobjAssy = Nothing

    End Sub

    ''' <summary>
    ''' Rewrites the ribbon XML before Office parses it. Every "shared:" and ":shared" is replaced
    ''' with the add-in's own prefix, so shared-namespace ids become ids in that namespace.
    ''' </summary>
    Private Sub AddinModule_OnRibbonBeforeLoad(ByVal sender As System.Object, ByVal e As ADXRibbonBeforeLoadEventArgs) Handles Me.OnRibbonBeforeLoad
        On Error Resume Next

        e.Xml = Replace(e.Xml, "shared:", "OBVATO:")
        e.Xml = Replace(e.Xml, ":shared", ":OBVATO")
    End Sub
    Private Sub AddinModule_OnRibbonLoaded(ByVal sender As Object, ByVal ribbon As AddinExpress.MSO.IRibbonUI) Handles MyBase.OnRibbonLoaded
        On Error Resume Next
        ' Kept for Invalidate calls, which make Office query captions and visibility again.
        MyRibbon = ribbon
    End Sub

    Private Sub adxExcelEvents_WindowActivate(ByVal sender As System.Object, ByVal hostObj As System.Object, ByVal window As System.Object) Handles adxExcelEvents.WindowActivate

        ' This module only writes NoTimerCheck. It is set to True before printing and back to
        ' False whenever a window or workbook is activated.
        NoTimerCheck = False

    End Sub

    Private Sub adxExcelEvents_WorkbookActivate(ByVal sender As System.Object, ByVal hostObj As System.Object) Handles adxExcelEvents.WorkbookActivate

        NoTimerCheck = False

    End Sub

    Private Sub adxExcelEvents_WorkbookBeforePrint(ByVal sender As System.Object, ByVal e As AddinExpress.MSO.ADXHostBeforeActionEventArgs) Handles adxExcelEvents.WorkbookBeforePrint

        NoTimerCheck = True

    End Sub

    Private Sub rbtnHelp_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles rbtnHelp.OnClick

        Call ShowHelp()

    End Sub

    Private Sub rbtnInfo_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles rbtnInfo.OnClick

        Call ShowInfo()

    End Sub

    ''' <summary>
    ''' Opens the main form with only the options and VAT pages shown. It then applies a language
    ''' change and refreshes the VAT caption if the form asks for it.
    ''' </summary>
    Private Sub rbtnOptions_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles rbtnOptions.OnClick
        On Error Resume Next

        Dim strTmp As String
        Dim LastLang As String
        Dim frmT As frmMain

        DoEvents()
        Cursor.Current = Cursors.WaitCursor
        DoEvents()

        ' The language in use before the dialog is kept, so a change made inside it can be
        ' detected afterwards.
        LastLang = LangCode
' The loop comes back here when the form closes with Tag "!". A fresh form is then created and
' shown again; any other Tag ends the loop.
resized:
        frmT = New frmMain()

        With frmT
            ShowHideTabPage(.regMain, .pgNameRef, False, 1)
            ShowHideTabPage(.regMain, .pgCrossRef, False, 2)
            ShowHideTabPage(.regMain, .pgMwst, True, 0)

            .regMain.SelectedTab = .pgOptions

            ' Tag is cleared before showing the form, and it is read back before Dispose, so only
            ' a "!" set during this showing repeats the loop.
            .Tag = ""
            .ShowDialog()

            strTmp = .Tag
            .Dispose()
            frmT = Nothing
        End With

        If strTmp = "!" Then
            GoTo resized
        End If

        ' Compares the stored language with the one from before the dialog. Only when they differ
        ' are the cultures switched to LangCode and the ribbon captions reloaded from this
        ' assembly's resources.
        If Not GetSetting(txtApp, txtSect, "LangCode", "de-DE") = LastLang Then

            My.Application.ChangeUICulture(LangCode)
            My.Application.ChangeCulture(LangCode)
            GlobalResources.InitGlobalResources()
            ' setting the correct language for the resources of this assembly
            Dim componentResourceManager As System.ComponentModel.ComponentResourceManager = _
                 New System.ComponentModel.ComponentResourceManager(Me.[GetType]())
            'apply resources to the specified control
            componentResourceManager.ApplyResources(Me, "$this")
            MyRibbon.Invalidate()
            adxOBVATORibbonTab.Invalidate()

            SwitchRibbonLanguage(adxOBVATORibbonTab, componentResourceManager)
            SwitchRibbonLanguage(adxRibbonGroupXlFT, componentResourceManager)
            ' The resources hold a fixed VAT caption; the menu keeps showing the rate in use.
            rpuMwst.Caption = CurrMwst

            ' The group title is the German text when CurrLang equals eLangID.de, and the other
            ' title for every other language.
            adxRibbonGroupXlFT.Caption = IIf(CurrLang = eLangID.de, txtTitel_0, txtTitel_1)
        End If

        ' Calling DoUpdateStuff here resets the current rate to the first entry of the stored
        ' list.
        If MustUpdate Then
            DoUpdateStuff()
        End If

        DoEvents()
        Cursor.Current = Cursors.Default
        DoEvents()

    End Sub

    ''' <summary>
    ''' One handler serves both directions, and the sender decides which conversion runs.
    ''' </summary>
    Private Sub rbtnBNNB_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles rbtnBruttoNetto.OnClick, rbtnNettoBrutto.OnClick
        On Error Resume Next

        ' A disabled built-in FileNewDefault control is taken to mean a cell is being edited. In
        ' that case the conversion is refused with a message.
        If Not GetRibbonControlEnabled("FileNewDefault") Then
            MsgBoxInfo(String.Format(My.Resources.AddInResources.ErrorCellEditing), "", 0, Nothing, "")
            Exit Sub
        End If

        If sender Is rbtnBruttoNetto Then
            Umrechnen("BruttoNetto")
        Else
            Umrechnen("NettoBrutto")
        End If

    End Sub

    ''' <summary>
    ''' Copies formulas from the first area of a two-area selection into the second. Each rule is
    ''' checked in order, and the first failure shows its message and stops.
    ''' </summary>
    Private Sub rbtnFormelnKopieren_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles rbtnFormelnKopieren.OnClick
        On Error Resume Next

        Dim rngFrom As Excel.Range, rngCopy As Excel.Range

        If gobjExcel.Workbooks.Count = 0 Then
            Beep()
            Exit Sub
        End If

        If CheckLicenses() Then
            Exit Sub
        End If

        ' A single cell is rejected before the area count is checked, so it gets its own message.
        If gobjExcel.Selection.Count = 1 Then
            MsgBoxError(String.Format(My.Resources.AddInResources.ErrorCopyFormularsSelection), "", "")
            Exit Sub
        End If

        If gobjExcel.Selection.Areas.Count <> 2 Then
            MsgBoxError(String.Format(My.Resources.AddInResources.ErrorCopyFormularsSelectionSize), "", "")
            Exit Sub
        End If

        rngFrom = gobjExcel.Selection.Areas(1)
        If rngFrom.HasArray Then
            MsgBoxError(String.Format(My.Resources.AddInResources.ErrorCopyFormularsArray), "", "")
            Exit Sub
        End If

        rngCopy = gobjExcel.Selection.Areas(2)
        If rngCopy.Parent.ProtectContents Then
            MsgBoxError(String.Format(My.Resources.AddInResources.ErrorCopyFormularsProtected), "", "")
            Exit Sub
        End If

        ' Both areas need the same cell, row and column counts. For example, A1:B3 into D1:E3 is
        ' accepted (6 cells, 3 rows, 2 columns), while A1:B3 into D1:F2 is refused.
        If rngFrom.Count <> rngCopy.Count Or rngFrom.Rows.Count <> rngCopy.Rows.Count Or rngFrom.Columns.Count <> rngCopy.Columns.Count Then
            MsgBoxError(String.Format(My.Resources.AddInResources.ErrorCopyFormularsSameSize), "", "")
            Exit Sub
        End If

        ' Err is cleared just before the copy, so an error number afterwards comes only from this
        ' assignment.
        Err.Clear()
        ' The formula text is copied as it stands, so relative references are not shifted. An
        ' "=A1" in the source is still "=A1" in the target.
        rngCopy.FormulaLocal = rngFrom.FormulaLocal
        If Err.Number <> 0 Then
            MsgBoxError(Err.Description, "", "")
        Else
            PlayWave("SystemAsterisk", SND_ASYNC)
        End If

        DoEvents()

    End Sub

    ''' <summary>
    ''' Replaces every formula in a single-area selection with its current result.
    ''' </summary>
    Private Sub rbtnFormelErgebnisse_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles rbtnFormelErgebnisse.OnClick
        On Error Resume Next

        Dim rngFrom As Excel.Range, rngCopy As Excel.Range

        If gobjExcel.Workbooks.Count = 0 Then
            Beep()
            Exit Sub
        End If

        If CheckLicenses() Then
            Exit Sub
        End If

        ' A single selected cell is accepted only if it holds a formula. Larger selections are
        ' passed on without this check.
        If gobjExcel.Selection.Count = 1 And gobjExcel.ActiveCell.HasFormula = False Then
            MsgBoxError(String.Format(My.Resources.AddInResources.ErrorFormularResultsSelection), "", "")
            Exit Sub
        End If

        If gobjExcel.Selection.Areas.Count > 1 Then
            MsgBoxError(String.Format(My.Resources.AddInResources.ErrorFormularResultsMultiSelect), "", "")
            Exit Sub
        End If

        rngCopy = gobjExcel.Selection
        If rngCopy.HasArray Then
            MsgBoxError(String.Format(My.Resources.AddInResources.ErrorFormularResultsArray), "", "")
            Exit Sub
        End If

        For Each rngFrom In gobjExcel.Selection
            ' Writing each cell's value back onto itself drops the formula. For example, =2*3
            ' becomes the constant 6.
            rngFrom.Value = rngFrom.Value
        Next

        PlayWave("SystemAsterisk", SND_ASYNC)

        DoEvents()

    End Sub

    ''' <summary>
    ''' Unprotects the active sheet, locks and hides every formula cell, unlocks everything else,
    ''' and protects the sheet again only if at least one formula was found.
    ''' </summary>
    Private Sub rbtnFormelnSchuetzen_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles rbtnFormelnSchuetzen.OnClick
        On Error Resume Next

        Dim wksActive As Excel.Worksheet, rngCell As Excel.Range
        Dim lngF As Long, lngE As Long

        If gobjExcel.Workbooks.Count = 0 Then
            Beep()
            Exit Sub
        End If

        If CheckLicenses() Then
            Exit Sub
        End If

        wksActive = gobjExcel.ActiveSheet
        wksActive.Unprotect()

        lngF = 0

        For Each rngCell In wksActive.UsedRange
            ' Empty cells come back as Nothing and are skipped without being counted.
            If rngCell.Value Is Nothing Then
                GoTo Weiter
            End If

            If rngCell.HasFormula Then
                Err.Clear()
                rngCell.Locked = True
                rngCell.FormulaHidden = True
                ' lngE counts formula cells where setting Locked or FormulaHidden raised an error.
                ' The font colour is still reset and the cell is still counted in lngF.
                If Err.Number Then
                    lngE += 1
                End If
                rngCell.Font.ColorIndex = Excel.XlColorIndex.xlColorIndexAutomatic
                lngF += 1
            Else
                ' Dates come back with the type name "Date" and are kept out of the numeric
                ' branch. Numbers are unlocked and get font colour index 5, while dates and text
                ' are only unlocked.
                If TypeName(rngCell.Value) <> "Date" And gobjExcel.IsNumber(rngCell.Value) = True Then
                    rngCell.Locked = False
                    rngCell.Font.ColorIndex = 5
                Else
                    rngCell.Locked = False
                End If
            End If
Weiter:
            DoEvents()
        Next

        ' When no formula was found, the sheet stays unprotected and the user is told.
        If lngF > 0 Then
            wksActive.Protect(DrawingObjects:=True, Contents:=True, Scenarios:=True)
        Else
            MsgBoxError(String.Format(My.Resources.AddInResources.ErrorFormularsProtectNoFormulars), "", "")
        End If

        If lngE > 0 Then
            MsgBoxError(String.Format(My.Resources.AddInResources.ErrorFormularsProtectOneOrMore), "", "")
        End If

        ' The success sound plays only when formulas were found and every one could be locked.
        If lngF > 0 And lngE = 0 Then
            PlayWave("SystemAsterisk", SND_ASYNC)
        End If

        DoEvents()

    End Sub

    ''' <summary>
    ''' Lists every formula of the active sheet on a new sheet, one row per cell, with address,
    ''' formula text and value.
    ''' </summary>
    Private Sub rbtnFormelnAuflisten_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles rbtnFormelnAuflisten.OnClick
        On Error Resume Next

        Dim rngF As Excel.Range, rngK As Excel.Range

        If gobjExcel.Workbooks.Count = 0 Then
            Beep()
            Exit Sub
        End If

        If CheckLicenses() Then
            Exit Sub
        End If

        If gobjExcel.ActiveWorkbook.ProtectStructure Then
            MsgBoxError(String.Format(My.Resources.AddInResources.ErrorWorkbookProtected), "", "")
            Exit Sub
        End If

        ' SpecialCells called on A1 searches the whole active sheet. When there are no formulas it
        ' raises an error, and Resume Next leaves rngF as Nothing.
        rngF = gobjExcel.Range("A1").SpecialCells(Excel.XlCellType.xlCellTypeFormulas, 23)
        If rngF Is Nothing Then
            MsgBoxError(String.Format(My.Resources.AddInResources.ErrorFormularsListNoFormulars), "", "")
            Exit Sub
        End If

        Dim wksT As Excel.Worksheet

        Dim varEn As String = GetSetting(txtApp, txtSect, "EnglishFormulas", "0")
        Dim English As Boolean = (varEn = "1")

        ' The output sheet name comes from the source sheet. An older sheet with that name is
        ' deleted without a prompt, and the previous DisplayAlerts value is restored.
        Dim strOut As String = "Formeln in " & rngF.Parent.Name
        Dim wksN As Excel.Worksheet

        For Each wksT In gobjExcel.Sheets
            If wksT.Name = strOut Then
                Dim blnX As Boolean = gobjExcel.DisplayAlerts
                gobjExcel.DisplayAlerts = False
                gobjExcel.Sheets(strOut).Delete()
                gobjExcel.DisplayAlerts = blnX
                Exit For
            End If
        Next

        gobjExcel.ScreenUpdating = False
        ' The new sheet is added to the active workbook, and screen updating stays off until the
        ' list is written.
        wksN = gobjExcel.ActiveWorkbook.Worksheets.Add
        wksN.Name = strOut

        With wksN
            .Range("A1").Value = "Bezug"
            .Range("B1").Value = "Formel"
            .Range("C1").Value = "Wert"

            .Range("A1:C1").Font.Bold = True
        End With

        ' Data rows start at 2, below the header written into row 1.
        Dim intX As Integer = 2

        For Each rngK In rngF
            With wksN
                .Cells(intX, 1) = rngK.Address(False, False)
                ' The leading space keeps the text from being entered as a formula. The
                ' EnglishFormulas setting picks English formula text (Formula) or local formula
                ' text (FormulaLocal).
                .Cells(intX, 2) = " " & IIf(English, rngK.Formula, rngK.FormulaLocal)
                .Cells(intX, 3) = rngK.Value
            End With
            intX = intX + 1
        Next

        wksN.Columns("A:C").AutoFit()
        gobjExcel.ScreenUpdating = True

        wksN.Activate()

        DoEvents()

    End Sub

    ''' <summary>
    ''' Writes the address and formula of each cell on the active sheet that depends on itself to a
    ''' new sheet. This runs only when Excel reports a circular reference there.
    ''' </summary>
    Private Sub rbtnZirkelbezuege_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles rbtnZirkelbezuege.OnClick
        On Error Resume Next

        If gobjExcel.Workbooks.Count = 0 Then
            Beep()
            Exit Sub
        End If

        If CheckLicenses() Then
            Exit Sub
        End If

        If gobjExcel.ActiveWorkbook.ProtectStructure Then
            MsgBoxError(String.Format(My.Resources.AddInResources.ErrorWorkbookProtected), "", "")
            Exit Sub
        End If

        ' English is True only when the EnglishFormulas setting is "1".
        Dim sXL As String = GetSetting(txtApp, txtSect, "EnglishFormulas", "0"), English = sXL = "1"

        With gobjExcel
            Dim wksC As Excel.Worksheet = CType(.ActiveSheet, Excel.Worksheet)
            Dim blnIter As Boolean, blnDispAlarm As Boolean
            Dim wksT As Excel.Worksheet
            Dim rngU As Excel.Range

            If wksC.CircularReference Is Nothing Then
                MsgBoxInfo(String.Format(My.Resources.AddInResources.ErrorCircularsNotFound), "", 0, Nothing, "")
                Exit Sub
            End If

            ' Iteration is switched off during the scan and set back to its saved value at the
            ' end.
            blnIter = .Iteration
            .Iteration = False

            Dim strOut As String = String.Format(My.Resources.AddInResources.CircularRefs) & " in " & wksC.Name
            For Each wksT In gobjExcel.Sheets
                If wksT.Name = strOut Then
                    blnDispAlarm = .DisplayAlerts
                    .DisplayAlerts = False
                    .Sheets(strOut).Delete()
                    .DisplayAlerts = blnDispAlarm
                    Exit For
                End If
            Next
            Dim wksN As Excel.Worksheet = CType(.ActiveWorkbook.Worksheets.Add, Excel.Worksheet)
            wksN.Name = strOut

            ' After Worksheets.Add the new sheet is active, so this is its active cell's address.
            ' All output rows are written as offsets from that anchor before the source sheet is
            ' activated again.
            Dim strAct As String = .ActiveCell.Address
            wksC.Activate()
            Dim lngRow As Long = 0

            For Each rngU In wksC.UsedRange
                ' Only cells whose formula text starts with "=" are examined; constants and empty
                ' cells are skipped.
                If Left(rngU.Formula, 1) <> "=" Then GoTo NextR
                Err.Clear()
                ' A row is written only when the cell is among its own precedents, directly or
                ' through other cells (A1 =B1 with B1 =A1). A cell without precedents makes the
                ' Precedents call fail, and Resume Next then goes on to the GoTo.
                If .Intersect(rngU, rngU.Precedents) Is Nothing Then GoTo NextR

                wksN.Range(strAct).Offset(lngRow, 0).Value = rngU.Address(False, False)
                If English Then
                    wksN.Range(strAct).Offset(lngRow, 1).Value = " " & rngU.Formula
                Else
                    wksN.Range(strAct).Offset(lngRow, 1).Value = " " & rngU.FormulaLocal
                End If

                ' lngRow moves the output down one row for each cell listed.
                lngRow = lngRow + 1
NextR:
            Next

            .Sheets(strOut).Columns("A:C").AutoFit()

            ' The list sheet is selected last so the user sees it, and the saved Iteration value
            ' is restored.
            .Sheets(strOut).Select()
            .Iteration = blnIter
        End With

    End Sub

    ''' <summary>
    ''' Opens the main form on the name reference page alone. A workbook without defined names is
    ''' refused first.
    ''' </summary>
    Private Sub rbtnNamensRef_OnClick(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean) Handles rbtnNamensRef.OnClick
        On Error Resume Next

        If gobjExcel.Workbooks.Count = 0 Then
            Beep()
            Exit Sub
        End If

        If CheckLicenses() Then
            Exit Sub
        End If

        With gobjExcel
            If .ActiveWorkbook.Names.Count = 0 Then
                MsgBoxError(String.Format(My.Resources.AddInResources.ErrorNamesRefNoNames), "", "")
                Exit Sub
            End If
        End With

        DoEvents()
        Cursor.Current = Cursors.WaitCursor
        DoEvents()

        ' The culture is set again before the form is created, so it loads its resources in the
        ' chosen language.
        My.Application.ChangeUICulture(LangCode)
        My.Application.ChangeCulture(LangCode)

        Dim frmMainT As New frmMain

        With frmMainT
            ShowHideTabPage(.regMain, .pgMwst, False, 0)
            ShowHideTabPage(.regMain, .pgCrossRef, False, 2)
            ShowHideTabPage(.regMain, .pgOptions, False, 3)
            ShowHideTabPage(.regMain, .pgNameRef, True, 1)
            .regMain.SelectedTab = .pgNameRef
            ' InitNameRef is set before ShowDialog so the form has the flag from the moment it
            ' opens.
            .InitNameRef = True
            .ShowDialog()
            .Dispose()
            frmMainT = Nothing
        End With

        DoEvents()
        Cursor.Current = Cursors.Default
        DoEvents()

    End Sub

    Private Sub rbtnXXX_PropertyChanging(ByVal sender As System.Object, ByVal e As AddinExpress.MSO.ADXRibbonPropertyChangingEventArgs) Handles rbtnBruttoNetto.PropertyChanging, rbtnInfo.PropertyChanging, rbtnOptions.PropertyChanging, rbtnHelp.PropertyChanging, rbtnFormelnKopieren.PropertyChanging, rbtnFormelErgebnisse.PropertyChanging, rbtnFormelnSchuetzen.PropertyChanging, rbtnFormelnAuflisten.PropertyChanging, rbtnZirkelbezuege.PropertyChanging, rbtnNamensRef.PropertyChanging, rbtnNettoBrutto.PropertyChanging
        On Error Resume Next
        ' IconsOnly is read again on every property query rather than cached. Property types other
        ' than ShowLabel pass through unchanged.
        Dim strIO As String = GetSetting(txtApp, txtSect, "IconsOnly", "0")

        Select Case e.PropertyType
            ' For ShowLabel, the two VAT buttons always get True and only switch between
            ' short and long captions by IconsOnly. Every other button gets True only when
            ' IconsOnly is "0".
            Case ADXRibbonControlPropertyType.ShowLabel
                If sender Is rbtnBruttoNetto Then
                    e.Value = True
                    rbtnBruttoNetto.Caption = IIf(strIO = "1", String.Format(My.Resources.AddInResources.BruttoNettoShort), String.Format(My.Resources.AddInResources.BruttoNettoLong))
                ElseIf sender Is rbtnNettoBrutto Then
                    e.Value = True
                    rbtnNettoBrutto.Caption = IIf(strIO = "1", String.Format(My.Resources.AddInResources.NettoBruttoShort), String.Format(My.Resources.AddInResources.NettoBruttoLong))
                Else
                    e.Value = (strIO = "0")
                End If
        End Select

    End Sub

    ''' <summary>
    ''' Public because it is attached with AddHandler to buttons built in rpuMwst_OnCreate. The
    ''' control Id tells a stored rate apart from the free-input entry.
    ''' </summary>
    Public Sub rbtnMwst_Clicked(ByVal sender As System.Object, ByVal control As AddinExpress.MSO.IRibbonControl, ByVal pressed As Boolean)
        On Error Resume Next

        Dim varMwst As Object
        Dim intMwst As Integer
        Dim strMwst As String

        If control.Id = "rbtnMwstAnderer" Then
            strMwst = InpBoxEx(String.Format(My.Resources.AddInResources.OtherVATRate), txtTitel, "", eIcons.vbQuestion, "OK", "", False, "", False)
            ' An empty answer cancels, and the current rate stays as it was.
            If strMwst = "" Then
                Exit Sub
            Else
                strMwst = Trim(Replace(strMwst, " ", ""))
                ' A decimal mark that differs from Excel's is replaced at its first occurrence.
                ' With the separator ",", the input "5.5" becomes "5,5", and then "5,5%" below.
                If InStr(strMwst, ".") <> 0 Or InStr(strMwst, ",") <> 0 Then
                    If InStr(strMwst, gstrDecChar) = 0 Then
                        If gstrDecChar = "," Then
                            Mid(strMwst, InStr(strMwst, "."), 1) = gstrDecChar
                        ElseIf gstrDecChar = "." Then
                            Mid(strMwst, InStr(strMwst, ","), 1) = gstrDecChar
                        End If
                    End If
                End If
                If InStr(strMwst, "%") = 0 Then
                    strMwst = strMwst & "%"
                End If
                ' A typed rate only becomes the current rate and caption; it is not added to the
                ' stored list.
                CurrMwst = strMwst
                rpuMwst.Caption = strMwst
            End If
        Else
            ' The index comes from the last character of the Id. For example, "rbtnMwst_2" gives
            ' 2, which selects "7%" from the default list.
            intMwst = CInt(Right(control.Id, 1))

            strMwst = GetSetting(txtApp, txtSect, "MwstSaetze", "19%|16%|7%")
            varMwst = Split(strMwst, "|")

            CurrMwst = varMwst(intMwst)
            rpuMwst.Caption = CurrMwst
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds the VAT menu each time Office asks for its content. It adds one button per stored
    ''' rate, then a separator, then the free-input button, and all the buttons are routed to
    ''' rbtnMwst_Clicked.
    ''' </summary>
    Private Sub rpuMwst_OnCreate(ByVal sender As Object, ByVal e As AddinExpress.MSO.ADXRibbonCreateMenuEventArgs) Handles rpuMwst.OnCreate
        Dim intMwst As Integer, strMwst As String = ""
        Dim rbtnT As ADXRibbonButton, rpuT As ADXRibbonMenu
        Dim varMwst As Object
        Dim sepMwst As ADXRibbonMenuSeparator

        On Error Resume Next

        ' Clearing first keeps the controls from earlier builds out of the new menu.
        e.Clear()

        strMwst = GetSetting(txtApp, txtSect, "MwstSaetze", "19%|16%|7%")
        varMwst = Split(strMwst, "|")

        rpuT = TryCast(sender, ADXRibbonMenu)
        ' Each rebuild shows the current rate as the menu caption.
        rpuT.Caption = CurrMwst

        ' The buttons follow the stored order. With the default list, the indices run from 0 to 2,
        ' giving three buttons with Ids rbtnMwst_0 to rbtnMwst_2.
        For intMwst = 0 To UBound(varMwst)
            rbtnT = New ADXRibbonButton
            With rbtnT
                ' Each new button takes the parent menu's ribbons so it appears in the same ribbon
                ' as the menu.
                .Ribbons = rpuT.Ribbons
                .Caption = varMwst(intMwst)
                .Tag = intMwst
                .Id = "rbtnMwst_" & intMwst
            End With
            AddHandler rbtnT.AsRibbonButton.OnClick, AddressOf rbtnMwst_Clicked
            e.AddControl(rbtnT)
        Next

        sepMwst = New ADXRibbonMenuSeparator
        sepMwst.Id = "rsepMwst"
        e.AddControl(sepMwst)

        rbtnT = New ADXRibbonButton
        With rbtnT
            .Ribbons = rpuT.Ribbons
            .Caption = String.Format(My.Resources.AddInResources.Other)
            .Id = "rbtnMwstAnderer"
        End With
        AddHandler rbtnT.AsRibbonButton.OnClick, AddressOf rbtnMwst_Clicked
        e.AddControl(rbtnT)

    End Sub

End Class
