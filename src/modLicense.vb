' Decides which edition of the add-in is licensed, and shares the result through module-level
' state that the rest of the program reads. InitLICChecker drives InitLICInfos, which finds the
' license file with FindLICFile and reads it through the native engine in ReadLicenseInfos into
' LICInfos. It then sets the edition flags, runs the trial-day and version checks, and returns a
' status code. A return of -5 sends control through ShowLICDialog and back into InitLICInfos.
' CheckLicenses and Check30DaysPeriod later read LICInfos and the flags to warn about too few
' seats or to gate functions by a registry-stored trial start.
Option Explicit On
Imports System.Runtime.InteropServices
Imports Microsoft.Win32
Imports System.Globalization
Imports System.Threading


Module modLicense

    ''' <summary>
    ''' Status codes returned by ReadLicFile; ReadLicenseInfos and ReportStatus turn them into
    ''' message text.
    ''' </summary>
    Const LIC_UNDEFINED = 0
    Const LIC_MISSING = 1
    Const LIC_INCOMPATIBLE = 2
    Const LIC_CORRUPTED = 3
    Const LIC_OKAY = 4
    Const LIC_FATAL = 5

    ''' <summary>
    ''' Callback signature for UseLicScrambler; the Scrambler function below matches it.
    ''' </summary>
    Public Delegate Function ScramblerFunc(ByVal lngSignal As Integer) As Integer

    ''' <summary>
    ''' Native license engine API; OpenLicEngine returns a handle, and ReadLicenseInfos treats a
    ''' zero handle as failure and closes it on every exit path.
    ''' </summary>
    Declare Function OpenLicEngine Lib "OBVATO_FuncLib.dll" (ByVal Password As String) As UIntPtr
    Declare Function UseLicScrambler Lib "OBVATO_FuncLib.dll" (ByVal hLicense As UIntPtr, ByVal Scrambler As ScramblerFunc) As Boolean
    Declare Function ReadLicFile Lib "OBVATO_FuncLib.dll" (ByVal hLicense As UIntPtr, ByVal Path As String) As Integer
    Declare Function GetLicStatus Lib "OBVATO_FuncLib.dll" (ByVal hLicense As UIntPtr) As Integer
    Declare Function GetLicProperty Lib "OBVATO_FuncLib.dll" (ByVal hLicense As UIntPtr, ByVal Key As String, ByVal Buffer As String, ByVal Size As Integer) As Integer
    Declare Function CloseLicEngine Lib "OBVATO_FuncLib.dll" (ByVal hLicense As UIntPtr) As Boolean


    ''' <summary>
    ''' frmLICCheck holds a form only while ShowLICDialog has it open and is reset to Nothing
    ''' afterwards.
    ''' </summary>
    Public LICChecker As clsLICCheck
    Public frmLICCheck As frmLicense

    ''' <summary>
    ''' Filled field by field by ReadLicenseInfos. The trial logic later adds strInstDate and
    ''' intDaysLeft and reformats strExpires.
    ''' </summary>
    Public Structure tLICInfos
        Dim strProdName As String
        Dim strProdCode As String
        Dim strVers As String
        Dim strSerNum As String
        ''' <summary>
        ''' Edition code as InitLICInfos maps it: 0 trial, 1 single user, 2 to 250 network (also
        ''' shown as the seat count), 251 light, 252 and 254 gratis, 253 developer, 255 enterprise,
        ''' 256 individual, -1 no valid license.
        ''' </summary>
        Dim intLicType As Integer
        Dim strLICType As String
        Dim strUserName As String
        Dim strUserCompany As String
        Dim strUserStreet As String
        Dim strUserCity As String
        Dim strExpires As String
        Dim strInstDate As String
        Dim intDaysLeft As Integer
    End Structure

    Public LICInfos As tLICInfos

    ''' <summary>
    ''' Edition flags derived from LICInfos.intLicType by InitLICInfos, which clears them all first;
    ''' several can be True together, such as DevVers with NetVers.
    ''' </summary>
    Public LightVers As Boolean
    Public GratisVers As Boolean
    Public DemoVers As Boolean
    Public DevVers As Boolean
    Public SingleUserVers As Boolean
    Public NetVers As Boolean
    Public EnterpriseVers As Boolean
    Public IndivVers As Boolean

    ''' <summary>
    ''' Set True for enterprise and individual editions and by ResetLICChecker to stop the checker's
    ''' timed work.
    ''' </summary>
    Public NoTimerCheck As Boolean
    Public NoTimerSend As Boolean

    ''' <summary>
    ''' Runs InitLICInfos until it stops asking for a new license file. Codes -1 to -4 mark the
    ''' license as invalid, and -5 opens the license dialog in read mode, then tries again.
    ''' </summary>
    Public Function InitLICChecker() As Boolean

        On Error Resume Next

        Dim intReturn As Integer

        ' Turns off the WinForms cross-thread check for the whole process, so controls can be
        ' touched from non-UI threads without an exception.
        Control.CheckForIllegalCrossThreadCalls = False
        Err.Clear()

        LICChecker = New clsLICCheck

        ' Only a -5 result loops; a user who keeps choosing "Read license" keeps getting the
        ' dialog followed by a fresh check.
        While True
            intReturn = InitLICInfos(False)
            If intReturn = -1 Then
                LICInfos.intLicType = -1
                Exit While
            ElseIf intReturn = -2 Then
                LICInfos.intLicType = -1
                Exit While
            ElseIf intReturn = -3 Then
                LICInfos.intLicType = -1
                Exit While
            ElseIf intReturn = -4 Then
                LICInfos.intLicType = -1
                Exit While
            ElseIf intReturn = -5 Then
                ShowLICDialog(Nothing, True)

            Else
                Exit While
            End If
        End While

        ' Enterprise and individual editions skip periodic seat checking, so the checker timer is
        ' disabled and both timer flags are set.
        If EnterpriseVers = True Or IndivVers = True Then
            LICChecker.tmrCheck.Enabled = False
            NoTimerCheck = True
            NoTimerSend = True
        End If

    End Function

    ''' <summary>
    ''' Tears down the dialog and checker. The timer flags go up first and DoEvents drains pending
    ''' messages before the checker reference is dropped.
    ''' </summary>
    Public Function ResetLICChecker() As Boolean
        On Error Resume Next

        If frmLICCheck IsNot Nothing Then
            frmLICCheck.Close()
            frmLICCheck.Dispose()
        End If
        frmLICCheck = Nothing

        NoTimerCheck = True
        NoTimerSend = True

        DoEvents()

        LICChecker = Nothing
    End Function

    ''' <summary>
    ''' Shows the license form modally, in the current language, owned by f when given. Afterwards
    ''' it refreshes the title text, since the license, and with it the edition, may have changed.
    ''' </summary>
    Public Sub ShowLICDialog(ByVal f As Object, Optional ByVal ReadLICFile As Boolean = False)
        On Error Resume Next

        ' The culture is switched before the form is created, so its resources load in LangCode's
        ' language.
        Thread.CurrentThread.CurrentUICulture = New CultureInfo(LangCode)
        My.Application.ChangeUICulture(LangCode)
        My.Application.ChangeCulture(LangCode)

        DoEvents()

        Cursor.Current = Cursors.WaitCursor
        DoEvents()

        frmLICCheck = New frmLicense
        With frmLICCheck
            .ReadLICFile = ReadLICFile
            If f IsNot Nothing Then
                .ShowDialog(f)
            Else
                .ShowDialog()
            End If
            .Dispose()
        End With

        frmLICCheck = Nothing

        GetTitleText()
        ' f is late-bound, so any owner exposing a Text property gets the refreshed title.
        If f IsNot Nothing Then
            f.Text = txtTitel
        End If

        DoEvents()

        Cursor.Current = Cursors.Default
        DoEvents()

    End Sub

    ''' <summary>
    ''' Returns True and shows a warning only when the checker reports too few licenses. It returns
    ''' False when there is no checker or seats are sufficient.
    ''' </summary>
    Public Function CheckLicenses() As Boolean

        On Error Resume Next

        Dim strMsg As String
        Dim dlgReturn As MsgBoxResult

        CheckLicenses = False

        ' Short-circuits on a missing checker, so TooFewLICs is never read from Nothing.
        If Not (LICChecker IsNot Nothing AndAlso LICChecker.TooFewLICs = True) Then
            Exit Function
        End If

        strMsg = ""

        If LICInfos.intLicType = -1 Then
            ' license missing
            strMsg = IIf(CurrLang = 0, "Add-In ist nicht korrekt lizenziert...", "Add in not licensed correctly...")
            CheckLicenses = True
        ElseIf LICInfos.intLicType = 0 Then
            ' demo
            If LICInfos.intDaysLeft <= 0 Then
                strMsg = IIf(CurrLang = 0, "Testphase abgelaufen...", "Evaluation period expired...")
                Beep()
                dlgReturn = MsgBox(strMsg, MsgBoxStyle.Exclamation, txtTitel)
                strMsg = ""
                CheckLicenses = True
            Else
                strMsg = IIf(CurrLang = 0, "Sie setzen eine Test-Version des Add-Ins auf mehr als 3 Rechnern ein - diese Version kann nur mit maximal 3 Benutzern getestet werden...", "You are running a test version on more than 3 machines - this version can only be testet with a maximum of 3 users...")
                CheckLicenses = True
            End If
        ElseIf LICInfos.intLicType = 251 Or LICInfos.intLicType = 252 Or LICInfos.intLicType = 254 Then
            ' free lic
            strMsg = IIf(CurrLang = 0, "Sie setzen eine Light-/Gratis-Version des Add-Ins auf mehr als 3 Rechnern ein - bitte Administrator verständigen, dass eine Netzwerk-Lizenz benötigt wird!", "You are running a light/gratis version on more than 3 machines - please inform administrator that a network license is required!")
            CheckLicenses = True
        ElseIf LICInfos.intLicType = 1 Then
            ' single lic
            strMsg = IIf(CurrLang = 0, "Sie setzen eine Einzelplatz-Version des Add-Ins auf mehreren Rechnern ein - bitte Administrator verständigen, dass eine Netzwerk-Lizenz benötigt wird!", "You are running a single user version on different machines - please inform administrator that a network license is required!")
            CheckLicenses = True
        Else
            strMsg = IIf(CurrLang = 0, "Es sind momentan " & LICChecker.UsedLICs & " Add-Ins im Einsatz, aber nur " & LICInfos.intLicType & " Lizenzen verfügbar - bitte Administrator informieren, dass mehr Lizenzen benötigt werden!", "There are " & LICChecker.UsedLICs & " add-ins running, but only " & LICInfos.intLicType & " licenses available - please inform administrator that more licenses are requiered!")
            CheckLicenses = True
        End If

        If strMsg <> "" Then
            Beep()
            MsgBox(strMsg, MsgBoxStyle.Critical, txtTitel)
        End If

        Err.Clear()

    End Function

    ''' <summary>
    ''' Search order: the add-in's AppData path, then CommonApplicationData\DranoNia\&lt;app&gt;
    ''' Formel-Tools, then the InstallPath registry setting, then the AppDomain base directory. The
    ''' first existing file wins, and "" means none was found.
    ''' </summary>
    Public Function FindLICFile() As String

        ' check, if licence file is present in user's add-in path

        On Error Resume Next

        GetTitleText()

        Dim FName As String
        Dim strPath As String

        ' Each candidate path is logged before and after the existence test, so the log shows
        ' exactly which locations were probed.
        FName = AppDataPath() & "OBVATO_FORMELTOOLS.lic"
        WriteLOG("FLF/Checking: " & FName, False)

        If System.IO.File.Exists(FName) Then
            WriteLOG("FLF/Found: " & FName, False)
            Return FName
        End If

        strPath = AddSlash(Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData))
        strPath &= "DranoNia\" & GetApplicationName() & " Formel-Tools"
        FName = AddSlash(strPath) & "OBVATO_FORMELTOOLS.lic"
        WriteLOG("FLF/Checking: " & FName, False)
        If System.IO.File.Exists(FName) Then
            WriteLOG("FLF/Found: " & FName, False)
            Return FName
        End If

        strPath = GetSetting("DranoNia", "XlWFormelTools", "InstallPath", "")
        strPath = AddSlash(strPath)
        WriteLOG("InstallPath: " & strPath, False)

        FName = strPath & "OBVATO_FORMELTOOLS.lic"
        WriteLOG("FLF/Checking: " & FName, False)

        If System.IO.File.Exists(FName) Then
            WriteLOG("FLF/Found: " & FName, False)
            Return FName
        End If

        strPath = AppDomain.CurrentDomain.BaseDirectory

        WriteLOG("AppDomain: " & strPath, False)

        FName = strPath & "OBVATO_FORMELTOOLS.lic"
        WriteLOG("FLF/Checking: " & FName, False)

        If System.IO.File.Exists(FName) Then
            WriteLOG("FLF/Found: " & FName, False)
            Return FName
        End If

        WriteLOG("! FLF/Not found: OBVATO_FORMELTOOLS.lic", False)
        Return ""

    End Function

    ''' <summary>
    ''' Resets every flag and LICInfos field, then rebuilds them from the license file. Returns 0 on
    ''' success, -1 when no file was found, -2 when reading failed, -3 for an expired trial or a
    ''' failed trial setup, -4 for a wrong license version, and -5 when the user picked "Read
    ''' license".
    ''' </summary>
    Public Function InitLICInfos(ByVal BeQuiet As Boolean) As Integer

        On Error Resume Next

        Dim strActFile As String
        Dim strEntry As String
        Dim strMsg As String
        Dim dtmDate As Date
        Dim dtmExpires As Date
        Dim ArrD As Object
        Dim dttmStart As Date
        Dim strRtn As String
        Dim lngBtn As Long

        ' -1 stays the result when FindLICFile returns "".
        InitLICInfos = -1

        GratisVers = False
        LightVers = False
        DemoVers = False

        EnterpriseVers = False
        DevVers = False

        SingleUserVers = False
        NetVers = False
        IndivVers = False

        LICInfos.intLicType = -1
        LICInfos.strLICType = ""
        LICInfos.strUserCity = ""
        LICInfos.strSerNum = ""
        LICInfos.strInstDate = ""
        LICInfos.strExpires = ""
        LICInfos.intDaysLeft = 0
        LICInfos.strProdCode = ""
        LICInfos.strProdName = ""
        LICInfos.strUserCompany = ""
        LICInfos.strUserName = ""
        LICInfos.strUserStreet = ""
        LICInfos.strVers = ""

        strActFile = FindLICFile()

        If strActFile = "" Then
            If BeQuiet = False Then
                ' BeQuiet suppresses only this missing-file box and the wrong-version box; trial
                ' prompts show regardless.
                strMsg = IIf(CurrLang = 0, "Lizenzdatei nicht gefunden - bitte Installation prüfen! Kopieren Sie die Lizenzdatei 'OBVATO_FORMELTOOLS.lic' in das unten angegebene Verzeichnis oder rufen Sie in den Optionen die Lizenzverwaltung auf und klicken Sie dort auf 'Lizenzdatei einlesen...", "License file not found - please check installation! Copy license file 'OBVATO_FORMELTOOLS.lic' to the folder mentioned below or ru options, 'License' and click on the buttonn 'Read Licensfile'...") & vbNewLine & vbNewLine & PathOnly(LICFilePath())
                Beep()
                MsgBox(strMsg, MsgBoxStyle.Critical, txtTitel)
            End If
        Else
            If Not ReadLicenseInfos(strActFile) Then
                InitLICInfos = -2
            Else
                ' Trial path: the trial start date is kept encoded in a per-user registry value
                ' and created on first run.
                If LICInfos.intLicType = 0 Then
                    DemoVers = True

                    ' From here until On Error Resume Next is restored, any registry or
                    ' date-parsing error jumps to L_Error, giving -3.
                    On Error GoTo L_Error

                    strEntry = "HKEY_CURRENT_USER\Software\Microsoft\Office\Common"
                    strMsg = My.Computer.Registry.GetValue(strEntry, "QMSession" & UCase("PTSTFWLX"), "")
                    ' Encr with key 69 is applied again to what was just written; the code relies
                    ' on that giving back the plain "yyyy|MM|dd" text it splits below.
                    If strMsg = "" Then
                        strMsg = Format(Now(), "yyyy|MM|dd")
                        strMsg = Encr(strMsg, 69)
                        My.Computer.Registry.SetValue(strEntry, "QMSession" & UCase("PTSTFWLX"), strMsg, Microsoft.Win32.RegistryValueKind.String)
                        strMsg = Encr(strMsg, 69)
                    Else
                        strMsg = Encr(strMsg, 69)
                        ' A stored value that does not decode to something containing "|" is
                        ' treated as invalid and overwritten with today, which restarts the
                        ' period.
                        If Not strMsg.Contains("|") Then
                            strMsg = Format(Now(), "yyyy|MM|dd")
                            strMsg = Encr(strMsg, 69)
                            My.Computer.Registry.SetValue(strEntry, "QMSession" & UCase("PTSTFWLX"), strMsg, Microsoft.Win32.RegistryValueKind.String)
                            strMsg = Encr(strMsg, 69)
                        End If
                    End If

                    dttmStart = Now().Date
                    ArrD = Split(strMsg, "|")
                    dtmDate = DateSerial(ArrD(0), ArrD(1), ArrD(2))
                    LICInfos.strInstDate = Format(dtmDate, "Short Date")
                    ' An expiry of the form day.month.year, not starting with "??", overrides the
                    ' 30-day window; its parts are fed to DateSerial in reverse order.
                    If LICInfos.strExpires <> "" And Left(LICInfos.strExpires, 2) <> "??" Then
                        ArrD = Split(LICInfos.strExpires, ".")
                        dtmExpires = DateSerial(ArrD(2), ArrD(1), ArrD(0))
                        LICInfos.strExpires = Format(dtmExpires, "Short Date")
                        ' A clock set before the stored start, or a date past expiry, leaves no
                        ' days; otherwise the whole days until expiry count, for example 14 when
                        ' expiry is two weeks out.
                        If dttmStart < dtmDate Or dttmStart > dtmExpires Then
                            LICInfos.intDaysLeft = 0
                        Else
                            LICInfos.intDaysLeft = dtmExpires.Subtract(dttmStart).Days
                        End If
                    Else
                        ' Without an expiry the window is the start day plus 30 days. Ten days
                        ' after start, DateDiff(today, start) is -10, giving 31 - 10 = 21; on day
                        ' 30 it gives 1, and from day 31 it gives 0.
                        If dttmStart < dtmDate Or dttmStart > DateAdd(DateInterval.Day, 30, dtmDate) Then
                            LICInfos.intDaysLeft = 0
                        Else
                            LICInfos.intDaysLeft = 31 + DateDiff(DateInterval.Day, dttmStart, dtmDate)
                        End If
                    End If

                    ' Expired trial: returns -3, or -5 if the first button ("Read license") was
                    ' chosen; the second button opens the order page.
                    If LICInfos.intDaysLeft <= 0 Then
                        InitLICInfos = -3
                        strMsg = IIf(CurrLang = 0, "Testphase abgelaufen...", "Evaluation period expired...")
                        strRtn = strMsg
                        lngBtn = MsgBoxEx(strRtn, IIf(CurrLang = 0, {"Lizenzdatei einlesen", "Vollversion bestellen", "OK"}, {"Read license", "Order full version", "OK"}), modMsgBoxExInpBoxEx.eIcons.vbExclamation, 1, 3, False, txtTitel, "", "", -1, -1, 0, Nothing)
                        If lngBtn = 1 Then
                            InitLICInfos = -5
                        ElseIf lngBtn = 2 Then
                            runURL("http://www.shop.example/bestellung/formel-tools-pro", ProcessWindowStyle.Maximized, False)
                        End If
                        ' Jumps past the version check and the success code, so -3 or -5 stands.
                        GoTo L_Exit
                    ElseIf LICInfos.intDaysLeft <= 7 Then
                        ' A running trial is flagged as a network edition, which puts it through
                        ' the version check below.
                        NetVers = True
                        strMsg = IIf(CurrLang = 0, "Testphase läuft in " & LICInfos.intDaysLeft & " Tag(en) ab...", "Evaluation period will end in " & LICInfos.intDaysLeft & " day(s)...")
                        strRtn = strMsg
                        lngBtn = MsgBoxEx(strRtn, IIf(CurrLang = 0, {"Lizenzdatei einlesen", "Vollversion bestellen", "OK"}, {"Read license", "Order full version", "OK"}), modMsgBoxExInpBoxEx.eIcons.vbExclamation, 1, 3, False, txtTitel, "", "", -1, -1, 0, Nothing)
                        If lngBtn = 1 Then
                            InitLICInfos = -5
                        ElseIf lngBtn = 2 Then
                            runURL("http://www.shop.example/bestellung/formel-tools-pro", ProcessWindowStyle.Maximized, False)
                        End If
                    Else
                        NetVers = True
                    End If


                    On Error Resume Next

                Else
                    ' Maps the numeric license type to edition flags; a value outside every listed
                    ' range leaves all flags False.
                    If LICInfos.intLicType = 1 Then
                        SingleUserVers = True
                    Else
                        If LICInfos.intLicType > 1 And LICInfos.intLicType <= 250 Then
                            NetVers = True
                        Else
                            If LICInfos.intLicType = 251 Then
                                LightVers = True
                            Else
                                If LICInfos.intLicType = 252 Or LICInfos.intLicType = 254 Then
                                    GratisVers = True
                                Else
                                    If LICInfos.intLicType = 253 Then
                                        DevVers = True
                                        NetVers = True
                                    Else
                                        If LICInfos.intLicType = 255 Then
                                            EnterpriseVers = True
                                            NetVers = True
                                        Else
                                            If LICInfos.intLicType = 256 Then
                                                IndivVers = True
                                                NetVers = True
                                            End If
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
                ' Every successfully read license gets here except an expired trial; the version
                ' check below can still change the code to -4 or -5.
                InitLICInfos = 0

                ' Light and gratis editions skip the version match; the other editions check it.
                If SingleUserVers = True Or NetVers = True Or EnterpriseVers = True Or DevVers = True Or IndivVers = True Then
                    Dim Actlic As String
                    Dim verlic As String
                    Dim liclow As Integer
                    Dim lichigh As Integer
                    Dim verlow As Integer
                    Dim verhigh As Integer

                    Actlic = Trim(LICInfos.strVers)
                    verlic = Trim(txtVers)

                    ' Only licenses whose version starts with "!" are version-bound. The license
                    ' string loses its first two characters and txtVers its first, then both are
                    ' split into major and minor numbers.
                    If Left(Actlic, 1) = "!" Then
                        Actlic = Mid(Actlic, 3)
                        verlic = Mid(verlic, 2)
                        If Actlic <> verlic Then
                            liclow = Split(Actlic, ".")(0)
                            lichigh = Split(Actlic, ".")(1)
                            verlow = Split(verlic, ".")(0)
                            verhigh = Split(verlic, ".")(1)
                            ' Same major version: both minors must fall on the same side of 50.
                            ' For example, license minor 20 against program minor 60 is rejected,
                            ' while 20 against 40 passes. A program major above the license major
                            ' is rejected, and a lower one is accepted.
                            If verlow = liclow Then
                                If verhigh < 50 And lichigh < 50 Then
                                    ' ok < 5.0
                                ElseIf verhigh >= 50 And lichigh >= 50 Then
                                    ' ok > 5.0
                                Else
                                    GoTo L_WrongLic
                                End If
                            ElseIf verlow > liclow Then
                                GoTo L_WrongLic
                            Else
                                ' ok
                            End If
                        Else
                            ' ok
                        End If
                    Else
                        ' ok
                    End If

                    ' Skips the wrong-license block when the version matched or was not checked.
                    GoTo L_Exit

' Sets -4, logs both versions, and unless BeQuiet offers to read another license (-5) or to open
' the update page.
L_WrongLic:
                    InitLICInfos = -4
                    WriteLOG("Wrong LIC: " & Actlic & ", requiered: " & verlic, False)
                    If BeQuiet = False Then
                        strMsg = IIf(CurrLang = 0, "Falsche Version der Lizenz (" & Actlic & ") - Sie benötigen eine Lizenz für die Version ", "Wrong version of license (" & Actlic & ") - you need a License for version ") & verlic & "..."
                        strRtn = strMsg
                        lngBtn = MsgBoxEx(strRtn, IIf(CurrLang = 0, {"Lizenz einlesen", "Update-Infos", "OK"}, {"Read license", "Update infos", "OK"}), modMsgBoxExInpBoxEx.eIcons.vbExclamation, 1, 3, False, txtTitel, "", "", -1, -1, 0, Nothing)
                        If lngBtn = 1 Then
                            InitLICInfos = -5
                        ElseIf lngBtn = 2 Then
                            runURL("http://www.shop.example/katalog/formel-tools-upd", ProcessWindowStyle.Maximized, False)
                        End If
                    End If
                End If
            End If
        End If
' Shared exit: the title is refreshed so it reflects the edition flags just set.
L_Exit:
        GetTitleText()
        Err.Clear()
        Exit Function

' Reached only from the trial section's error handler; it reports the runtime error text and
' returns -3.
L_Error:

        strMsg = IIf(CurrLang = 0, "Demo-Version kann auf diesem System nicht eingesetzt werden - bitte Support verständigen...", "Demo version can't be initialized on this system - please contact support...")
        Beep()
        MsgBox(strMsg & vbNewLine & vbNewLine & Err.Description, MsgBoxStyle.Exclamation, txtTitel)
        InitLICInfos = -3
        Resume L_Exit

    End Function

    ''' <summary>
    ''' Gate for functions that need the Pro edition. Non-gratis editions always get True. Gratis
    ''' users are offered, or reminded of, a 30-day test tracked in the same registry value as the
    ''' trial. It returns False when the offer is declined or the period has run out.
    ''' </summary>
    Public Function Check30DaysPeriod()

        On Error Resume Next

        Dim strEntry As String
        Dim strMsg As String
        Dim dtmDate As Date
        Dim dtmExpires As Date
        Dim ArrD As Object
        Dim dttmStart As Date
        Dim strTmp As String
        Dim retVal As MsgBoxResult

        Check30DaysPeriod = True

        If GratisVers = False Then
            Exit Function
        End If

        strEntry = "HKEY_CURRENT_USER\Software\Microsoft\Office\Common"
        strMsg = My.Computer.Registry.GetValue(strEntry, "QMSession" & UCase("PTSTFWLX"), "")

        ' No stored start yet: only if the user accepts the test is today's date written, encoded,
        ' and decoded back for the calculation below.
        If strMsg = "" Then
            strMsg = IIf(CurrLang = 0, "Diese Funktion steht nur in der Pro-Version von " & GetApplicationName() & " " & txtProgName & " zur Verfügung. Möchten Sie sie kostenlos für 30 Tage testen?", "This function is only available in the Pro version of " & GetApplicationName() & " " & txtProgName & ". Do you want to test it free of charge for a period of 30 days?")
            Beep()
            retVal = MsgBox(strMsg, MsgBoxStyle.Information Or MsgBoxStyle.YesNo, txtTitel)
            If retVal = MsgBoxResult.Yes Then
                strMsg = Format(Now(), "yyyy|MM|dd")
                strMsg = Encr(strMsg, 69)
                My.Computer.Registry.SetValue(strEntry, "QMSession" & UCase("PTSTFWLX"), strMsg, Microsoft.Win32.RegistryValueKind.String)
                strMsg = Encr(strMsg, 69)
            Else
                Check30DaysPeriod = False
                Exit Function
            End If
        Else
            strMsg = Encr(strMsg, 69)
        End If

        dttmStart = Now().Date
        ArrD = Split(strMsg, "|")
        dtmDate = DateSerial(ArrD(0), ArrD(1), ArrD(2))
        LICInfos.strInstDate = Format(dtmDate, "Short Date")
        If LICInfos.strExpires <> "" And Left(LICInfos.strExpires, 2) <> "??" Then
            dtmExpires = CDate(Format(LICInfos.strExpires, "Short Date"))
            LICInfos.strExpires = Format(dtmExpires, "Short Date")
            If dttmStart < dtmDate Or dttmStart > dtmExpires Then
                LICInfos.intDaysLeft = 0
            Else
                LICInfos.intDaysLeft = dtmExpires.Subtract(dttmStart).Days
            End If
        Else
            ' 31 minus the days since the stored start. For example, 5 days after start gives 26,
            ' and 40 days after gives -9, which counts as expired below.
            If dttmStart.Date < dtmDate.Date Then
                LICInfos.intDaysLeft = 0
            Else
                LICInfos.intDaysLeft = 31 - Math.Abs(DateDiff(DateInterval.Day, dttmStart, dtmDate))
            End If
        End If

        If LICInfos.intDaysLeft <= 0 Then
            strMsg = IIf(CurrLang = 0, "Diese Funktion steht nur in der Pro-Version des Add-Ins zur Verfügung. Sie haben sie bereits für 30 Tage kostenlos getestet. Zur Freischaltung können Sie das Add-In für einen geringen Betrag in die Pro-Version umwandeln und damit die Weiterentwicklung dieses Tools unterstützen.", "This function is only available in the Pro version of the add in. You've tested it already for a period of 30 days. You can convert it into Pro version for a small amount und thus support further development of it.")
            Beep()
            retVal = MsgBox(strMsg, MsgBoxStyle.Exclamation, txtTitel)
            runURL("http://www.shop.example/katalog/formel-tools-pro", ProcessWindowStyle.Maximized, False)
            Check30DaysPeriod = False
        ElseIf LICInfos.intDaysLeft <= 7 Then
            If LICInfos.intDaysLeft = 1 Then
                strTmp = "einen weiteren Tag"
            Else
                strTmp = "weitere " & LICInfos.intDaysLeft & " Tage"
            End If
            strMsg = IIf(CurrLang = 0, "Diese Funktion steht Ihnen noch für " & strTmp & " zum Testen zur Verfügung. Zur endgültigen Freischaltung können Sie das Add-In für einen geringen Betrag in eine Pro-Version umwandeln und damit die Weiterentwicklung dieses Tools unterstützen. Bestellinformationen für Pro-Version anzeigen?", "Test period will expire in " & LICInfos.intDaysLeft & " days. You can convert it into Pro version for a small amount und thus support further development of it.")
            Beep()
            retVal = MsgBox(strMsg, MsgBoxStyle.Exclamation + MsgBoxStyle.YesNo, txtTitel)
            If retVal = MsgBoxResult.Yes Then
                runURL("http://www.shop.example/katalog/formel-tools-pro", ProcessWindowStyle.Maximized, False)
            End If
        Else
            Check30DaysPeriod = True
        End If

    End Function

    ''' <summary>
    ''' Deterministic mapping of an integer to a rounded sum of a cosine and a sine term, matching
    ''' ScramblerFunc. For example, 0 gives 47, and 7 gives round(47·cos(7π/97) + 0), which is 46.
    ''' </summary>
    Public Function Scrambler(ByVal lngSignal As Integer) As Integer

        Dim lngScram As Integer

        lngScram = Math.Round(47 * Math.Cos(lngSignal / 97 * Math.PI) + 17 * Math.Sin(lngSignal / 7 * Math.PI), 0)

        Return lngScram

    End Function

    ''' <summary>
    ''' Reads one named property through a 255-character null-filled buffer the native call writes
    ''' into; the returned length cuts the value out of it.
    ''' </summary>
    Private Function GetKeyValue(ByVal Lic As UIntPtr, ByVal Key As String) As String
        Dim KeyLength As Integer
        Dim Buffer As String

        Buffer = New String(Chr(0), 255)
        KeyLength = GetLicProperty(Lic, Key, Buffer, 255)
        GetKeyValue = Left(Buffer, KeyLength)
    End Function

    ''' <summary>
    ''' Same read as GetKeyValue but returns "Key = value" text.
    ''' </summary>
    Private Function KeyValuePair(ByVal Lic As UIntPtr, ByVal Key As String) As String
        Dim KeyLength As Integer
        Dim Buffer As String

        Buffer = New String(Chr(0), 255)
        KeyLength = GetLicProperty(Lic, Key, Buffer, 255)
        KeyValuePair = Key & " = " & Left(Buffer, KeyLength)
    End Function

    ''' <summary>
    ''' Opens the engine, validates the file and copies its properties into LICInfos. It returns
    ''' True only when every step got as far as closing the engine after reading; on failure it
    ''' shows a message and leaves LICInfos unchanged.
    ''' </summary>
    Public Function ReadLicenseInfos(ByVal strFName As String) As Boolean

        Dim Lic As UIntPtr
        Dim licStatus As Integer
        Dim Password As String
        Dim Msg As String
        Dim strStat As String

        Password = "<LICENSE_ENGINE_PASSWORD>"

        On Error Resume Next

        ReadLicenseInfos = False

        ' Open license engine
        strStat = ""
        Err.Clear()
        Lic = OpenLicEngine(Password)
        ' With On Error Resume Next active, a failure to load or call the DLL shows up in
        ' Err.Number instead of raising, so both that and a zero handle count as failure.
        If Err.Number Or Lic = UIntPtr.Zero Then
            Msg = IIf(CurrLang = 0, "Lizenz kann nicht verifiziert werden! Bitte Installation überprüfen...", "Can't verify license file! Check installtion..." & vbNewLine & vbNewLine & Err.Description)
            Beep()
            MsgBox(Msg, MsgBoxStyle.Critical, txtTitel)
            CloseLicEngine(Lic)
            Exit Function
        End If

        ' Attempt to validate and read license data

        licStatus = ReadLicFile(Lic, strFName)
        ' Only status 4 is accepted; the other codes just pick the status text for the error box.
        Select Case licStatus
            Case 4

            Case LIC_UNDEFINED
                strStat = "Status undefined"
            Case LIC_MISSING
                strStat = "License file missing"
            Case LIC_INCOMPATIBLE
                strStat = "License file incompatible"
            Case LIC_CORRUPTED
                strStat = "License file corrupted"
            Case LIC_OKAY
                strStat = "License file okay"
            Case LIC_FATAL
                strStat = "Fatal error"
        End Select

        If licStatus <> 4 Then
            Beep()
            MsgBox("Can't read license file (" & strStat & ")!", MsgBoxStyle.Critical, txtTitel)
            CloseLicEngine(Lic)
            Exit Function
        End If


        LICInfos.strProdName = GetKeyValue(Lic, "Produktname")
        LICInfos.strProdCode = GetKeyValue(Lic, "Produktcode")
        LICInfos.strVers = GetKeyValue(Lic, "Version")
        LICInfos.strSerNum = GetKeyValue(Lic, "S/N#")
        ' Val turns the license type text into a number; non-numeric text becomes 0, which
        ' InitLICInfos treats as a trial.
        LICInfos.intLicType = Val(GetKeyValue(Lic, "Lizenz"))
        LICInfos.strLICType = GetKeyValue(Lic, "LICType")
        LICInfos.strUserName = GetKeyValue(Lic, "Name")
        LICInfos.strUserCompany = GetKeyValue(Lic, "Firma")
        LICInfos.strUserStreet = GetKeyValue(Lic, "Strasse")
        LICInfos.strUserCity = GetKeyValue(Lic, "PLZOrt")
        ' Kept as text; InitLICInfos parses it as day.month.year and reformats it as a short date.
        LICInfos.strExpires = GetKeyValue(Lic, "Gültig bis")

        CloseLicEngine(Lic)

        ReadLicenseInfos = True
    End Function

    ''' <summary>
    ''' Shows a status code as text behind the given prefix; codes outside 0 to 5 give an empty
    ''' description.
    ''' </summary>
    Private Sub ReportStatus(ByVal Prefix As String, ByVal Status As Byte)
        Dim Msg As String = ""

        Select Case Status
            Case LIC_UNDEFINED
                Msg = "Status undefined"
            Case LIC_MISSING
                Msg = "License file missing"
            Case LIC_INCOMPATIBLE
                Msg = "License file incompatible"
            Case LIC_CORRUPTED
                Msg = "License file corrupted"
            Case LIC_OKAY
                Msg = "License file okay"
            Case LIC_FATAL
                Msg = "Fatal error"
        End Select

        MsgBox(Prefix & ": " & Msg & "...")
    End Sub

End Module
