''' <summary>
''' Starts a program or opens a file through System.Diagnostics.Process and can wait until it ends
''' while still pumping window messages. Callers set ProgName, ProgParas, WorkDir and WinMode, then
''' call ExecProg; EPError, EPErrorNum and IsRunning afterwards describe the most recent start. The
''' process object of that start is kept in a field that IsRunning reads and that the next ExecProg
''' call disposes before starting again.
''' </summary>
Public Class clsExecProg
   
    Private Const NORMAL_PRIORITY_CLASS = &H20
    ''' <summary>
    ''' As a Short literal &amp;HFFFF is -1, so this constant holds -1.
    ''' </summary>
    Private Const INFINITE As Short = &HFFFFS

    Private Const SEE_MASK_NOCLOSEPROCESS = &H40
    Private Const SEE_MASK_FLAG_NO_UI = &H400

    Private Declare Ansi Function WaitForSingleObject Lib "kernel32" (ByVal hHandle As Integer, ByVal dwMilliseconds As Integer) As Integer


    Private Const STARTF_FORCEOFFFEEDBACK As Integer = &H80
    Private Const STARTF_FORCEONFEEDBACK As Integer = &H40
    Private Const STARTF_RUNFULLSCREEN As Integer = &H20
    Private Const STARTF_USECOUNTCHARS As Integer = &H8
    Private Const STARTF_USEFILLATTRIBUTE As Integer = &H10
    Private Const STARTF_USEPOSITION As Integer = &H4
    Private Const STARTF_USESHOWWINDOW As Integer = &H1
    Private Const STARTF_USESIZE As Integer = &H2
    Private Const STARTF_USESTDHANDLES As Integer = &H100

    Private Structure PROCESS_INFORMATION
        Dim hProcess As Integer
        Dim hThread As Integer
        Dim dwProcessID As Integer
        Dim dwThreadID As Integer
    End Structure
    Private Structure STARTUPINFO
        Dim cb As Integer
        Dim lpReserved As String
        Dim lpDesktop As String
        Dim lpTitle As String
        Dim dwX As Integer
        Dim dwY As Integer
        Dim dwXSize As Integer
        Dim dwYSize As Integer
        Dim dwXCountChars As Integer
        Dim dwYCountChars As Integer
        Dim dwFillAttribute As Integer
        Dim dwFlags As Integer
        Dim wShowWindow As Short
        Dim cbReserved2 As Short
        Dim lpReserved2 As Integer
        Dim hStdInput As Integer
        Dim hStdOutput As Integer
        Dim hStdError As Integer
    End Structure

    Private ep_ProcInfo As PROCESS_INFORMATION
    Private ep_StartupInfo As STARTUPINFO
    Private ep_ShellExecInfo As SHELLEXECUTEINFO
    Private ep_ErrorNum As Integer
    Private prc As Process
    Private ep_ProgName As String
    Private ep_ProgParas As String
    Private ep_WorkDir As String
    Private ep_Error As Boolean
    Private ep_WinMode As ProcessWindowStyle
    Public ReadOnly Property EPErrorNum() As Integer
        Get
            Return (ep_ErrorNum)
        End Get
    End Property
    Public ReadOnly Property EPError() As Boolean
        Get
            Return (ep_Error)
        End Get
    End Property
    ''' <summary>
    ''' False until a start has produced a process object; after that it is True while that process
    ''' has not exited.
    ''' </summary>
    Public ReadOnly Property IsRunning() As Boolean
        Get
            If prc Is Nothing Then
                Return False
            Else
                Return Not (prc.HasExited)
            End If
        End Get
    End Property

    Public Property ProgName() As String
        Get
            Return (ep_ProgName)
        End Get
        Set(ByVal Value As String)
            ep_ProgName = Value
        End Set
    End Property

    Public Property ProgParas() As String
        Get
            Return (ep_ProgParas)
        End Get
        Set(ByVal Value As String)
            ep_ProgParas = Value
        End Set
    End Property

    Public Property WinMode() As ProcessWindowStyle
        Get
            Return (ep_WinMode)
        End Get
        Set(ByVal Value As ProcessWindowStyle)
            ep_WinMode = Value
        End Set
    End Property

    ''' <summary>
    ''' Write-only; until it is set, the working directory passed to the process is Nothing.
    ''' </summary>
    Public WriteOnly Property WorkDir() As String
        Set(ByVal Value As String)
            ep_WorkDir = Value
        End Set
    End Property
    Public Sub ExecProg(ByVal WaitForExit As Boolean)
        ' Any exception below sets Err and execution continues, so a failed start is reported
        ' through ep_Error and the log rather than thrown to the caller.
        On Error Resume Next
        ' Cleared on every call so EPError reflects only this start.
        ep_Error = False

        Dim pStartInfo As New ProcessStartInfo()

        With pStartInfo
            ' With no program name, ProgParas alone becomes the file to start and no arguments are
            ' passed; with a name, ProgParas supplies the argument string.
            If ep_ProgName <> "" Then
                .FileName = ep_ProgName
                .Arguments = ep_ProgParas
            Else
                .FileName = ep_ProgParas
            End If
            .WorkingDirectory = ep_WorkDir
            .WindowStyle = ep_WinMode
            ' If the file cannot be started, the user is shown an error dialog in addition to the
            ' error being captured below.
            .ErrorDialog = True
        End With

        ' The process object of an earlier start is released first.
        If Not (prc Is Nothing) Then prc.Dispose() : prc = Nothing
        prc = Process.Start(pStartInfo)

        ' Any non-zero error number counts as True here.
        If (Err.Number) Then
            ep_Error = True
            ' ep_ErrorNum changes only when a process object exists; otherwise it keeps the value
            ' from an earlier call.
            If Not (prc Is Nothing) Then
                ep_ErrorNum = prc.ExitCode
            End If
            If DoProto Then WriteLOG("EP: Process not started: " & Err.Description, False)
        Else
            If DoProto Then WriteLOG("EP: Process started successfully...", False)
            If WaitForExit Then
                If DoProto Then WriteLOG("EP: WaitForExit...", False)
                ' Polls every 5 ms and pumps messages so the user interface keeps responding while
                ' waiting. Without a process object (a document handed to a program that was already
                ' running) there is nothing to wait for.
                While prc IsNot Nothing AndAlso prc.HasExited = False
                    DoEvents()
                    Threading.Thread.Sleep(5)
                End While
            End If
            ' Pumps pending messages once more whether or not the call waited.
            DoEvents()
            pStartInfo = Nothing
        End If

    End Sub
End Class
