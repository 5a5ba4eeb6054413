''' <summary>
''' Shows the current license state and lets the user replace the license file. UpdateLICInfos reads
''' the shared LICInfos record and sets label texts, control visibility and widths by license type.
''' FillList fills the active-user list from LICChecker.Messages and then calls UpdateLEDs to color
''' the status lights. If ReadLICFile is set before the form is shown, the first Activated event
''' runs the read-license flow once, guarded by InitDone. That flow checks write access to the
''' application data folder, backs up any existing license file under a timestamped name, copies in
''' the chosen file, re-initializes the license and closes the form, restoring the backup when
''' initialization returns -4.
''' </summary>
Public Class frmLicense

#Region "GlobVars"
	Private InitDone As Boolean
	''' <summary>
	''' Untyped, so it holds an Object; the getter converts with CBool, so a field never set reads
	''' as False.
	''' </summary>
	Private m_ReadLICFile
	''' <summary>
	''' Set by the caller before showing the form so that the first activation opens the license
	''' file dialog automatically.
	''' </summary>
	Public Property ReadLICFile() As Boolean
		Set(val As Boolean)
			m_ReadLICFile = val
		End Set
		Get
			ReadLICFile = CBool(m_ReadLICFile)
		End Get
	End Property
#End Region

	Private Sub pnlMain_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs)

	End Sub

	Private Sub frmLicense_Activated(sender As Object, e As System.EventArgs) Handles Me.Activated
		' Activated fires every time the form regains focus, so InitDone limits the automatic read
		' to the first activation; without it the file dialog would reopen after every switch back
		' to the form.
		If Not InitDone And ReadLICFile Then
			InitDone = True
			Call btnReadLicense_Click(btnReadLicense, Nothing)
		End If
	End Sub

	Private Sub frmLicense_Load(sender As Object, e As System.EventArgs) Handles Me.Load
		On Error Resume Next

		Control.CheckForIllegalCrossThreadCalls = False
		SetFormOptics(Me, True, Nothing)

		Dim tempPath As String
		Dim LUWidth As Single, AddW As Single

		lblCUAU.Text = ""

		imgLEDGreen.Image = ilLEDs.Images("Grün")

		' Worked example: a list 520 wide gives LUWidth 500, so columns 0 and 1 each get (500 -
		' 120) \ 2 = 190 and column 2 gets 120; integer division drops any odd remainder.
		LUWidth = lvActive.Width - 20

		AddW = 120
		With lvActive
			.Columns(0).Width = (LUWidth - AddW) \ 2
			.Columns(1).Width = (LUWidth - AddW) \ 2
			.Columns(2).Width = AddW
		End With

		lblDomain.Text = NetworkDomainName()

		lblLicense.Text = "?????"
		lblReg.Text = "?????"

		tempPath = FindLICFile()
		' The placeholder keeps the path tooltip from being empty when no license file is found.
		If tempPath = "" Then tempPath = "???"

		With ttForm
			.SetToolTip(lblLF, "OBVATO_FORMELTOOLS.lic")
			.SetToolTip(lblLICPath, PathOnly(tempPath))
			.SetToolTip(lblCUAU, AppDataPath())
			.SetToolTip(lblDomain, "XlWFormelTools")
		End With


		' Labels are set before the list, and FillList in turn updates the LEDs.
		UpdateLICInfos()

		' FillList
		FillList()

		DoEvents()
	End Sub


	''' <summary>
	''' Refreshes only the active-user list and LEDs; license labels are not re-read here.
	''' </summary>
	Public Sub UpdateDialog()
		FillList()
	End Sub


	Private Sub FillList()
		Dim i As Integer
		Dim tempLVI As ListViewItem
		Dim LICMSGs As Collection = Nothing

		On Error Resume Next

		' The list is cleared first, so on the early exits below it stays empty, while the count
		' label and LEDs keep their previous values.
		lvActive.Items.Clear()

		If LICChecker Is Nothing Then Exit Sub

		If Not LICChecker.Messages Is Nothing Then
			LICMSGs = LICChecker.Messages
		End If

		If LICMSGs.Count = 0 Then Exit Sub

		' The Collection is 1-based; each message supplies user name, computer name and log-on
		' time for the three columns sized in Load.
		For i = 1 To LICMSGs.Count
			tempLVI = New ListViewItem
			With tempLVI
				.Text = LICMSGs.Item(i).strUserName
				.SubItems.Add(LICMSGs.Item(i).strCompName)

				.SubItems.Add(Format(LICMSGs.Item(i).dtLoggedOn, "dd.MM.yyyy HH:mm"))

			End With
			lvActive.Items.Add(tempLVI)
		Next

		' Column 2 was fixed at 120 in Load and is now fitted to the formatted timestamps.
		lvActive.AutoResizeColumn(2, ColumnHeaderAutoResizeStyle.ColumnContent)

		' With three messages and German selected this reads "Aktive Anwender (3):".
		lblActUser.Text = IIf(CurrLang = 0, "Aktive Anwender", "Currently active") & " (" & CStr(LICMSGs.Count) & "):"

		UpdateLEDs()

	End Sub


	''' <summary>
	''' Each LED shows its color image when the matching LICChecker flag is true and the grey image
	''' otherwise; images are looked up by key in ilLEDs.
	''' </summary>
	Private Sub UpdateLEDs()
		On Error Resume Next

		With LICChecker
			imgLEDGreen.Image = IIf(.LEDGreen, ilLEDs.Images("Grün"), ilLEDs.Images("Grau"))
			imgLEDYellow.Image = IIf(.LEDYellow, ilLEDs.Images("Gelb"), ilLEDs.Images("Grau"))
			imgLEDBlue.Image = IIf(.LEDBlue, ilLEDs.Images("Blau"), ilLEDs.Images("Grau"))
			imgLEDRed.Image = IIf(.LEDRed, ilLEDs.Images("Rot"), ilLEDs.Images("Grau"))
			imgLEDLila.Image = IIf(.LEDLila, ilLEDs.Images("Lila"), ilLEDs.Images("Grau"))
		End With
	End Sub


	Private Sub UpdateLICInfos()
		Dim VersInfo As String
		Dim tempAppPath As String, tempAUPath As String
		Dim LLW As Single

		VersInfo = ""
		tempAUPath = ""

		On Error Resume Next

		' VersInfo is reused as a flag: "1" when an install path is stored and the all-users
		' marker file exists there, "0" when no path is stored, and "" when the path exists but
		' the marker does not. Only "1" yields "AU", so both other cases show "CU".
		tempAppPath = GetSetting("DranoNia", "XlWFormelTools", "InstallPath", "")
		If tempAppPath <> "" Then
			tempAUPath = AddSlash(tempAppPath) & "AllUsersInstall.txt"
			If System.IO.File.Exists(tempAUPath) Then
				VersInfo = "1"
			End If
		Else
			VersInfo = "0"
		End If

		lblCUAU.Text = IIf(VersInfo = "1", "AU", "CU")
		ttForm.SetToolTip(lblCUAU, AppDataPath())
		ttForm.SetToolTip(lblLICPath, LICFilePath())

		LLW = Line1.Width

		' Type -1 is the unlicensed first-start state; the user list, LEDs and domain are hidden
		' then.
		lblActUser.Visible = LICInfos.intLicType <> -1
		lvActive.Visible = LICInfos.intLicType <> -1
		imgLEDGreen.Visible = LICInfos.intLicType <> -1
		imgLEDYellow.Visible = LICInfos.intLicType <> -1
		imgLEDBlue.Visible = LICInfos.intLicType <> -1
		imgLEDRed.Visible = LICInfos.intLicType <> -1
		imgLEDLila.Visible = LICInfos.intLicType <> -1

		lblDomain.Visible = LICInfos.intLicType <> -1

		' In the unlicensed state the registration labels take twice the line width to fit the
		' longer instruction text.
		lblReg.Width = IIf(LICInfos.intLicType = -1, LLW * 2, LLW)
		lblRegTXT.Width = IIf(LICInfos.intLicType = -1, LLW * 2, LLW)

		' Only in the unlicensed state is the flag of the other language shown: German (0) shows
		' imgFlag_1 and English shows imgFlag_0, each switching to its language on click.
		imgFlag_0.Visible = LICInfos.intLicType = -1 And CurrLang = 1
		imgFlag_1.Visible = LICInfos.intLicType = -1 And CurrLang = 0

		' Unlicensed, the button reads Cancel because closing leaves the installation unfinished.
		btnDone.Text = IIf(LICInfos.intLicType <> -1, IIf(CurrLang = 0, "Schließen", "Close"), IIf(CurrLang = 0, "Abbrechen", "Cancel"))

		lblRegTXT.Text = IIf(LICInfos.intLicType = -1, IIf(CurrLang = 0, "Hinweis zum weiteren Vorgehen:", "Notes on further steps:"), IIf(CurrLang = 0, "Registriert für:", "Registered to:"))

		btnOrder.Text = IIf(CurrLang = 0, "Vollversion bestellen", "Order full version")
		' VersInfo is reused again: the order button appears if either the order document or the
		' order URL setting is non-empty, with the document setting checked first.
		VersInfo = GetSetting("DranoNia", "XlWFormelTools", "BestellDOC", "")
		If VersInfo = "" Then
			VersInfo = GetSetting("DranoNia", "XlWFormelTools", "BestellURL", "")
		End If
		btnOrder.Visible = VersInfo <> ""

		' Select matches by value, so case order is irrelevant. Every type other than -1 fills
		' lblReg through GetRegInfos, and unlisted values name a user count: type 5 shows "5 user
		' license/Network".
		Select Case LICInfos.intLicType
			Case -1 ' blanko
				lblLicense.Text = "Installation"
				If CurrLang = 0 Then
					VersInfo = "Dies ist der erste Aufruf des Add-Ins 'DranoNia Excel Weekly Formel-Tools'." & vbCrLf & vbCrLf & "Zunächst ist die notwendige Lizenzdatei einzubinden, die Sie per E-Mail erhalten und auf Ihrer Festplatte gespeichert haben. Klicken Sie nun auf 'Lizenzdatei einlesen', um diese Datei zu lokalisieren." & vbCrLf & vbCrLf & "Sollte Ihnen diese Datei (OBVATO_FORMELTOOLS.lic) nicht vorliegen oder ist sie noch nicht auf der Festplatte gespeichert, klicken Sie jetzt auf 'Abbrechen' und stellen Sie die Verfügbarkeit der Datei sicher. Die Installation wird dann beim nächsten Start von " & GetApplicationName() & " fortgesetzt..."
				Else
					VersInfo = "This is the first start of '" & "DranoNia Excel Weekly Formula Tools" & "'." & vbCrLf & vbCrLf & "In the first step it's necessary to read the requiered license file you've got by email and that you've saved to your harddisk. Click on 'Read license file' now to locate this file." & vbCrLf & vbCrLf & "If this file (OBVATO_FORMELTOOLS.lic) isn't available right now click on 'Cancel' and make it available on your harddisk. The installation will continoue next time you start " & GetApplicationName() & "..."
				End If
				lblReg.Text = VersInfo
				Beep()
			Case 0
				lblLicense.Text = IIf(CurrLang = 0, "Test-Version", "Evaluation version")
				Call GetRegInfos()
			Case 251
				lblLicense.Text = IIf(CurrLang = 0, "Light-Version", "Light Version")
				Call GetRegInfos()
			Case 252
				lblLicense.Text = IIf(CurrLang = 0, "3er-Lizenz Gratistools", "3 user free license")
				Call GetRegInfos()
			Case 253
				lblLicense.Text = IIf(CurrLang = 0, "Entwickler-Lizenz", "Developer license")
				Call GetRegInfos()
			Case 254
				lblLicense.Text = IIf(CurrLang = 0, "Support-Lizenz", "Support license")
				Call GetRegInfos()
			Case 255
				lblLicense.Text = IIf(CurrLang = 0, "Enterprise-Lizenz", "Enterprise license")
				Call GetRegInfos()
			Case 256
				lblLicense.Text = IIf(CurrLang = 0, "Individual-Version", "Individual version")
				Call GetRegInfos()
			Case 1
				lblLicense.Text = IIf(CurrLang = 0, "Einzelplatzlizenz", "Single user license")
				Call GetRegInfos()
			Case Else
				lblLicense.Text = CStr(LICInfos.intLicType) & IIf(CurrLang = 0, "er-Lizenz/Netzwerk", " user license/Network")
				Call GetRegInfos()
		End Select

	End Sub

	''' <summary>
	''' Builds the registration text from LICInfos. Non-trial licenses list name, company, street,
	''' city and serial number with blank lines before city and serial. Trial (type 0) omits the
	''' serial and appends the remaining-time text.
	''' </summary>
	Private Sub GetRegInfos()
		Dim strTrialLeft As String
		On Error Resume Next

		If LICInfos.intLicType <> 0 Then ' Kein Trial ****************************************************************************
			lblReg.Text = Trim(LICInfos.strUserName) & vbCrLf & Trim(LICInfos.strUserCompany) & vbCrLf & Trim(LICInfos.strUserStreet) & vbCrLf & vbCrLf & Trim(LICInfos.strUserCity) & vbCrLf & vbCrLf & Trim(LICInfos.strSerNum)
		Else ' Ist Trial ********************************************************************************************************
			' Zero or negative days count as expired. Otherwise 7 days in English gives "7 day(s)
			' evaluation time left", and the expiry date is added only when strExpires is
			' non-empty and does not start with "??".
			If LICInfos.intDaysLeft <= 0 Then
				strTrialLeft = IIf(CurrLang = 0, "Testphase abgelaufen", "Evaluation period expired")
			Else
				strTrialLeft = IIf(CurrLang = 0, "Noch " & CStr(LICInfos.intDaysLeft) & " Tag(e) Testzeit", CStr(LICInfos.intDaysLeft) & " day(s) evaluation time left")
				If LICInfos.strExpires <> "" And Strings.Left(LICInfos.strExpires, 2) <> "??" Then
					strTrialLeft = strTrialLeft & vbCrLf & IIf(CurrLang = 0, " (Ablauf am ", " (Expires on ") & LICInfos.strExpires & ")"
				End If
			End If
			lblReg.Text = Trim(LICInfos.strUserName) & vbCrLf & Trim(LICInfos.strUserCompany) & vbCrLf & Trim(LICInfos.strUserStreet) & vbCrLf & Trim(LICInfos.strUserCity) & vbCrLf & vbCrLf & strTrialLeft & "..."
		End If

	End Sub

	Private Sub btnReadLicense_Click(sender As Object, e As System.EventArgs) Handles btnReadLicense.Click
		On Error Resume Next

		Dim tempAppPath As String
		Dim tmpLicFile As String, tempFileName As String, AltesLICFile As String
		Dim strOpen As String, strTypes As String
		Dim tempDatei As String
		Dim mischau As Boolean
		Dim strTapsi As String, tmpRC As Short
		Dim tempLICState

		tempAppPath = AppDataPath()

		' Terminal server sessions are refused before any file is touched.
		If SystemInformation.TerminalServerSession Then
			Call MsgBoxError(IIf(CurrLang = 0, "Funktion in dieser Umgebung nicht verfügbar, bitte Administrator bei Lizenzierungsproblemen kontaktieren...", "Function not available in this environment, please contact administrator when having licensing problems..."), "", "")
			Exit Sub
		End If


		' Write probe: a test file is saved to the application data path, and if it does not
		' appear the user lacks rights; the probe is deleted on success.
		tempFileName = tempAppPath & "tmp.txt"
		SaveTextFile("test", tempFileName, Nothing)
		If Not System.IO.File.Exists(tempFileName) Then
			Beep()
			MsgBox(IIf(CurrLang = 0, "Sie verfügen nicht über die erforderlichen Zugriffsrechte, bitte Administrator für den Autausch der Lizenzdatei kontaktieren...", "You don't have sufficient access rights, please contact administrator to change the license..."))
			GoTo ende
		End If
		System.IO.File.Delete(tempFileName)

		' Reset to False only after a successful copy, just before the form closes.
		NoTimerCheck = True

		' Remembers whether the form started unlicensed, which suppresses the success message on a
		' first install.
		mischau = LICInfos.intLicType = -1

		AltesLICFile = ""

		tmpLicFile = tempAppPath & "OBVATO_FORMELTOOLS.lic"

		' With no existing file, confirmation and backup are skipped, and AltesLICFile stays "" so
		' no restore or backup note can follow.
		If Dir(tmpLicFile) = "" Then
			Call WriteLOG("ReadLIC/No LIC found: " & tmpLicFile, False)
			tmpLicFile = ""
			GoTo weiter
		Else
			Call WriteLOG("LIC found: " & tmpLicFile, False)
		End If

		If SingleUserVers Or NetVers Or EnterpriseVers Then
			strTapsi = IIf(CurrLang = 0, "Möchten Sie die vorhandene Lizendatei wirklich durch eine andere Lizenzdatei ersetzen?", "Do you really wish to replace the existing license file with another license file?")
			Beep()
			tmpRC = MsgBox(strTapsi, MsgBoxStyle.Question Or MsgBoxStyle.YesNo, txtTitel)
			If tmpRC = vbNo Then GoTo ende
		End If

		tempDatei = tempAppPath & "Backup\"
		Call CreatePathDirs(tempDatei)
		' The name carries a timestamp to the second, so the loop repeats until the clock reaches
		' a second whose name is still unused.
		Do
			AltesLICFile = AddSlash(tempDatei) & NameOnly("OBVATO_FORMELTOOLS.lic") & "-" & Format(Now, "yyyyMMddHHmmss") & ".bak"
		Loop Until Dir(AltesLICFile) = ""

		Call WriteLOG("LIC Backup: " & tmpLicFile & " -> " & AltesLICFile, False)
		' Under On Error Resume Next, clearing Err before each guarded copy ensures Err.Number
		' reflects only that copy.
		Err.Clear()
		System.IO.File.Copy(tmpLicFile, AltesLICFile, True)
		If Err.Number <> 0 Then
			strTapsi = IIf(CurrLang = 0, "Fehler beim Anlegen der Sicherungskopie: ", "Error creating the backup file: ")
			Beep()
			MsgBox(strTapsi & vbCrLf & vbCrLf & Err.Description, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, txtTitel)
			GoTo ende
		End If

weiter:

		If CurrLang = 0 Then
			strOpen = "Speicherort der Lizenzdatei lokalisieren:"
			strTypes = "Lizenzdateien (*.lic)|*.lic|"
		Else
			strOpen = "Locate license file:"
			strTypes = "License files (*.lic)|*.lic|"
		End If
		' The dialog starts on the desktop with the expected file name; an empty result means
		' cancel and jumps to the refresh at ende, keeping the form open.
		tmpLicFile = OpenFile(strOpen, My.Computer.FileSystem.SpecialDirectories.Desktop.ToString, "OBVATO_FORMELTOOLS.lic", "", strTypes)
		If tmpLicFile = "" Then GoTo ende

		tempDatei = tempAppPath
		Call CreatePathDirs(tempDatei)
		tempDatei = AddSlash(tempDatei) & "OBVATO_FORMELTOOLS.lic"

		Call WriteLOG("New LIC: " & tmpLicFile & " -> " & tempDatei, False)
		Err.Clear()
		System.IO.File.Copy(tmpLicFile, tempDatei, True)
		If Err.Number <> 0 Then
			strTapsi = IIf(CurrLang = 0, "Fehler beim Einlesen der Lizenzdatei: ", "Error reading the license file: ") & vbCrLf & vbCrLf & tmpLicFile & vbCrLf & tempDatei
			Beep()
			MsgBox(strTapsi & vbCrLf & vbCrLf & Err.Description, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly, txtTitel)
		Else ' Kopie gelungen
			' InitLICInfos(False) re-reads the copied file. The success message appears only for
			' state 0 when the form did not start unlicensed.
			tempLICState = InitLICInfos(False)

			If tempLICState = 0 And Not mischau Then
				' kein Fehler
				strTapsi = IIf(CurrLang = 0, "Neue Lizenzdatei wurde eingebunden", "New license file assigned")
				If AltesLICFile <> "" Then
					strTapsi = strTapsi & IIf(CurrLang = 0, " - eine Sicherheitskopie der vorherigen Lizenz finden Sie unter" & vbCrLf & vbCrLf & PathOnly(AltesLICFile) & vbCrLf & vbCrLf & "in der Datei '" & NameOnly(AltesLICFile) & "'...", " - a backup of the previous license was created in" & vbCrLf & vbCrLf & PathOnly(AltesLICFile) & vbCrLf & vbCrLf & "as file '" & NameOnly(AltesLICFile) & "'...")
				Else
					strTapsi = strTapsi & "..."
				End If
				MsgBox(strTapsi, MsgBoxStyle.Information Or MsgBoxStyle.OkOnly, txtTitel)
			Else
				' For state -4 the new file is deleted; if a backup exists it is copied back and
				' re-read with InitLICInfos(True). The restore is logged only when no error
				' occurred.
				If tempLICState = -4 Then
					' bei unbrauchbarem Subsystemteil alte Datei wieder einbinden
					Err.Clear()
					Kill(tempAppPath & "OBVATO_FORMELTOOLS.lic")
					If AltesLICFile <> "" Then
						Err.Clear()
						FileCopy(AltesLICFile, tempDatei)
						tempLICState = InitLICInfos(True)
						If Err.Number = 0 Then
							Call WriteLOG("Old LIC back in place: " & tempDatei, False)
						End If
					End If
					Err.Clear()
				End If
			End If

			NoTimerCheck = False

			' Once the copy succeeds the form closes whatever the license state; a failed copy
			' falls through to ende instead.
			Call Close()
			Exit Sub

		End If

' Re-reads labels and the list so the form shows the current state after a cancel or error.
ende:
		UpdateLICInfos()
		Call FillList()

	End Sub

	Private Sub btnOrder_Click(sender As Object, e As System.EventArgs) Handles btnOrder.Click
		ShowOrder()
	End Sub

	Private Sub btnDone_Click(sender As Object, e As System.EventArgs) Handles btnDone.Click
		Me.Close()
	End Sub

	Private Sub imgFlag_0_Click(sender As Object, e As EventArgs) Handles imgFlag_0.Click
		SwitchLanguage(0)
	End Sub

	Private Sub imgFlag_1_Click(sender As Object, e As EventArgs) Handles imgFlag_1.Click
		SwitchLanguage(1)
	End Sub

	''' <summary>
	''' Persists the choice, rebuilds the title and license labels; the active-user label text is
	''' refreshed only when FillList runs again.
	''' </summary>
	Public Sub SwitchLanguage(SwitchToWhich As Integer)
		On Error Resume Next

		CurrLang = SwitchToWhich
		SaveSetting("DranoNia", "XlWFormelTools", "CurrLang", SwitchToWhich)

		GetTitleText()

		Me.Text = txtTitel & IIf(CurrLang = 0, " · Lizenz", " · License")

		UpdateLICInfos()

	End Sub

	Private Sub lblReg_DoubleClick(sender As Object, e As EventArgs) Handles lblReg.DoubleClick
		' A double-click with Ctrl and Shift held shows the stored installation date.
		If My.Computer.Keyboard.CtrlKeyDown And My.Computer.Keyboard.ShiftKeyDown Then
			MsgBox(LICInfos.strInstDate)
		End If
	End Sub

	Private Sub lblDomain_Paint(sender As Object, e As PaintEventArgs) Handles lblDomain.Paint

	End Sub

	Private Sub lblDomain_Click(sender As Object, e As EventArgs) Handles lblDomain.Click
		Try

		Catch ex As Exception
			MsgBox(ex.Message)
		End Try
	End Sub

End Class
