<Assembly: Xunit.CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Joins the real add-in to the Excel stand-in as the example host does, with fresh settings and
''' files, and answers the dialogs it opens: a queued answer for the form that shows, else a
''' message box is noted and closed with its first button.
''' </summary>
Public Class Host
    Implements IDisposable

    Public Const Book As String = "name Umsatz =Tabelle1!$B$2:$B$4
name Satz =0.19
name Leer =Tabelle1!$A$9
sheet Tabelle1
A1 'Artikel
B1 'Netto
A2 'Tisch
B2 100
C2 =B2*1.19 -> 119
B3 50
C3 =B3*1.19 -> 59.5
B4 20
C4 =B4*1.19 -> 23.8
B5 =SUM(Umsatz) -> 170
D1 #2026-12-16#
chart Diagramm 1
series =SERIES(Tabelle1!$B$1,Tabelle1!$A$2:$A$4,Mappe.xlsx!Umsatz,1)
sheet Tabelle2
A1 5
"

    Public ReadOnly App As New Excel.Application
    Public ReadOnly Addin As AddinModule
    ''' <summary>The prompts of the message boxes that showed, in order.</summary>
    Public ReadOnly Shown As New List(Of String)
    Private ReadOnly Answers As New Queue(Of KeyValuePair(Of Type, Action(Of Form)))
    Private ReadOnly Handled As New HashSet(Of Form)
    Private WithEvents Watch As New Timer With {.Interval = 30}

    Public Sub New()
        Me.New(Book)
    End Sub

    Public Sub New(workbook As String, ParamArray settings() As String)
        If GetAllSettings("DranoNia", "XlWFormelTools") IsNot Nothing Then DeleteSetting("DranoNia")
        Dim dir = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), "DranoNia")
        If IO.Directory.Exists(dir) Then IO.Directory.Delete(dir, True)
        For i = 0 To settings.Length - 1 Step 2
            SaveSetting("DranoNia", "XlWFormelTools", settings(i), settings(i + 1))
        Next
        Dim file = IO.Path.GetTempFileName()
        IO.File.WriteAllText(file, workbook)
        ' A new session, as Excel starts one, with no options changed yet.
        MustUpdate = False
        Addin = New AddinModule
        Addin.Connect(App)
        App.Workbooks.Open(file)
        ' The licence check runs on its own thread and says that no licence file was found.
        Dim until = Now.AddSeconds(20)
        While Addin.bgwInitLICCheck.IsBusy AndAlso Now < until
            For Each f In OpenForms().Where(Function(x) x.GetType().Name = "MessageBoxForm")
                If Handled.Add(f) Then Note(f)
                f.BeginInvoke(New MethodInvoker(AddressOf f.Close))
            Next
            Threading.Thread.Sleep(20)
        End While
        Watch.Start()
    End Sub

    Private Shared Function OpenForms() As List(Of Form)
        Return Application.OpenForms.Cast(Of Form)().Where(Function(f) f.Visible).ToList()
    End Function

    Private Sub Note(f As Form)
        If TypeOf f Is frmMsgBoxEx Then
            Shown.Add(CType(f, frmMsgBoxEx).lblPrompt.Text)
        Else
            Dim fi = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
            Shown.Add(If(fi IsNot Nothing, CStr(fi.GetValue(f)), f.Text))
        End If
    End Sub

    ''' <summary>Answers the next dialog of type T that shows.</summary>
    Public Sub Answer(Of T As Form)(act As Action(Of T))
        Answers.Enqueue(New KeyValuePair(Of Type, Action(Of Form))(GetType(T), Sub(f) act(CType(f, T))))
    End Sub

    ''' <summary>Answers the next message box with button n.</summary>
    Public Sub Press(n As Integer, Optional checkBox As Boolean = False)
        Answer(Of frmMsgBoxEx)(Sub(f)
                                   f.cbDontShow.Checked = checkBox
                                   CType(f.Controls("btn" & n), Button).PerformClick()
                               End Sub)
    End Sub

    ''' <summary>Answers the next input box with the text, or with Cancel for Nothing.</summary>
    Public Sub Type(text As String)
        Answer(Of frmInpBoxEx)(Sub(f)
                                   f.txtInput.Text = text
                                   If text Is Nothing Then f.btnCancel.PerformClick() Else f.btnOK.PerformClick()
                               End Sub)
    End Sub

    Private Sub Watch_Tick(sender As Object, e As EventArgs) Handles Watch.Tick
        For Each f In OpenForms()
            If Not Handled.Add(f) Then Continue For
            ' Without a window manager no window is activated: the test does it.
            f.GetType().GetMethod("OnActivated", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(f, {EventArgs.Empty})
            If TypeOf f Is frmMsgBoxEx OrElse f.GetType().Name = "MessageBoxForm" Then Note(f)
            ' The answer runs from the dialog's message loop, where the dialogs it opens are answered too.
            Dim act As Action(Of Form) = Sub(x) x.Close()
            If Answers.Count > 0 AndAlso Answers.Peek().Key.IsInstanceOfType(f) Then
                act = Answers.Dequeue().Value
            ElseIf TypeOf f Is frmMsgBoxEx Then
                act = Sub(x) CType(x, frmMsgBoxEx).btn1.PerformClick()
            End If
            ' Without the caller's context, so that a culture the answer sets stays set.
            Using Threading.ExecutionContext.SuppressFlow()
                f.BeginInvoke(act, f)
            End Using
        Next
    End Sub

    ''' <summary>Types the file's path into the file dialog and opens it.</summary>
    Public Shared Sub ChooseFile(d As Form, path As String)
        d.Controls.OfType(Of ComboBox)().First(Function(c) c.DropDownStyle = ComboBoxStyle.DropDown).Text = path
        d.Controls.OfType(Of Button)().First(Function(b) b.Text = "Open").PerformClick()
    End Sub

    Public Sub SelectCells(address As String)
        App.ActiveSheet.Range(address).Select()
    End Sub

    Public Function Cell(address As String) As Excel.Range
        Return App.ActiveSheet.Range(address)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        Watch.Stop()
        Addin.Disconnect()
    End Sub
End Class
