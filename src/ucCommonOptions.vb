' A user control for shared options: the UI language, whether a log is written, actions on the log
' file, and a list of the host's add-ins. Load scales fonts on high-DPI screens, fills the
' language list from two-letter subfolders of the application directory, and restores CurrLang and
' DoProto from saved settings. The Startup flag stays True until the end of Load, so the change
' handlers neither save settings nor switch language while the controls are being filled. Picking
' a language applies the culture, saves it, reapplies resources and raises ucCO_LanguageChanged
' for the hosting form.
Option Strict Off
Option Explicit On

Imports System
Imports System.Resources
Imports System.IO
Imports System.Globalization
Imports System.ComponentModel

Public Class ucCommonOptions

    ' OFFICE-Version:    -
    ' OBVATO-Version:   6.0.2
    ' für Projekt:   beliebig / Tool "DordaNex.XLA/JXL". 
    ' Bemerkungen:   Allgemeine Optionen: Sprache, Proto/Logs, Add-Ins...

    ' ============================================================================================
    ' EVENTHANDLER, Auswertung und Ausgabe, GUI
    ' ============================================================================================

    Event ucCO_LanguageChanged(ByVal strLang As String)
    'wird in der MAIN-Form als solcher aufgefangen
    ' ...im Falle XlWFormelTools für die Verarbeitung der Help-Texte

    ' ============================================================================================
    ' MODULWEITE VARIABLEN, STATISCH
    ' ============================================================================================

    Private Startup As Boolean = True
    ''' <summary>
    ''' Set in Load to the parent form, or to FindForm when ParentForm is Nothing.
    ''' </summary>
    Private MyForm As Object
    Private m_HideLanguageSettings As Boolean
    Private m_ArrangeVertically As Boolean

    ' ============================================================================================
    ' PROPERTIES
    ' ============================================================================================

    Public Property HideLanguageSettings() As Boolean
        Get
            Return m_HideLanguageSettings
        End Get
        Set(ByVal value As Boolean)
            ' The field is stored first, so ArrangeVertically, which reads it, should be set after
            ' this property.
            m_HideLanguageSettings = value
            If value = True Then
                grpLanguage.Enabled = False
                ' The language group is hidden and disabled, and grpProto moves onto its place.
                grpLanguage.Visible = False
                grpProto.Location = grpLanguage.Location
            Else
                grpLanguage.Enabled = True
                grpLanguage.Visible = True
            End If
            ' Lets pending paint messages run so the moved and hidden groups redraw at once.
            DoEvents()
        End Set
    End Property

    ''' <summary>
    ''' Places grpProto 6 pixels below grpLanguage or 6 pixels to its right; e.g. grpLanguage at Top
    ''' 0 with Height 100 gives grpProto.Top = 106. When the language group is hidden, grpProto goes
    ''' to the top-left corner instead.
    ''' </summary>
    Public Property ArrangeVertically() As Boolean
        Get
            Return m_ArrangeVertically
        End Get
        Set(ByVal value As Boolean)
            m_ArrangeVertically = value
            If m_HideLanguageSettings = False Then
                If value = True Then
                    grpProto.Top = grpLanguage.Bounds.Bottom + 6
                    grpProto.Left = grpLanguage.Left
                Else
                    grpProto.Top = grpLanguage.Top
                    grpProto.Left = grpLanguage.Bounds.Right + 6
                End If
            Else
                grpProto.Top = 0
                grpProto.Left = 0
            End If
        End Set
    End Property

    ' ============================================================================================
    ' PRIVATE SUBROUTINEN UND FUNKTIONEN
    ' ============================================================================================

    Private Sub ScanControls( _
           ByVal aControl As Control _
           )
        Dim aSubControl As Control = Nothing
        On Error Resume Next
        ' Rebuilds the font with the control's own name and style but this user control's
        ' Font.Size, which Load has already set to 8 pt. Under On Error Resume Next a control that
        ' rejects the font is skipped, and its children are still visited.
        aControl.Font = New System.Drawing.Font(aControl.Font.Name, Font.Size, aControl.Font.Style)
        ' Recurses so nested controls inside group boxes get the same size.
        For Each aSubControl In aControl.Controls
            ScanControls(aSubControl)
        Next
    End Sub

    Private Sub ucCommonOptions_Load( _
          ByVal sender As Object, _
          ByVal e As System.EventArgs _
          ) Handles MyBase.Load
        ' Standard-Form-Load-Ereignis
        Dim X As Integer, L As Integer = -1
        Dim LangDirInfo As IO.DirectoryInfo
        Dim ApplicationDir As String
        Dim aImage As Image = Nothing
        ' 96 DPI is 100% scaling; a screen at 120 DPI (125%) is above it and triggers the
        ' rescaling.
        Const DPI_SCALE As Single = 96.0F

        On Error Resume Next

        ' Standard-FormLoad:
        Using g As Graphics = Me.CreateGraphics()
            If g.DpiX > DPI_SCALE Then
                WriteLOG(Me.Name & " DPIs >100%", False)
                ' Must come before ScanControls, because ScanControls copies this size to every
                ' child.
                Me.Font = New Font(Me.Font.Name, 8.0F)
                For Each cControl In Me.Controls
                    ScanControls(cControl)
                Next
            End If
        End Using

        ' Makes the control just wide enough to reach the right edge of grpProto.
        Me.Width = grpProto.Left + grpProto.Width

        MyForm = Me.ParentForm
        If MyForm Is Nothing Then MyForm = Me.FindForm

        ' Nun die Sache mit der Zuordnung von Flaggen/Codes zu Sprache:
        ApplicationDir = System.AppDomain.CurrentDomain.BaseDirectory
        LangDirInfo = New DirectoryInfo(ApplicationDir)

        ' Each two-letter subfolder is taken as a culture name. X counts the added entries, and L
        ' keeps the index whose name starts LangCode; e.g. folders "de" and "en" with LangCode
        ' "en-US" give L = 1.
        For Each d In LangDirInfo.GetDirectories()
            If d.Name.Length = 2 Then  '2stellige Kürzel (cultureinfo)
                Dim ci = CultureInfo.GetCultureInfo(d.Name)
                aImage = Me.ilIcons.Images.Item(d.Name)
                ' The tag holds the culture name, which SwitchLanguage reads back as the code to
                ' apply.
                clLanguage.Items.Add(ci.NativeName, aImage, ci.TextInfo.CultureName)
                If LangCode.StartsWith(d.Name) Then
                    L = X
                End If
                X += 1
            End If
        Next d

        ' With no matching folder, the first entry is selected.
        If L = -1 Then L = 0 'Index-Kontrolle

        ' Without any language folder, a single German entry is added and the code "de-DE" is
        ' saved.
        If clLanguage.Items.Count = 0 Then
            clLanguage.Items.Add("Deutsch", My.Resources.de, "de-DE")
            clLanguage.SelectedIndex = 0
            LangCode = "de-DE"
            SaveSetting(txtApp, txtSect, "LangCode", LangCode)
            clLanguage.Enabled = False ' weiteres Sprachpaar ist nicht vorhanden.
        Else
            ' Startup is still True here, so this selection does not call SwitchLanguage.
            clLanguage.SelectedIndex = L
        End If

        Dim aSetting As String = GetSetting(txtApp, txtSect, "CurrLang", "0")

        ' The saved value defaults to "0" when nothing has been stored yet.
        CurrLang = CInt(aSetting)
        lblLanguageTXT.Enabled = True
        ' Enabled was set just above, so the colour is always black here.
        lblLanguageTXT.ForeColor = IIf(lblLanguageTXT.Enabled = True, Color.Black, Color.LightGray)
        ' Without language folders (X = 0) only the fallback is listed, and the list stays disabled.
        clLanguage.Enabled = (X > 0)
        clLanguage.ForeColor = IIf(clLanguage.Enabled = True, Color.Black, Color.LightGray)
        aSetting = GetSetting(txtApp, txtSect, "DoProto", "0")
        ' Only the stored text "1" turns logging on; this matches what cbDoProto_CheckedChanged
        ' writes.
        DoProto = (aSetting = "1")
        cbDoProto.Checked = DoProto

        ' The tooltip holds the full path and the label only the file name.
        ttForm.SetToolTip(lblLOGPath, AppDataPath() & LOGFile)
        lblLOGPath.Text = LOGFile

        Dim aMailerSwitch As String
        aMailerSwitch = AppDataPath() & "MailerLOG.txt"
        ' The mailer log link appears only when that file exists; its tooltip keeps the full path
        ' that lblMailerLOG_LinkClicked opens.
        If File.Exists(aMailerSwitch) Then
            lblMailerLOG.Text = FilenameOnly(aMailerSwitch)
            ttForm.SetToolTip(lblMailerLOG, aMailerSwitch)
            lblMailerLOG.Visible = True
        End If

        ' Set last, so the change handlers react only to later user input; with On Error Resume
        ' Next this line is reached even if earlier steps failed.
        Startup = False
        DoEvents()
    End Sub

    Private Sub SwitchLanguage()
        ' Methode zum Wechsel der UI-Sprache

        On Error Resume Next

        ' The tag is the culture name stored in Load.
        Dim aCode As String = clLanguage.SelectedItem.Tag

        ' bringt Language-Code auf die Schiene
        LangCode = aCode
        ' German for any code starting with "de", English for every other language.
        CurrLang = IIf(aCode.StartsWith("de"), eLangID.de, eLangID.en)

        ' ändert die Sprache
        System.Threading.Thread.CurrentThread.CurrentUICulture = New CultureInfo(LangCode)
        ' The thread's UI culture and the application's culture and UI culture all change, so
        ' resource lookups and formatting follow the same language.
        My.Application.ChangeUICulture(LangCode)
        My.Application.ChangeCulture(LangCode)

        ' Both values are saved so the next Load restores the same language.
        SaveSetting(txtApp, txtSect, "CurrLang", CurrLang)
        SaveSetting(txtApp, txtSect, "LangCode", LangCode)

        'control captions not yet resources
        lblLOGPath.Text = LOGFile
        ttForm.SetToolTip(lblLOGPath, AppDataPath() & LOGFile)


        ' The resources of this control type are applied to the control itself and then, through
        ' SwitchControlsLanguage, to its child controls and the tooltip component.
        Dim objResources As ComponentModel.ComponentResourceManager = New ComponentModel.ComponentResourceManager(Me.GetType())
        objResources.ApplyResources(Me, "$this")
        SwitchControlsLanguage(Me, objResources, ttForm)

        ' Set again after the resources are applied, so the label keeps the log file name and not
        ' a resource text.
        ttForm.SetToolTip(lblLOGPath, AppDataPath() & LOGFile)
        lblLOGPath.Text = LOGFile

        ' The hosting form receives the full culture code, e.g. "en-US".
        RaiseEvent ucCO_LanguageChanged(aCode)
    End Sub

    ' ============================================================================================
    ' CONTROL-EVENTS
    ' ============================================================================================

    Private Sub clLanguage_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles clLanguage.SelectedIndexChanged
        ' Ignores the selection made while Load fills the list.
        If Startup Then Exit Sub
        SwitchLanguage()
    End Sub

    Private Sub lblLOGPath_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblLOGPath.LinkClicked
        ' The log link reuses the Notepad button handler.
        btnLOGNotepad_Click(btnLOGNotepad, Nothing)
    End Sub

    Private Sub lblMailerLOG_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblMailerLOG.LinkClicked
        Dim aFileName As String
        ' The full path is read back from the tooltip set in Load.
        aFileName = ttForm.GetToolTip(lblMailerLOG)
        runURL(aFileName, ProcessWindowStyle.Maximized, False)
    End Sub

    Private Sub btnAddIns_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnAddIns.Click
        Dim aAddIn As Object
        Dim aList As String = ""


        On Error Resume Next

        ' Fails when the host application is missing or not running.
        aAddIn = gobjApplication.COMAddIns
        ' Any error from reading COMAddIns ends the handler after a warning.
        If Err.Number <> 0 Then
            Beep()
            MsgBox(GetApplicationName() & IIf(CurrLang = eLangID.de, " nicht gefunden...", " not running..."), MsgBoxStyle.Exclamation, txtTitel)
            Exit Sub
        End If

        ' XLA/XLL add-ins are listed only when the host reports itself as Excel.
        If GetApplicationName = "Excel" Then
            aList = "Excel XLA/XLL-Add-Ins:" & vbNewLine & vbNewLine
            For Each aAddIn In gobjApplication.AddIns
                aList = aList & aAddIn.Name & vbNewLine
            Next
            aList = aList & vbNewLine & vbNewLine
        End If

        aList = aList & GetApplicationName() & " COM Add-Ins:" & vbNewLine & vbNewLine
        For Each aAddIn In gobjApplication.COMAddIns
            ' Each COM add-in is shown with its description and whether it is connected.
            aList = aList & aAddIn.Description & " (" & IIf(aAddIn.Connect, "On", "Off") & ")" & vbNewLine
        Next

        ' The same text is put on the clipboard and shown in the message box.
        My.Computer.Clipboard.SetText(aList)

        Beep()
        MsgBox(aList & vbNewLine _
              & IIf(CurrLang = eLangID.de, _
                    "Aufstellung wurde in die Zwischenablage kopiert und kann nun in eine Nachricht an den Kundenservice eingefügt werden..." _
                    , "List was copied to clipboard and may now be inserted into a mail to customer service..." _
                    ), MsgBoxStyle.Information, txtTitel)
        aAddIn = Nothing
    End Sub

    Private Sub btnLOGExplorer_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLOGExplorer.Click
        On Error Resume Next
        ' Sends a kill-focus message to the button's own window before the log action runs.
        SendMessage(btnLOGExplorer.Handle, WM_KILLFOCUS, 0, 0)
        ExplorerLOG()
    End Sub

    Private Sub btnLOGNotepad_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLOGNotepad.Click
        On Error Resume Next
        SendMessage(btnLOGNotepad.Handle, WM_KILLFOCUS, 0, 0)
        NotepadLOG()
    End Sub

    Private Sub btnLOGClipboard_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLOGClipboard.Click
        On Error Resume Next
        SendMessage(btnLOGClipboard.Handle, WM_KILLFOCUS, 0, 0)
        CopyLOG()
    End Sub

    Private Sub btnLOGDelete_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnLOGDelete.Click
        On Error Resume Next
        SendMessage(btnLOGDelete.Handle, WM_KILLFOCUS, 0, 0)
        DeleteLOG(False)
    End Sub

    Private Sub cbDoProto_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cbDoProto.CheckedChanged
        ' Erneuert die Einstellung. Nur ausserhalb des Formload-Ereignisses ...

        If Startup Then Exit Sub
        ' Writes "1" or "0", the form Load checks for, then updates the DoProto value in use.
        SaveSetting(txtApp, txtSect, "DoProto", IIf(cbDoProto.Checked, "1", "0"))
        DoProto = cbDoProto.Checked
    End Sub

    Private Sub grpProto_Enter(ByVal sender As Object, ByVal e As System.EventArgs) Handles grpProto.Enter
    End Sub

    Private Sub grpProto_LocationChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles grpProto.LocationChanged
    End Sub

End Class
