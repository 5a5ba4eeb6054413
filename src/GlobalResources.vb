' Reads the saved language setting, applies it as the thread and application culture, and builds
' the resource manager that grStr uses to look up strings in that culture. InitGlobalResources
' must run before grStr; until then grStr has no manager and returns nothing.
Imports System.Globalization
Imports System.Reflection
Imports System.Resources
Imports System.Threading

Module GlobalResources
    Dim ci As CultureInfo
    Dim rm As ResourceManager
    Private LCShort As String = "de"

    Public Sub InitGlobalResources()
        ' Errors are skipped, so a bad saved culture name leaves the earlier culture unchanged and
        ' the remaining steps still run.
        On Error Resume Next
        CurrLang = CInt(GetSetting(txtApp, txtSect, "CurrLang", "0"))
        LangCode = GetSetting(txtApp, txtSect, "LangCode", "de-DE")
        LCShort = Left(LangCode, 2)
        System.Threading.Thread.CurrentThread.CurrentCulture = New System.Globalization.CultureInfo(LangCode)
        System.Threading.Thread.CurrentThread.CurrentUICulture = New System.Globalization.CultureInfo(LangCode)
        Global.DordaNex.My.Application.ChangeUICulture(LangCode)
        Global.DordaNex.My.Application.ChangeCulture(LangCode)
        ci = New System.Globalization.CultureInfo(LangCode)

        ' Takes the text before the first dot, so "App.Main" gives the base name
        ' "App.GlobalResources".
        Dim strT As String = Left(gstrProgID, InStr(gstrProgID, ".") - 1)
        rm = New ResourceManager(strT & ".GlobalResources", Assembly.GetExecutingAssembly())

    End Sub

    Public Function grStr(strResName As String, _
            Optional ByVal strPara1 As String = "", _
            Optional ByVal strPara2 As String = "", _
            Optional ByVal strPara3 As String = "") As String
        On Error Resume Next
        Dim str As String

        str = rm.GetString(strResName, ci)
        If str <> "" Then
            ' Only non-empty arguments replace their marker, so an empty argument leaves its "~n"
            ' in the text.
            If strPara1 <> "" Then str = Replace(str, "~1", strPara1)
            If strPara2 <> "" Then str = Replace(str, "~2", strPara2)
            If strPara3 <> "" Then str = Replace(str, "~3", strPara3)
            If str.Contains("|") Then str = Replace(str, "|", vbNewLine)
        End If

        grStr = str
    End Function

End Module
