' Runs a settings and navigation dialog for a spreadsheet add-in, with a VAT-rate list, option
' switches, a list of the workbook's defined names, and a cross-reference search for one name. The
' VAT page edits lstMwstSaetze in memory and sets Changed, and btnDone_Click checks Changed before
' closing. On the first activation the form captures the active workbook in wbCurrent, and
' FillNameRefList reads every name into the shared arrNamesList. btnRef_Click scans the cells and
' charts of that workbook into arrRefList, and FillCrossRefList shows the result. In both lists
' each row's Tag holds its array index, so the selection handlers can find the row's range and
' select it in the spreadsheet.
Imports Microsoft.Office.Core
Imports AddinExpress.MSO
Imports AddinExpress.XL
Imports System.Windows.Forms
Imports Microsoft.Office.Interop
Imports System.Globalization
Imports System.Threading
Imports System.Runtime.InteropServices
Imports Microsoft.Office.Interop.Excel

Public Class frmMain

#Region " Class varibales "
    ''' <summary>
    ''' Stays True until Load has restored the saved values, so the CheckedChanged, Selecting and
    ''' display-mode handlers ignore the events that the restore itself raises.
    ''' </summary>
    Private Startup As Boolean = True
    ''' <summary>
    ''' Marks VAT-list edits that are not yet written to the settings store; only a successful
    ''' btnSaveMwstSettings_Click clears it.
    ''' </summary>
    Private Changed As Boolean = False
    ''' <summary>
    ''' Ensures the names list is read only once per form, on the first activation that asks for it.
    ''' </summary>
    Private InitDone As Boolean = False
    ''' <summary>
    ''' Workbook captured on that first activation; name reading and the cross-reference scan both
    ''' use it, and the form releases its COM reference when it closes.
    ''' </summary>
    Private wbCurrent As Workbook

    ''' <summary>
    ''' Public, so the code that shows the form can set it beforehand; frmMain_Activated fills the
    ''' names list only when it is True.
    ''' </summary>
    Public InitNameRef As Boolean = False
#End Region

#Region " Event Handlers from Buttons etc... "
    ''' <summary>
    ''' Each activation moves the transparency button to the top-right corner of the tab control, 5
    ''' pixels above it and 3 pixels in from its right edge, and brings it in front of the tabs.
    ''' </summary>
    Private Sub frmMain_Activated(sender As Object, e As System.EventArgs) Handles Me.Activated
        On Error Resume Next
        With btnTransparent
            .Top = regMain.Top - 5
            .Left = regMain.Right - btnTransparent.Width - 3
            .BringToFront()
        End With

        ' All three conditions must hold, so the workbook is read once; later activations do not
        ' reload it even if another workbook has become active.
        If InitNameRef And lvNamesRef.Items.Count = 0 And Not InitDone Then
            InitDone = True
            wbCurrent = gobjExcel.ActiveWorkbook
            FillNameRefList(False)
            ' Called directly so that the first entry is selected in the spreadsheet and btnRef
            ' gets its caption and enabled state without waiting for a user click.
            lvNamesRef_SelectedIndexChanged(lvNamesRef, Nothing)
        End If
    End Sub

    Private Sub frmMain_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        On Error Resume Next
        If Not wbCurrent Is Nothing Then
            Marshal.ReleaseComObject(wbCurrent)
            wbCurrent = Nothing
        End If
        ' These lists are not declared in this class, so clearing them here drops the data that
        ' FillNameRefList and btnRef_Click built for this form.
        arrNamesList = Nothing
        arrRefList = Nothing
        cntNamesList = Nothing
        cntRefList = Nothing
    End Sub

    Private Sub frmMain_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        On Error Resume Next

        Startup = True

        ' Errors in any of the following steps are skipped by On Error Resume Next, so one failing
        ' setting does not stop the rest of the form from loading.
        SetFormOptics(Me, True, Nothing)
        lblStatus.Text = ""
        ' btnDone closes the form itself (Me.Close). Setting it as CancelButton gave it
        ' DialogResult.Cancel, which would close the dialog even when btnDone_Click keeps it open.
        btnDone.DialogResult = DialogResult.None

        ' Mit Mwst-Sätzen füllen
        With lstMwstSaetze
            .Items.Clear()
            ' The rates are stored as one string joined by "|"; an empty or missing setting falls
            ' back to the built-in list, and the first entry is preselected.
            Dim strMwstSaetze As String = GetSetting(txtApp, txtSect, "MwstSaetze", "")
            Const cdefault As String = "19%|16%|7%"
            If strMwstSaetze = "" Then strMwstSaetze = cdefault
            Dim arrMwstSaetze As Object = Split(strMwstSaetze, "|")
            .Items.AddRange(arrMwstSaetze)
            .SelectedIndex = 0
        End With

        ' Anzeigetyp setzen
        clDisplayBy.SelectedIndex = 0


        ' Switches holen
        Dim s As String

        ' Switches are stored as "1" or "0"; any other stored text leaves the box unchecked.
        s = GetSetting(txtApp, txtSect, "EnglishFormulas", "0")
        cbEnglishFormulas.Checked = (s = "1")

        ' Icons over Text einstellen
        s = GetSetting(txtApp, txtSect, "IconsOnly", "0")
        cbIconsOnly.Checked = (s = "1")

        Startup = False
    End Sub

    Private Sub regMain_Selecting(sender As Object, e As System.Windows.Forms.TabControlCancelEventArgs) Handles regMain.Selecting
        If Startup Then Exit Sub

        On Error Resume Next

        ' Show or Hide Crossreferences Register, once the new page is selected: removing the
        ' page that is still selected breaks the TabControl.
        BeginInvoke(New MethodInvoker(Sub() ShowHideTabPage(regMain, pgCrossRef, e.TabPage Is pgCrossRef, 2)))
    End Sub

    ''' <summary>
    ''' One handler covers the form and every page, so any mouse movement over them restores full
    ''' opacity after btnTransparent has faded the form.
    ''' </summary>
    Private Sub regMain_MouseMove(sender As Object, e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove, regMain.MouseMove, pgMwst.MouseMove, pgNameRef.MouseMove, pgCrossRef.MouseMove, pgOptions.MouseMove
        If Me.Opacity < 1 Then Me.Opacity = 1
    End Sub

    Private Sub btnTransparent_Click(sender As System.Object, e As System.EventArgs) Handles btnTransparent.Click
        On Error Resume Next
        ' Toggles between fully opaque and 10 percent opacity.
        If Me.Opacity < 1 Then Me.Opacity = 1 Else Me.Opacity = 0.1
    End Sub

    Private Sub picLogo_Click(sender As Object, e As System.EventArgs) Handles picLogo.Click
        runURL("http://www.toolshop.example/katalog#" & LCase(GetApplicationName()), ProcessWindowStyle.Maximized, False)
    End Sub

    Private Sub btnInfo_Click(sender As Object, e As System.EventArgs) Handles btnInfo.Click
        ShowInfo()
    End Sub

    Private Sub btnHelp_Click(sender As Object, e As System.EventArgs) Handles btnHelp.Click
        ShowHelp()
    End Sub

    Private Sub btnDone_Click(sender As Object, e As System.EventArgs) Handles btnDone.Click
        On Error Resume Next

        If Changed Then
            Dim intMBResult As Integer
            ' The return value is the 1-based position of the pressed button in the text array, so
            ' 2 (discard) falls through to Me.Close without saving.
            intMBResult = MsgBoxEx("Einstellungen wurden geändert - Änderungen speichern?",
                                   {"Speichern", "Verwerfen", "Abbrechen"},
                                   eIcons.vbExclamation, 1, 3, False, "", "", "", -1, -1, 0, Nothing)
            If intMBResult = 3 Then ' Abbrechen
                ' btnDone has no DialogResult of its own (see Load), so leaving here without
                ' Me.Close() keeps the dialog open. The button numbers follow the order of the
                ' texts passed in: 1 is save and 3 is cancel.
                Me.DialogResult = DialogResult.None
                Exit Sub
            ElseIf intMBResult = 1 Then
                btnSaveMwstSettings_Click(btnSaveMwstSettings, Nothing)
                ' The save routine leaves Changed True when the list is empty, so a refused save
                ' keeps the dialog open instead of discarding the edits.
                If Changed Then
                    Me.DialogResult = DialogResult.None
                    Exit Sub
                End If
            End If
        End If

        Me.Close()
    End Sub

    Private Sub btnLicense_Click(sender As Object, e As System.EventArgs) Handles btnLicense.Click
        On Error Resume Next
        ShowLICDialog(Me, False)
    End Sub


#End Region

#Region " Event Handlers from Common Options "
    Private Sub ucCommOptions_Load(sender As Object, e As System.EventArgs) Handles ucCommOptions.Load
        ' nur zur Anzeige der Ressource-Strings im Designer!
    End Sub

    Private Sub ucCommOptions_ucCO_LanguageChanged(strLang As String) Handles ucCommOptions.ucCO_LanguageChanged
        ' Switches the UI culture of the current thread, then closes the form; the "!" in Tag
        ' stays on the form for the code that opened it to read after Close.
        Thread.CurrentThread.CurrentUICulture = New CultureInfo(strLang)
        Me.Tag = "!"
        Me.Close()
    End Sub
#End Region

#Region " Event Handlers from all other Controls "

#Region " Option Switch Click Events "
    Private Sub cbEnglishFormulas_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles cbEnglishFormulas.CheckedChanged
        If Startup Then Exit Sub
        On Error Resume Next

        ' Written at once on every click, unlike the VAT list, which is saved only through
        ' btnSaveMwstSettings_Click.
        SaveSetting(txtApp, txtSect, "EnglishFormulas", IIf(cbEnglishFormulas.Checked, "1", "0"))
    End Sub

    Private Sub cbIconsOnly_CheckedChanged(sender As System.Object, e As System.EventArgs) Handles cbIconsOnly.CheckedChanged
        If Startup Then Exit Sub
        On Error Resume Next

        SaveSetting(txtApp, txtSect, "IconsOnly", IIf(cbIconsOnly.Checked, "1", "0"))
        ' Sets the shared MustUpdate flag, as the VAT-list edits do; the English-formulas switch
        ' does not set it.
        MustUpdate = True
    End Sub
#End Region

#Region " MwSt-Page: List of allowed MwSt-Values "

    Private Sub btnMwstAdd_Click(sender As System.Object, e As System.EventArgs) Handles btnMwstAdd.Click
        On Error Resume Next
        ' An empty answer ends the method, so cancelling the prompt adds nothing.
        Dim strNew As String = InpBoxEx(String.Format(My.Resources.AddInResources.AddOwnVATRate), txtTitel, "", eIcons.vbQuestion, "OK", "", False, "", False)
        If strNew = "" Then Exit Sub

        ' Spaces are removed and the separator is changed to the local decimal character,
        ' replacing only the first occurrence; with gstrDecChar "," the input "5.5" becomes "5,5"
        ' and then "5,5%".
        strNew = Trim(Replace(strNew, " ", ""))
        If InStr(strNew, ".") <> 0 Or InStr(strNew, ",") <> 0 Then
            If InStr(strNew, gstrDecChar) = 0 Then
                If gstrDecChar = "," Then
                    Mid(strNew, InStr(strNew, "."), 1) = gstrDecChar
                ElseIf gstrDecChar = "." Then
                    Mid(strNew, InStr(strNew, ","), 1) = gstrDecChar
                End If
            End If
        End If
        If InStr(strNew, "%") = 0 Then strNew &= "%"

        Dim x As Integer
        With lstMwstSaetze
            Dim bFound As Boolean = False
            For x = 0 To .Items.Count - 1
                ' Duplicates are found by exact text, so "7 %" matches an existing "7%" after the
                ' spaces are removed, but "7,0%" does not match "7%".
                If .Items(x).ToString = strNew Then
                    .SelectedIndex = x
                    bFound = True
                    Exit For
                End If
            Next x

            If bFound Then
                ' On a duplicate, the existing entry is selected and an error is shown; Changed is
                ' not set, although MustUpdate is set below either way.
                MsgBoxError(String.Format(My.Resources.AddInResources.ErrorVATRateExists, strNew), "", "")
            Else
                .Items.Add(strNew)
                .SelectedIndex = .Items.Count - 1
                Changed = True
            End If
        End With
        MustUpdate = True
    End Sub

    Private Sub btnMwstDel_Click(sender As System.Object, e As System.EventArgs) Handles btnMwstDel.Click
        On Error Resume Next

        Dim x As Integer
        With lstMwstSaetze
            x = .SelectedIndex
            ' SelectedIndex is -1 when nothing is selected; that case only beeps.
            If x < 0 Then
                Beep()
                Exit Sub
            End If

            .Items.RemoveAt(x)
            Changed = True
        End With
        MustUpdate = True
    End Sub

    Private Sub btnSaveMwstSettings_Click(sender As System.Object, e As System.EventArgs) Handles btnSaveMwstSettings.Click
        On Error Resume Next

        Dim x As Integer
        Dim s As String

        With lstMwstSaetze

            s = ""

            ' Joins the entries in list order, so ["19%", "7%"] becomes "19%|7%|", and the
            ' trailing separator is then cut to give "19%|7%", the same format that Load splits.
            For x = 0 To .Items.Count - 1
                s &= .Items(x).ToString() & "|"
            Next x

            If s.EndsWith("|") Then
                s = Strings.Left(s, Len(s) - 1)
            End If
        End With

        ' An empty list is refused with an error and Changed stays True; btnDone_Click relies on
        ' this to keep the dialog open.
        If s = "" Then
            MsgBoxError(String.Format(My.Resources.AddInResources.ErrorNoVATRates), "", "")
            Exit Sub
        End If

        SaveSetting(txtApp, txtSect, "MwstSaetze", s)
        Changed = False

        PlayWave("SystemAsterisk", SND_ASYNC)
    End Sub

    Private Sub btnMwstSortXXX_Click(sender As System.Object, e As System.EventArgs) Handles btnMwstSortASC.Click, btnMwstSortDESC.Click
        On Error Resume Next
        Dim x As Integer
        Dim s As String
        Dim t As String
        Dim arrMwst As Object

        With lstMwstSaetze

            s = ""
            For x = 0 To .Items.Count - 1
                ' Each rate loses its "%" and is formatted with fixed-width zero padding, so
                ' sorting the text gives numeric order; 7 and 16 give "000,000,007.000" and
                ' "000,000,016.000", and 7 sorts first.
                t = Replace(.Items(x).ToString, "%", "")
                t = Format(CDbl(t), "000,000,000.000")
                s &= t & "|"
            Next x

            If s.EndsWith("|") Then
                s = Strings.Left(s, Len(s) - 1)
            End If

            arrMwst = Split(s, "|")

            ' Sorts all entries, because the count equals the number of list items; descending
            ' order is the ascending result reversed.
            Array.Sort(arrMwst, 0, .Items.Count)

            If sender Is btnMwstSortDESC Then
                Array.Reverse(arrMwst)
            End If

            .Items.Clear()

            For x = 0 To UBound(arrMwst)
                ' CDbl removes the padding again, so "000,000,016.000" is added back as "16%".
                .Items.Add(If(IsNumeric(arrMwst(x)), CDbl(arrMwst(x)), arrMwst(x)) & "%")
            Next x

            .SelectedIndex = 0
        End With

        Changed = True
        MustUpdate = True
    End Sub

    Private Sub btnMwstSpinUp_Click(sender As System.Object, e As System.EventArgs) Handles btnMwstSpinUp.Click
        On Error Resume Next
        Dim x As Integer
        Dim strTemp As Object

        With lstMwstSaetze
            x = .SelectedIndex
            ' An index below 1 means the first entry or no selection, and neither can move up.
            If x < 1 Then
                Beep()
                Exit Sub
            End If

            strTemp = .Items(x)
            .Items(x) = .Items(x - 1)
            .Items(x - 1) = strTemp
            .SelectedIndex = x - 1
        End With

        Changed = True
        MustUpdate = True
    End Sub

    Private Sub btnMwstSpinDown_Click(sender As System.Object, e As System.EventArgs) Handles btnMwstSpinDown.Click
        On Error Resume Next
        Dim x As Integer
        Dim strTemp As Object

        With lstMwstSaetze
            x = .SelectedIndex
            ' The last entry (index Count - 1) and no selection (-1) cannot move down, so both
            ' only beep.
            If x < 0 Or x > .Items.Count - 2 Then
                Beep()
                Exit Sub
            End If

            strTemp = .Items(x)
            .Items(x) = .Items(x + 1)
            .Items(x + 1) = strTemp
            .SelectedIndex = x + 1
        End With

        Changed = True
        MustUpdate = True
    End Sub

    Private Sub btnDEATCH_Click(sender As System.Object, e As System.EventArgs) Handles btnDE.Click, btnAT.Click, btnCH.Click
        Dim x As Integer
        Dim arrMwstSaetze As Object
        Dim strMwstSaetze As String = "19|16|7"

        On Error Resume Next

        With lstMwstSaetze
            .Items.Clear()

            ' The clicked button chooses which preset string replaces the whole list; the entries
            ' are added exactly as written with "%" appended, including the comma decimals of the
            ' third preset.
            If sender Is btnDE Then
                strMwstSaetze = "19|16|7"
            ElseIf sender Is btnAT Then
                strMwstSaetze = "20|12|10"
            Else
                strMwstSaetze = "8|6,5|3,8|2,5|2"
            End If
            arrMwstSaetze = Split(strMwstSaetze, "|")

            For x = 0 To UBound(arrMwstSaetze)
                .Items.Add(arrMwstSaetze(x) & "%")
            Next x
        End With

        Changed = True
        MustUpdate = True
        PlayWave("SystemAsterisk", SND_ASYNC)
    End Sub

    Private Sub btnDelList_Click(sender As System.Object, e As System.EventArgs) Handles btnDelList.Click
        On Error Resume Next
        ' Clears the list and opens the add prompt at once; if the prompt is cancelled the list
        ' stays empty, and a save is then refused.
        lstMwstSaetze.Items.Clear()
        Changed = True
        btnMwstAdd_Click(btnMwstAdd, Nothing)
    End Sub

#End Region

#Region " Name/Cell list handlers "

    ''' <summary>
    ''' With ReOrder False the workbook's names are read into arrNamesList again; with ReOrder True
    ''' the array read earlier is only re-sorted and redisplayed in the current display mode.
    ''' </summary>
    Public Sub FillNameRefList(ByVal ReOrder As Boolean)
        On Error Resume Next

        DoEvents()

        Cursor.Current = Cursors.WaitCursor
        DoEvents()

        ' Anzahl der Namen ermitteln
        Dim lCnt As Integer = wbCurrent.Names.Count
        Dim x As Integer

        Dim objName As Name

        Dim strSheet As String
        Dim strAddress As String
        Dim strObj As String
        Dim strTemp As String
        Dim sngWidth As Single

        Dim lItem As ListViewItem

        lblStatus.Text = IIf(CurrLang = eLangID.de, "Verarbeitung...", "Processing...")

        With pbDoIt
            ' The bar counts names from 1 to lCnt, the same range as the 1-based Names collection;
            ' element 0 of arrNamesList is never used.
            .Minimum = 1
            .Maximum = lCnt
            .Value = 1
            .Visible = True
        End With
        DoEvents()

        If Not ReOrder Then
            ' Daten einlesen
            cntNamesList = lCnt
            arrNamesList = New tNamesList(lCnt) {}

            ' Arry einlesen
            For x = 1 To lCnt
                pbDoIt.Value = x
                DoEvents()

                With arrNamesList(x)
                    objName = wbCurrent.Names.Item(x)

                    ' Namen eintragen
                    .strName = objName.Name

                    ' Referenz eintragen
                    .strRefers = objName.RefersTo

                    ' Referenz auswerten
                    strTemp = objName.RefersTo
                    ' A RefersTo that starts with "='" has a quoted sheet name; "='Sheet
                    ' A'!$A$1:$B$2" gives sheet "Sheet A" and address "A1:B2".
                    If Strings.Left(strTemp, 2) = "='" Then
                        ' Tabellenblattbezug?
                        strSheet = Mid(strTemp, InStr(strTemp, "'") + 1)
                        strSheet = Strings.Left(strSheet, InStr(strSheet, "'") - 1)

                        ' Adresse?
                        strAddress = Mid(strTemp, InStr(strTemp, "!") + 1)
                        strAddress = Replace(strAddress, "$", "")

                        strObj = IIf(CurrLang = eLangID.de, "Zelle/Bereich", "Cell/Range")

                    ElseIf Strings.Left(strTemp, 2) = "=""" Then
                        strTemp = Mid(strTemp, 2)

                        ' Bild?
                        strSheet = "./."
                        strAddress = Replace(strTemp, """", "")
                        strObj = IIf(CurrLang = eLangID.de, "Grafik", "Graphics")

                    ElseIf IsNumeric(Mid(strTemp, 2)) Then
                        ' Wert?
                        strTemp = Mid(strTemp, 2)
                        strSheet = "./."
                        strAddress = strTemp
                        strObj = IIf(CurrLang = eLangID.de, "Wert", "Value")

                    Else
                        strTemp = Mid(strTemp, 2)
                        ' Zelle/Bereich und Tabellenblatt; without "!" (a formula, an array or a
                        ' logical value) there is no sheet.
                        strSheet = "./."
                        ' Without "!" the length passed to Left is -1, which raises an error that
                        ' Resume Next skips, so the "./." set just above remains; Mid then starts
                        ' at position 1 and keeps the whole formula as the address.
                        strSheet = Strings.Left(strTemp, InStr(strTemp, "!") - 1)

                        strAddress = Mid(strTemp, InStr(strTemp, "!") + 1)
                        strAddress = Replace(strAddress, "$", "")

                        strObj = IIf(CurrLang = eLangID.de, "Zelle/Bereich", "Cell/Range")
                    End If

                    .strSheet = strSheet
                    .strAdr = strAddress
                    .strObject = strObj


                    ' The error is cleared first, so the check below sees only a failure of
                    ' RefersToRange; names that do not refer to a range get Nothing, and this
                    ' later disables btnRef.
                    Err.Clear()
                    .rngRefersTo = objName.RefersToRange
                    If Err.Number Then
                        .rngRefersTo = Nothing
                    End If

                End With
            Next x
        End If

        pbDoIt.Value = 1

        ' Liste aufbauen
        With lvNamesRef
            .Items.Clear()

            ' The four columns share the width left beside the vertical scroll bar; for example,
            ' 420 minus a 17-pixel bar gives 403, and 403 \ 4 makes each column 100 wide.
            sngWidth = .Width - SystemInformation.VerticalScrollBarWidth
            chNR1.Width = sngWidth \ 4
            chNR2.Width = sngWidth \ 4
            chNR3.Width = sngWidth \ 4
            chNR4.Width = sngWidth \ 4

            ' Sortfelder aufbauen...
            For x = 1 To lCnt
                With arrNamesList(x)
                    ' The sort key follows the display mode: name alone, "sheet|name" or
                    ' "object|name"; with no selection (-1) the keys from the previous run stay as
                    ' they were.
                    Select Case clDisplayBy.SelectedIndex
                        Case 0
                            .strSort = .strName
                        Case 1
                            .strSort = .strSheet & "|" & .strName
                        Case 2
                            .strSort = .strObject & "|" & .strName
                    End Select
                End With
            Next x

            ' Arry sortieren
            QuickSortNames(arrNamesList, 1, lCnt)

            Select Case clDisplayBy.SelectedIndex
                Case -1, 0
                    chNR1.Text = IIf(CurrLang = eLangID.de, "Name", "Name")
                    chNR2.Text = IIf(CurrLang = eLangID.de, "Tabellenblatt", "Sheet")
                    chNR3.Text = IIf(CurrLang = eLangID.de, "Bereich", "Range")
                    chNR4.Text = IIf(CurrLang = eLangID.de, "Objekt", "Object")

                    For x = 1 To lCnt
                        pbDoIt.Value = x
                        DoEvents()

                        lItem = .Items.Add(arrNamesList(x).strName)

                        lItem.SubItems.Add(arrNamesList(x).strSheet)
                        lItem.SubItems.Add(arrNamesList(x).strAdr)
                        lItem.SubItems.Add(arrNamesList(x).strObject)
                        lItem.ToolTipText = arrNamesList(x).strRefers
                        ' The selection handlers read this Tag to find the row's entry in
                        ' arrNamesList.
                        lItem.Tag = x
                    Next x

                Case 1
                    chNR1.Text = IIf(CurrLang = eLangID.de, "Tabellenblatt", "Sheet")
                    chNR2.Text = IIf(CurrLang = eLangID.de, "Name", "Name")
                    chNR3.Text = IIf(CurrLang = eLangID.de, "Bereich", "Range")
                    chNR4.Text = IIf(CurrLang = eLangID.de, "Objekt", "Object")

                    For x = 1 To lCnt
                        pbDoIt.Value = x
                        DoEvents()

                        lItem = .Items.Add(arrNamesList(x).strSheet)
                        lItem.SubItems.Add(arrNamesList(x).strName)
                        lItem.SubItems.Add(arrNamesList(x).strAdr)
                        lItem.SubItems.Add(arrNamesList(x).strObject)
                        lItem.ToolTipText = arrNamesList(x).strRefers
                        lItem.Tag = x
                    Next x

                Case 2
                    chNR1.Text = IIf(CurrLang = eLangID.de, "Objekt", "Object")
                    chNR2.Text = IIf(CurrLang = eLangID.de, "Name", "Name")
                    chNR3.Text = IIf(CurrLang = eLangID.de, "Tabellenblatt", "Sheet")
                    chNR4.Text = IIf(CurrLang = eLangID.de, "Bereich", "Range")

                    For x = 1 To lCnt
                        pbDoIt.Value = x
                        DoEvents()

                        lItem = .Items.Add(arrNamesList(x).strObject)
                        lItem.SubItems.Add(arrNamesList(x).strName)
                        lItem.SubItems.Add(arrNamesList(x).strSheet)
                        lItem.SubItems.Add(arrNamesList(x).strAdr)
                        lItem.Tag = x
                        lItem.ToolTipText = arrNamesList(x).strRefers
                    Next x
            End Select

            If .Items.Count > 0 Then
                .Items(0).Selected = True
                .SelectedItems(0).EnsureVisible()
                .Focus()
            End If
        End With

        pbDoIt.Visible = False
        Cursor.Current = Cursors.Default

        ' Detail-Button aktivieren
        lvNamesRef_SelectedIndexChanged(lvNamesRef, Nothing)

        ' With no names the detail button and the display-mode controls are disabled.
        btnRef.Enabled = lCnt > 0
        lblDisplayBy.Enabled = lCnt > 0
        clDisplayBy.Enabled = lCnt > 0

        DoEvents()
    End Sub

    ''' <summary>
    ''' Shows the entries that btnRef_Click collected in arrRefList: slot 0 holds only the searched
    ''' name for the heading, and the hits are at 1 to cntRefList.
    ''' </summary>
    Public Sub FillCrossRefList()
        On Error Resume Next

        DoEvents()

        Dim lCnt As Long, x As Long
        Dim lvItem As ListViewItem
        Dim strName As String = arrRefList(0).strName
        Dim sngWidth As Single

        lblCrossRefFor.Text = String.Format(My.Resources.AddInResources.CrossReference) & " '" & strName & "':"

        DoEvents()

        ' Anzahl der Namen ermitteln
        lCnt = cntRefList

        ' Liste aufbauen
        With lvCrossRef
            .Items.Clear()

            sngWidth = .Width - SystemInformation.VerticalScrollBarWidth
            chCR1.Width = sngWidth \ 4
            chCR2.Width = sngWidth \ 4
            chCR3.Width = sngWidth \ 4
            chCR4.Width = sngWidth \ 4

            ' The rows are sorted before they are added, so each Tag again matches the sorted
            ' position in arrRefList.
            QuickSortNames(arrRefList, 1, lCnt)

            For x = 1 To lCnt
                lvItem = .Items.Add(arrRefList(x).strName)
                lvItem.SubItems.Add(arrRefList(x).strSheet)
                lvItem.SubItems.Add(arrRefList(x).strAdr)
                lvItem.SubItems.Add(arrRefList(x).strObject)
                lvItem.ToolTipText = arrRefList(x).strRefers
                lvItem.Tag = x
            Next x

            chCR1.Text = IIf(CurrLang = eLangID.de, "Name", "Name")
            chCR2.Text = IIf(CurrLang = eLangID.de, "Tabellenblatt", "Sheet")
            chCR3.Text = IIf(CurrLang = eLangID.de, "Bereich", "Range")
            chCR4.Text = IIf(CurrLang = eLangID.de, "Objekt", "Object")

            ' Selecting the first row and then calling the handler directly jumps the spreadsheet
            ' to the first hit.
            .Items(0).Selected = True
            .SelectedItems(0).EnsureVisible()
            .Focus()
        End With

        ' Detail-Button aktivieren
        lvCrossRef_SelectedIndexChanged(lvCrossRef, Nothing)

        DoEvents()
    End Sub

    Private Sub lvNamesRef_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles lvNamesRef.SelectedIndexChanged
        On Error Resume Next
        If lvNamesRef.SelectedItems.Count = 0 Then Exit Sub

        Dim x As Integer
        Dim strName As String

        x = CInt(lvNamesRef.SelectedItems(0).Tag)

        With arrNamesList(x)
            ' A name without a range gets the "./." caption and a disabled button, and the
            ' spreadsheet selection is not changed.
            If .rngRefersTo Is Nothing Then
                btnRef.Text = "./."
                btnRef.Enabled = False
                Exit Sub
            Else
                strName = .strName
                btnRef.Text = String.Format(My.Resources.AddInResources.CrossReference) & " '" & strName & "'..."
                btnRef.Enabled = True

                ' Selecting a row activates the name's sheet and selects its range, so the list
                ' moves the spreadsheet selection; an error from either step only beeps.
                gobjExcel.Sheets(.strSheet).Activate()
                .rngRefersTo.Select()
                If Err.Number Then Beep()
            End If
        End With
    End Sub

    Private Sub lvCrossRef_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles lvCrossRef.SelectedIndexChanged
        On Error Resume Next
        Dim x As Integer

        ' The Tag set by FillCrossRefList gives the row's index in arrRefList.
        x = CInt(lvCrossRef.SelectedItems(0).Tag)

        With arrRefList(x)
            gobjExcel.Sheets(.strSheet).Activate()

            ' Chart hits store the range taken from the chart selection, and cell hits store the
            ' cell; the select is skipped when no range was stored.
            If Not .rngRefersTo Is Nothing Then
                .rngRefersTo.Select()
            End If
        End With
    End Sub

    Private Sub clDisplayBy_SelectedIndexChanged(sender As Object, e As System.EventArgs) Handles clDisplayBy.SelectedIndexChanged
        If Startup Then Exit Sub
        ' Re-sorts and redraws from the array already read, without reading the workbook again.
        FillNameRefList(True)
    End Sub

    Private Sub pbDoIt_VisibleChanged(sender As Object, e As System.EventArgs) Handles pbDoIt.VisibleChanged
        ' The status label is shown and hidden with the progress bar, so its text is set before
        ' the bar becomes visible.
        lblStatus.Visible = pbDoIt.Visible
        DoEvents()
    End Sub

    Private Sub btnRef_Click(sender As System.Object, e As System.EventArgs) Handles btnRef.Click
        On Error Resume Next

        If lvNamesRef.SelectedItems.Count = 0 Then
            Beep()
            Exit Sub
        End If

        DoEvents()
        Cursor.Current = Cursors.WaitCursor
        DoEvents()

        Dim x As Integer
        Dim y As Integer
        Dim lngAnzahl As Long
        Dim rngCrossRef As Excel.Range
        Dim rngFound As Excel.Range
        Dim xlChartObj As Excel.ChartObject
        Dim xlSeries As Excel.Series

        Dim lNameInx As Integer

        Dim strName As String
        Dim strFormula As String

        lNameInx = CInt(lvNamesRef.SelectedItems(0).Tag)

        strName = arrNamesList(lNameInx).strName

        ' pb einsetllen
        With pbDoIt
            .Minimum = 1
            .Visible = True
        End With

        ' Assigning Nothing to the numeric count sets it to 0, so the ReDim leaves only slot 0,
        ' which holds the searched name for FillCrossRefList's heading.
        arrRefList = Nothing
        cntRefList = Nothing

        ReDim arrRefList(cntRefList)
        arrRefList(0).strName = strName

        lblStatus.Text = IIf(CurrLang = eLangID.de, "Analysieren...", "Analyzing...")
        DoEvents()

        Dim xSheet As Excel.Worksheet

        lngAnzahl = 0
        ' The total number of used cells across all sheets becomes the progress maximum for the
        ' scan that follows.
        For Each xSheet In wbCurrent.Sheets
            lngAnzahl += xSheet.UsedRange.Cells.Count
        Next

        pbDoIt.Maximum = lngAnzahl

        lblStatus.Text = IIf(CurrLang = eLangID.de, "Formeln prüfen...", "Checking formulars...")
        DoEvents()

        x = 1
        For Each xSheet In wbCurrent.Sheets
            DoEvents()

            For Each rngCrossRef In xSheet.UsedRange
                pbDoIt.Value = x
                DoEvents()

                Err.Clear()

                With rngCrossRef
                    ' Hat die Zelle/Bereich eine Formel?
                    If .HasFormula Then
                        ' Es wird nicht alles von der Formel holen, sondern immer nur die eine Zelle!
                        strFormula = .Formula
                        If Err.Number Then GoTo istWas
                        ' The match is a case-insensitive substring test on the formula text, so
                        ' any formula whose text contains the name counts, including a longer name
                        ' or word that contains it.
                        If InStr(LCase(strFormula), LCase(strName)) <> 0 Then
                            ' Adresse eintragen
                            cntRefList += 1
                            ' The array grows by one for each hit and is preserved, so the hits
                            ' stay at indexes 1 to cntRefList.
                            ReDim Preserve arrRefList(cntRefList)
                            With arrRefList(cntRefList)
                                .strName = strName
                                .rngRefersTo = rngCrossRef
                                .strRefers = rngCrossRef.Address()
                                .strSheet = xSheet.Name
                                .strAdr = Replace(rngCrossRef.Address(), "$", "")
                                .strSort = strName & "|" & xSheet.Name
                                .strObject = IIf(CurrLang = eLangID.de, "Formel", "Formular")
                            End With
                        End If
                    End If
                End With
' Jumped to when reading a formula fails; the cell is skipped, but the progress counter still
' advances.
istWas:
                DoEvents()
                x += 1
            Next rngCrossRef

            ' Charts checken?
            '-----------------
            lblStatus.Text = IIf(CurrLang = eLangID.de, "Diagramme prüfen...", "Checking charts...")
            DoEvents()
            For Each xlChartObj In xSheet.ChartObjects()
                ' Selecting the chart object lets the code below read the chart's range through
                ' the application Selection.
                xlChartObj.Select()
                For y = 1 To xlChartObj.Chart.SeriesCollection.Count
                    Err.Clear()
                    xlSeries = xlChartObj.Chart.SeriesCollection(y)
                    ' verkehrte Nummer? Das gibt es wirklich!
                    strFormula = xlSeries.Formula
                    ' A series whose formula cannot be read is skipped, and the scan moves on to
                    ' the next series.
                    If Err.Number Then GoTo istImmerNochWas
                    ' gefunden?
                    If InStr(LCase(strFormula), LCase(strName)) <> 0 Then
                        cntRefList += 1
                        ReDim Preserve arrRefList(cntRefList)
                        With arrRefList(cntRefList)
                            .strName = strName
                            .rngRefersTo = gobjExcel.Selection.Range
                            .strRefers = gobjExcel.Selection.Range.Address()
                            .strSheet = xSheet.Name
                            .strAdr = xlChartObj.Name
                            .strSort = strName & "|" & xSheet.Name & "|" & xlChartObj.Name
                            .strObject = IIf(CurrLang = eLangID.de, "Diagramm", "Chart")
                        End With
                        ' Leaving the series loop after the first hit records each chart at most
                        ' once.
                        Exit For
                    End If

                    ' Names that hold a plain value have no range to compare, so only the formula
                    ' text test applies to them.
                    If arrNamesList(lNameInx).strObject = IIf(CurrLang = eLangID.de, "Wert", "Value") Then GoTo istImmerNochWas

                    ' gefunden! Über die Serie selber mal sehen!

                    Err.Clear()

                    ' zur Serie wechseln und markieren
                    xlSeries.Select()

                    ' markiert?
                    If TypeName(gobjExcel.Selection) <> "Series" Then
                        ' so, aktuell ausgewählte Range mal speichern
                        rngFound = gobjExcel.Selection

                        ' Jetzt vergleichen, ob die markierte Serie im Bereich des Namens liegt
                        If Not gobjExcel.Intersect(gobjExcel.Selection, gobjExcel.Names.Item(strName).RefersToRange) Is Nothing Then
                            ' gefunden
                            cntRefList += 1
                            ReDim Preserve arrRefList(cntRefList)
                            With arrRefList(cntRefList)
                                .strName = strName
                                .rngRefersTo = gobjExcel.Selection.Range
                                .strRefers = gobjExcel.Selection.Range.Address()
                                .strSheet = xSheet.Name
                                .strAdr = xlChartObj.Name
                                .strSort = strName & "|" & xSheet.Name & "|" & xlChartObj.Name
                                .strObject = IIf(CurrLang = eLangID.de, "Diagramm", "Chart")
                            End With
                            Exit For
                        End If
                    End If
istImmerNochWas:
                    DoEvents()
                Next y
            Next
        Next

        DoEvents()
        Cursor.Current = Cursors.Default
        DoEvents()
        lblStatus.Text = ""
        pbDoIt.Visible = False
        DoEvents()

        ' With no hits only a message is shown; otherwise the list is filled, the cross-reference
        ' page is shown and selected, and it gets the focus.
        If cntRefList = 0 Then
            MsgBoxError(String.Format(My.Resources.AddInResources.NameNotUsed, strName), "", "")
        Else
            ' Liste aufbauen
            FillCrossRefList()
            ShowHideTabPage(regMain, pgCrossRef, True, 2)
            regMain.SelectedTab = pgCrossRef
            lvCrossRef.Focus()
        End If
    End Sub

    Private Sub btnGoBack_Click(sender As System.Object, e As System.EventArgs) Handles btnGoBack.Click
        On Error Resume Next
        ' The names page is selected before the cross-reference page is hidden, so the page being
        ' removed is never the selected one.
        ShowHideTabPage(regMain, pgNameRef, True, 1)
        regMain.SelectedTab = pgNameRef
        ShowHideTabPage(regMain, pgCrossRef, False, 2)
        lvNamesRef.Focus()
    End Sub

    Private Sub btnFormulaNames_Click(sender As System.Object, e As System.EventArgs) Handles btnFormulaNames.Click
        ' Explains the English-formulas switch; this button shows the text and changes nothing.
        MsgBoxInfo("Wenn Sie eine Arbeitsmappe öffnen, die z.B. mit einem englischen, französischen oder spanischem Excel erstellt wurde, zeigt das deutsche Excel grundsätzlich deutsche Formelnamen an. Aktivieren Sie diese Option, um bei solchen Arbeitsmappen die original Formelnamen in der jeweiligen Sprache statt der eingedeutschen Formelnamen aufzulisten. Bei Arbeitsmappen, die mit einem deutschen Excel erstellt wurden, hat diese Option keine Auswirkung!", "", 0, Nothing, "")
    End Sub
#End Region


#End Region

End Class
