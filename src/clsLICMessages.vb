Option Strict OFF
Option Explicit On

Public Class clsLICMessages
    '================================================================================================
    ' Name:     clsLICMessages
    ' Function: Handles license parsing of messages (license handling)
    '================================================================================================

    Public strMsgID As String       ' December, 9 2005 16:09:00.000, ID
    Public strUserName As String    ' from NetUserGetInfo.usri0_name [UNICODE] 
    Public strCompName As String    ' from GetComputerName [UNICODE]
    Public strSlotID As String      ' "XlWFormelTools"
    Public strMessage As String     ' "Dont use MS Excel" just an example
    Public strAction As String      ' "none|dlgewrg",
    ' "logon" | "logoff" | "idle" | "execrfid"
    Public dtLoggedOn As Date
    Private Const vbUnicode As Integer = 64

    ''' <summary>
    ''' Splits the received bytes on Chr(0) into message ID, user, computer, slot ID and action, and
    ''' splits the action at its first "|" into the action name and either a message text or a logon
    ''' time. Fewer than five fields raise an index error to the caller.
    ''' </summary>
    <System.Diagnostics.DebuggerStepThrough()> Public Sub ParseMessage(ByVal MsgBuffer() As Byte)
        Dim strXX As String
        Dim arrValues As String()
        strXX = System.Text.Encoding.Default.GetString(MsgBuffer)
        arrValues = Split(strXX, Chr(0))
        strMsgID = arrValues(0)
        ' An empty user name becomes "???" so entries still have a user value to match on.
        strUserName = UCase(arrValues(1))
        If strUserName = "" Then strUserName = "???"
        strCompName = LCase(arrValues(2))
        strSlotID = arrValues(3)
        strAction = arrValues(4)
        ' For "logon|X", InStr gives 6, so Mid from position 7 yields X and Left of 5 characters
        ' yields "logon".
        If Not (InStr(strAction, "|") = 0) Then
            strXX = Mid(strAction, InStr(strAction, "|") + 1)
            strAction = Left(strAction, InStr(strAction, "|") - 1)
            If strAction = "msg" Then
                ' meldungförmig
                strMessage = strXX
            Else
                dtLoggedOn = CDate(strXX)
            End If
        Else
            ' Without a "|", as in "logoff", the receive time stands in for the logon time.
            dtLoggedOn = Now
        End If
    End Sub
    Public Sub New()
        ' Set here too, so the cross-thread check is off even when this class is created before
        ' clsLICCheck.
        System.Windows.Forms.Control.CheckForIllegalCrossThreadCalls = False
    End Sub
End Class
