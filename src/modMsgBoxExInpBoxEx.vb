Public Module modMsgBoxExInpBoxEx

    ''' <summary>
    ''' Only vbInfo, vbQuestion, vbExclamation and vbStop select an image in the dialogs below.
    ''' vbPCSec and vbLocker leave picIcon showing whatever image the form already has.
    ''' </summary>
    Public Enum eIcons As Integer
        vbInfo = 0
        vbQuestion = 1
        vbExclamation = 2
        vbStop = 3
        vbPCSec = 4
        vbLocker = 5
    End Enum

#Region "Schalt-/Eingabebox"

    ''' <summary>
    ''' The result is whatever the form holds in its Tag after ShowDialog returns. With On Error
    ''' Resume Next, a failing step is skipped and the rest still runs.
    ''' </summary>
    Public Function InpBoxEx(ByVal strPrompt As String, _
                              Optional ByVal strTitle As String = "Eingabe:", _
                              Optional ByVal strDefault As String = "", _
                              Optional ByVal intIcon As eIcons = eIcons.vbQuestion, _
                              Optional ByVal strOKText As String = "OK", _
                              Optional ByVal strInfos As String = "", _
                              Optional ByVal ShowCheckbox As Boolean = False, _
                              Optional ByVal CheckboxText As String = "", _
                              Optional ByVal CheckboxState As Boolean = False) As String
        'Show an Input Dialog
        '====================
        ' strPrompt         -> Abzufragender Text
        ' strTitle          -> Titelzeile der Inputbox
        ' strDefault        -> Defaultantwort
        ' intIcon           -> Icon, das angezeigt werden soll (s. enum oben)
        ' strOKText         -> Anzuzeigender Text auf dem Button
        ' strInfos          -> eventuell verfügbare Zusatzinfos (wenn "")
        '                      wird kein Infokreis angezeigt...
        ' ShowCheckbox      -> if true, CheckBox visible setzen
        ' CheckBoxText      -> Wenn Checkbox vorhanden ist, Text draufsetzen
        ' CheckBoxState     -> Wenn Checkbox vorhanden ist, dann Status setzen
        On Error Resume Next

        Dim oIE As New frmInpBoxEx
        Dim bOffs As Integer
        Dim strDoSounds As String

        With oIE
            .lblPrompt.Text = strPrompt
            .Text = strTitle
            .txtInput.Text = strDefault
            ' The button caption is padded with one space on each side, as the MsgBoxEx buttons
            ' are.
            .btnOK.Text = " " & strOKText & " "

            ' The info text is trimmed here, so a whitespace-only string hides the marker.
            ' MsgBoxEx does not trim, so there the same string would show the marker.
            .picInfo.Visible = (strInfos.Trim <> "")
            .picInfo.Tag = strInfos

            Select Case intIcon
                Case eIcons.vbInfo : .picIcon.Image = .ilIcons.Images("Info")
                Case eIcons.vbQuestion : .picIcon.Image = .ilIcons.Images("Question")
                Case eIcons.vbStop : .picIcon.Image = .ilIcons.Images("Critical")
                Case eIcons.vbExclamation : .picIcon.Image = .ilIcons.Images("Exclamation")
            End Select

            If ShowCheckbox Then
                .cbCheckbox.Text = CheckboxText
                .cbCheckbox.Checked = CheckboxState
                .cbCheckbox.Visible = True
            End If
            ' Controls are stacked with 16-pixel gaps. For example, a prompt at top 12 with height
            ' 40 puts the input box at top 68.
            .txtInput.Top = .lblPrompt.Top + .lblPrompt.Height + 16
            .txtInput.Width = .lblPrompt.Width

            If ShowCheckbox Then
                .cbCheckbox.Top = .txtInput.Top + .txtInput.Height + 16
                bOffs = .cbCheckbox.Top + .cbCheckbox.Height + 16
            Else
                bOffs = .txtInput.Top + .txtInput.Height + 16
            End If

            .btnCancel.Top = bOffs
            ' Cancel is right-aligned 16 pixels from the form edge. OK sits 5 pixels to its left.
            .btnCancel.Left = .Width - 16 - .btnCancel.Width
            .btnOK.Top = .btnCancel.Top
            .btnOK.Left = .btnCancel.Left - .btnOK.Width - 5
            ' Cancel is only ever shrunk to match OK, so both buttons share one height and one top
            ' edge.
            If .btnCancel.Height > .btnOK.Height Then
                .btnCancel.Height = .btnOK.Height
            End If
            .picInfo.Top = .btnOK.Top

            ' Sound falls dran...
            strDoSounds = GetSetting(txtApp, txtSect, "MsgSounds", "0")
            ' Only the value "1" turns sounds on. If the install path is empty or Boing.wav is
            ' missing, a plain Beep is used instead.
            If strDoSounds = "1" Then
                Dim strPath As String

                strPath = GetSetting(txtApp, txtSect, "InstallPath", "")
                If strPath <> "" Then
                    strPath = AddSlash(strPath) & "Boing.wav"
                    If Dir(strPath) <> "" Then
                        PlayWave(strPath, SND_ASYNC)
                    Else
                        Beep()
                    End If
                Else
                    Beep()
                End If
            End If

            .Refresh()
            .ShowDialog()
            ' Tag must be read before Dispose. After Dispose the form and its controls are
            ' released.
            InpBoxEx = .Tag
            .Dispose()
        End With

        oIE = Nothing

    End Function

    ''' <summary>
    ''' Buttons fill controls btn1..btnN from arrButtons(0..N-1), so the form needs one such control
    ''' per entry. DefBtn and EscBtn use the same 1-based numbers, and 0 leaves them unset. The
    ''' result is the pressed button's number, plus 256 when the checkbox was checked.
    ''' </summary>
    Public Function MsgBoxEx(ByVal strPrompt As String, _
                             Optional ByVal arrButtons() As Object = Nothing, _
                             Optional ByVal intIcon As eIcons = eIcons.vbInfo, _
                             Optional ByVal DefBtn As Integer = 0, _
                             Optional ByVal EscBtn As Integer = 0, _
                             Optional ByVal ShowCheckbox As Boolean = False, _
                             Optional ByVal strTitle As String = "", _
                             Optional ByVal strInfos As String = "", _
                             Optional ByVal CheckBoxText As String = "", _
                             Optional ByVal XPos As Integer = -1, _
                             Optional ByVal YPos As Integer = -1, _
                             Optional ByVal TimeOutSeconds As Integer = 0, _
                             Optional ByVal ParentHandle As Object = Nothing) As Integer
        'Show a MessageBoxEx
        '===================
        ' strPrompt               -> Abzufragender Text
        ' arrButtons              -> Array mit Buttonnamen (systemunabhängig!)
        ' intIcon                 -> Icon, das angezeigt werden soll (s. enum oben)
        ' DefBtn                  -> Default-Button (0..n)
        ' EscBtn                  -> Button, der durch Druck auf [Esc] "angeklickt" wird (0..n)
        ' ShowCheckBox            -> Checkbox anzeigen (True|False)
        ' strTitle                -> Titelzeile der MsgBox
        ' strInfos                -> eventuell verfügbare Zusatzinfos (wenn "")
        '                            wird kein Infokreis angezeigt...
        ' CheckBoxText            -> Text, der unterhalb der sich ergebenden Frage
        '                            in einer Checkbox dargestellt wird...
        ' XPos                    -> X-Pos der Form, wenn nicht angegeben dann zentriert
        ' YPos                    -> Y-Pos der Form, wenn nicht angegeben, dann auch zentriert
        ' TimeOutSeconds          -> Wenn > 0, dann Fenster Sekundengenau wieder weg... (real
        '                            ist 100ms Granularität drin...)
        ' ParentHandle            -> Derzeitig ist damit noch keine Zuordnung des
        '                            Fensterchens zu einem anderen (außerhalb von ADE
        '                            gemischten) Projekt möglich. Wenn aber doch, dann
        '                            den ADEParent der Rückgabe mit beihilfe von
        '                            oHDsl.ADENetParent zu übergeben, daß das Ding
        '                            nicht alleine in der Landschaft rumfliegt.
        On Error Resume Next

        Dim oMsgBox As frmMsgBoxEx
        Dim oBtn As Button
        Dim i, bX, rc As Integer
        Dim strSndFile As String
        Dim bH As Integer
        Dim strDoSounds As String

        ' MsgBoxEx wird immer mit dem Aufruf einer Form
        ' realisiert. Im Gegensatz zur VB-"nativen" MsgBox
        ' ist davon auszugehen, das alle für den Aufruf
        ' wesentlichen Konfigurationsdaten vorhanden sind
        ' oder als Default übergeben werden. Wer also "nur"
        ' einfach forma wieder von MsgBoxEx abhängig ist,
        ' wird spätestens hier wieder zum Realisten...

        If arrButtons Is Nothing Then
            Dim arrDef(0) As Object

            arrDef(0) = "OK"
            arrButtons = arrDef
        End If

        oMsgBox = New frmMsgBoxEx

        With oMsgBox
            ' If either position is given, placement becomes manual. The missing coordinate is
            ' centred on the primary screen's working area. For example, width 1920 and form width
            ' 400 give X = 760.
            If (XPos <> -1) Or (YPos <> -1) Then
                .StartPosition = FormStartPosition.Manual
                If XPos = -1 Then
                    XPos = (Screen.PrimaryScreen.WorkingArea.Width - .Width) \ 2
                End If
                If YPos = -1 Then
                    YPos = (Screen.PrimaryScreen.WorkingArea.Height - .Height) \ 2
                End If
                .Left = XPos
                .Top = YPos
            End If
            If strTitle <> "" Then
                .Text = strTitle
            End If
            .lblPrompt.Text = strPrompt ' Inhalt der Message
            If CheckBoxText <> "" Then
                'nach Mode in/ausblenden...
                If CheckBoxText.StartsWith("!") Then
                    .cbDontShow.Checked = True
                    CheckBoxText = Mid(CheckBoxText, 2)
                End If
                .cbDontShow.Text = CheckBoxText
            End If
            ' The checkbox is positioned even when it stays hidden, because bH depends on it only
            ' when ShowCheckbox is True.
            .cbDontShow.Top = .lblPrompt.Top + .lblPrompt.Height + 16
            .cbDontShow.Visible = ShowCheckbox

            .picInfo.Visible = (strInfos <> "")
            .picInfo.Tag = strInfos

            'entsprechendes Icon einsetzen
            Select Case intIcon
                Case eIcons.vbInfo : .picIcon.Image = .ilIcons.Images("Info")
                Case eIcons.vbQuestion : .picIcon.Image = .ilIcons.Images("Question")
                Case eIcons.vbStop : .picIcon.Image = .ilIcons.Images("Critical")
                Case eIcons.vbExclamation : .picIcon.Image = .ilIcons.Images("Exclamation")
            End Select

            'TAG der Form ist der Index des gewählten Buttons...
            'Untere Kante der Prompt feststellen und Button-Platzierung nach rechts ordnen...
            If ShowCheckbox Then
                ' Buttons go 8 pixels below the checkbox, or 32 pixels below the prompt when there
                ' is no checkbox.
                bH = .cbDontShow.Top + .cbDontShow.Height + 8
            Else
                bH = .lblPrompt.Top + .lblPrompt.Height + 32
            End If
            bX = .Width
            ' Walking the list backwards lays the buttons out right to left, so the last entry
            ' ends up rightmost. Each button is at least 90 pixels wide (text width + 24), with
            ' 8-pixel gaps. For example, on a form 500 wide, two 90-pixel buttons land at Left 304
            ' and 402.
            For i = UBound(arrButtons) To LBound(arrButtons) Step -1
                oBtn = CType(.Controls("btn" & (i + 1)), Button)
                With oBtn
                    .Visible = True
                    .Text = " " & arrButtons(i).ToString & " "
                    'Breite brutto vorher ausrechnen...
                    Dim bW As Integer = CInt(GetTextWidth(.Text, oBtn) + 24)
                    If bW < 90 Then bW = 90
                    .Width = bW
                    bX = bX - bW - 8
                    .Top = bH
                    .Left = bX
                End With
            Next

            ' All buttons share one top edge, so btn1 marks the button row for the info marker.
            .picInfo.Top = .Controls("btn1").Top

            If DefBtn <> 0 Then
                oBtn = CType(.Controls("btn" & DefBtn), Button)
                .AcceptButton = oBtn
                oBtn.Select()
                oBtn.Focus()
            End If
            If EscBtn <> 0 Then
                oBtn = CType(.Controls("btn" & EscBtn), Button)
                .CancelButton = oBtn
            End If

            ' Sound falls dran...
            strDoSounds = GetSetting(txtApp, txtSect, "MsgSounds", "0")
            ' The user name "TestUser" also turns sounds on, whatever the setting. Info and
            ' Question play Boing.wav, and every other icon plays Oops.wav.
            If strDoSounds = "1" Or NetworkUserName() = "TestUser" Then
                strSndFile = GetSetting(txtApp, txtSect, "InstallPath", "")
                If strSndFile <> "" Then
                    If (intIcon = eIcons.vbInfo) Or (intIcon = eIcons.vbQuestion) Then
                        strSndFile = AddSlash(strSndFile) & "Boing.wav"
                    Else
                        strSndFile = AddSlash(strSndFile) & "Oops.wav"
                    End If
                    If Dir(strSndFile) <> "" Then
                        PlayWave(strSndFile, SND_ASYNC)
                    Else
                        Beep()
                    End If
                Else
                    Beep()
                End If
            End If

            If TimeOutSeconds > 0 Then
                ' Interval is in milliseconds, so 5 seconds gives 5000. At 0 or below, the form's
                ' own interval stays. A value above 2147483 overflows Integer, and On Error Resume
                ' Next then skips the assignment.
                .tmrAutoClose.Interval = TimeOutSeconds * 1000
            End If
            'Fenchen fast immer modal ausgeben, da ADE es so will...
            If ParentHandle Is Nothing Then
                .ShowDialog()
            Else
                .ShowDialog(ParentHandle)
            End If

            ' The Tag is read before Dispose, the same order InpBoxEx uses.
            rc = .Tag
            .Dispose()
        End With
        oMsgBox = Nothing

        ' Button ohne Checkbox oder
        ' Button + 256 wenn Button mit Checkbox gedrückt wurde.
        MsgBoxEx = rc

    End Function

    Public Function MsgBoxJN(ByVal strQuestion As String, _
                             Optional ByVal ICO As eIcons = eIcons.vbQuestion, _
                             Optional ByVal strInfos As String = "") As Boolean
        'Presents a MessageBoxEx with JA/NEIN-Answers
        '============================================

        On Error Resume Next

        ' Enter and Esc both act as button 2 (No/Nein). The result is True only when button 1 was
        ' pressed without the checkbox. CurrLang 0 gives the German captions, and any other value
        ' gives English.
        MsgBoxJN = MsgBoxEx(strQuestion, _
                                 New Object() {IIf(CurrLang = eLangID.de, "Ja", "Yes"), _
                                                IIf(CurrLang = eLangID.de, "Nein", "No")}, _
                                                ICO, 2, 2, False, txtTitel, strInfos) = 1

    End Function

    Public Sub MsgBoxError(ByVal strMsg As String, _
                            Optional ByVal strTitle As String = "", _
                            Optional ByVal strInfos As String = "")
        'Show an Exclamation-MessageBox
        '==============================

        On Error Resume Next

        ' An empty title falls back to txtTitel, the same in all three shortcut subs.
        If strTitle = "" Then strTitle = txtTitel
        Call MsgBoxEx(strMsg, Nothing, eIcons.vbExclamation, 0, 0, False, strTitle, strInfos)
        ' DoEvents lets messages still pending after the dialog closes be processed before the
        ' caller continues.
        DoEvents()

    End Sub

    Public Sub MsgBoxCritical(ByVal strMsg As String, _
                               Optional ByVal strTitle As String = "", _
                               Optional ByVal strInfos As String = "")
        'Show a Critical-MessageBox
        '==========================

        On Error Resume Next

        If strTitle = "" Then strTitle = txtTitel
        Call MsgBoxEx(strMsg, Nothing, eIcons.vbStop, 0, 0, False, strTitle, strInfos)
        DoEvents()

    End Sub

    Public Sub MsgBoxInfo(ByVal strMsg As String, _
                           Optional ByVal strTitle As String = "", _
                           Optional ByVal TimeOutSeconds As Integer = 0, _
                           Optional ByVal ParentHandle As Object = Nothing, _
                           Optional ByVal strInfos As String = "")
        'Show an Info-MessageBox
        '=======================

        On Error Resume Next

        If strTitle = "" Then strTitle = txtTitel
        ' ParentHandle is passed on only when one was given. Otherwise MsgBoxEx uses its own
        ' default.
        If Not ParentHandle Is Nothing Then
            ' DefBtn 1 makes Enter close the box through its single OK button.
            Call MsgBoxEx(strMsg, Nothing, eIcons.vbInfo, 1, 0, False, strTitle, strInfos, , , , TimeOutSeconds, ParentHandle)
        Else
            Call MsgBoxEx(strMsg, Nothing, eIcons.vbInfo, 1, 0, False, strTitle, strInfos, , , , TimeOutSeconds)
        End If
        DoEvents()

    End Sub

#End Region

#Region "Just for Testing..."

    Public Sub TestIPE()
        Dim sRC As String

        On Error Resume Next

        sRC = InpBoxEx("Bitte geben Sie irgendwas ein - dies ist nur ein Test, der im Final Release wieder rausfliegt!", _
                       txtTitel, "Testeingabe", eIcons.vbQuestion, "Fein!")
        If sRC = "" Then
            MsgBoxEx("Sie haben nichts eingegeben oder auf 'Abbrechen' geklickt...", , eIcons.vbInfo)
        Else
            MsgBoxEx("Sie haben '" & sRC & "' eingegeben und auf OK geklickt...", , eIcons.vbInfo)
        End If

    End Sub

    Public Sub TestMBE()
        Dim bRC, i As Integer
        Dim arrBtns() As Object = New Object() {"Schaltfläche 1", "Schaltfläche 2", _
                                            "Schaltfläche 3", "Abbrechen"}

        On Error Resume Next

        bRC = MsgBoxEx("Dies ist nur ein Test, der im Final Release wieder rausfliegt!", arrBtns, eIcons.vbExclamation, 1, 4, False, txtTitel)
        bRC = MsgBoxEx("Es wurde auf Button " & bRC & " geklickt...", _
                        New Object() {"OK", "Abbrechen"}, eIcons.vbInfo, 1, 2, True, txtTitel)
        ' A result above 256 means the checkbox was checked. Subtracting 256 gives the button
        ' number.
        If bRC > 256 Then
            MsgBox("Checkbox aktiviert, btn= " & (bRC - 256))
        End If


        ' Values 0 to 3 cover exactly the four icons that have images.
        For i = 0 To 3
            bRC = MsgBoxEx("Test für die Icons...", arrBtns, CType(i, eIcons), 1, 4, False, txtTitel)
        Next

    End Sub

#End Region

End Module
