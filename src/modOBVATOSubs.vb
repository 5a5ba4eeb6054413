Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Imports Microsoft.VisualBasic.MsgBoxStyle
Imports Microsoft.VisualBasic.CallType
Imports System.Windows.Forms
Imports System.Reflection
Imports System.Reflection.MethodBase
Imports System.Environment
Imports System.IO
Imports System.Threading
Imports System.Diagnostics.Process
Imports System.Math
Imports System.Object
Imports System.Runtime.InteropServices
Imports System.Runtime.Serialization.Formatters.Binary
Imports System.Runtime.Serialization
Imports Microsoft.Win32
Imports System.Security.Principal
Imports Microsoft.Win32.SafeHandles
Imports System.Security.Cryptography
Imports System.Text

''' <summary>
''' Supplies shared helpers for a Windows Forms add-in that runs inside an Office host application:
''' Win32 declarations for windows, keyboard, mouse, timers and sound, plus path and file-name
''' string routines, a log file, file dialogs, ISO week arithmetic, Base64 and DES string
''' encryption, and texts in two languages. State lives in public module fields that many routines
''' read. CurrLang picks German or English, DoProto gates logging, gobjApplication is the late-bound
''' host, and InvisibleTabPages holds hidden tab pages. AppDataPath refreshes the title globals
''' through GetTitleText and creates the folder the log lives in. WriteLOG opens the log on first
''' use, and CloseLOG must run before the file is deleted or read whole. Many routines use On Error
''' Resume Next, so failures mostly end in a default result rather than an exception.
''' </summary>
Module modOBVATOSubs
#Region "Module Variables"
    Private Const ERROR_SUCCESS As Short = 0
    ''' <summary>
    ''' Buffer lengths for the FIXED_INFO byte arrays; each array is declared with an upper bound of
    ''' length + 3, which gives length + 4 bytes because Visual Basic arrays start at 0.
    ''' </summary>
    Private Const MAX_DOMAIN_NAME_LEN As Short = 128
    Private Const MAX_HOSTNAME_LEN As Short = 128
    Private Const MAX_SCOPE_ID_LEN As Short = 256

    ''' <summary>
    ''' System-menu command id and menu flag that DisableCloseButton passes to EnableMenuItem to
    ''' gray out the Close entry.
    ''' </summary>
    Private Const SC_CLOSE As Integer = &HF060&
    Private Const MF_GRAYED As Integer = &H1&
    ''' <summary>
    ''' ShowWindow command values; ShellEx passes SW_SHOWNORMAL on its branch without parameters or
    ''' directory, whatever eShowCmd says.
    ''' </summary>
    Public Const SW_HIDE As Integer = 0
    Public Const SW_MAXIMIZE As Integer = 3
    Public Const SW_MINIMIZE As Integer = 6
    Public Const SW_NORMAL As Integer = 1
    Public Const SW_SHOW As Integer = 5
    Public Const SW_RESTORE As Integer = 9

    Public Const SW_SHOWMAXIMIZED As Integer = 3, SW_SHOWMINIMIZED As Integer = 2
    Public Const SW_SHOWMINNOACTIVE As Integer = 7, SW_SHOWNA As Integer = 8
    Public Const SW_SHOWNOACTIVATE As Integer = 4
    Public Const SW_SHOWNORMAL As Integer = 1
    ''' <summary>
    ''' SetWindowPos flags; SetTopMost combines SWP_NOMOVE and SWP_NOSIZE so that only the z-order
    ''' of the window changes.
    ''' </summary>
    Public Const SWP_NOSIZE As Integer = &H1
    Public Const SWP_NOMOVE As Integer = &H2
    Public Const SWP_NOZORDER As Integer = &H4
    Public Const SWP_NOOWNERZORDER As Integer = &H200
    Public Const SWP_SHOWWINDOW As Integer = &H40
    Public Const HWND_TOP As Integer = 0
    Public Const HWND_BOTTOM As Integer = 1
    ''' <summary>
    ''' Special insert-after handles for SetWindowPos: -1 puts a window into the topmost band above
    ''' all normal windows, -2 takes it out again; SetTopMost chooses between these two.
    ''' </summary>
    Public Const HWND_TOPMOST As Integer = -1
    Public Const HWND_NOTOPMOST As Integer = -2
    Public Const WM_KILLFOCUS As Long = &H8&

    ''' <summary>
    ''' apiRECT must keep its four Integer fields in this order, because GetWindowRect fills them by
    ''' reference in the layout of the native RECT structure.
    ''' </summary>
    Public Declare Function GetWindowRect Lib "user32.dll" (ByVal hWnd As IntPtr, ByRef lpRect As apiRECT) As Integer
    Public Declare Function MoveWindow Lib "user32.dll" (ByVal hHnd As IntPtr, ByVal X As Integer, ByVal Y As Integer, ByVal nWidth As Integer, ByVal nHeight As Integer, ByVal bRepaint As Integer) As Integer
    Public Structure apiRECT
        Dim Left As Integer
        Dim Top As Integer
        Dim Right As Integer
        Dim Bottom As Integer
    End Structure
    Private Declare Function GetSystemMenu Lib "user32" _
       (ByVal hwnd As IntPtr, ByVal bRevert As Integer) As IntPtr
    Private Declare Function EnableMenuItem Lib "user32" ( _
     ByVal hMenu As IntPtr, _
     ByVal wIDEnableItem As Integer, _
     ByVal wEnable As Integer) As Integer
    Public Declare Function GetForegroundWindow Lib "user32" Alias "GetForegroundWindow" () As IntPtr
    Public Declare Function SetForegroundWindow Lib "user32" Alias "SetForegroundWindow" (hwnd As IntPtr) As IntPtr
    Public Declare Function SetWindowPos Lib "user32" (hwnd As IntPtr, hWndInsertAfter As IntPtr, X As Integer, Y As Integer, cx As Integer, cy As Integer, wFlags As Integer) As Integer
    Public Declare Function IsWindowVisible Lib "user32" (hWnd As IntPtr) As Integer
    ''' <summary>
    ''' The ANSI entry point copies at most nMaxCount - 1 characters plus a terminating null into
    ''' the caller's preallocated String and returns the count copied, which is why
    ''' FindWindowByTitle fills 200 spaces first and cuts to the returned length.
    ''' </summary>
    Public Declare Function GetWindowText Lib "user32.dll" Alias "GetWindowTextA" (ByVal hWnd As IntPtr, ByVal prmstrString As String, ByVal nMaxCount As Integer) As Integer
    Public Declare Function GetClassName Lib "user32" Alias "GetClassNameA" (hWnd As IntPtr, lpClassName As String, nMaxCount As Integer) As Integer
    Public Declare Function SetFocus Lib "user32.dll" (hWnd As IntPtr) As IntPtr
    Public Declare Function UpdateWindow Lib "user32" (hWnd As IntPtr) As IntPtr
    Public Declare Function SetParent Lib "user32" (hWndChild As IntPtr, hWndNewParent As IntPtr) As Integer
    Public Declare Function ShowWindow Lib "user32" (hwnd As IntPtr, nCmdShow As Integer) As Integer

    ''' <summary>
    ''' Late-bound host application object; when it is Nothing, GetApplicationVersion falls back to
    ''' this assembly's version and GetApplicationName to gstrAppName or Office.
    ''' </summary>
    Public gobjApplication As Object
    Public gobjAssy As Assembly
    Public gstrProgID As String
    ' These are the API-Declarations for the FindWindowByTitle Function
    ' ==================================================================
    Private Const GW_HWNDFIRST As Integer = 0 ' from enum GetWindow_Cmd
    ''' <summary>
    ''' GetWindow commands: FindWindowByTitle starts at the desktop's first child with GW_CHILD and
    ''' then walks the sibling chain with GW_HWNDNEXT.
    ''' </summary>
    Private Const GW_HWNDNEXT As Integer = 2  ' from enum GetWindow_Cmd
    Private Const GW_CHILD As Integer = 5     ' from enum GetWindow_Cmd
    Public Const GW_OWNER As Integer = 4

    ''' <summary>
    ''' Virtual-key codes used with keybd_event and GetAsyncKeyState; the S suffix makes each
    ''' literal a Short, which is widened to the Integer constant.
    ''' </summary>
    Private Const VK_CAPSLOCK As Integer = &H14S
    Private Const VK_LBUTTON As Integer = &H1S
    Private Const VK_RBUTTON As Integer = &H2S
    Private Const VK_MBUTTON As Integer = &H4S
    Private Const VK_NUMLOCK As Integer = &H90S
    Private Const VK_SCROLL As Integer = &H91S
    Private Const KEYEVENTF_EXTENDEDKEY As Integer = &H1S
    Private Const KEYEVENTF_KEYUP As Integer = &H2S

    ''' <summary>
    ''' Mirror of a 16-byte native text field: VBFixedArray(15) gives an upper bound of 15, but the
    ''' attribute does not allocate anything, so Initialize must be called to create the 16 bytes
    ''' before the structure is marshaled.
    ''' </summary>
    Private Structure IP_ADDRESS_STRING
        <VBFixedArray(15)> Public IpAddr() As Byte
        Public Sub Initialize()
            ReDim IpAddr(15)
        End Sub
    End Structure

    Private Structure IP_MASK_STRING
        <VBFixedArray(15)> Public IpMask() As Byte
        Public Sub Initialize()
            ReDim IpMask(15)
        End Sub
    End Structure

    ''' <summary>
    ''' Node of the native linked list of addresses; dwNext receives the address of the next node,
    ''' and Initialize allocates both nested byte arrays, which must exist before marshaling.
    ''' </summary>
    Private Structure IP_ADDR_STRING
        Dim dwNext As Integer
        Dim IpAddress As IP_ADDRESS_STRING
        Dim IpMask As IP_MASK_STRING
        Dim dwContext As Integer
        Public Sub Initialize()
            IpAddress.Initialize()
            IpMask.Initialize()
        End Sub
    End Structure

    ''' <summary>
    ''' Managed mirror of the buffer GetNetworkParams fills; Initialize must run before the call so
    ''' that HostName, DomainName and ScopeId exist with MAX_*_LEN + 4 bytes each and the marshaled
    ''' size matches.
    ''' </summary>
    Private Structure FIXED_INFO
        <VBFixedArray(MAX_HOSTNAME_LEN + 3)> Public HostName() As Byte
        <VBFixedArray(MAX_DOMAIN_NAME_LEN + 3)> Public DomainName() As Byte
        Dim CurrentDnsServer As IP_ADDR_STRING
        Dim DnsServerList As IP_ADDR_STRING
        Dim NodeType As Integer
        <VBFixedArray(MAX_SCOPE_ID_LEN + 3)> Public ScopeId() As Byte
        Dim EnableRouting As Integer
        Dim EnableProxy As Integer
        Dim EnableDns As Integer
        Public Sub Initialize()
            ReDim HostName(MAX_HOSTNAME_LEN + 3)
            ReDim DomainName(MAX_DOMAIN_NAME_LEN + 3)
            ReDim ScopeId(MAX_SCOPE_ID_LEN + 3)
        End Sub
    End Structure
    ''' <summary>
    ''' Ansi layout for ShellExecuteExA; by the API contract cbSize must hold Marshal.SizeOf of this
    ''' structure before the call, and hProcess is only filled when fMask asks for the process
    ''' handle.
    ''' </summary>
    <StructLayout(LayoutKind.Sequential, CharSet:=CharSet.Ansi)> Public Structure SHELLEXECUTEINFO
        Public cbSize As Integer
        Public fMask As Integer
        Public hwnd As Integer
        Public lpVerb As String
        Public lpFile As String
        Public lpParameters As String
        Public lpDirectory As String
        Public nShow As Integer
        Public hInstApp As Integer
        Public lpIDList As Integer
        Public lpClass As String
        Public hkeyClass As Integer
        Public dwHotKey As Integer
        Public hIcon As Integer
        Public hProcess As Integer
    End Structure
    ''' <summary>
    ''' PlaySound flags; PlayWave defaults to SND_ASYNC so the call returns while the sound plays.
    ''' Without SND_ALIAS or SND_FILENAME, PlaySound looks the name up as a registry sound alias
    ''' first and then as a file name.
    ''' </summary>
    Public Const SND_ALIAS As Integer = &H10000
    Public Const SND_ALIAS_ID As Integer = &H110000
    Public Const SND_APPLICATION As Integer = &H80
    Public Const SND_ASYNC As Integer = &H1
    Public Const SND_FILENAME As Integer = &H20000
    Public Const SND_LOOP As Integer = &H8
    Public Const SND_MEMORY As Integer = &H4
    Public Const SND_NODEFAULT As Integer = &H2
    Public Const SND_NOSTOP As Integer = &H10
    Public Const SND_NOWAIT As Integer = &H2000
    Public Const SND_PURGE As Integer = &H40
    Public Const SND_RESOURCE As Integer = &H40004
    Public Const SND_SYNC As Integer = &H0


    ''' <summary>
    ''' pOutBufLen passes the size of the FIXED_INFO buffer in and, when it is too small, receives
    ''' the size the function needs.
    ''' </summary>
    Private Declare Function GetNetworkParams Lib "iphlpapi.dll" ( _
    ByRef pFixedInfo As FIXED_INFO, _
    ByRef pOutBufLen As Integer) As Integer

    ''' <summary>
    ''' Both ANSI calls write into a String buffer the caller has filled beforehand; nSize passes
    ''' its capacity in and receives the length actually written.
    ''' </summary>
    Private Declare Function GetUserName Lib "advapi32.dll" _
        Alias "GetUserNameA" ( _
        ByVal lpBuffer As String, _
        ByRef nSize As Integer) _
        As Integer

    Private Declare Function GetComputerName Lib "kernel32" _
        Alias "GetComputerNameA" ( _
        ByVal lpBuffer As String, _
        ByRef nSize As Integer) _
        As Integer

    Public Declare Function SendMessage Lib "user32" _
        Alias "SendMessageA" ( _
        ByVal hWnd As IntPtr, _
        ByVal wMsg As Integer, _
        ByVal wParam As Integer, _
        ByVal lParam As Integer) _
        As Integer

    Public Declare Function GetDesktopWindow Lib "user32" _
        Alias "GetDesktopWindow" () _
        As IntPtr

    Public Declare Function GetActiveWindow Lib "user32" Alias "GetActiveWindow" () As IntPtr
    Public Declare Function SetActiveWindow Lib "user32" (hWnd As IntPtr) As IntPtr

    ''' <summary>
    ''' ShellExecute returns a value above 32 on success and 0 to 32 on failure, which ShellEx maps
    ''' to Visual Basic errors. ShellExecuteForExplore is the same entry point with IntPtr owner and
    ''' parameters, so that Nothing reaches the API as a null pointer.
    ''' </summary>
    Public Declare Function ShellExecuteEx Lib "shell32.dll" Alias "ShellExecuteExA" (ByRef lpExecInfo As SHELLEXECUTEINFO) As Integer
    Public Declare Function ShellExecute Lib "shell32.dll" Alias "ShellExecuteA" _
           (ByVal hWnd As Integer, ByVal lpOperation As String, ByVal lpFile As String, _
           ByVal lpParameters As String, ByVal lpDirectory As String, ByVal nShowCmd As Integer) _
           As Integer
    Public Declare Function ShellExecuteForExplore Lib "shell32.dll" Alias "ShellExecuteA" _
           (ByVal hWnd As IntPtr, ByVal lpOperation As String, ByVal lpFile As String, _
           ByVal lpParameters As IntPtr, ByVal lpDirectory As String, ByVal nShowCmd As Integer) _
           As Integer

    Public gstrOffBitness As String = "/32 Bit"
    ''' <summary>
    ''' Owner wrapper for dialogs; when it is set, SaveFile shows its dialog over this window
    ''' instead of the control behind the active window.
    ''' </summary>
    Public NativeIWin32 As NativeWindow = Nothing
    ''' <summary>
    ''' Selects the language for every IIf(CurrLang = eLangID.de, ...) text in this module: 0 picks
    ''' the German string and any other value the English one.
    ''' </summary>
    Public CurrLang As Integer = 0
    Public Enum eLangID As Integer
        de = 0
        en = 1
    End Enum
    Public LangCode As String = "de-DE"
    Public LangChanged As Boolean = False
    ''' <summary>
    ''' When False, WriteLOG drops every message except those starting with "!", including the "del"
    ''' command.
    ''' </summary>
    Public DoProto As Boolean = False
    Public DoQuickInfos As Boolean = True
    Public HasHelp As Boolean = True
    ''' <summary>
    ''' keybd_event injects key input; the Switch*Lock routines send a press and a release with
    ''' KEYEVENTF_EXTENDEDKEY, which toggles the lock key like a real key stroke.
    ''' </summary>
    Public Declare Sub keybd_event Lib "user32" (ByVal bVk As Byte, ByVal bScan As Byte, ByVal dwFlags As Integer, ByVal dwExtraInfo As Integer)

    ''' <summary>
    ''' For the button flags mouse_event acts at the current cursor position; with MOUSEEVENTF_MOVE
    ''' alone, dx and dy are relative movements.
    ''' </summary>
    Public Declare Sub mouse_event Lib "user32" (ByVal dwFlags As Integer, ByVal dx As Integer, _
                    ByVal dy As Integer, ByVal cButtons As Integer, ByVal dwExtraInfo As Integer)
    Public Declare Function SetCursorPos Lib "user32" (ByVal X As Integer, ByVal Y As Integer) As Integer
    Public Const MOUSEEVENTF_LEFTDOWN As Integer = &H2
    Public Const MOUSEEVENTF_LEFTUP As Integer = &H4
    Public Const MOUSEEVENTF_MIDDLEDOWN As Integer = &H20
    Public Const MOUSEEVENTF_MIDDLEUP As Integer = &H40
    Public Const MOUSEEVENTF_RIGHTDOWN As Integer = &H8
    Public Const MOUSEEVENTF_RIGHTUP As Integer = &H10
    Public Const MOUSEEVENTF_MOVE As Integer = &H1
    ''' <summary>
    ''' Matches the native POINT layout; GetCursorPos fills it with screen coordinates in pixels.
    ''' </summary>
    Public Structure POINTAPI
        Dim X As Integer
        Dim Y As Integer
    End Structure
    Public Declare Function GetCursorPos Lib "user32" (ByRef lpPoint As POINTAPI) As Integer

    Public Declare Function PlaySound Lib "winmm.dll" Alias "PlaySoundA" (ByVal lpszName As String, ByVal hModule As Integer, ByVal dwFlags As Integer) As Integer

    Public Declare Function GetWindow Lib "user32" (ByVal hWnd As IntPtr, ByVal wCmd As Integer) As Integer

    ''' <summary>
    ''' With index -16 GetWindowLongA returns the window style bits, in which LVScrollBarVisible
    ''' tests the scroll bar flags.
    ''' </summary>
    Public Declare Function GetWindowLong Lib "user32" Alias "GetWindowLongA" (ByVal hWnd As IntPtr, ByVal nIndex As Integer) As Integer

    ''' <summary>
    ''' The high bit (&amp;H8000) of the result is set while the key or button is down at the moment
    ''' of the call.
    ''' </summary>
    Private Declare Function GetAsyncKeyState Lib "user32" (ByVal vKey As Integer) As Integer

    ''' <summary>
    ''' The delegate is marshaled as the native timer callback pointer; the delegate instance must
    ''' stay referenced while the timer exists, which the SchedMouseclickTimer field guarantees.
    ''' </summary>
    Public Declare Function SetTimer Lib "user32" (ByVal hWnd As IntPtr, ByVal nIDEvent As Integer, ByVal uElapse As Integer, ByVal lpTimer As dSchedMouseclickTimerProc) As Integer
    Public Declare Function KillTimer Lib "user32" (ByVal hWnd As IntPtr, ByVal nIDEvent As Integer) As Integer
    ''' <summary>
    ''' Hides a tab page by removing it from the TabControl and keeping it in InvisibleTabPages, and
    ''' shows it again by inserting it at Idx, or appending it when Idx is at or beyond the current
    ''' page count. Only pages held in that list can be shown; asking to show any other page does
    ''' nothing. Hiding the same page twice keeps one entry in the list.
    ''' </summary>
    Public Sub ShowHideTabPage(ByRef tabCtrl As TabControl, ByRef tabPg As TabPage, ShowIt As Boolean, Idx As Integer)
        Dim Found As Boolean = False
        Dim aTabPg As TabPage
        On Error Resume Next
        If ShowIt Then
            For Each aTabPg In InvisibleTabPages
                If aTabPg Is tabPg Then
                    If Idx >= tabCtrl.TabPages.Count Then
                        tabCtrl.TabPages.Add(aTabPg)
                    Else
                        ' Example: with pages A and B present and Idx 1, the page goes between
                        ' them; with Idx 5 it is appended after B.
                        tabCtrl.TabPages.Insert(Idx, aTabPg)
                    End If

                    ' Removing from the list inside For Each works here only because Exit For
                    ' follows at once, before the enumerator moves on.
                    InvisibleTabPages.Remove(aTabPg)
                    Exit For
                End If
            Next
        Else
            ' A TabControl keeps showing the header of a page whose Visible is False, so the page
            ' is also removed from the control below; Visible only affects its content.
            tabPg.Visible = False
            For Each aTabPg In InvisibleTabPages
                If aTabPg Is tabPg Then
                    Found = True
                    Exit For
                End If
            Next
            If Not Found Then
                InvisibleTabPages.Add(tabPg)
            End If

            tabCtrl.TabPages.Remove(tabPg)
        End If
        ' Lets the TabControl repaint its headers before the caller continues.
        DoEvents()
    End Sub
    ''' <summary>
    ''' Hidden tab pages shared by ShowHideTabPage and ResetInvisibleTabs; a page keeps its child
    ''' controls and their state while it is held here.
    ''' </summary>
    Public InvisibleTabPages As New List(Of TabPage)

    ''' <summary>
    ''' Disposing a TabPage disposes all of its child controls too, so no page held in the list can
    ''' be shown again afterwards.
    ''' </summary>
    Public Sub ResetInvisibleTabs()
        Dim aTabPg As TabPage
        On Error Resume Next
        For Each aTabPg In InvisibleTabPages
            aTabPg.Dispose()
        Next
        InvisibleTabPages.Clear()
        InvisibleTabPages = Nothing
    End Sub

    ''' <summary>
    ''' Fits SourceImage into a TargetWidth x TargetHeight box while keeping its aspect ratio: the
    ''' full target height is tried first, and only when the derived width is too large is the full
    ''' width used and the height derived. Example: a 400 x 200 source with height 100 and width 150
    ''' first gives width 200, which is too wide, so the result is 150 x 75. The result is a new
    ''' Bitmap the caller owns; the source is not changed.
    ''' </summary>
    Public Function ScaleImage(ByVal SourceImage As System.Drawing.Image, ByVal TargetHeight As Integer, ByVal TargetWidth As Integer) As Image
        Dim MyHeight As Integer
        Dim MyWidth As Integer

        MyHeight = TargetHeight
        ' The division is done in floating point and the assignment to Integer rounds, so a
        ' derived side can differ by one pixel from the exact proportion.
        MyWidth = MyHeight / SourceImage.Height * SourceImage.Width
        If MyWidth > TargetWidth Then
            MyWidth = TargetWidth
            MyHeight = MyWidth / SourceImage.Width * SourceImage.Height
        End If
        Return New Bitmap(SourceImage, MyWidth, MyHeight)
    End Function

    ''' <summary>
    ''' Same values as the SW_* constants for ShellExecute's nShowCmd; some names share a value,
    ''' such as 3 for MAXIMIZE and SHOWMAXIMIZED.
    ''' </summary>
    Public Enum eShellShowConstants As Integer
        essSW_HIDE = 0
        essSW_MAXIMIZE = 3
        essSW_MINIMIZE = 6
        essSW_SHOWMAXIMIZED = 3
        essSW_SHOWMINIMIZED = 2
        essSW_SHOWNORMAL = 1
        essSW_SHOWNOACTIVATE = 4
        essSW_SHOWNA = 8
        essSW_SHOWMINNOACTIVE = 7
        essSW_SHOWDEFAULT = 10
        essSW_RESTORE = 9
        essSW_SHOW = 5
    End Enum

    ''' <summary>
    ''' Selects which nulls KillNulls removes: every null anywhere, or only the runs at the start,
    ''' at the end, or at both ends.
    ''' </summary>
    Public Enum eKillNulls As Integer
        KillAll = 0
        KillAtStart = 1
        KillAtEnd = 2
        KillAtStartEnd = 3
    End Enum

#End Region
    ''' <summary>
    ''' ShellExecute error results; ShellEx maps each of them to a Visual Basic error number and a
    ''' message.
    ''' </summary>
    Private Const ERROR_FILE_NOT_FOUND As Long = 2&
    Private Const ERROR_PATH_NOT_FOUND As Long = 3&
    Private Const ERROR_BAD_FORMAT As Long = 11&
    Private Const SE_ERR_ACCESSDENIED As Integer = 5
    Private Const SE_ERR_ASSOCINCOMPLETE As Integer = 27
    Private Const SE_ERR_DDEBUSY As Integer = 30
    Private Const SE_ERR_DDEFAIL As Integer = 29
    Private Const SE_ERR_DDETIMEOUT As Integer = 28
    Private Const SE_ERR_DLLNOTFOUND As Integer = 32
    Private Const SE_ERR_FNF As Integer = 2
    Private Const SE_ERR_NOASSOC As Integer = 31
    Private Const SE_ERR_PNF As Integer = 3
    Private Const SE_ERR_OOM As Integer = 8
    Private Const SE_ERR_SHARE As Integer = 26

    ''' <summary>
    ''' Opens sFile through ShellExecute and reports failure through Err and a False result. Without
    ''' parameters and default directory the explore declaration is used, always with SW_SHOWNORMAL
    ''' and a null parameter pointer; otherwise eShowCmd is passed. Any file name containing .EXE,
    ''' in any letter case, is forced to the hidden show command, which only takes effect on the
    ''' second branch. True means ShellExecute returned a value above 32.
    ''' </summary>
    Public Function ShellEx(sFile As String, Optional eShowCmd As eShellShowConstants = eShellShowConstants.essSW_SHOWNORMAL,
                            Optional sParameters As String = "", Optional sDefaultDir As String = "",
                            Optional sOperation As String = "open", Optional Owner As Integer = 0) As Boolean
        Dim lErrorCode As Long
        Dim lReturn As Long
        Dim sErrorMessage As String
        On Error Resume Next
        ' Handle using ShellExecute
        ' -------------------------
        If (InStr(UCase$(sFile), ".EXE") <> 0) Then
            eShowCmd = eShellShowConstants.essSW_HIDE
        End If

        If (sParameters = "" And sDefaultDir = "") Then
            lReturn = ShellExecuteForExplore(Owner, sOperation, sFile, Nothing, 0, SW_SHOWNORMAL)
        Else
            lReturn = ShellExecute(Owner, sOperation, sFile, sParameters, sDefaultDir, eShowCmd)
        End If

        ' Results from 0 to 32 are errors by the ShellExecute contract; a larger value means the
        ' file was handed on to its application.
        If (lReturn >= 0 And lReturn <= 32) Then
            ' Default number for results without a case of their own: a result of 1 falls to Case
            ' Else and keeps vbObjectError + 1049. ERROR_BAD_FORMAT, SE_ERR_ASSOCINCOMPLETE and
            ' SE_ERR_NOASSOC also keep this default, only their messages differ.
            lErrorCode = vbObjectError + 1048 + lReturn
            Select Case lReturn
                Case 0
                    lErrorCode = 7 ' Out of Memory
                    sErrorMessage = "Out of memory"
                ' ERROR_FILE_NOT_FOUND and SE_ERR_FNF share the value 2, as the two path codes
                ' share 3; Select Case takes the first matching case, and both pairs map to the
                ' same number and message anyway.
                Case ERROR_FILE_NOT_FOUND
                    lErrorCode = 53
                    sErrorMessage = "File not found"
                Case ERROR_PATH_NOT_FOUND
                    lErrorCode = 76
                    sErrorMessage = "Path not found"
                Case ERROR_BAD_FORMAT
                    sErrorMessage = "Executable file invalid or corrupt"
                Case SE_ERR_ACCESSDENIED
                    lErrorCode = 75
                    sErrorMessage = "Path/file access error"
                Case SE_ERR_ASSOCINCOMPLETE
                    sErrorMessage = "File type does not have a valid executable association"
                Case SE_ERR_DDEBUSY
                    lErrorCode = 285
                    sErrorMessage = "File could not be opened, the target application is busy, try again later"
                Case SE_ERR_DDEFAIL
                    lErrorCode = 285
                    sErrorMessage = "File could not be opened, DDE transaction failed, try again later"
                Case SE_ERR_DDETIMEOUT
                    lErrorCode = 286
                    sErrorMessage = "File could not be opened, time out, try again later"
                Case SE_ERR_DLLNOTFOUND
                    lErrorCode = 48
                    sErrorMessage = "Specified DLL not found"
                Case SE_ERR_FNF
                    lErrorCode = 53
                    sErrorMessage = "File not found"
                Case SE_ERR_NOASSOC
                    sErrorMessage = "No application is associated with this file type"
                Case SE_ERR_OOM
                    lErrorCode = 7 ' Out of Memory
                    sErrorMessage = "Out of memory"
                Case SE_ERR_PNF
                    lErrorCode = 76
                    sErrorMessage = "Path not found"
                Case SE_ERR_SHARE
                    lErrorCode = 75
                    sErrorMessage = "Sharing violation occurred"
                Case Else
                    sErrorMessage = "An error occurred when trying to open or print the selected file"
            End Select
            ' Under On Error Resume Next the raise does not leave this function: execution
            ' continues with the next line, so the caller gets False instead of an exception.
            Err.Raise(lErrorCode, sErrorMessage, txtProgName, sErrorMessage)
            ShellEx = False
        Else
            ShellEx = True
        End If

        Exit Function
    End Function

    ''' <summary>
    ''' Moves hWind into the topmost band when bTop is True and back among normal windows otherwise;
    ''' its position and size stay as they are.
    ''' </summary>
    Public Sub SetTopMost(ByVal hWind As IntPtr, ByVal bTop As Boolean)
        Dim hPos As Integer

        If bTop Then
            hPos = HWND_TOPMOST
        Else
            hPos = HWND_NOTOPMOST
        End If

        SetWindowPos(hWind, hPos, 0, 0, 0, 0, SWP_NOMOVE Or SWP_NOSIZE)
    End Sub

    ''' <summary>
    ''' Walks the top-level windows in z-order and returns the first visible one whose title,
    ''' compared without letter case, ends with strTitletext, or starts with it when CheckStartsWith
    ''' is True. Returns -1 as an IntPtr when nothing matches. At most 199 characters of each title
    ''' are read. Example: Data matches a title Sheet - Data in end mode, while sheet matches the
    ''' same title in start mode.
    ''' </summary>
    Public Function FindWindowByTitle(strTitletext As String, Optional CheckStartsWith As Boolean = False) As IntPtr
        Dim strListText As String
        Dim lngTextlen As Integer
        Dim hWndChild As IntPtr
        Dim FoundWnd As IntPtr
        On Error Resume Next
        FoundWnd = CType(-1, IntPtr)

        ' The desktop's first child is the topmost top-level window; GW_HWNDNEXT then steps down
        ' the z-order until GetWindow returns 0.
        hWndChild = GetWindow(GetDesktopWindow(), GW_CHILD)

        ' Repeat as long as we still find open windows
        ' ============================================
        Do While hWndChild <> 0

            ' Pumping messages during the scan keeps the caller's UI responsive; together with the
            ' sleep below, each inspected window costs at least one millisecond.
            DoEvents()
            ' Only search visible windows
            ' ============================
            If IsWindowVisible(hWndChild) = 0 Then
            Else

                ' Get the title text and its length
                ' =================================

                strListText = Space(200)
                lngTextlen = GetWindowText(hWndChild, strListText, 200)

                If lngTextlen > 0 Then
                    ' GetWindowText returns the number of characters copied, so the remaining
                    ' padding spaces are cut off before comparing.
                    strListText = Left(strListText, lngTextlen)
                    ' Compare the text at the end of the strings
                    ' ==========================================
                    If CheckStartsWith Then
                        If LCase(strListText).StartsWith(LCase(strTitletext)) Then
                            FoundWnd = hWndChild
                            Exit Do
                        End If
                    Else
                        ' An empty strTitletext makes Right return an empty string, so the first
                        ' visible window with any title matches; in start mode StartsWith of an
                        ' empty string is True as well.
                        If Right(LCase(strListText), Len(strTitletext)) = LCase(strTitletext) Then
                            FoundWnd = hWndChild
                            Exit Do
                        End If
                    End If
                End If
            End If
            hWndChild = GetWindow(hWndChild, GW_HWNDNEXT)
            DoEvents()
            Thread.Sleep(1)
        Loop

        Return FoundWnd
    End Function

    ''' <summary>
    ''' Reads the list view's window style and tests WS_HSCROLL (&amp;H100000) or WS_VSCROLL
    ''' (&amp;H200000), the bits Windows sets while the standard scroll bar is shown; any nonzero
    ''' result of the And counts as True.
    ''' </summary>
    Public Function LVScrollBarVisible(lv As ListView, CheckHScrollBar As Boolean) As Boolean
        Dim ret As Integer
        On Error Resume Next
        If CheckHScrollBar Then
            ' Get horizontal scroll bar state:
            ret = GetWindowLong(lv.Handle, -16)
            ' Check bit:
            If ret And &H100000 Then
                Return True
            Else
                Return False
            End If
        Else
            ' Get vertical scroll bar state:
            ret = GetWindowLong(lv.Handle, -16)
            ' Check bit:
            If ret And &H200000 Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

    ''' <summary>
    ''' Looks only at direct children whose type is exactly VScrollBar, not at derived types or
    ''' deeper levels, and returns the visibility of the first one found. Built-in scroll bars of a
    ''' scrolling control are not child controls, so they are never seen here.
    ''' </summary>
    Public Function IsScrollBarVisible(aControl As Control) As Boolean
        On Error Resume Next
        For Each aCtrl As Control In aControl.Controls
            If aCtrl.GetType() Is GetType(VScrollBar) Then
                Return aCtrl.Visible
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Hyphens stand in for colons so the result can be used in Windows file names; date and time
    ''' are separated by two spaces.
    ''' </summary>
    Public Function GetTimeStamp(Optional WithSeconds As Boolean = False) As String
        On Error Resume Next
        If WithSeconds Then
            Return VB.Format(Now(), "yyyy-MM-dd  HH-mm-ss")
        Else
            Return VB.Format(Now(), "yyyy-MM-dd  HH-mm")
        End If
    End Function

    ''' <summary>
    ''' Wraps Application.DoEvents so that an exception thrown by a message handler while pumping is
    ''' written to the debug output instead of reaching the caller; DebuggerStepThrough keeps the
    ''' debugger from stepping into it.
    ''' </summary>
    <DebuggerStepThrough()> Public Sub DoEvents()
        Try
            System.Windows.Forms.Application.DoEvents()
        Catch ex As Exception
            Debug.Print("! DoEvents: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Blocks the calling thread for 5 ms without pumping messages, so the UI does not react during
    ''' that time.
    ''' </summary>
    <DebuggerStepThrough()> Public Sub DoSleep()
        Try
            Thread.Sleep(5)
        Catch ex As Exception
            Debug.Print("! DoEvents: " & ex.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Does nothing when NumLock already has the requested state; otherwise one injected press and
    ''' release toggles it.
    ''' </summary>
    Public Sub SwitchNumLock(OnOff As Boolean)
        On Error Resume Next
        If OnOff Then
            If My.Computer.Keyboard.NumLock = True Then Exit Sub
        Else
            If My.Computer.Keyboard.NumLock = False Then Exit Sub
        End If
        keybd_event(VK_NUMLOCK, &H45, KEYEVENTF_EXTENDEDKEY Or 0, 0)
        keybd_event(VK_NUMLOCK, &H45, KEYEVENTF_EXTENDEDKEY Or KEYEVENTF_KEYUP, 0)
    End Sub

    ''' <summary>
    ''' Same toggle pattern as SwitchNumLock, applied to CapsLock.
    ''' </summary>
    Public Sub SwitchCapsLock(OnOff As Boolean)
        On Error Resume Next
        If OnOff Then
            If My.Computer.Keyboard.CapsLock = True Then Exit Sub
        Else
            If My.Computer.Keyboard.CapsLock = False Then Exit Sub
        End If
        keybd_event(VK_CAPSLOCK, &H45, KEYEVENTF_EXTENDEDKEY Or 0, 0)
        keybd_event(VK_CAPSLOCK, &H45, KEYEVENTF_EXTENDEDKEY Or KEYEVENTF_KEYUP, 0)
    End Sub

    ''' <summary>
    ''' Same toggle pattern as SwitchNumLock, applied to ScrollLock.
    ''' </summary>
    Public Sub SwitchScrollLock(OnOff As Boolean)
        On Error Resume Next
        If OnOff Then
            If My.Computer.Keyboard.ScrollLock = True Then Exit Sub
        Else
            If My.Computer.Keyboard.ScrollLock = False Then Exit Sub
        End If
        keybd_event(VK_SCROLL, &H45, KEYEVENTF_EXTENDEDKEY Or 0, 0)
        keybd_event(VK_SCROLL, &H45, KEYEVENTF_EXTENDEDKEY Or KEYEVENTF_KEYUP, 0)
    End Sub

    Public Function EscKey() As Boolean
        On Error Resume Next
    End Function
    ''' <summary>
    ''' Converts text of the form date[ time] into a Date. A date part with dots is read as
    ''' day.month.year; any other date part containing the UI culture's date separator goes through
    ''' Date.Parse. A time part after one space supplies hours and minutes, and seconds are always
    ''' 0. Errors are swallowed, so unparsable text returns whatever Datum last held, the default
    ''' Date when nothing was parsed.
    ''' </summary>
    Public Function MyDateToDate(strDate As String) As Date
        Dim Datum2
        Dim Datum As Date
        Dim datesep As String
        Dim timesep As String
        Dim s1 = Nothing, s2 = Nothing, s3 = Nothing

        On Error Resume Next
        'Trenner ermitteln
        datesep = Thread.CurrentThread.CurrentUICulture.DateTimeFormat.DateSeparator
        timesep = Thread.CurrentThread.CurrentUICulture.DateTimeFormat.TimeSeparator

        s1 = Split(strDate, " ")

        If s1(0).ToString.Contains(".") Then
            s2 = Split(s1(0), ".")
            Datum2 = s2(0)
            ' Example: pieces D, M and Y in this order become Y, M, D, the argument order New Date
            ' expects.
            s2(0) = s2(2)
            s2(2) = Datum2
        ElseIf s1(0).ToString().Contains(datesep) Then
            Datum = Date.Parse(s1(0))
            s2 = New Object() {Datum.Year, Datum.Month, Datum.Day}
        End If
        ' Only exactly two space-separated parts count as date plus time; with three or more parts
        ' only the date is used.
        If UBound(s1) = 1 Then
            If s1(1).ToString().Contains(":") Then
                s3 = Split(s1(1), ":")
            ElseIf s1(1).ToString.Contains(timesep) Then
                Datum = Date.Parse(s1(1))
                s3 = New Object() {Datum.Hour, Datum.Minute}
            End If
            ' Hours and minutes come from the first two colon pieces, so a seconds piece in the
            ' text is dropped.
            Datum = New Date(s2(0), s2(1), s2(2), s3(0), s3(1), 0)

        Else
            Datum = New Date(s2(0), s2(1), s2(2))

        End If
        Return Datum
    End Function

    ''' <summary>
    ''' After trimming spaces, a string whose first character is Chr(0) is returned as empty
    ''' regardless of what follows; nulls after other characters are kept.
    ''' </summary>
    Public Function MyTrim(aStr As String) As String
        ' replaces vbNullchar and space
        On Error Resume Next
        aStr = VB.Trim(aStr)
        If VB.Len(aStr) Then
            If VB.Asc(aStr) = 0 Then aStr = ""
        End If
        Return aStr
    End Function

    ''' <summary>
    ''' Nothing and empty input give an empty string, and whitespace-only input is returned
    ''' unchanged; otherwise exactly one backslash is ensured at the end, so C:\Data gives C:\Data\
    ''' and C:\Data\ stays as it is.
    ''' </summary>
    Public Function AddSlash(aPath As String) As String
        ' Adds a backslash if not there    
        On Error Resume Next
        If (aPath & "") = "" Then Return ""
        AddSlash = aPath
        If VB.Trim(aPath) = "" Then Exit Function
        If aPath.EndsWith("\") Then Exit Function
        AddSlash = aPath & "\"
    End Function
    ''' <summary>
    ''' Rebuilds the global title, command-bar and program-name texts for the current language and
    ''' edition flags; it returns no value and is called for these side effects. The edition suffix
    ''' follows a fixed precedence: Light, then Demo, then Gratis (promotion text when a licence
    ''' type is set), then Enterprise, then Pro. A network or single-user marker and txtVers follow.
    ''' DOCFile only gets a default name while it is still empty.
    ''' </summary>
    Public Function GetTitleText() As String
        On Error Resume Next
        txtTitel = "DranoNia " & IIf(CurrLang = eLangID.de, txtProgName_0, txtProgName_1)
        If LightVers Then
            txtTitel &= "/Light"
        Else
            If DemoVers Then
                txtTitel &= "/Testversion"
            Else
                If GratisVers Then
                    If LICInfos.strLICType <> "" Then
                        txtTitel &= IIf(CurrLang = eLangID.de, "/Sonderaktion", "/Promotions")
                    Else
                        txtTitel &= IIf(CurrLang = eLangID.de, "/Gratis", "/Free")
                    End If
                Else
                    If EnterpriseVers Then
                        txtTitel &= "/Enterprise"
                    Else
                        ' The InStr check keeps /Pro from appearing twice when the program name
                        ' already contains it.
                        If HasProVers And InStr(txtTitel, "/Pro") = 0 Then
                            txtTitel &= "/Pro"
                        End If
                    End If
                End If
            End If
        End If
        If NetVers Then
            txtTitel &= " (N)"
        Else
            If SingleUserVers Then
                txtTitel &= IIf(CurrLang = eLangID.de, " (E)", " (S)")
            End If
        End If
        txtTitel = txtTitel & " " & txtVers

        ' Collapses the doubled ampersand, which Windows Forms texts use for a literal &, into a
        ' single one in the title and program name.
        txtTitel = Replace(txtTitel, "&&", "&")
        txtCmdBar = IIf(CurrLang = eLangID.de, txtCmdBar_0, txtCmdBar_1)
        txtProgName = IIf(CurrLang = eLangID.de, txtProgName_0, txtProgName_1)
        txtProgName = Replace(txtProgName, "&&", "&")
        If DOCFile = "" Then
            DOCFile = IIf(CurrLang = eLangID.de, "Dokumentation", "Manual") & " DranoNia " & txtProgName & IIf(CurrLang = eLangID.de, " für ", " for ") & GetApplicationName()
        End If
    End Function

    ''' <summary>
    ''' Removes only one trailing backslash, so C:\Data\\ becomes C:\Data\; Nothing or empty input
    ''' gives an empty string.
    ''' </summary>
    Public Function SubSlash(strPath As String) As String
        ' removes the backslash at the end if there   
        On Error Resume Next
        If (strPath & "") = "" Then Return ""
        If strPath.EndsWith("\") Then
            SubSlash = VB.Left(strPath, VB.Len(strPath) - 1)
        Else
            SubSlash = strPath
        End If
    End Function

    ''' <summary>
    ''' Scans backwards to the last backslash and returns what follows it: C:\Data\a.txt gives
    ''' a.txt. A name without backslash comes back unchanged; when the only backslash is the first
    ''' character, as in \a.txt, or the path ends with a backslash, the result is empty.
    ''' </summary>
    Public Function FilenameOnly(strFName As String) As String
        ' Gives Filename without Path 
        Dim i As Integer
        FilenameOnly = ""
        If VB.InStr(strFName, "\") Then
            i = VB.Len(strFName)
            While VB.Mid(strFName, i, 1) <> "\" And i > 0
                i = i - 1
            End While
            If i = 1 Then Exit Function
            strFName = VB.Mid(strFName, i + 1)
        End If
        FilenameOnly = strFName
    End Function

    ''' <summary>
    ''' Cuts one trailing backslash, then returns everything before the last remaining backslash:
    ''' C:\USR\BIN gives C:\USR. Without any backslash the scan stops at position 1 and the result
    ''' is empty.
    ''' </summary>
    Public Function ParentDir(aPath As String) As String
        ' Gives the parent dir, e.g. ParentDir C:\USR returns: C:
        On Error Resume Next
        If VB.Right(aPath, 1) = "\" Then aPath = SubSlash(aPath)
        Dim i As Integer = VB.Len(aPath)
        While VB.Mid(aPath, i, 1) <> "\" And i > 1
            i = i - 1
            If Err.Number Then Exit While
        End While
        Return VB.Left(aPath, i - 1)
    End Function

    ''' <summary>
    ''' Without FromFolder the last part is returned, and a path without backslash comes back
    ''' unchanged, including a trailing backslash it had. With FromFolder parts are prepended from
    ''' the end, each followed by a backslash, until one equals FromFolder, so C:\test\datei with
    ''' test gives test\datei\; when FromFolder is not found, the whole path is rebuilt that way.
    ''' </summary>
    Public Function LastPathName(strPath As String, Optional FromFolder As String = "") As String
        ' Gives the last dir from a fully qualified Path
        ' if a FromFolder is given, the path is returned to this folder - not way down!
        ' e.g. LastPathName('C:\test\datei') = 'datei'
        ' e.g. LastPathName('C:\test\datei, 'test') = 'test\datei'
        Dim i As Integer
        Dim ret As String
        Dim pa As Object
        On Error Resume Next
        ret = strPath
        strPath = SubSlash(strPath) ' cut "\" at end
        If InStr(strPath, "\") = 0 Then Return (ret)
        pa = Split(strPath, "\")
        If FromFolder <> "" Then
            ret = ""
            For i = UBound(pa) To 0 Step -1
                ret = pa(i) & "\" & ret
                If pa(i) = FromFolder Then Exit For
            Next
        Else
            ret = pa(UBound(pa))
        End If
        If ret = "" Then ret = strPath
        Return ret
    End Function

    ''' <summary>
    ''' After cutting a trailing backslash, returns the text before the last backslash when that
    ''' backslash is beyond position 2: C:\USR\TEST gives C:\USR and C:\USR gives C:. A path without
    ''' backslash, or one like \USR, gives an empty string.
    ''' </summary>
    Public Function UpOneDir(aPath As String) As String
        ' Removes last dir from path, e.g. UPONEDIR('C:\USR\TEST') returns: C:\USR
        Dim i As Integer
        On Error Resume Next
        UpOneDir = ""
        aPath = SubSlash(aPath)
        i = VB.Len(aPath)
        While VB.Mid(aPath, i, 1) <> "\" And i > 1
            i = i - 1
        End While
        If i > 2 Then UpOneDir = VB.Left(aPath, i - 1)
    End Function

    ''' <summary>
    ''' Directory.CreateDirectory creates every missing level, so one call is enough for a deep
    ''' path. Blank input and existing folders give True at once; otherwise True needs both no
    ''' recorded error and the folder existing afterwards.
    ''' </summary>
    Public Function CreatePathDirs(strPath As String) As Boolean
        ' Creates Path if not there
        On Error Resume Next
        If Directory.Exists(SubSlash(strPath)) Or strPath.Trim() = "" Then Return True
        strPath = SubSlash(strPath)
        Directory.CreateDirectory(strPath)
        CreatePathDirs = VB.Err.Number = 0 And Directory.Exists(strPath)
    End Function

    ''' <summary>
    ''' Repeats the cut, so every trailing copy goes: abc;;; with ; gives abc, and only the end of
    ''' the string is touched.
    ''' </summary>
    Public Function CleanUpEnd(aStr As String, CleanUpWhat As String) As String
        ' Removes CleanUpWhat at end of aStr
        On Error Resume Next
        While aStr.EndsWith(CleanUpWhat)
            aStr = Left(aStr, Len(aStr) - Len(CleanUpWhat))
        End While
        CleanUpEnd = aStr
    End Function

    ''' <summary>
    ''' Example: Chr(0) &amp; ab &amp; Chr(0) &amp; Chr(0) gives ab with KillAtStartEnd and Chr(0)
    ''' &amp; ab with KillAtEnd. A string without any null is returned at once, and KillAll also
    ''' removes nulls inside the text.
    ''' </summary>
    Public Function KillNulls(aStr As String, Where As eKillNulls) As String
        ' Removes leading and/or ending Nulls from a string
        On Error Resume Next
        If Not aStr.Contains(vbNullChar) Then Return aStr
        If Where = eKillNulls.KillAll Then Return (Replace(aStr, vbNullChar, ""))
        If Where = eKillNulls.KillAtStart Or Where = eKillNulls.KillAtStartEnd Then
            ' Ordinal comparison is needed for Chr(0), because culture-sensitive StartsWith and
            ' EndsWith can treat it as ignorable and report a match for every string, which would
            ' cut real characters.
            While aStr.StartsWith(vbNullChar, StringComparison.Ordinal)
                aStr = Mid(aStr, 2)
            End While
        End If
        If Where = eKillNulls.KillAtEnd Or Where = eKillNulls.KillAtStartEnd Then
            While aStr.EndsWith(vbNullChar, StringComparison.Ordinal)
                aStr = Left(aStr, Len(aStr) - 1)
            End While
        End If

        Return aStr
    End Function

    ''' <summary>
    ''' Keeps every character for which Char.IsNumber is true, which besides 0-9 includes other
    ''' Unicode number characters such as superscript digits; a1b2 gives 12 and text without digits
    ''' gives an empty string.
    ''' </summary>
    Public Function NumbersOnly(aStr As String) As String
        ' Gives only the numbers within aStr
        On Error Resume Next
        Dim c As Char
        Dim ret As String = ""
        For Each c In aStr
            If Char.IsNumber(c) Then ret &= c
        Next
        Return ret
    End Function

    ''' <summary>
    ''' Takes the text before the first dot of My.Computer.Info.OSVersion, the major version number,
    ''' and converts it to Integer on return.
    ''' </summary>
    Public Function GetOSVersion() As Integer
        ' Gets the current Windows version (if possible)    
        '1.0 = Windows (1.0 or higher)
        '2.0 = Windows NT 3.51
        '3.0 = Windows NT 4.00
        '4.0 = Windows 95, Windows 98 or Windows NT 4.0
        '5.0 = Windows 2000/XP/2003
        On Error Resume Next
        Dim strOS = My.Computer.Info.OSVersion
        Return (Split(strOS, "."))(0)
    End Function

    ''' <summary>
    ''' Returns the number before the first dot of the host's Version text, or of this assembly's
    ''' version when no host object is set; Val turns text without leading digits into 0. -1 means
    ''' that reading the version raised an error.
    ''' </summary>
    Public Function GetApplicationVersion() As Integer
        On Error Resume Next
        Dim Vers As String
        If gobjApplication Is Nothing Then
            Vers = My.Application.Info.Version.ToString()
        Else
            Vers = gobjApplication.Version
        End If
        If Err.Number Then Return -1
        If InStr(Vers, ".") Then Vers = Left$(Vers, InStr(Vers, ".") - 1)
        GetApplicationVersion = Val(Vers)
        Err.Clear()
    End Function

    ''' <summary>
    ''' Maps the host's lower-cased Name to a fixed display name by the first matching substring in
    ''' the order shown. A name matching none, the empty name used when no host object is set, and
    ''' the value IDE set after an error all continue down the chain to gstrAppName and finally to
    ''' Office.
    ''' </summary>
    Public Function GetApplicationName() As String
        On Error Resume Next
        If gobjApplication Is Nothing Then
            GetApplicationName = ""
        Else
            GetApplicationName = LCase(gobjApplication.Name)
        End If
        If Err.Number Then GetApplicationName = "IDE"
        If InStr(GetApplicationName, "outlook") Then
            GetApplicationName = "Outlook"
        ElseIf InStr(GetApplicationName, "word") Then
            GetApplicationName = "Word"
        ElseIf InStr(GetApplicationName, "excel") Then
            GetApplicationName = "Excel"
        ElseIf InStr(GetApplicationName, "access") Then
            GetApplicationName = "Access"
        ElseIf InStr(GetApplicationName, "frontpage") Then
            GetApplicationName = "FrontPage"
        ElseIf InStr(GetApplicationName, "powerpoint") Then
            GetApplicationName = "PowerPoint"
        ElseIf gstrAppName <> "" Then
            GetApplicationName = gstrAppName
        Else
            GetApplicationName = "Office"
        End If
    End Function

    ' Works removes a middle part of a string if it would be too long for a certain width and replaces it with [...]
    Public Function AdjustedPath(str As String, ctrl As Control, Optional UseMaxWidth As Boolean = False, Optional UseFixedWidth As Integer = 0, Optional UseFont As Font = Nothing) As String
        ' Widths are pixel measurements from GetTextWidth with the font of ctrl; the available
        ' width is the control's MaximumSize width when UseMaxWidth is set, else UseFixedWidth
        ' when nonzero, else the control's current Width.
        Dim StrBreite As Integer
        Dim lLeft As Integer
        Dim lRight As Integer
        Dim OffsetNeeded As Integer = 0
        Dim WidthSections As Integer
        Dim redSTR As String
        Dim acString As String = "[...]"
        On Error Resume Next
        If UseMaxWidth Then
            WidthSections = ctrl.MaximumSize().Width
        Else
            If UseFixedWidth Then
                WidthSections = UseFixedWidth
                ' The temporary Label only carries UseFont for measuring; it is never shown or
                ' added to a form.
                ctrl = New Label()
                ctrl.Font = UseFont
            Else
                WidthSections = ctrl.Width()
            End If
        End If
        StrBreite = GetTextWidth(acString, ctrl)

        ' Example: a 20-character string that is too wide starts with 8 kept characters per side;
        ' each pass keeps one fewer on each side, first 7 + [...] + 7, then 6 + [...] + 6, until
        ' the text fits or a side would drop below one character, in which case the last shortened
        ' text is returned.
        If GetTextWidth(str, ctrl) + StrBreite > WidthSections - OffsetNeeded Then
            lLeft = Len(str) \ 2 - 2
            lRight = Len(str) \ 2 - 2

            redSTR = str
            While GetTextWidth(redSTR, ctrl) + StrBreite > WidthSections - OffsetNeeded
                lLeft -= 1

                lRight -= 1
                If lLeft < 1 Or lRight < 1 Then
                    Exit While
                End If

                ' Left and Right read the already shortened text, which still yields a prefix and
                ' suffix of the original, because the marker sits right after the first lLeft
                ' characters.
                redSTR = Left(redSTR, lLeft) & acString & Right(redSTR, lRight)

            End While

            Return redSTR

        Else
            Return str
        End If
    End Function
    ''' <summary>
    ''' Measures with a Graphics created from the control, which creates its window handle if
    ''' needed; MeasureString includes some padding, so the width is a little larger than the drawn
    ''' glyphs.
    ''' </summary>
    Function GetTextWidth(ByVal sStr As String, ByVal ctrl As Control) As Single
        Dim grWS As Graphics = ctrl.CreateGraphics
        Dim sizeWS As SizeF
        On Error Resume Next
        sizeWS = grWS.MeasureString(sStr, ctrl.Font)
        grWS.Dispose()
        grWS = Nothing
        GetTextWidth = sizeWS.Width
    End Function

    ''' <summary>
    ''' Same measurement as GetTextWidth, returning both width and height in pixels.
    ''' </summary>
    Public Function GetTextSizeF(ByVal sStr As String, ByVal ctrl As Control) As Drawing.SizeF
        Dim grWS As Graphics = ctrl.CreateGraphics
        On Error Resume Next
        GetTextSizeF = grWS.MeasureString(sStr, ctrl.Font)
        grWS.Dispose()
        grWS = Nothing
    End Function


    Public Sub TranslateControls(ByRef F As Control.ControlCollection, ByRef tt As ToolTip)
        Debug.Print("TranslateControls no longer supported, check your code...")
    End Sub

    Public Sub SetFormOptics(ByVal aForm As Form, ByVal WithTitle As Boolean, ByVal aParent As Object)
        ' Gives a form the common look of the add-in: the title is put before its own caption
        ' (aParent is Nothing in every call)
        On Error Resume Next
        If WithTitle Then aForm.Text = txtTitel & " · " & aForm.Text
    End Sub

    Public Sub SwitchControlsLanguage(ByVal aControl As Control, ByVal objResources As System.ComponentModel.ComponentResourceManager, ByVal tt As ToolTip)
        ' Applies the resources of the current UI language again to all child controls, by name
        Dim strTip As String
        On Error Resume Next
        For Each aSubControl As Control In aControl.Controls
            ' Resource keys are the control names, so a control renamed without matching resource
            ' entries keeps its old texts; ApplyResources reads the resources of the current UI
            ' culture.
            objResources.ApplyResources(aSubControl, aSubControl.Name)
            ' Tooltips are stored under the key Name.ToolTip; a missing entry returns Nothing and
            ' leaves the current tooltip as it is.
            strTip = objResources.GetString(aSubControl.Name & ".ToolTip")
            If strTip IsNot Nothing Then tt.SetToolTip(aSubControl, strTip)
            ' The recursion reaches controls nested in containers such as panels, group boxes and
            ' tab pages.
            SwitchControlsLanguage(aSubControl, objResources, tt)
        Next
    End Sub

    Public Sub SwitchRibbonLanguage(ByVal aRibbonCtrl As Object, ByVal objResources As System.ComponentModel.ComponentResourceManager)
        ' The same for a ribbon control and its sub-controls; their names are the fields of the
        ' add-in module that hold them (WithEvents fields start with "_")
        On Error Resume Next
        ' Searches all instance fields of the add-in module for the one holding this exact object
        ' and applies resources under that field's name; a ribbon control not held in any field
        ' gets no new texts.
        Dim objModule As Object = AddinModule.CurrentInstance
        For Each fi As FieldInfo In objModule.GetType().GetFields(BindingFlags.Instance Or BindingFlags.Public Or BindingFlags.NonPublic)
            If fi.GetValue(objModule) Is aRibbonCtrl Then objResources.ApplyResources(aRibbonCtrl, fi.Name.TrimStart("_"c))
        Next
        ' Controls is read late-bound; for an object without such a member the error is swallowed
        ' and the recursion ends at that object.
        For Each aSubCtrl As Object In aRibbonCtrl.Controls
            SwitchRibbonLanguage(aSubCtrl, objResources)
        Next
    End Sub

    Public Sub CenterControls(cMain As Control, cSub As Control)
        ' Sets the Top of cSub to vertically center of cMain
        On Error Resume Next
        ' Example: cMain.Top 10 and Height 30 with cSub.Height 20 gives Top 10 + 5 = 15; both
        ' controls need the same parent for their coordinates to be comparable.
        cSub.Top = cMain.Top + (cMain.Height - cSub.Height) \ 2
    End Sub

    Public Sub CenterControlinControl(cMain As Control, cSub As Control)
        ' Sets the Top of cSub to vertically center of cMain
        ' sets the Left of cSub to horizontally center of cMain
        On Error Resume Next
        cSub.Top = cMain.Top + (cMain.Height - cSub.Height) \ 2
        cSub.Left = cMain.Left + (cMain.Width - cSub.Width) \ 2
    End Sub

    ''' <summary>
    ''' Log stream pair shared by OpenLOG, WriteLOG, CloseLOG and the LOG viewers; Nothing means the
    ''' log is closed, and WriteLOG reopens it on demand.
    ''' </summary>
    Public fsLOG As FileStream
    Public sLOG As StreamWriter
    ''' <summary>
    ''' Opens AppDataPath &amp; LOGFile for appending and creates it when missing;
    ''' FileShare.ReadWrite lets other programs open the file while this stream stays open.
    ''' </summary>
    Public Sub OpenLOG()
        ' Opens ErrorLOG
        Dim strPath As String
        Dim strFName As String
        On Error Resume Next
        strPath = AppDataPath()
        strFName = strPath & LOGFile
        fsLOG = New FileStream(strFName, FileMode.Append, FileAccess.Write, FileShare.ReadWrite)
        sLOG = New StreamWriter(fsLOG)
        If VB.Err.Number Then MsgBox("Error opening LOG: " & VB.Err.Description, MsgBoxStyle.Critical, txtTitel)

    End Sub

    ''' <summary>
    ''' Lines starting with ! are always written, everything else only when DoProto is True. The
    ''' texts del, ^, - and ~ act as commands: del deletes the file silently, ^ writes 75 carets
    ''' plus an empty line, and - or ~ write 30 copies of themselves. Each line starts with the
    ''' current time in General Date format and stays buffered until WithFlush or CloseLOG.
    ''' </summary>
    Public Sub WriteLOG(strMsg As String, Optional WithFlush As Boolean = False)
        ' Writes Error to Log if ErrorLOG has been Opened    
        Dim ProblemMsg As Boolean = True
        Try
            ' ProblemMsg is always True, so the empty branch lets ! messages through while all
            ' other messages need DoProto.
            If strMsg.StartsWith("!") And ProblemMsg Then
            ElseIf Not DoProto Then
                Exit Sub
            End If
            If strMsg = "del" Then
                DeleteLOG(True)
                Exit Sub
            End If
            ' The first message written opens the log, so callers never need to call OpenLOG
            ' themselves.
            If fsLOG Is Nothing Then OpenLOG()
            If strMsg = "^" Then
                ' Example: ^ becomes a line of 75 carets followed by an extra line break, which
                ' leaves an empty line after it in the file.
                strMsg = StrDup(75, "^") & vbCrLf
            ElseIf strMsg = "-" Or strMsg = "~" Then
                strMsg = StrDup(30, strMsg)
            End If

            sLOG.WriteLine(VB.Format(Now(), "General Date") & " - " & strMsg)
            If WithFlush Then sLOG.Flush()
        Catch EX As Exception
            MsgBox("WriteLOG: " & EX.Message)
        End Try
    End Sub

    ''' <summary>
    ''' Flushes and releases both streams and sets them to Nothing, so DeleteLOG and CopyLOG can
    ''' work on the file and the next WriteLOG reopens it.
    ''' </summary>
    Public Sub CloseLOG()
        ' Close ErrorLOG
        On Error Resume Next
        If fsLOG Is Nothing Then Exit Sub

        sLOG.Flush()
        fsLOG.Flush()
        sLOG.Close()
        fsLOG.Close()
        sLOG.Dispose()
        sLOG = Nothing
        fsLOG.Dispose()
        fsLOG = Nothing
    End Sub

    ''' <summary>
    ''' The log is closed before Kill because the open stream holds the file, and reopened
    ''' afterwards so that logging continues into a new empty file. With BeQuiet False a missing
    ''' file is reported and the deletion must be confirmed first.
    ''' </summary>
    Public Sub DeleteLOG(BeQuiet As Boolean)
        ' Deletes ErrorLOG 
        Dim strPath As String
        Dim strFName As String
        Dim Str1 As String
        On Error Resume Next

        strPath = AppDataPath()
        strFName = strPath & LOGFile

        If Not File.Exists(strFName) Then
            If Not BeQuiet Then MsgBoxError(IIf(CurrLang = eLangID.de, "LOG-Datei nicht gefunden...", "LOG file not found..."), "", "")
            Exit Sub
        End If
        If Not BeQuiet Then
            Str1 = IIf(CurrLang = eLangID.de, "LOG-Datei wirklich löschen?", "Really delete LOG file?") & vbCrLf & vbCrLf & strFName
            If MsgBoxJN(Str1, eIcons.vbQuestion, "") = False Then Exit Sub
        End If
        CloseLOG()
        VB.Kill(strFName)
        OpenLOG()
        If Not BeQuiet Then PlayWave("SystemAsterisk", SND_ASYNC)
    End Sub

    ''' <summary>
    ''' Closes the log so that every buffered line is in the file, reads it whole, reopens the log
    ''' and puts the text on the clipboard. When the file is missing the log stays closed until the
    ''' next WriteLOG.
    ''' </summary>
    Public Sub CopyLOG()
        ' Copies content of ErrorLOG to the clipboard
        Dim strPath As String
        Dim strFName As String
        Dim fs As FileStream
        Dim sr As StreamReader
        Dim strSaveLOG As String
        On Error Resume Next
        CloseLOG()
        strPath = AppDataPath()
        strFName = strPath & LOGFile
        If Not File.Exists(strFName) Then
            MsgBoxError(IIf(CurrLang = eLangID.de, "LOG-Datei nicht gefunden...", "LOG file not found..."), "", "")
            Exit Sub
        End If
        fs = New FileStream(strFName, FileMode.Open, FileAccess.Read)
        sr = New StreamReader(fs)
        strSaveLOG = sr.ReadToEnd()
        sr.Close()
        OpenLOG()
        My.Computer.Clipboard.SetText(strSaveLOG)
        MsgBoxInfo(IIf(CurrLang = eLangID.de, "Inhalt aus LOG-Datei wurde in Zwischenablage kopiert...", "Contents of LOG file copied to clipboard..."), "", 0, Nothing, "")
    End Sub

    ''' <summary>
    ''' Flushes so that the viewer sees every line written so far, then hands the file to runURL,
    ''' which opens it with the application associated with its extension.
    ''' </summary>
    Public Sub NotepadLOG()
        ' To view LOG by using Notepad
        Dim strPath As String
        Dim strFName As String
        On Error Resume Next
        strPath = AppDataPath()
        strFName = strPath & LOGFile
        If Not File.Exists(strFName) Then
            MsgBoxError(IIf(CurrLang = eLangID.de, "LOG-Datei nicht gefunden...", "LOG file not found..."), "", "")
            Exit Sub
        End If
        If Not sLOG Is Nothing Then Call sLOG.Flush()
        If Not fsLOG Is Nothing Then Call fsLOG.Flush()
        runURL(strFName)
    End Sub

    ''' <summary>
    ''' Flushes the log, then opens its folder in Windows Explorer; the quotes keep a path with
    ''' spaces together on the command line.
    ''' </summary>
    Public Sub ExplorerLOG()
        ' To view LOG by using Windows Explorer   
        Dim strPath As String
        Dim strFName As String
        Dim pid As Integer
        On Error Resume Next
        strPath = AppDataPath()
        strFName = strPath & LOGFile
        If Not File.Exists(strFName) Then
            MsgBoxError(IIf(CurrLang = eLangID.de, "LOG-Datei nicht gefunden...", "LOG file not found..."), "", "")
            Exit Sub
        End If
        If Not sLOG Is Nothing Then Call sLOG.Flush()
        If Not fsLOG Is Nothing Then Call fsLOG.Flush()
        pid = Shell("explorer.exe " & Chr(34) & strPath & Chr(34), vbNormalFocus)
    End Sub

    ''' <summary>
    ''' Starts strURL through the shell with the open verb, so documents, folders, web and mailto
    ''' links go to their associated handlers; on failure it beeps and shows the error. With
    ''' WaitForExit the calling thread pumps messages until the process ends. When the shell hands
    ''' the request to an existing process, Process.Start returns Nothing and there is nothing to
    ''' wait for.
    ''' </summary>
    Public Sub runURL(strURL As String, Optional ProcWinStyle As System.Diagnostics.ProcessWindowStyle = ProcessWindowStyle.Maximized, Optional WaitForExit As Boolean = False)
        ' Runs a given URL
        Dim pStart As New ProcessStartInfo
        Dim p As Process

        On Error Resume Next
        With pStart
            .Verb = "open"
            .WindowStyle = ProcWinStyle
            .FileName = strURL
            .UseShellExecute = True
        End With
        p = Process.Start(pStart)
        If VB.Err.Number Then
            VB.Beep()
            VB.MsgBox("Fehler beim Aufruf von '" & strURL & "': " & VB.Err.Description, MsgBoxStyle.Exclamation, txtTitel)
        Else
            If WaitForExit Then
                ' Each pass pumps messages without sleeping, so the waiting thread keeps running
                ' at full speed until the process has exited.
                While p IsNot Nothing AndAlso Not p.HasExited
                    DoEvents()
                End While

            End If
        End If
    End Sub

    ''' <summary>
    ''' Passes name and flags straight to PlaySound without a module handle; errors are ignored and
    ''' the function result is never set, so it returns Nothing.
    ''' </summary>
    Public Function PlayWave(Optional lpszName As String = "SystemAsterisk", Optional dwFlags As Integer = SND_ASYNC) As Object
        On Error Resume Next
        PlaySound(lpszName, 0, dwFlags)

    End Function

    ''' <summary>
    ''' Adding SystemModal keeps the message box above all other windows when AsTopMost is set; a
    ''' given function name is shown in quotes.
    ''' </summary>
    Public Sub NochNicht(Optional strMsg As String = "", Optional AsTopMost As Boolean = False)
        ' MsgBox Temprorary Function noch nicht freigegeben...
        Dim flags As Integer = Microsoft.VisualBasic.MsgBoxStyle.Information
        On Error Resume Next
        If strMsg <> "" Then strMsg = "'" & strMsg & "'"
        If AsTopMost Then
            flags += Microsoft.VisualBasic.MsgBoxStyle.SystemModal
        End If
        Beep()
        MsgBox(IIf(CurrLang = eLangID.de, "Funktion " & strMsg & " noch nicht freigegeben...", "Function " & strMsg & " not available yet..."), flags, txtTitel)
    End Sub

    Public Sub MomentanNicht(Optional strMsg As String = "")
        ' MsgBox Temprorary Function momentan nicht freigegeben...
        On Error Resume Next
        If strMsg <> "" Then strMsg = "'" & strMsg & "'"
        VB.Beep()
        VB.MsgBox(IIf(CurrLang = eLangID.de, "Funktion " & strMsg & " momentan nicht freigegeben...", "Function " & strMsg & " currently not available..."), MsgBoxStyle.Information, txtTitel)
    End Sub

    ''' <summary>
    ''' A form shown with ShowDialog is not disposed when it closes, hence the explicit Dispose
    ''' after the dialog returns.
    ''' </summary>
    Public Sub ShowInfo()
        ' Shows the Infos about the application
        Dim FI As frmInfo
        On Error Resume Next
        FI = New frmInfo
        FI.ShowDialog()
        FI.Dispose()
    End Sub

    ''' <summary>
    ''' Looks for the documentation in this order: the per-user setting Doku, the same value in two
    ''' machine-wide registry keys (the second under WOW6432Node, where 32-bit settings live on
    ''' 64-bit Windows), and a file DOCFile with any extension in the program folder. The first
    ''' candidate that exists opens with runURL; otherwise a message points to the Start menu. Each
    ''' lookup is logged.
    ''' </summary>
    Public Sub ShowHelp()
        ' Shows the Help via UnivHelp
        Dim reghlp, strHelp As String
        Dim RegPath As String
        On Error Resume Next
        reghlp = "Doku"
        strHelp = GetSetting(txtApp, txtSect, reghlp, "")
        WriteLOG("HKCU/" & reghlp & ": " & IIf(strHelp = "", "???", strHelp))
        If strHelp = "" Then
            RegPath = "HKEY_LOCAL_MACHINE\Software\VB And VBA Program Settings\DranoNia\XlWFormelTools"
            ' Registry.GetValue returns Nothing when the key does not exist, and Visual Basic
            ' compares Nothing as equal to an empty string, so a missing key also leads to the
            ' next lookup.
            strHelp = My.Computer.Registry.GetValue(RegPath, reghlp, "")
            If strHelp = "" Then
                RegPath = "HKEY_LOCAL_MACHINE\Software\WOW6432Node\VB And VBA Program Settings\DranoNia\XlWFormelTools"
                strHelp = My.Computer.Registry.GetValue(RegPath, reghlp, "")
            End If
            WriteLOG("HKLM/" & reghlp & ": " & IIf(strHelp = "", "???", strHelp))
        End If

        ' Dir returns an empty string for a file that does not exist, so both an unset and a stale
        ' documentation path fall through to the program folder.
        If (strHelp & "") = "" Or Dir(strHelp & "") = "" Then
            Dim MsgStr1 As String
            Dim strPath As String

            strPath = AddSlash(AppDomain.CurrentDomain.BaseDirectory())
            WriteLOG("DOCFile: " & DOCFile)
            WriteLOG("strPath: " & strPath)
            WriteLOG("Dir$(strPath & DOCFile & '.*'): " & Dir(strPath & DOCFile & ".*"))
            ' DOCFile with a wildcard extension lets the documentation come in any file format;
            ' Dir returns only the file name of the first match, so the folder is prefixed below.
            strHelp = Dir(strPath & DOCFile & ".*")
            If strHelp = "" Or Dir(strPath & strHelp) = "" Then
                MsgStr1 = IIf(CurrLang = eLangID.de, "Sie finden eine Kurzanleitung zu diesem Add-In im Startmenü unter 'Programme-DranoNia'...", "You'll find a first steps documentation in 'Start-Programs-DranoNia'...")
                MsgBoxInfo(MsgStr1, "", 0, Nothing, "")
                Exit Sub
            Else
                strHelp = strPath & strHelp
            End If

        End If
        runURL(strHelp)
        VB.Err.Clear()
    End Sub

    ''' <summary>
    ''' Prefers the order document setting, opened through clsExecProg; when that fails (EPError)
    ''' the user may switch to the online shop. Without an order document the order URL setting is
    ''' opened, and without either a message tells where an order form can be found.
    ''' </summary>
    Public Sub ShowOrder()
        ' To order the AddIn
        Dim ResAns As MsgBoxResult
        Dim EP As New clsExecProg
        Dim MsgStr1 As String
        On Error Resume Next
        Dim strOrderDOC As String = GetSetting(txtApp, txtSect, "BestellDOC", "")
        Dim strOrderURL As String = GetSetting(txtApp, txtSect, "BestellURL", "")
        If strOrderDOC <> "" Then
            With EP
                .ProgName = ""
                .ProgParas = strOrderDOC
                .WinMode = ProcessWindowStyle.Maximized
                .ExecProg(False)
                If .EPError Then
                    Beep()
                    MsgStr1 = IIf(CurrLang = eLangID.de, _
                                  "Das Bestellformular (" & ExtOnly(strOrderDOC) & ") kann auf diesem System nicht angezeigt werden, weil die dazugehörende Anwendung nicht installiert ist - nutzen Sie statt dessen einfach die Online-Bestellung im Internet...", _
                                  "The order form (" & ExtOnly(strOrderDOC) & ") can't be displayed on this system, because the corresponding application can't be found - we'll use the internet online shop instead...")
                    ResAns = MsgBox(MsgStr1, MsgBoxStyle.OkCancel Or MsgBoxStyle.Information, txtTitel)
                    If ResAns = MsgBoxResult.Ok Then runURL("http://www.shop.example/bestellung/formel-tools")
                End If
            End With
            EP = Nothing
        Else
            If strOrderURL <> "" Then
                runURL(strOrderURL)
            Else
                MsgStr1 = IIf(CurrLang = eLangID.de, "Sie finden eine Bestellmöglichkeit zu diesem Add-In im Start-Menü unter 'Programme-DranoNia'...", "You'll find an order form in 'Start-Programs-DranoNia'...")
                VB.Beep()
                VB.MsgBox(MsgStr1, MsgBoxStyle.Information, txtTitel)
            End If
        End If
        VB.Err.Clear()
    End Sub

    ''' <summary>
    ''' Builds the per-user application data folder for this add-in, named after gstrAppName or
    ''' otherwise the host name, makes sure it exists and returns it with a trailing backslash, so
    ''' names like LOGFile can be appended directly. GetTitleText runs first to refresh the shared
    ''' title globals.
    ''' </summary>
    Public Function AppDataPath() As String
        ' Gets the users AppData path of the application
        On Error Resume Next
        GetTitleText()
        AppDataPath = AddSlash(System.Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData))
        If gstrAppName <> "" Then
            AppDataPath &= "DranoNia\" & gstrAppName & " Formel-Tools\"
        Else
            AppDataPath &= "DranoNia\" & GetApplicationName() & " Formel-Tools\"
        End If
        CreatePathDirs(AppDataPath)
        Return AppDataPath
    End Function

    ''' <summary>
    ''' Returns the same machine-wide folder as LICFilePath.
    ''' </summary>
    Public Function AllUsersPath() As String
        Return LICFilePath()
    End Function

    ''' <summary>
    ''' Like AppDataPath but under the machine-wide CommonApplicationData folder and always named
    ''' after gstrAppName, even when it is empty. After the concatenation the path is never empty,
    ''' so the folder is always created.
    ''' </summary>
    Public Function LICFilePath() As String
        ' supplies the path for the LIC file
        Dim AllUsersPath As String = ""
        On Error Resume Next
        GetTitleText()
        AllUsersPath = AddSlash(System.Environment.GetFolderPath(Environment.SpecialFolder.CommonApplicationData))
        AllUsersPath &= "DranoNia\" & gstrAppName & " Formel-Tools\"

        If AllUsersPath <> "" Then CreatePathDirs(AllUsersPath)
        Return AllUsersPath
    End Function

    ''' <summary>
    ''' Strips the folder like FilenameOnly, then everything from the last dot: C:\a\report.v1.txt
    ''' gives report.v1. A name whose last dot is its first character, such as .config, gives an
    ''' empty string, as does a path whose only backslash is at the start.
    ''' </summary>
    Public Function NameOnly(aFile As String) As String
        ' Gives the Filename without extension
        Dim i As Integer
        NameOnly = ""
        If VB.InStr(aFile, "\") Then
            i = VB.Len(aFile)
            While VB.Mid(aFile, i, 1) <> "\" And i > 0
                i = i - 1
            End While
            If i = 1 Then Exit Function
            aFile = VB.Mid(aFile, i + 1)
        End If
        If VB.InStr(aFile, ".") Then
            i = VB.Len(aFile)
            While VB.Mid(aFile, i, 1) <> "." And i > 0
                i = i - 1
            End While
            If i = 1 Then Exit Function
            aFile = VB.Left(aFile, i - 1)
            NameOnly = aFile
        Else
            NameOnly = aFile
        End If
    End Function

    ''' <summary>
    ''' Returns the text up to and including the last backslash: C:\a\b.txt gives C:\a\. Without a
    ''' backslash, or with the last one as the first character, the result is empty.
    ''' </summary>
    Public Function PathOnly(strPath As String) As String
        ' Gives the Path without filename
        Dim i As Integer
        PathOnly = ""
        If VB.InStr(strPath, "\") = 0 Then
        Else
            i = VB.Len(strPath)
            While VB.Mid(strPath, i, 1) <> "\" And i > 0
                i = i - 1
            End While
            If i > 1 Then PathOnly = VB.Left(strPath, i)
        End If
    End Function

    ''' <summary>
    ''' Returns the text after the last dot in upper case: archive.tar.gz gives GZ, and a name
    ''' ending in a dot gives an empty string; aStr is an Object, so any value convertible to text
    ''' is accepted.
    ''' </summary>
    Public Function ExtOnly(aStr As Object) As String
        ' Returns the file extension of the given filename
        On Error Resume Next
        ExtOnly = ""
        Dim i As Integer
        If VB.InStr(aStr, ".") = 0 Then Exit Function
        i = VB.InStrRev(aStr, ".")
        If i > 0 Then ExtOnly = VB.UCase(VB.Mid(aStr, i + 1))
    End Function
    Public Function NetworkDomainName() As String
        Dim instStr As String
        NetworkDomainName = "???"

        If My.Computer.Network.IsAvailable Then
            instStr = WindowsIdentity.GetCurrent.Name
            If InStr(instStr, "\") <> 0 Then
                NetworkDomainName = Left$(instStr, InStr(instStr, "\") - 1)
            End If
        Else
            NetworkDomainName = "Unknown domain"
        End If
    End Function
    ''' <summary>
    ''' Returns My.Computer.Name only while a network is available; otherwise a fixed text.
    ''' </summary>
    Public Function NetworkComputerName() As String
        ' Returns the name of this machine
        On Error Resume Next

        NetworkComputerName = "???"
        If My.Computer.Network.IsAvailable Then
            NetworkComputerName = My.Computer.Name()
        Else
            NetworkComputerName = "Unknown computer"
        End If
    End Function
    Public Function NetworkUserName() As String
        ' Returns the Username as loged into NetWork
        Dim instStr As String
        On Error Resume Next
        NetworkUserName = "???"
        If My.Computer.Network.IsAvailable Then
            instStr = WindowsIdentity.GetCurrent.Name
            If InStr(instStr, "\") <> 0 Then
                NetworkUserName = Mid(instStr, InStr(instStr, "\") + 1)
            End If
        Else
            NetworkUserName = "Unknown user"
        End If
    End Function

    ''' <summary>
    ''' Graying the Close entry of the form's system menu also disables the X in the title bar;
    ''' closing the form from code still works.
    ''' </summary>
    Public Sub DisableCloseButton(ByVal aForm As System.Windows.Forms.Form)
        ' Deaktiviert den Schließen-Button und das Kreuz Icon oben rechts   
        EnableMenuItem(GetSystemMenu(aForm.Handle, False), SC_CLOSE, MF_GRAYED)
    End Sub

    ''' <summary>
    ''' Sorts arrStrings(Low..High) in place by partitioning around the middle element; although the
    ''' array is passed ByVal, only the reference is copied, so the caller's array is sorted.
    ''' Comparisons go through Object and follow the project's Option Compare setting. Always
    ''' returns True. Example: c, a, b with pivot a swaps c and a; sorting c, b with pivot c then
    ''' gives a, b, c.
    ''' </summary>
    Public Function QuickSortStrings(ByVal arrStrings() As String, ByVal Low As Integer, ByVal High As Integer) As Boolean
        Dim itmIndex1 As Integer
        Dim itmIndex2 As Integer
        Dim itmMiddleValue As Object
        Dim itmExchangeHolder As Object

        If High <= Low Then
            'Do nothing
        Else
            ' IIRC, the following will (for our purposes here) decrease the chance
            ' that you will end up with a slow-sort.

            itmMiddleValue = arrStrings((Low + High) \ 2)

            itmIndex1 = Low
            itmIndex2 = High

            Do While (itmIndex1 <= itmIndex2)
                ' If both items are on the wrong side of the middle value, switch
                ' them over:
                If (arrStrings(itmIndex1) >= itmMiddleValue And arrStrings(itmIndex2) <= itmMiddleValue) Then
                    itmExchangeHolder = arrStrings(itmIndex1)
                    arrStrings(itmIndex1) = arrStrings(itmIndex2)
                    arrStrings(itmIndex2) = itmExchangeHolder

                    itmIndex1 += 1
                    itmIndex2 -= 1
                Else
                    If (arrStrings(itmIndex1) < itmMiddleValue) Then
                        itmIndex1 += 1
                    End If

                    If (arrStrings(itmIndex2) > itmMiddleValue) Then
                        itmIndex2 -= 1
                    End If
                End If
            Loop

            ' After the loop itmIndex2 lies before itmIndex1; everything up to itmIndex2 is no
            ' greater than the pivot and everything from itmIndex1 is no smaller, so the two
            ' ranges are sorted separately.
            QuickSortStrings(arrStrings, Low, itmIndex2)
            QuickSortStrings(arrStrings, itmIndex1, High)
        End If
        Return True
    End Function

    ''' <summary>
    ''' Uses the version of the executing assembly, which is the one containing this module, not the
    ''' host application's version.
    ''' </summary>
    Public Function GetBuild() As String
        ' Returns Version Info including build and revision
        On Error Resume Next
        Dim vsnpart, s1 As String
        Dim s2 As Version
        s2 = Reflection.Assembly.GetExecutingAssembly().GetName().Version
        vsnpart = s2.Major.ToString
        s1 = "v" & vsnpart
        vsnpart = s2.Minor.ToString
        s1 = s1 & "." & vsnpart
        vsnpart = s2.Build.ToString
        s1 = s1 & "." & vsnpart
        vsnpart = s2.Revision.ToString
        s1 = s1 & "." & vsnpart
        s2 = Nothing
        Return s1
    End Function

    ''' <summary>
    ''' Replaces each character from the list and every control character below a space with an
    ''' underscore: a:b?c gives a_b_c. Backslashes are replaced too, which is why FileSysPath splits
    ''' a path before calling this.
    ''' </summary>
    Public Function FileSysName(strFName As String) As String
        ' Replaces ':\/:+*?<>|" by _
        Dim i As Integer
        Dim strT1 As String = "\/:+*?<>|"""
        On Error Resume Next
        FileSysName = strFName
        For i = 1 To VB.Len(strFName)
            If (VB.InStr(strT1, VB.Mid(strFName, i, 1)) <> 0) Or (VB.Mid(strFName, i, 1) < " ") Then Mid$(strFName, i, 1) = "_"
        Next
        Return strFName
    End Function

    ''' <summary>
    ''' Cleans each backslash-separated segment with FileSysName and joins them again, so the
    ''' separators survive: a?b\c*d gives a_b\c_d.
    ''' </summary>
    Public Function FileSysPath(strPath As String) As String
        ' Removes/Replaces Illegal Chars from given string (used for create a path name)
        On Error Resume Next

        ' Make sure that path is cleaned up correct
        ' Put path in an Array ("/" as delimiters)
        ' clean up each member of the Array
        ' put it all back together and we are done
        '
        Dim ix As Integer
        Dim tmpPath As Object = Split(strPath, "\")

        For ix = 0 To UBound(tmpPath)
            tmpPath(ix) = FileSysName(tmpPath(ix))
        Next

        Return Join(tmpPath, "\")
    End Function
    ''' <summary>
    ''' Shows a save dialog and returns the chosen full path, or an empty string on cancel. With
    ''' strExt and no strFilter the filter becomes EXT-Dateien (*.EXT)|*.EXT, so csv gives
    ''' CSV-Dateien (*.CSV)|*.CSV, and an all-files entry is always appended. The target folder is
    ''' created beforehand so the dialog can open in it.
    ''' </summary>
    Public Function SaveFile(strTitle As String, strPath As String, strFName As String,
                            Optional strExt As String = "", Optional strFilter As String = "") As String
        ' Simplifies SaveFileDialog calls
        Dim SaveFileDialog1 As SaveFileDialog = New SaveFileDialog()
        Dim aDR As System.Windows.Forms.DialogResult
        On Error Resume Next
        SaveFile = ""
        strExt = UCase$(strExt)
        With SaveFileDialog1
            .Title = strTitle
            If strExt <> "" Then
                .DefaultExt = strExt
                .AddExtension = True
            End If
            If strFilter = "" And strExt <> "" Then strFilter = strExt & "-Dateien (*." & strExt & ")|*." & strExt
            If strFilter <> "" Then strFilter = strFilter & "|"
            strFilter = strFilter & "Alle Dateien (*.*)|*.*"
            .Filter = strFilter
            .FilterIndex = 0
            If Not Directory.Exists(strPath) Then CreatePathDirs(strPath)
            .InitialDirectory = strPath
            .FileName = FilenameOnly(strFName)
            .AutoUpgradeEnabled = True

            If Not NativeIWin32 Is Nothing Then
                aDR = .ShowDialog(NativeIWin32)
            Else
                ' Control.FromHandle returns Nothing for a window that Windows Forms did not
                ' create in this process, such as the host's main window.
                aDR = .ShowDialog(Control.FromHandle(GetActiveWindow()))
            End If
            If aDR = DialogResult.OK Then SaveFile = .FileName
        End With
        SaveFileDialog1 = Nothing
    End Function

    ''' <summary>
    ''' Returns the chosen folder, or an empty string on cancel; the dialog starts at strPath.
    ''' </summary>
    Public Function OpenFolder(strTitle As String, strPath As String, Optional blnNewFolder As Boolean = False) As String
        Dim dlgInit As FolderBrowserDialog = New FolderBrowserDialog()
        On Error Resume Next
        OpenFolder = ""
        With dlgInit
            .Description = strTitle
            .SelectedPath = strPath
            .ShowNewFolderButton = blnNewFolder
            If .ShowDialog() = DialogResult.OK Then OpenFolder = .SelectedPath
        End With
        dlgInit = Nothing
    End Function

    ''' <summary>
    ''' Shows an open dialog for one file and returns its full path as an Object holding a String,
    ''' or an empty string on cancel. The filter is built as in SaveFile, except that the all-files
    ''' text follows CurrLang and a strFilter already ending in | gets no second separator.
    ''' ValidateNames False lets names the dialog cannot validate still be returned.
    ''' </summary>
    Public Function OpenFile(strTitle As String, strPath As String, strFName As String,
                                Optional strExt As String = "", Optional strFilter As String = "") As Object
        ' Simplifies OpenFileDialog calls
        Dim dlgInit As OpenFileDialog = New OpenFileDialog()
        On Error Resume Next
        ' This is a process-wide static setting: from here on Windows Forms no longer raises an
        ' error when a control is used from a thread other than its own.
        Control.CheckForIllegalCrossThreadCalls = False
        OpenFile = ""
        strExt = UCase$(strExt)
        With dlgInit
            .Reset()
            .Title = strTitle
            If strExt <> "" Then
                .DefaultExt = strExt
                .AddExtension = True
            End If

            If strFilter = "" And strExt <> "" Then strFilter = strExt & "-Dateien (*." & strExt & ")|*." & strExt
            If strFilter <> "" And Not strFilter.EndsWith("|") Then strFilter = strFilter & "|"
            strFilter = strFilter & IIf(CurrLang = eLangID.de, "Alle Dateien", "All files") & " (*.*)|*.*"
            .Filter = strFilter
            .FilterIndex = 0
            .Multiselect = False
            .SupportMultiDottedExtensions = True
            .ValidateNames = False     ' kein überprüfen, darf gar nicht erst funktionieren
            If strPath <> "" Then .InitialDirectory = strPath
            If strFName <> "" Then .FileName = FilenameOnly(strFName)
            If .ShowDialog() = DialogResult.OK Then OpenFile = .FileName
        End With
        dlgInit = Nothing
    End Function

    ''' <summary>
    ''' Waits about dblSecs seconds by pumping messages until Now passes the end time, so the UI
    ''' stays responsive and event handlers can run meanwhile. The 1/86400 second added to the start
    ''' is only about 12 microseconds, and the wait can only be as precise as the system clock.
    ''' </summary>
    Public Sub Delay(dblSecs As Double)
        Dim T As Date
        Dim S As Date
        Dim U As Date
        On Error Resume Next
        S = Now()
        S.AddSeconds(1 / 86400)
        S = Now()
        U = S.AddSeconds(1 / 86400)
        T = U.AddSeconds(dblSecs)
        While Now() <= T
            Application.DoEvents()
        End While
    End Sub

    ''' <summary>
    ''' Replaces every pixel of the image in place with a gray of weighted brightness 0.33 R + 0.59
    ''' G + 0.11 B; theImage must really be a Bitmap. Example: R = G = B = 100 gives 33 + 59 + 11 =
    ''' 103. The weights add up to 1.03, so bright pixels exceed 255 and are clamped, and a result
    ''' of 0 becomes 255, turning pure black white. Per-pixel GetPixel and SetPixel calls make this
    ''' slow on large images.
    ''' </summary>
    Public Sub MakeGrayScale(ByRef theImage As System.Drawing.Image)
        On Error Resume Next
        Const sngRedToGray As Double = 0.33
        Const sngGreenToGray As Double = 0.59
        Const sngBlueToGray As Double = 0.11
        Dim cColor As New System.Drawing.Color
        Dim lColor As Integer
        Dim lGray As Integer
        Dim x As Integer
        Dim y As Integer

        If theImage Is Nothing Then Exit Sub

        Dim theBitmap As System.Drawing.Bitmap = theImage
        For y = 0 To theBitmap.Height() - 1
            For x = 0 To theBitmap.Width() - 1
                cColor = theBitmap.GetPixel(x, y)

                ' RGB packs red into the low byte, green into the second and blue into the third,
                ' which the Mod and \ expressions below take apart again.
                lColor = RGB(cColor.R, cColor.G, cColor.B)
                'Determine the gray level
                lGray = CInt(sngRedToGray * (lColor Mod 256) + _
                             sngGreenToGray * ((lColor \ 256) Mod 256) + _
                             sngBlueToGray * ((lColor \ 65536) Mod 256))

                If lGray <= 0 Then lGray = 255
                If lGray > 255 Then lGray = 255
                cColor = System.Drawing.Color.FromArgb(lGray, lGray, lGray)
                If cColor = System.Drawing.Color.Black Then cColor = System.Drawing.Color.Magenta
                theBitmap.SetPixel(x, y, cColor)

            Next x
        Next y
    End Sub

    ''' <summary>
    ''' Encodes the UTF-8 bytes of the text as Base64; Nothing and empty text both give an empty
    ''' string.
    ''' </summary>
    Public Function StrToBase64(aStr As String) As String
        If (aStr & "") = "" Then Return ""
        Return Convert.ToBase64String(System.Text.Encoding.UTF8.GetBytes(aStr))

    End Function

    ''' <summary>
    ''' Inverse of StrToBase64; input that is not valid Base64 throws a FormatException to the
    ''' caller.
    ''' </summary>
    Public Function StrFromBase64(aStr As String) As String
        Return System.Text.Encoding.UTF8.GetString(Convert.FromBase64String(aStr))
    End Function

    ''' <summary>
    ''' XORs each character code with aValue; applying the same aValue again restores the text for
    ''' characters whose codes fit in one byte. Asc and Chr work in the system ANSI code page.
    ''' </summary>
    Public Function Encr(X As String, aValue As Byte) As String
        ' Encrypts any string
        Dim I As Integer

        For I = 1 To VB.Len(X)
            Mid(X, I, 1) = VB.Chr(VB.Asc(VB.Mid(X, I, 1)) Xor aValue)
        Next
        Return X
    End Function

    ''' <summary>
    ''' Encrypts the UTF-8 bytes of strText with DES in the provider's default CBC mode and PKCS7
    ''' padding and returns Base64. The key is the UTF-8 encoding of the first 8 characters of
    ''' strEncrKey; DES needs exactly 8 key bytes, so a shorter key or one with multi-byte
    ''' characters throws and the result is Nothing. byKey is the initialization vector, and Decrypt
    ''' must use the same one.
    ''' </summary>
    Public Function Encrypt(ByVal strText As String, ByVal strEncrKey As String) As String
        ' Does encrypt an given string via given key; Nothing when that fails
        Dim byKey() As Byte = {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0} ' Nur 8 Zeichen erlaubt!!!
        If (strText & "") = "" Then Return ""
        Try
            Dim inputByteArray() As Byte = Encoding.UTF8.GetBytes(Microsoft.VisualBasic.Left(strEncrKey, 8))
            Dim inputStr() As Byte = Encoding.UTF8.GetBytes(strText)
            ' Create a new DES Key.
            Dim objdesMd5 As New System.Security.Cryptography.DESCryptoServiceProvider()
            Dim objMemStrm As New System.IO.MemoryStream()
            Dim csStream As New CryptoStream(objMemStrm, objdesMd5.CreateEncryptor(inputByteArray, byKey), CryptoStreamMode.Write)
            csStream.Write(inputStr, 0, inputStr.Length)
            csStream.FlushFinalBlock()
            Encrypt = Convert.ToBase64String(objMemStrm.ToArray())
        Catch ex As Exception
            Encrypt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Reverses Encrypt under the same key rules; a wrong key or altered text normally fails the
    ''' padding check on FlushFinalBlock and gives Nothing. The size given to byTemp from
    ''' Len(strText) does not matter, because the decoded array replaces it.
    ''' </summary>
    Public Function Decrypt(ByVal strText As String, ByVal sDecrKey As String) As String
        ' Does decrypt an given string via given key; Nothing when that fails
        Dim byKey() As Byte = {&H0, &H0, &H0, &H0, &H0, &H0, &H0, &H0}
        Dim byTemp(Len(strText)) As Byte
        Dim strDestinStr As System.Text.Encoding
        If (strText & "") = "" Then
            Decrypt = ""
            Exit Function
        End If
        Try
            Dim byDESKey() As Byte = Encoding.UTF8.GetBytes(Microsoft.VisualBasic.Left(sDecrKey, 8))
            Dim alg As New System.Security.Cryptography.DESCryptoServiceProvider()
            byTemp = Convert.FromBase64String(strText)

            Dim objMemoryStream As New System.IO.MemoryStream()
            Dim objCryptoStream As New CryptoStream(objMemoryStream, alg.CreateDecryptor(byDESKey, byKey), CryptoStreamMode.Write)
            objCryptoStream.Write(byTemp, 0, byTemp.Length)
            objCryptoStream.FlushFinalBlock()
            strDestinStr = System.Text.Encoding.UTF8
            Decrypt = strDestinStr.GetString(objMemoryStream.ToArray())
        Catch ex As Exception
            Decrypt = Nothing
        End Try
    End Function

    ''' <summary>
    ''' Builds a Soundex-style code: the first character in upper case, then up to three digits for
    ''' the consonant groups B F P V = 1, C G J K Q S X Z = 2, D T = 3, L = 4, M N = 5, R = 6,
    ''' padded with zeros to four characters. Example: ROBERT gives R163 and BOB gives B100. Only
    ''' upper-case letters are coded, other characters are skipped, and empty input gives 0000.
    ''' </summary>
    Public Function SX(strIn As String) As String
        ' Transliteration
        Dim strT, strT2 As String
        Dim intStellen, lngSollWert, lngIst, intUmsetzvar As Integer
        Dim i, ix, iy As Integer
        Dim strOut As String = ""

        intStellen = VB.Len(strIn)

        ' Stops after four code characters or at the end of the input, so letters beyond that
        ' point are never read.
        While Not (i = 4 Or ix = intStellen)
            ix = ix + 1
            strT = VB.Mid(strIn, ix, 1)

            Select Case strT
                Case "B", "F", "P", "V" : iy = 1
                Case "C", "G", "J", "K", "Q", "S", "X", "Z" : iy = 2
                Case "D", "T" : iy = 3
                Case "L" : iy = 4
                Case "M", "N" : iy = 5
                Case "R" : iy = 6
                Case "A", "E", "I", "O", "U", "Y" : iy = -1
                Case Else : iy = -2
            End Select

            If ix = 1 Then
                strOut = VB.UCase(strT)
                i = i + 1
                lngIst = iy : intUmsetzvar = 0
            Else
                ' A digit is added when its group differs from the last coded one or a vowel came
                ' in between; H, W and other characters (iy = -2) neither add nor reset, so
                ' letters of one group around them count once. Example: PFISTER gives P236,
                ' because F repeats the group of the first letter P.
                If iy > 0 And (iy <> lngIst Or intUmsetzvar = 1) Then
                    strOut = strOut & VB.Format(iy, "#")
                    i = i + 1
                    lngIst = iy : intUmsetzvar = 0
                ElseIf iy = -1 Then
                    intUmsetzvar = 1
                End If
            End If
        End While

        If i < 4 Then
            strT2 = VB.StrDup(4 - i, "0")
            strOut = strOut & strT2
        End If

        Return strOut
    End Function

    ''' <summary>
    ''' Searches depth-first by Name through the late-bound Controls collections and returns the
    ''' first match, or Nothing when none is found; every visited name is written to the debug
    ''' output. Objects without Controls raise an error that is ignored, which ends the search in
    ''' that branch.
    ''' </summary>
    Public Function FindControl(aControl As Object, aName As String) As Object
        Dim CV As Object
        Dim SubCV As Object
        On Error Resume Next
        For Each CV In aControl.Controls
            Debug.Print(CV.name)
            If CV.Name = aName Then Return CV
            SubCV = FindControl(CV, aName)
            If SubCV IsNot Nothing Then Return SubCV
        Next
    End Function
    ''' <summary>
    ''' Returns one entry per line that is not blank; lines holding only whitespace are skipped, all
    ''' others are kept untrimmed. The True argument lets the reader detect the encoding from a
    ''' byte-order mark, which reads back the UTF-16 files written by SaveArrayList. A missing file
    ''' or any read error gives an empty list.
    ''' </summary>
    Public Function LoadArrayList(strFName As String) As ArrayList
        ' Loads ArrayList from file strFName
        Dim list As ArrayList
        Dim sr As StreamReader
        Dim Line As String
        Try
            If Not File.Exists(strFName) Then
                Return New ArrayList
            End If

            sr = New StreamReader(strFName, True)

            list = New ArrayList

            Do
                Line = sr.ReadLine()
                If Line Is Nothing Then
                    Exit Do
                End If

                If Trim(Line) <> "" Then
                    list.Add(Line)
                End If

            Loop

            sr.Close()
            Return list
        Catch ex As Exception
            Debug.Write(ex.ToString, "LoadArrayList")
            Return New ArrayList
        End Try
    End Function
    ''' <summary>
    ''' Overwrites strFName with the text of each item on its own line in UTF-16 with a byte-order
    ''' mark; on error the writer is closed before the exception is rethrown, so the file is not
    ''' left open.
    ''' </summary>
    Public Sub SaveArrayList(strFName As String, ByRef list As ArrayList)
        ' Save ArrayList in file strFName; an error is passed on to the caller
        Dim sw As StreamWriter = Nothing
        Try
            sw = New StreamWriter(strFName, False, System.Text.Encoding.Unicode)
            Dim li As String

            For Each li In list
                sw.WriteLine(li.ToString)
            Next

            sw.Close()

        Catch ex As Exception
            Debug.Write(ex.ToString, "SaveArrayList")
            If sw IsNot Nothing Then sw.Close()
            Throw
        End Try
    End Sub
    ''' <summary>
    ''' Proves writability by creating test.tmp in the folder, writing one byte and deleting it; a
    ''' missing folder and any exception, such as denied access, give False. An existing test.tmp in
    ''' that folder is overwritten and removed.
    ''' </summary>
    Public Function IsDirWriteable(strPath As String) As Boolean
        Dim aFile As FileStream
        Try
            If Not Directory.Exists(strPath) Then
                IsDirWriteable = False
                Exit Function
            End If
            Dim strFName = AddSlash(strPath) & "test.tmp"
            aFile = New FileStream(strFName, FileMode.OpenOrCreate, FileAccess.Write, FileShare.None)
            aFile.WriteByte(CByte(99))
            aFile.Close()
            aFile.Dispose()
            aFile = Nothing
            File.Delete(strFName)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reads the whole file; without ec the reader uses UTF-8 and switches only when a byte-order
    ''' mark names another encoding. On error a message box is shown and an empty string is
    ''' returned.
    ''' </summary>
    Public Function LoadTextFile(strFName As String, Optional ByRef tb As TextBox = Nothing, Optional ec As System.Text.Encoding = Nothing) As String
        Dim ret As String
        ret = ""
        Try
            Dim sr As StreamReader
            If ec IsNot Nothing Then
                sr = New StreamReader(strFName, ec)
            Else
                sr = New StreamReader(strFName)
            End If
            Dim list = sr.ReadToEnd()
            sr.Close()
            ret = list
        Catch ex As Exception
            VB.Beep()
            VB.MsgBox("LoadTextFile: " & ex.Message, MsgBoxStyle.Exclamation, "Problem:")
            Exit Try

        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Deletes an existing file first, then writes strData; without ec the writer uses UTF-8
    ''' without a byte-order mark. The deletion runs outside the Try, so a file that cannot be
    ''' deleted raises an error to the caller instead of showing the message box. Returns True only
    ''' when writing completed.
    ''' </summary>
    Public Function SaveTextFile(strData As String, strFName As String,
                                    Optional ec As System.Text.Encoding = Nothing) As Boolean
        ' Save Textfile in file strFName
        Dim sw As StreamWriter
        Dim ret As Boolean = False
        If File.Exists(strFName) Then VB.Kill(strFName)
        Try
            If ec IsNot Nothing Then
                sw = New StreamWriter(strFName, True, ec)
            Else
                sw = New StreamWriter(strFName)
            End If

            sw.Write(strData)
            sw.Close()
            ret = True

        Catch ex As Exception
            VB.MsgBox("SaveTextFile: " & ex.Message & vbCrLf & vbCrLf & strFName, MsgBoxStyle.Exclamation, "Problem:")
            Exit Try
        End Try
        Return ret
    End Function

    ''' <summary>
    ''' Concatenates the hexadecimal ANSI codes with no separators or padding: AB gives 4142, and a
    ''' code below 16 adds only one digit.
    ''' </summary>
    Public Function NameToHex(aName As String) As String
        ' Returns the hex codes of all characters of aName
        Dim ret As String = ""
        Dim i As Long
        On Error Resume Next
        For i = 1 To VB.Len(aName)
            ret &= VB.Hex(VB.Asc(VB.Mid(aName, i, 1)))
        Next i
        Return ret
    End Function

    ''' <summary>
    ''' Returns the Monday that starts ISO 8601 week nWeek of nYear. January 4 always lies in week
    ''' 1; n turns DayOfWeek (Sunday 0) into an ISO weekday from Monday 1 to Sunday 7, so going back
    ''' n - 1 days reaches that week's Monday. Example: when January 4 is a Sunday, n = 7 and week 1
    ''' starts on December 29 of the year before. Week numbers past the last week roll into the next
    ''' year.
    ''' </summary>
    Public Function CalendarWeek(nWeek As Integer, nYear As Integer) As Date

        ' First Monday of the first calendar week remains to
        ' be determined:
        Dim d1 As Date = New Date(nYear, 1, 4)     ' Thursday in same week as first Monday in Jan.
        Dim n As Integer = (CInt(d1.DayOfWeek) + 6) Mod 7 + 1
        Dim d2 As Date = d1.AddDays(1 - n)     ' First Monday of the year!
        ' Now add all full weeks to this Monday:
        Return d2.AddDays((nWeek - 1) * 7)
    End Function
    ''' <summary>
    ''' Returns the year of the ISO week followed by its two-digit number as text. Dates on or after
    ''' the Monday of next year's week 1 belong to week 01 of the next year; dates before this
    ''' year's week 1 take the week of December 28 of the year before, which always lies in that
    ''' year's last ISO week.
    ''' </summary>
    Public Function DateToWeek(dDate As Date) As String
        'Ermittelt aus einem übergebenden Datum die entsprechende Kalenderwoche
        Dim Jahresanfang, Silvestertag, Datum As Date
        Jahresanfang = CalendarWeek(1, dDate.Year)
        Silvestertag = CalendarWeek(1, dDate.Year + 1)
        If dDate >= Silvestertag Then
            Return (dDate.Year + 1) & "01"
        ElseIf dDate < Jahresanfang Then
            Datum = New Date(dDate.Year - 1, 12, 28)
            Return (dDate.Year - 1) & DatePart(DateInterval.WeekOfYear, Datum, FirstDayOfWeek.Monday, FirstWeekOfYear.FirstFourDays)
        Else
            ' Whole weeks since the Monday of week 1, plus one: a date 15 days after it gives 15 \
            ' 7 + 1 = 3, formatted as 03.
            Return (dDate.Year) & VB.Format(dDate.Subtract(Jahresanfang).Days \ 7 + 1, "00")
        End If
    End Function
    ''' <summary>
    ''' Returns a two-element array with the Monday and the Sunday of the given ISO week. For week
    ''' 53 it first applies the ISO rule that only years beginning or ending on a Thursday have 53
    ''' weeks, and otherwise returns Nothing, with a message box when ShowError is True; no other
    ''' week number is checked.
    ''' </summary>
    Public Function DateRangeWeek(Year As Integer, WeekNumber As Integer, Optional ShowError As Boolean = False) As Date()
        'Ermittelt die Anfangs- und Enddaten der angegebenen Kalenderwoche
        Dim Jahresanfang, Silvestertag As Date
        Dim OffsetDay As Integer
        Dim RangeDays(1) As Date
        Jahresanfang = New Date(Year, 1, 1)
        Silvestertag = New Date(Year, 12, 31)
        Select Case WeekNumber
            Case 53
                If (Jahresanfang.DayOfWeek <> DayOfWeek.Thursday And Silvestertag.DayOfWeek <> DayOfWeek.Thursday) Then
                    If ShowError = True Then
                        MsgBox("This year hasn't got 53 weeks according to ISO 8601", vbCritical, "ISO 8601")
                    End If
                    Exit Function
                End If
        End Select
        ' Moves January 1 to the Monday of week 1: back to the Monday of its own week when it
        ' falls on Monday to Thursday, since that week holds the year's first Thursday, and
        ' forward to the next Monday otherwise. Example: a Friday gets +3 and a Sunday (DayOfWeek
        ' 0) gets +1.
        Select Case Jahresanfang.DayOfWeek
            Case 1 : OffsetDay = 0
            Case 2 : OffsetDay = -1
            Case 3 : OffsetDay = -2
            Case 4 : OffsetDay = -3
            Case 5 : OffsetDay = 3
            Case 6 : OffsetDay = 2
            Case 0 : OffsetDay = 1
        End Select
        Jahresanfang = DateAdd(DateInterval.Day, OffsetDay, Jahresanfang)
        RangeDays(0) = DateAdd(DateInterval.WeekOfYear, (WeekNumber - 1), Jahresanfang)
        RangeDays(1) = RangeDays(0).AddDays(6)
        DateRangeWeek = RangeDays
    End Function
    ''' <summary>
    ''' Same calculation as CalendarWeek, with errors ignored so that an invalid year returns the
    ''' default Date.
    ''' </summary>
    Function DateFromWeek(nWeek As Integer, nYear As Integer) As Date

        ' First Monday of the first calendar week remains to
        ' be determined:
        On Error Resume Next
        Dim d1 As Date = New Date(nYear, 1, 4)     ' Thursday in same week as first Monday in Jan.
        Dim n As Integer = (CInt(d1.DayOfWeek) + 6) Mod 7 + 1
        Dim d2 As Date = d1.AddDays(1 - n)     ' First Monday of the year!
        ' Now add all full weeks to this Monday:
        Dim d3 As Date = d2.AddDays((nWeek - 1) * 7)
        Return d3
    End Function

    ''' <summary>
    ''' Gives the same week as DateToWeek, with a | between year and week so callers can split the
    ''' two parts.
    ''' </summary>
    Function WeekFromDate(theDate As Date) As String
        Dim Jahresanfang, Datum, Silvestertag As Date
        On Error Resume Next
        Jahresanfang = DateFromWeek(1, theDate.Year)
        Silvestertag = DateFromWeek(1, theDate.Year + 1)
        If theDate >= Silvestertag Then
            WeekFromDate = (theDate.Year + 1) & "|" & "01"
        ElseIf theDate < Jahresanfang Then
            Datum = New Date(theDate.Year - 1, 12, 28)
            WeekFromDate = (theDate.Year - 1) & "|" & DatePart(DateInterval.WeekOfYear, Datum, FirstDayOfWeek.Monday, FirstWeekOfYear.FirstFourDays)
        Else
            WeekFromDate = (theDate.Year) & "|" & VB.Format(theDate.Subtract(Jahresanfang).Days \ 7 + 1, "00")
        End If
    End Function

    ''' <summary>
    ''' DatePart with FirstFourDays can report 53 for late-December days that ISO counts as week 1
    ''' of the next year. For results above 52 the date one week later is checked, and if that is
    ''' week 2 the result becomes 1; a real week 53 keeps its number, because the week after it is
    ''' week 1.
    ''' </summary>
    Public Function WOY(MyDate As Date) As Integer
        ' Ermittelt Wochennumer (eigener Algorithmus) 
        ' Achtung: liefert im Jahreswechsel ggf. falsches Ergebnis
        ' Deshalb bitte besser die Function WeekFromDate(theDate As Date) verwenden, welche ein korrektes Ergebnis liefert   
        Dim Result As Integer
        Result = DatePart("ww", MyDate, Microsoft.VisualBasic.FirstDayOfWeek.Monday, FirstWeekOfYear.FirstFourDays)
        If Result > 52 Then
            ' Wechsel des Jahresdatums
            MyDate = DateAdd(DateInterval.Day, 7, MyDate)
            If DatePart("ww", MyDate, Microsoft.VisualBasic.FirstDayOfWeek.Monday, FirstWeekOfYear.FirstFourDays) = 2 Then
                Result = 1
            End If
        End If
        WOY = Result

    End Function

    ''' <summary>
    ''' Pins o just long enough to read its address and frees the handle again before returning;
    ''' pinning only works for objects with a blittable layout, and other objects make
    ''' GCHandle.Alloc throw an ArgumentException.
    ''' </summary>
    Function VarPtr(ByVal o As Object) As IntPtr
        Dim obj As GCHandle = GCHandle.Alloc(o, GCHandleType.Pinned)
        Dim ptr As IntPtr = obj.AddrOfPinnedObject
        obj.Free()
        Return ptr
    End Function
    ''' <summary>
    ''' Removes every occurrence of strItem and every empty item from a delimited list: a;b;;c;b
    ''' with item b and delimiter ; gives a;c. The final trim cuts one character, which matches a
    ''' delimiter of one character.
    ''' </summary>
    Public Function DeleteItem(strFrom As String, strItem As String, strDelimiter As String) As String
        ' DeleteItem löscht ein Item    
        Dim i As Integer
        Dim newStr As String = ""
        Dim tmp1 As Object
        On Error Resume Next
        tmp1 = Split(strFrom, strDelimiter)
        For i = 0 To UBound(tmp1)
            If tmp1(i) <> "" And tmp1(i) <> strItem Then
                newStr = newStr & tmp1(i) & strDelimiter
            End If
        Next
        If newStr <> "" Then newStr = Left(newStr, Len(newStr) - 1)
        Return newStr
    End Function
    ''' <summary>
    ''' Opens the shop's catalog page for the given product code through runURL, so the default
    ''' browser shows it.
    ''' </summary>
    Public Sub ShowINetInfos(strProduktcode As String)
        ' Zeigt Infos über unsere Produkte aus Internet an   
        Dim strINetBefehl As String
        On Error Resume Next
        strINetBefehl = "http://www.shop.example/katalog/" & strProduktcode
        runURL(strINetBefehl)
        DoEvents()
        Err.Clear()
    End Sub

    ''' <summary>
    ''' Shows a message box with custom buttons and acts on the returned button number: in mail mode
    ''' 1 requests information; otherwise 1 opens ordering and 2 the product page. In an Outlook
    ''' host the request becomes a saved mail item created through the host's MAPI namespace,
    ''' elsewhere a mailto link opens the default mail program.
    ''' </summary>
    Public Sub InfoProVersion(Optional strAddMsg As String = "", Optional ByMail As Boolean = False, Optional strInfos As String = "")
        ' Gibt Infos zur ProVersion oder gibt Möglichkeit Kontaktmail zu schicken   
        Dim Ret As Integer
        Dim strMessage As String = ""
        Dim strButtons As Object
        Dim nButtons As Integer
        On Error Resume Next
        If strAddMsg <> "" Then strMessage = (strAddMsg & vbCrLf & vbCrLf)
        If ByMail Then
            strButtons = IIf(CurrLang = eLangID.de, New Object() {"Infos anfordern", "OK"}, New Object() {"Get infos", "OK"})
            nButtons = 2
            strMessage &= IIf(CurrLang = eLangID.de, _
                      "Einige Zusatzfunktionen stehen Ihnen in vollem Umfang erst in der Pro-Version des Add-Ins zur Verfügung. Klicken Sie auf 'Infos anfordern', um weitere Infomationen zur Pro-Version anzufordern...", _
                      "Some additonal functions are only available in the Pro version of this add in. Click on 'Get infos' to get more infos about the Pro version by mail... ")
        Else
            strButtons = IIf(CurrLang = eLangID.de, New Object() {"Bestellung", "Infos", "OK"}, New Object() {"Order", "Infos", "OK"})
            nButtons = 3
            strMessage &= IIf(CurrLang = eLangID.de, _
                "Einige Zusatzfunktionen stehen Ihnen in vollem Umfang erst in der Pro-Version des Add-Ins zur Verfügung. Klicken Sie auf 'Bestellung', um die Pro-Version zu bestellen oder auf 'Infos', um weitere Informationen zur Pro-Version im Internet abzurufen...", _
                "Some additonal functions are only available in the Pro version of this add in. Click on 'Order' to order the Pro version or on 'Infos' to get more infos about the Pro version... ")

        End If

        Ret = MsgBoxEx(strMessage, strButtons, eIcons.vbExclamation, 0, 0, False, txtTitel, strInfos, "", -1, -1, 0, Nothing)
        DoEvents()
        If ByMail Then
            If Ret = 1 Then
                Dim objExpMail As Object
                If GetApplicationName() = "Outlook" Then
                    objExpMail = gobjApplication.GetNamespace("MAPI").GetDefaultFolder(4).Items.Add()
                    With objExpMail
                        .To = "kundenservice@shop.example"
                        .Subject = "Pro-Version DranoNia " & Replace(txtProgName, "&", "+") & " für " & GetApplicationName() & "..."
                        .Body = vbCrLf & "Bitte senden Sie mir weitere Informationen!"
                        ' The item is only saved, not displayed; the message after it tells the
                        ' user to complete and send it, because the host cannot show the item
                        ' while a dialog is open.
                        .Save()
                    End With
                    objExpMail = Nothing
                    VB.Beep()
                    VB.MsgBox("Outlook kann keine Nachrichten zur Bearbeitung anzeigen, wenn ein Dialog geöffnet ist - Anforderung wurde im Postausgang bzw. in den Entwürfen abgelegt. Bitte wie gewünscht komplettieren und senden...", MsgBoxStyle.Information, txtTitel)

                Else
                    runURL("mailto:kundenservice@shop.example?subject=Pro-Version DranoNia " & Replace(txtProgName, "&", "+") & " für " & GetApplicationName() & "...&body=Bitte senden Sie mir weitere Informationen!")
                End If
            End If
        Else
            If Ret = 1 Then
                runURL("http://www.shop.example/bestellung/formel-tools-pro")
            ElseIf Ret = 2 Then
                ShowINetInfos(txtProdCodePro)
            End If
        End If
        DoEvents()
        Err.Clear()
    End Sub

    ''' <summary>
    ''' Returns True only when every check passes in turn: the value is a date, contains no
    ''' digit-dot-digit pattern such as 1.5, has no date part, and is not an hour from 13 to 23
    ''' followed by an AM or PM marker. On every other path the result stays False.
    ''' </summary>
    Function IsTime(ByVal Time As Object) As Boolean
        '-- Returns True if Time is in Military (24 hour) Time Format --
        On Error Resume Next
        If IsDate(Time) Then
            If Not Time Like "*#*.*#*" Then
                If Fix(CDate(Time)) = 0 Then
                    If Not Time Like "1[3-9]*[aApP]*" Then
                        If Not Time Like "2[0-3]*[aApP]*" Then
                            IsTime = True
                        End If
                    End If
                End If
            End If
        End If
    End Function
    ''' <summary>
    ''' Each component becomes two upper-case hex digits, with a leading zero when needed: 255, 8, 0
    ''' gives #FF0800.
    ''' </summary>
    Public Function RGBToHTMLColor(R As Byte, G As Byte, B As Byte) As String
        ' From RGB value to HTML color string (#RRGGBB) with leading zeros
        Dim sR, sG, sB As Object
        On Error Resume Next
        sR = VB.Hex(R)
        If VB.Len(sR) < 2 Then sR = "0" & sR
        sG = VB.Hex(G)
        If VB.Len(sG) < 2 Then sG = "0" & sG
        sB = VB.Hex(B)
        If VB.Len(sB) < 2 Then sB = "0" & sB
        RGBToHTMLColor = "#" & sR & sG & sB
    End Function
    ''' <summary>
    ''' strAddInData holds display name, ProgID prefix and catalog code separated by |. The host's
    ''' COM add-ins are searched for ProgID prefix &amp; .AddInModule, compared in lower case, and
    ''' each connected match is started through its late-bound OBVATORunAddIn method. When none was
    ''' started, the user is offered the catalog page. Returns True only when a call was made
    ''' without an exception.
    ''' </summary>
    Public Function SwitchToAddIn(ByVal strAddInData As String) As Boolean
        ' Von VBAAPI entnommen zum Umschalten von einem AddIn zum nächsten
        Dim bSwitched As Boolean
        Dim Ret As Integer
        Dim cai As Object
        Dim strZweig As String
        Dim Found As Boolean
        Dim strNames As Object = Nothing
        Try
            '         See whether the AddIn is in Collection
            '         --------------------------------------
            strNames = Split(strAddInData, "|")
            strZweig = strNames(1) & ".AddInModule"
            strZweig = strZweig.ToLower()
            Debug.Print(strZweig)
            Found = True
            For Each cai In gobjApplication.COMAddIns()
                Debug.Print(cai.ProgId.ToLower())
                If cai.ProgId.ToLower() = strZweig And cai.Connect Then
                    bSwitched = True
                    cai.Object.OBVATORunAddIn()
                End If
            Next
            Debug.Print(vbCrLf)
        Catch ex As Exception
            Found = False
            bSwitched = False
        Finally
            ' Finally also runs after an exception, so the offer appears as well when the split
            ' data or the host's add-in list could not be read.
            If Not bSwitched Then
                Ret = MsgBoxEx("Das Add-In '" & strNames(0) & "' wurde nicht gefunden - möchten Sie weitere Informationen dazu anzeigen und es ggf. herunterladen und installieren?", {"Webseite aufrufen", "Zurück zu " & GetApplicationName()}, eIcons.vbExclamation, 0, 0, False, "Wechseln zu einem anderen Add-In:", "", "", -1, -1, 0, Nothing)
                If Ret = 1 Then
                    runURL("http://www.shop.example/katalog/" & strNames(2))
                End If
            End If
        End Try
        Return Found And bSwitched
    End Function

    ''' <summary>
    ''' The three button functions read the high bit of GetAsyncKeyState, which shows the button
    ''' state at the moment of the call, independent of the message queue.
    ''' </summary>
    Public Function LeftButton() As Boolean
        Return (GetAsyncKeyState(VK_LBUTTON) And &H8000) <> 0
    End Function

    Public Function RightButton() As Boolean
        Return (GetAsyncKeyState(VK_RBUTTON) And &H8000) <> 0
    End Function

    Public Function MiddleButton() As Boolean
        Return (GetAsyncKeyState(VK_MBUTTON) And &H8000) <> 0
    End Function
    ''' <summary>
    ''' Kills the timer first so that the scheduled click happens only once, then sends a right
    ''' click at the current cursor position.
    ''' </summary>
    Public Sub SchedMouseclickTimerProc(hWnd As IntPtr, uMsg As Integer, idEvent As IntPtr, dwTime As Integer)
        KillTimer(hWndTimer, idTimer)
        RightClick()
    End Sub

    ''' <summary>
    ''' Schedules one right click about 20 ms later with a window timer on hWnd; the callback
    ''' arrives through the message loop of the thread owning hWnd, so that thread must pump
    ''' messages. Calling again before the timer fires replaces the pending timer, because the id is
    ''' fixed.
    ''' </summary>
    Public Sub SchedMouseClick(hWnd As IntPtr)
        hWndTimer = hWnd
        SetTimer(hWndTimer, idTimer, 20, SchedMouseclickTimer)
    End Sub
    Public Function GetCurrentX() As Integer
        Dim P As POINTAPI
        GetCursorPos(P)
        GetCurrentX = P.X
    End Function

    Public Function GetCurrentY() As Integer
        Dim P As POINTAPI
        GetCursorPos(P)
        GetCurrentY = P.Y
    End Function

    Public Function GetMousePos() As Integer
        ' Gets the current mouse position in screen-coord.
        ' Koordinatensystem ist aber Pixel und nicht Twips!
        Dim myX As Integer
        Dim myY As Integer

        myX = GetCurrentX()
        myY = GetCurrentY()
    End Function


    ''' <summary>
    ''' Down and up are sent back to back at the current cursor position, so the click lands on
    ''' whatever window lies under the cursor.
    ''' </summary>
    Public Sub LeftClick()
        ' Performs a left click

        LeftDown()
        LeftUp()

    End Sub

    Public Sub LeftDown()
        ' Presses the left mouse button.
        mouse_event(MOUSEEVENTF_LEFTDOWN, 0, 0, 0, 0)
    End Sub

    Public Sub LeftUp()
        ' Releases the left mouse button.
        mouse_event(MOUSEEVENTF_LEFTUP, 0, 0, 0, 0)
    End Sub

    Public Sub MiddleClick()
        ' Performs a middle click

        MiddleDown()
        MiddleUp()
    End Sub

    Public Sub MiddleDown()
        ' Presses the middle mouse button.
        mouse_event(MOUSEEVENTF_MIDDLEDOWN, 0, 0, 0, 0)
    End Sub

    Public Sub MiddleUp()
        ' Releases the middle mouse button.
        mouse_event(MOUSEEVENTF_MIDDLEUP, 0, 0, 0, 0)
    End Sub

    ''' <summary>
    ''' Relative moves sent with mouse_event are scaled by the user's pointer speed and acceleration
    ''' settings, so the cursor need not move exactly xMove and yMove pixels.
    ''' </summary>
    Public Sub MoveMouse(ByVal xMove As Integer, ByVal yMove As Integer)
        ' Moves the mouse relative to the current position.
        mouse_event(MOUSEEVENTF_MOVE, xMove, yMove, 0, 0)
    End Sub

    Public Sub RightClick()
        ' Performs a right click
        RightDown()
        RightUp()
    End Sub

    Public Sub RightDown()
        ' Presses the right mouse button.    
        mouse_event(MOUSEEVENTF_RIGHTDOWN, 0, 0, 0, 0)
    End Sub

    Public Sub RightUp()
        ' Releases the right mouse button.
        mouse_event(MOUSEEVENTF_RIGHTUP, 0, 0, 0, 0)
    End Sub
    ''' <summary>
    ''' Signature of the native timer callback that SetTimer receives through its delegate
    ''' parameter.
    ''' </summary>
    Public Delegate Sub dSchedMouseclickTimerProc(hWnd As IntPtr, uMsg As Integer, idEvent As IntPtr, dwTime As Integer)
    ' Held here, so that the callback lives as long as the timer that calls it
    Private ReadOnly SchedMouseclickTimer As dSchedMouseclickTimerProc = AddressOf SchedMouseclickTimerProc

    ''' <summary>
    ''' Window the scheduled timer was set on, kept so that the callback can kill that same timer.
    ''' </summary>
    Public hWndTimer As IntPtr
    ''' <summary>
    ''' Fixed timer id, so each window has at most one pending scheduled click.
    ''' </summary>
    Private Const idTimer As Integer = 777
End Module
