Option Strict OFF
Option Explicit On

Public Class clsLICCheck
    '================================================================================================
    ' Name:     clsLICCheck
    ' Function: Checkes license on computers (available licenses and network restrictions)
    '================================================================================================

    Private SA As SECURITY_ATTRIBUTES
    ''' <summary>
    ''' Sentinels compared against the raw Integer handles: -1 is what CreateMailslot and CreateFile
    ''' return on failure, and -2 marks a slot that has not been opened yet, so the constructor
    ''' opens each handle only once.
    ''' </summary>
    Private Const INVALID_HANDLE_VALUE As Short = -1
    Private Const UNUSED_HANDLE_VALUE As Short = -2

    Private Const GENERIC_WRITE As Integer = &H40000000
    Private Const GENERIC_READ As Integer = &H80000000
    Private Const FILE_SHARE_READ As Integer = 1
    Private Const OPEN_EXISTING As Short = 3
    Private Const FILE_ATTRIBUTE_NORMAL As Integer = &H80

    ''' <summary>
    ''' Holds one entry per user/computer pair seen on the mailslot, starting with this instance's
    ''' own entry from the constructor; its Count is the number of used licenses checked in the
    ''' timer handler.
    ''' </summary>
    Public Messages As Collection 'of clsLICMessage objects
    Private m_LEDGreen As Boolean
    Private m_LEDYellow As Boolean
    Private m_LEDBlue As Boolean
    Private m_LEDRed As Boolean
    Private m_LEDLila As Boolean
    ''' <summary>
    ''' hSlotCheck is the local read end of the mailslot and hSlotSend is the write end; both are
    ''' opened in the constructor, used on every tick and closed in Finalize.
    ''' </summary>
    Private hSlotCheck As Integer
    Private hSlotSend As Integer
    ''' <summary>
    ''' Set only when the read mailslot is created, and sent inside every logon broadcast so
    ''' receivers can read it back into dtLoggedOn.
    ''' </summary>
    Private LogOnDateTime As Date
    Private strUserName As String
    Private strCompName As String
    Private m_TooFewLICs As Boolean
    Private m_UsedLICs As Integer
    Public Structure SECURITY_ATTRIBUTES
        Dim nLength As Integer
        Dim lpSecurityDescriptor As IntPtr
        Dim bInheritHandle As Boolean
    End Structure

    Private Declare Function CreateMailslot Lib "kernel32" Alias "CreateMailslotA" (ByVal lpName As String, ByVal nMaxMessageSize As Integer, ByVal lReadTimeout As Integer, ByRef lpSecurityAttributes As SECURITY_ATTRIBUTES) As Integer
    Private Declare Function GetMailslotInfo Lib "kernel32" (ByVal hMailslot As Integer, ByRef lpMaxMessageSize As Integer, ByRef lpNextSize As Integer, ByRef lpMessageCount As Integer, ByRef lpReadTimeout As Integer) As Integer
    Private Declare Function CreateFile Lib "kernel32" Alias "CreateFileA" (ByVal lpFileName As String, ByVal dwDesiredAccess As Integer, ByVal dwShareMode As Integer, ByVal lpSecurityAttributes As Integer, ByVal dwCreationDisposition As Integer, ByVal dwFlagsAndAttributes As Integer, ByVal hTemplateFile As Integer) As Integer
    Private Declare Function WriteFile Lib "kernel32" (ByVal hFile As Integer, ByVal lpBuffer() As Byte, ByVal nNumberOfBytesToWrite As Integer, ByRef lpNumberOfBytesWritten As Integer, ByVal lpOverlapped As Integer) As Integer
    Private Declare Function ReadFile Lib "kernel32" (ByVal hFile As Integer, ByVal lpBuffer() As Byte, ByVal nNumberOfBytesToRead As Integer, ByRef lpNumberOfBytesRead As Integer, ByVal lpOverlapped As Integer) As Integer
    Private Declare Function CloseHandle Lib "kernel32" (ByVal hObject As Integer) As Integer

    ''' <summary>
    ''' Each Elapsed tick reads incoming messages, recomputes the license state and rebroadcasts
    ''' this instance's logon.
    ''' </summary>
    Public WithEvents tmrCheck As System.Timers.Timer

    Readonly Property LEDGreen() As Boolean
        Get
            LEDGreen = m_LEDGreen
        End Get
    End Property
    Readonly Property LEDYellow() As Boolean
        Get
            LEDYellow = m_LEDYellow
        End Get
    End Property
    Readonly Property LEDBlue() As Boolean
        Get
            LEDBlue = m_LEDBlue
        End Get
    End Property
    Readonly Property LEDRed() As Boolean
        Get
            LEDRed = m_LEDRed
        End Get
    End Property
    Readonly Property LEDLila() As Boolean
        Get
            LEDLila = m_LEDLila
        End Get
    End Property

    Readonly Property TooFewLICs() As Boolean
        Get
            TooFewLICs = m_TooFewLICs
        End Get
    End Property
    Readonly Property UsedLICs() As Integer
        Get
            UsedLICs = m_UsedLICs
        End Get
    End Property
    ''' <summary>
    ''' Starts in the green state, records this instance as the first entry, opens both mailslot
    ''' ends outside terminal sessions, and enables the timer only if that setup allows it; any
    ''' exception is swallowed, leaving whatever state was reached.
    ''' </summary>
    Public Sub New()
        Messages = New Collection
        m_LEDGreen = True
        m_LEDYellow = False
        m_LEDBlue = False
        m_LEDRed = False
        m_LEDLila = False
        hSlotCheck = UNUSED_HANDLE_VALUE
        hSlotSend = UNUSED_HANDLE_VALUE

        Try
            Dim objLM As clsLICMessages
            ' System.Timers.Timer raises Elapsed on a thread-pool thread, and the handler may call
            ' frmLICCheck.UpdateDialog from there, so the cross-thread check on controls is
            ' switched off.
            System.Windows.Forms.Control.CheckForIllegalCrossThreadCalls = False

            If System.Windows.Forms.SystemInformation.TerminalServerSession Then
                m_LEDLila = True
            End If

            ' AutoReset with a 5000 ms interval means the check repeats every 5 seconds once
            ' Enabled is set at the end of the constructor.
            tmrCheck = New System.Timers.Timer
            With tmrCheck
                .AutoReset = True
                .Interval = 5000
                .Enabled = False
            End With
            ' Upper-casing the user and lower-casing the computer name matches what ParseMessage
            ' does, so entries from received messages compare equal to the local entry.
            strUserName = UCase(modOBVATOSubs.NetworkUserName())
            strCompName = LCase(modOBVATOSubs.NetworkComputerName())
            objLM = New clsLICMessages
            With objLM
                ' The local entry gets the fixed key "99999" and is never removed by the timer
                ' handler, so the count always includes this instance.
                .strMsgID = "99999"
                .dtLoggedOn = Now
                .strSlotID = "XlWFormelTools"
                .strUserName = strUserName
                .strCompName = strCompName
                .strAction = "logon"
            End With
            Messages.Add(objLM)

            If System.Windows.Forms.SystemInformation.TerminalServerSession = False Then
                If hSlotCheck = UNUSED_HANDLE_VALUE Then
                    LogOnDateTime = Now
                    ' nLength must hold the marshalled structure size; a zero descriptor asks for
                    ' default security.
                    SA.nLength = System.Runtime.InteropServices.Marshal.SizeOf(SA)
                    SA.lpSecurityDescriptor = 0
                    SA.bInheritHandle = True
                    ' Max message size 0 allows messages of any size and read timeout 0 makes
                    ' reads return at once, so a timer tick never blocks on an empty slot.
                    hSlotCheck = CreateMailslot("\\.\mailslot\XlWFormelTools", 0, 0, SA)
                End If
                If hSlotCheck = INVALID_HANDLE_VALUE Then
                    m_LEDGreen = False
                    m_LEDYellow = True
                End If

                If hSlotSend = UNUSED_HANDLE_VALUE Then
                    ' The "*" server name makes each write a broadcast to every mailslot of this
                    ' name in the primary domain, including the local one.
                    hSlotSend = CreateFile("\\*\mailslot\XlWFormelTools", GENERIC_WRITE, FILE_SHARE_READ, 0, OPEN_EXISTING, FILE_ATTRIBUTE_NORMAL, 0)
                    If hSlotSend = INVALID_HANDLE_VALUE Then
                        m_LEDGreen = False
                        m_LEDBlue = True
                    End If
                End If
            End If

            ' The timer runs when both handles opened, or in a terminal session where no mailslots
            ' are used at all.
            tmrCheck.Enabled = (hSlotCheck <> INVALID_HANDLE_VALUE And hSlotSend <> INVALID_HANDLE_VALUE) Or System.Windows.Forms.SystemInformation.TerminalServerSession
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Stops the timer first so no tick runs against the handles being closed, then broadcasts a
    ''' logoff so other instances drop this user/computer pair.
    ''' </summary>
    Protected Overrides Sub Finalize()
        Dim LogOff As Byte()
        Dim strXX As String
        Dim j As Integer, i As Integer

        Try
            NoTimerCheck = True
            NoTimerSend = True

            If Not (tmrCheck Is Nothing) Then
                With tmrCheck
                    .Stop()
                    .Enabled = False
                    .Dispose()
                End With
                tmrCheck = Nothing
            End If

            ' Message layout read by ParseMessage: timestamp, user, computer, slot ID and action,
            ' each ended by a Chr(0) separator.
            strXX = Format(Now, "yyyyMMddHHmmss") & Chr(0)
            strXX = strXX & strUserName & Chr(0)
            strXX = strXX & strCompName & Chr(0) & "XlWFormelTools" & Chr(0) & "logoff" & Chr(0)
            ReDim LogOff(Len(strXX) - 1)
            LogOff = System.Text.Encoding.Default.GetBytes(strXX)
            ' UBound is one less than the array length, so the trailing Chr(0) is not written.
            j = WriteFile(hSlotSend, LogOff, UBound(LogOff), i, 0)
            CloseHandle(hSlotSend)
            hSlotSend = INVALID_HANDLE_VALUE
            CloseHandle(hSlotCheck)
            hSlotCheck = INVALID_HANDLE_VALUE

            modOBVATOSubs.DoEvents()
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Runs under On Error Resume Next, so a failing call or a malformed message does not stop the
    ''' tick and execution continues with the next statement.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> Private Sub tmrCheck_Elapsed(ByVal sender As System.Object, ByVal e As System.Timers.ElapsedEventArgs) Handles tmrCheck.Elapsed
        Dim MsgBuffer() As Byte
        Dim objLM As clsLICMessages
        Dim strXX As String

        Dim bytesRead As Integer, bytesWritten As Integer, nextMessageSize As Integer
        Dim maxMessageSize As Integer, messageCount As Integer, readTimeout As Integer
        Dim j As Integer, k As Integer, GoneDoctor As Boolean
        Dim bNeedsUpdate As Boolean

        strXX = ""
        On Error Resume Next
        bNeedsUpdate = False

        ' With both flags set, for example after Finalize, the LEDs show the stopped state and
        ' nothing is read or sent.
        If NoTimerCheck And NoTimerSend Then
            m_LEDGreen = False
            m_LEDYellow = True
            m_LEDBlue = True
            Exit Sub
        End If

        If Not NoTimerCheck Then
            If Not System.Windows.Forms.SystemInformation.TerminalServerSession Then
                Dim id As Integer = 1
                ' A zero return means the slot cannot be queried, so this tick ends before the
                ' license evaluation and the send.
                If GetMailslotInfo(hSlotCheck, maxMessageSize, nextMessageSize, messageCount, readTimeout) = 0 Then
                    m_LEDBlue = True
                    Exit Sub
                Else
                    m_LEDBlue = False
                End If
                Do While messageCount > 0
                    If NoTimerCheck Then Exit Do
                    messageCount -= 1
                    ' nextMessageSize comes from the single GetMailslotInfo call before the loop
                    ' and sizes the buffer for every read in this tick.
                    ReDim MsgBuffer(nextMessageSize - 1)
                    j = ReadFile(hSlotCheck, MsgBuffer, nextMessageSize, bytesRead, 0)

                    ' An empty first byte ends reading for this tick; remaining messages stay in
                    ' the slot for the next one.
                    If MsgBuffer(0) = 0 Then
                        objLM = Nothing : Exit Do
                    End If

                    objLM = New clsLICMessages
                    objLM.ParseMessage(MsgBuffer)

                    ' Messages from another slot ID stop processing for this tick.
                    If objLM.strSlotID <> "XlWFormelTools" Then objLM = Nothing : Exit Do
                    GoneDoctor = False

                    ' id tracks the 1-based Collection position of objLM2, so Remove(id) removes
                    ' the matching entry by position.
                    id = 1
                    For Each objLM2 As clsLICMessages In Messages
                        If NoTimerCheck Then Exit For
                        ' Entries are matched by user and computer only, so a repeated logon from
                        ' a known pair, including this instance's own broadcast, is ignored, and
                        ' any other action from it removes the entry.
                        If objLM2.strUserName = objLM.strUserName And _
                            objLM2.strCompName = objLM.strCompName Then

                            GoneDoctor = True
                            If objLM.strAction = "logon" Then
                                Exit For ' gibbet schon
                            Else
                                Debug.Print("Gone: " & objLM.strUserName & "/" & objLM.strCompName & _
                                    ", SlotID: " & objLM.strSlotID & ", Action: " & objLM.strAction)
                                Messages.Remove(id)
                                bNeedsUpdate = True
                                Exit For
                            End If
                        End If
                        id = id + 1
                    Next
                    If Not GoneDoctor Then
                        If objLM.strAction = "logon" Then
                            ' The message ID is the collection key; a duplicate key raises an
                            ' error that On Error Resume Next skips, while bNeedsUpdate is still
                            ' set.
                            Messages.Add(objLM, objLM.strMsgID)
                            bNeedsUpdate = True
                        Else : objLM = Nothing : Exit Do
                        End If
                    End If
                    objLM = Nothing
                Loop
            Else
                m_LEDYellow = True
            End If
        End If

        If LICInfos.intLicType = -1 Then
            ' Immer kostenlose Versionen = zuviele PCs (wg.Missbrauch)
            m_TooFewLICs = True
        Else
            If LightVers Or (GratisVers Or DemoVers) Then
                ' These editions allow three entries: with 4 in Messages, TooFewLICs becomes True,
                ' so red is lit and green goes off.
                m_TooFewLICs = (Messages.Count > 3)
            ElseIf EnterpriseVers Or DevVers Or IndivVers Then
                m_TooFewLICs = False
            Else
                ' Otherwise intLicType is the allowed count: with intLicType = 5 and 6 entries the
                ' result is True, with 5 entries False.
                m_TooFewLICs = (Messages.Count > LICInfos.intLicType)
            End If
        End If

        m_LEDGreen = Not m_TooFewLICs
        m_LEDRed = m_TooFewLICs
        ' The used count includes the local entry, so a lone instance reports 1.
        m_UsedLICs = Messages.Count

        If Not NoTimerSend Then
            strXX = Format(Now, "yyyyMMddHHmmss") & Chr(0)
            strXX = strXX & strUserName & Chr(0)
            ' The action carries the logon time after "|", which ParseMessage splits off and
            ' converts with CDate.
            strXX = strXX & strCompName & Chr(0) & "XlWFormelTools" & Chr(0) & _
                "logon|" & Format(LogOnDateTime, "General Date") & Chr(0)

            ' In a terminal session nothing is written to the mailslot.
            If System.Windows.Forms.SystemInformation.TerminalServerSession Then
                Debug.Print("TerminalServerSession?")
                Err.Clear()
                Dim bspw As Boolean = False
                If bspw Then
                    LICInfos.intLicType = -1
                    NoTimerCheck = True
                    NoTimerSend = True
                    tmrCheck.Enabled = False
                    m_LEDGreen = False
                    m_LEDYellow = True
                    m_LEDBlue = True
                End If
            Else
                ReDim MsgBuffer(Len(strXX) - 1)
                MsgBuffer = System.Text.Encoding.Default.GetBytes(strXX)
                ' Sent on every tick, so other instances add this pair on their next tick even if
                ' they started after it.
                j = WriteFile(hSlotSend, MsgBuffer, UBound(MsgBuffer), k, 0)
            End If
        Else
            m_LEDBlue = True
        End If

        ' The dialog is refreshed only when an entry was added or removed this tick.
        If bNeedsUpdate Then
            If frmLICCheck IsNot Nothing Then frmLICCheck.UpdateDialog()
        End If

    End Sub

End Class
