' Stand-in for Microsoft.Office.Interop.Excel, Excel's object model, which no registry serves.
' A plain, in-memory Excel with the members that the add-in and the example host call. It does not
' calculate: a formula cell keeps the value last calculated, as read from the workbook file. What
' it can work out from the cells (used range, formula cells, precedents, circular references,
' intersections, offsets) it does for real. Workbooks.Open and Workbook.SaveAs read and write the
' plain-text workbook file described in ExcelFile.vb.
Imports System.Globalization
Imports System.Text.RegularExpressions

Namespace Microsoft.Office.Interop.Excel

    Public Enum XlApplicationInternational
        xlDecimalSeparator = 3
    End Enum

    Public Enum XlCellType
        xlCellTypeFormulas = -4123
    End Enum

    Public Enum XlColorIndex
        xlColorIndexAutomatic = -4105
    End Enum

    Public Interface _Application
    End Interface

    Public Class Application
        Implements _Application

        Public Event WorkbookActivate(Wb As Workbook)
        Public Event WindowActivate(Wb As Workbook, Wn As Object)
        Public Event WorkbookBeforePrint(Wb As Workbook, ByRef Cancel As Boolean)

        Public ReadOnly Property Workbooks As New Workbooks(Me)
        Public ReadOnly Property CommandBars As New CommandBars(Me)
        Public ReadOnly Property AddIns As New List(Of Object)
        Public ReadOnly Property COMAddIns As New List(Of COMAddIn)
        Public ReadOnly Property Name As String = "Microsoft Excel"
        Public ReadOnly Property Version As String = "16.0"
        ''' <summary>
        ''' EnableEvents, DisplayAlerts, ScreenUpdating and Iteration are only stored: events are
        ''' raised and nothing changes whatever they hold. In Excel, EnableEvents set to False stops
        ''' application events.
        ''' </summary>
        Public Property EnableEvents As Boolean = True
        Public Property DisplayAlerts As Boolean = True
        Public Property ScreenUpdating As Boolean = True
        Public Property Iteration As Boolean
        ''' <summary>Not Excel's own: True while the user edits a cell (the host sets it).</summary>
        Public Property CellEditMode As Boolean

        Public ReadOnly Property ActiveWorkbook As Workbook
            Get
                Return Workbooks.Active
            End Get
        End Property

        Public ReadOnly Property ActiveSheet As Worksheet
            Get
                Return ActiveWorkbook?.ActiveSheet
            End Get
        End Property

        Public ReadOnly Property Selection As Object
            Get
                Return ActiveSheet?.Selection
            End Get
        End Property

        Public ReadOnly Property ActiveCell As Range
            Get
                Return ActiveSheet?.ActiveCell
            End Get
        End Property

        Public ReadOnly Property Sheets As Sheets
            Get
                Return ActiveWorkbook.Sheets
            End Get
        End Property

        Public ReadOnly Property Names As Names
            Get
                Return ActiveWorkbook.Names
            End Get
        End Property

        Public Function Range(Cell1 As Object) As Range
            Return ActiveSheet.Range(Cell1)
        End Function

        Public Function International(Index As XlApplicationInternational) As Object
            ' Index is ignored and the answer comes from the .NET current culture. Excel answers
            ' each index from its own settings, which can differ from the system's.
            Return CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator
        End Function

        ''' <summary>Excel keeps dates as numbers, so a date is a number too.</summary>
        Public Function IsNumber(Arg1 As Object) As Boolean
            Return TypeOf Arg1 Is Date OrElse (Arg1 IsNot Nothing AndAlso Not TypeOf Arg1 Is String AndAlso Not TypeOf Arg1 Is Boolean AndAlso IsNumeric(Arg1))
        End Function

        Public Function Intersect(Arg1 As Range, Arg2 As Range) As Range
            If Arg1.Sheet IsNot Arg2.Sheet Then Return Nothing
            Dim lst As New List(Of Area)
            For Each a In Arg1.AreaList
                For Each b In Arg2.AreaList
                    Dim x As New Area(Math.Max(a.Top, b.Top), Math.Max(a.Left, b.Left), Math.Min(a.Bottom, b.Bottom), Math.Min(a.Right, b.Right))
                    If x.Top <= x.Bottom AndAlso x.Left <= x.Right Then lst.Add(x)
                Next
            Next
            Return If(lst.Count = 0, Nothing, New Range(Arg1.Sheet, lst))
        End Function

        Friend Sub RaiseActivate(wb As Workbook)
            Workbooks.Active = wb
            RaiseEvent WorkbookActivate(wb)
            RaiseEvent WindowActivate(wb, Nothing)
        End Sub

        Friend Function RaiseBeforePrint(wb As Workbook) As Boolean
            Dim cancel As Boolean
            RaiseEvent WorkbookBeforePrint(wb, cancel)
            Return cancel
        End Function
    End Class

    ''' <summary>Office's command bars, asked whether a built-in command is enabled: Excel
    ''' disables its commands while a cell is being edited.</summary>
    Public Class CommandBars
        Private ReadOnly App As Application

        Friend Sub New(app As Application)
            Me.App = app
        End Sub

        Public Function GetEnabledMso(idMso As String) As Boolean
            ' idMso is ignored: every command reads as enabled outside cell-edit mode and disabled
            ' in it, whereas Excel answers for each command separately.
            Return Not App.CellEditMode
        End Function
    End Class

    Public Class COMAddIn
        Public Property Description As String
        Public Property Connect As Boolean
    End Class

    Public Class Workbooks
        Private ReadOnly App As Application
        Private ReadOnly List As New List(Of Workbook)
        Friend Active As Workbook

        Friend Sub New(app As Application)
            Me.App = app
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        ''' <summary>Opens a workbook file; it becomes the active workbook.</summary>
        Public Function Open(Filename As String) As Workbook
            Dim wb As New Workbook(App, IO.Path.GetFileName(Filename))
            ExcelFile.Read(wb, IO.File.ReadAllLines(Filename))
            List.Add(wb)
            App.RaiseActivate(wb)
            Return wb
        End Function
    End Class

    Public Class Workbook
        Friend ReadOnly App As Application
        Public ReadOnly Property Name As String
        Public ReadOnly Property Sheets As Sheets
        Public ReadOnly Property Names As New Names
        Public Property ProtectStructure As Boolean
        Friend ActiveSheet As Worksheet

        Friend Sub New(app As Application, name As String)
            Me.App = app
            Me.Name = name
            Sheets = New Sheets(Me)
        End Sub

        Public ReadOnly Property Worksheets As Sheets
            Get
                Return Sheets
            End Get
        End Property

        ''' <summary>Excel asks its add-ins before it prints.</summary>
        Public Sub PrintOut()
            ' Only the event is raised here; its cancel result is dropped and nothing is printed.
            ' Excel prints unless a handler cancels.
            App.RaiseBeforePrint(Me)
        End Sub

        Public Sub SaveAs(Filename As String)
            ' Name keeps the opened file's name, whereas Excel's SaveAs renames the workbook to
            ' the new file.
            IO.File.WriteAllText(Filename, FileText())
        End Sub

        ''' <summary>Not Excel's own: the workbook, or one of its sheets, in the file's form.</summary>
        Public Function FileText(Optional Sheet As Worksheet = Nothing) As String
            Return ExcelFile.Write(Me, Sheet)
        End Function
    End Class

    Public Class Sheets
        Implements IEnumerable
        Private ReadOnly Book As Workbook
        Friend ReadOnly List As New List(Of Worksheet)

        Friend Sub New(book As Workbook)
            Me.Book = book
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Object) As Worksheet
            Get
                If TypeOf Index Is String Then
                    Dim ws = List.Find(Function(w) String.Equals(w.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
                    If ws Is Nothing Then Throw New ArgumentException("Subscript out of range: " & CStr(Index))
                    Return ws
                End If
                Return List(CInt(Index) - 1)
            End Get
        End Property

        ''' <summary>A new sheet goes before the active one and becomes active, as in Excel.</summary>
        Public Function Add() As Worksheet
            Dim n = List.Count + 1
            While List.Exists(Function(w) w.Name = "Tabelle" & n)
                n += 1
            End While
            Dim ws As New Worksheet(Book, "Tabelle" & n)
            List.Insert(If(Book.ActiveSheet Is Nothing, List.Count, List.IndexOf(Book.ActiveSheet)), ws)
            ws.Activate()
            Return ws
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return List.ToList().GetEnumerator()
        End Function
    End Class

    Friend Class Cell
        Public Value As Object
        Public Formula As String
        Public IsArray As Boolean
        Public Locked As Boolean = True
        Public FormulaHidden As Boolean
        Public ColorIndex As Integer = XlColorIndex.xlColorIndexAutomatic
        Public Bold As Boolean

        Public ReadOnly Property IsBlank As Boolean
            Get
                Return Value Is Nothing AndAlso Formula Is Nothing AndAlso Locked AndAlso Not FormulaHidden AndAlso Not Bold AndAlso ColorIndex = XlColorIndex.xlColorIndexAutomatic
            End Get
        End Property
    End Class

    Friend Structure Area
        Public Top, Left, Bottom, Right As Integer

        Public Sub New(top As Integer, left As Integer, bottom As Integer, right As Integer)
            Me.Top = top : Me.Left = left : Me.Bottom = bottom : Me.Right = right
        End Sub

        ''' <summary>The one cell at a key of Worksheet.CellMap.</summary>
        Public Shared Function OfKey(key As Long) As Area
            Dim row = CInt(key \ Worksheet.KeyFactor), col = CInt(key Mod Worksheet.KeyFactor)
            Return New Area(row, col, row, col)
        End Function
    End Structure

    Public Class Worksheet
        Private m_Name As String
        Friend ReadOnly Parent As Workbook
        Public Property ProtectContents As Boolean
        Friend ReadOnly CellMap As New Dictionary(Of Long, Cell)
        Friend ReadOnly Charts As New List(Of ChartObject)
        Friend Selection As Object
        Friend ActiveCell As Range

        Friend Sub New(book As Workbook, name As String)
            Parent = book
            m_Name = name
            Selection = Range("A1")
            ActiveCell = Range("A1")
        End Sub

        Public Property Name As String
            Get
                Return m_Name
            End Get
            Set(value As String)
                ' Only duplicate names are refused here. Excel also refuses names over 31
                ' characters or names containing : \ / ? * [ ].
                If Parent.Sheets.List.Exists(Function(w) w IsNot Me AndAlso String.Equals(w.Name, value, StringComparison.OrdinalIgnoreCase)) Then
                    Throw New ArgumentException("That name is already taken.")
                End If
                m_Name = value
            End Set
        End Property

        Public Function Range(Cell1 As Object) As Range
            Return New Range(Me, CStr(Cell1))
        End Function

        Public ReadOnly Property Cells As Range
            Get
                Return New Range(Me, New List(Of Area) From {New Area(1, 1, MaxRows, MaxColumns)})
            End Get
        End Property

        Public ReadOnly Property Columns(Index As Object) As Range
            Get
                ' Index is read as address text: "B:C" gives columns B to C, but a number such as
                ' 2 gives row 2. In Excel, Columns(2) is column B.
                Return Range(Index)
            End Get
        End Property

        ''' <summary>From A1 to the last row and column that hold anything; A1 on an empty sheet.</summary>
        Public ReadOnly Property UsedRange As Range
            Get
                Dim used = CellMap.Where(Function(kv) Not kv.Value.IsBlank).Select(Function(kv) kv.Key).ToList()
                If used.Count = 0 Then Return Range("A1")
                Return New Range(Me, New List(Of Area) From {New Area(CInt(used.Min(Function(k) k \ KeyFactor)), CInt(used.Min(Function(k) k Mod KeyFactor)), CInt(used.Max(Function(k) k \ KeyFactor)), CInt(used.Max(Function(k) k Mod KeyFactor)))})
            End Get
        End Property

        Public Sub Activate()
            Parent.ActiveSheet = Me
        End Sub

        Public Sub [Select]()
            Activate()
        End Sub

        ''' <summary>
        ''' Nothing asks for confirmation here, so DisplayAlerts plays no part. Excel can prompt
        ''' before deleting a sheet while alerts are on.
        ''' </summary>
        Public Sub Delete()
            Dim ix = Parent.Sheets.List.IndexOf(Me)
            Parent.Sheets.List.Remove(Me)
            If Parent.ActiveSheet Is Me Then Parent.ActiveSheet = Parent.Sheets.List(Math.Max(0, ix - 1))
        End Sub

        ''' <summary>
        ''' There is no Password parameter here, whereas Password is the first parameter of Excel's
        ''' Protect, so a positional call shifts by one. DrawingObjects and Scenarios are ignored;
        ''' only content protection is set.
        ''' </summary>
        Public Sub Protect(Optional DrawingObjects As Object = True, Optional Contents As Object = True, Optional Scenarios As Object = True)
            ProtectContents = CBool(Contents)
        End Sub

        Public Sub Unprotect()
            ProtectContents = False
        End Sub

        Public Function ChartObjects() As Object
            Return Charts
        End Function

        ''' <summary>A formula cell that its own precedents lead back to, or Nothing.</summary>
        Public ReadOnly Property CircularReference As Range
            Get
                For Each key In CellMap.Keys.OrderBy(Function(k) k)
                    If CellMap(key).Formula IsNot Nothing AndAlso PrecedentKeys(key).Contains(key) Then
                        Return New Range(Me, New List(Of Area) From {Area.OfKey(key)})
                    End If
                Next
                Return Nothing
            End Get
        End Property

        Friend Const MaxRows As Integer = 1048576, MaxColumns As Integer = 16384
        Friend Const KeyFactor As Long = 100000

        Friend Function GetCell(row As Integer, col As Integer, create As Boolean) As Cell
            Dim c As Cell = Nothing
            If Not CellMap.TryGetValue(row * KeyFactor + col, c) AndAlso create Then
                c = New Cell
                CellMap(row * KeyFactor + col) = c
            End If
            Return c
        End Function

        Private Shared ReadOnly RefPattern As New Regex("(?<![\w.!$'])(?:(?:'(?<sheet>[^']+)'|(?<sheet>[\w.]+))!)?\$?(?<c1>[A-Z]{1,3})\$?(?<r1>\d+)(?::\$?(?<c2>[A-Z]{1,3})\$?(?<r2>\d+))?(?![\w(])")

        ''' <summary>The cells on this sheet that the formula at key refers to, directly or through
        ''' other formulas (as Excel's Precedents).</summary>
        Friend Function PrecedentKeys(key As Long) As HashSet(Of Long)
            Dim found As New HashSet(Of Long)
            Dim todo As New Queue(Of Long)
            todo.Enqueue(key)
            While todo.Count > 0
                Dim c = GetCell(CInt(todo.Peek() \ KeyFactor), CInt(todo.Dequeue() Mod KeyFactor), False)
                If c Is Nothing OrElse c.Formula Is Nothing Then Continue While
                For Each m As Match In RefPattern.Matches(Regex.Replace(c.Formula, """[^""]*""", ""))
                    If m.Groups("sheet").Success AndAlso Not String.Equals(m.Groups("sheet").Value, Name, StringComparison.OrdinalIgnoreCase) Then Continue For
                    Dim a = ParseArea(m.Value.Substring(m.Value.IndexOf("!"c) + 1))
                    For r = a.Top To a.Bottom
                        For col = a.Left To a.Right
                            If found.Add(r * KeyFactor + col) Then todo.Enqueue(r * KeyFactor + col)
                        Next
                    Next
                Next
            End While
            Return found
        End Function

        Friend Shared Function ColumnNumber(letters As String) As Integer
            Dim n = 0
            For Each ch In letters.ToUpperInvariant()
                n = n * 26 + (AscW(ch) - 64)
            Next
            Return n
        End Function

        Friend Shared Function ColumnName(col As Integer) As String
            Dim s = ""
            While col > 0
                s = ChrW(65 + (col - 1) Mod 26) & s
                col = (col - 1) \ 26
            End While
            Return s
        End Function

        Private Shared ReadOnly AreaPattern As New Regex("^\$?([A-Za-z]{1,3})?\$?(\d+)?(?::\$?([A-Za-z]{1,3})?\$?(\d+)?)?$")

        ''' <summary>"A1", "$A$1:$B$2", "A:C" or "1:3".</summary>
        Friend Shared Function ParseArea(text As String) As Area
            Dim m = AreaPattern.Match(text.Trim())
            If Not m.Success OrElse text.Trim() = "" Then Throw New ArgumentException("Not a cell reference: " & text)
            Dim two = m.Groups(3).Success OrElse m.Groups(4).Success
            Dim c1 = If(m.Groups(1).Success, ColumnNumber(m.Groups(1).Value), 1)
            Dim r1 = If(m.Groups(2).Success, CInt(m.Groups(2).Value), 1)
            Dim c2 = If(two, If(m.Groups(3).Success, ColumnNumber(m.Groups(3).Value), MaxColumns), If(m.Groups(1).Success, c1, MaxColumns))
            Dim r2 = If(two, If(m.Groups(4).Success, CInt(m.Groups(4).Value), MaxRows), If(m.Groups(2).Success, r1, MaxRows))
            Return New Area(Math.Min(r1, r2), Math.Min(c1, c2), Math.Max(r1, r2), Math.Max(c1, c2))
        End Function
    End Class

    Public Class Range
        Implements IEnumerable
        Friend ReadOnly Sheet As Worksheet
        Friend ReadOnly AreaList As List(Of Area)
        Private ReadOnly CountBy As Char

        Friend Sub New(sheet As Worksheet, areas As List(Of Area), Optional countBy As Char = "c"c)
            Me.Sheet = sheet
            AreaList = areas
            Me.CountBy = countBy
        End Sub

        Friend Sub New(sheet As Worksheet, address As String)
            Me.New(sheet, address.Split(","c).Select(Function(a) Worksheet.ParseArea(a)).ToList())
        End Sub

        Private Iterator Function CellKeys() As IEnumerable(Of (Row As Integer, Col As Integer))
            For Each a In AreaList
                For r = a.Top To a.Bottom
                    For c = a.Left To a.Right
                        Yield (r, c)
                    Next
                Next
            Next
        End Function

        Friend Function First() As Cell
            Return Sheet.GetCell(AreaList(0).Top, AreaList(0).Left, False)
        End Function

        Friend Sub ForEachCell(action As Action(Of Cell))
            For Each k In CellKeys()
                Dim c = Sheet.GetCell(k.Row, k.Col, True)
                action(c)
                If c.IsBlank Then Sheet.CellMap.Remove(k.Row * Worksheet.KeyFactor + k.Col)
            Next
        End Sub

        Private Sub CheckWritable()
            If Sheet.ProtectContents AndAlso CellKeys().Any(Function(k) If(Sheet.GetCell(k.Row, k.Col, False)?.Locked, True)) Then
                Throw New InvalidOperationException("The cell or chart that you are trying to change is protected and therefore read-only.")
            End If
        End Sub

        Public ReadOnly Property Parent As Worksheet
            Get
                Return Sheet
            End Get
        End Property

        Public ReadOnly Property Count As Integer
            Get
                Select Case CountBy
                    Case "r"c : Return AreaList.Sum(Function(a) a.Bottom - a.Top + 1)
                    Case "k"c : Return AreaList.Sum(Function(a) a.Right - a.Left + 1)
                End Select
                Return AreaList.Sum(Function(a) (a.Bottom - a.Top + 1) * (a.Right - a.Left + 1))
            End Get
        End Property

        Public ReadOnly Property Rows As Range
            Get
                Return New Range(Sheet, AreaList, "r"c)
            End Get
        End Property

        Public ReadOnly Property Columns As Range
            Get
                Return New Range(Sheet, AreaList, "k"c)
            End Get
        End Property

        Public ReadOnly Property Cells As Range
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property Areas As Areas
            Get
                Return New Areas(Me)
            End Get
        End Property

        ''' <summary>The cell at row and column, counted from the range's first cell; writing it sets
        ''' the cell's value.</summary>
        Default Public Property Item(RowIndex As Object, Optional ColumnIndex As Object = Nothing) As Object
            Get
                Return CellAt(CInt(RowIndex), CInt(If(ColumnIndex, 1)))
            End Get
            Set(value As Object)
                CellAt(CInt(RowIndex), CInt(If(ColumnIndex, 1))).Value = value
            End Set
        End Property

        Private Function CellAt(row As Integer, col As Integer) As Range
            Dim r = AreaList(0).Top + row - 1, c = AreaList(0).Left + col - 1
            Return New Range(Sheet, New List(Of Area) From {New Area(r, c, r, c)})
        End Function

        Public Function Offset(Optional RowOffset As Object = 0, Optional ColumnOffset As Object = 0) As Range
            Dim a = AreaList(0)
            Return New Range(Sheet, New List(Of Area) From {New Area(a.Top + CInt(RowOffset), a.Left + CInt(ColumnOffset), a.Bottom + CInt(RowOffset), a.Right + CInt(ColumnOffset))})
        End Function

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Return CellKeys().Select(Function(k) New Range(Sheet, New List(Of Area) From {New Area(k.Row, k.Col, k.Row, k.Col)})).GetEnumerator()
        End Function

        ''' <summary>One cell's value, or a 2-D array for several cells.</summary>
        Public Property Value As Object
            Get
                Return Grid(Function(c) c?.Value)
            End Get
            Set(v As Object)
                CheckWritable()
                ' Text starting with "=" is stored as plain text here. Excel's Value setter enters
                ' such text as a formula.
                SetGrid(v, Sub(c, x)
                               c.Formula = Nothing
                               c.IsArray = False
                               c.Value = Normalize(x)
                           End Sub)
            End Set
        End Property

        Public Property Formula As Object
            Get
                Return Grid(Function(c) CellFormula(c, CultureInfo.InvariantCulture))
            End Get
            Set(v As Object)
                CheckWritable()
                ' A formula set here keeps Value empty until the file is read again, since nothing
                ' calculates. Excel calculates it at once.
                SetGrid(v, Sub(c, x) SetFormula(c, CStr(x), CultureInfo.InvariantCulture))
            End Set
        End Property

        ''' <summary>As Formula, with numbers in the user's culture; function names are not
        ''' translated.</summary>
        Public Property FormulaLocal As Object
            Get
                Return Grid(Function(c) CellFormula(c, CultureInfo.CurrentCulture))
            End Get
            Set(v As Object)
                CheckWritable()
                SetGrid(v, Sub(c, x) SetFormula(c, CStr(x), CultureInfo.CurrentCulture))
            End Set
        End Property

        Private Function Grid(read As Func(Of Cell, Object)) As Object
            If Count = 1 Then Return read(First())
            Dim a = AreaList(0)
            ' The array is 0-based here; Excel's Value gives a 1-based array, so index loops
            ' written for Excel are off by one.
            Dim arr(a.Bottom - a.Top, a.Right - a.Left) As Object
            For r = a.Top To a.Bottom
                For c = a.Left To a.Right
                    arr(r - a.Top, c - a.Left) = read(Sheet.GetCell(r, c, False))
                Next
            Next
            Return arr
        End Function

        Private Sub SetGrid(v As Object, write As Action(Of Cell, Object))
            Dim arr = TryCast(v, Array)
            If arr Is Nothing OrElse arr.Rank <> 2 Then
                ForEachCell(Sub(c) write(c, v))
                Return
            End If
            For Each k In CellKeys()
                Dim a = AreaList(0)
                Dim c = Sheet.GetCell(k.Row, k.Col, True)
                ' An array smaller than the range repeats across it here: a 1×2 array written to
                ' A1:D1 fills A1 to D1 with values 1, 2, 1, 2. Excel fills cells beyond the
                ' array's size with #N/A.
                write(c, arr.GetValue(arr.GetLowerBound(0) + (k.Row - a.Top) Mod arr.GetLength(0), arr.GetLowerBound(1) + (k.Col - a.Left) Mod arr.GetLength(1)))
            Next
        End Sub

        Private Shared Function Normalize(x As Object) As Object
            If x Is Nothing OrElse TypeOf x Is String AndAlso CStr(x) = "" Then Return Nothing
            If TypeOf x Is String OrElse TypeOf x Is Date OrElse TypeOf x Is Boolean Then Return x
            Return Convert.ToDouble(x)
        End Function

        Private Shared Function CellFormula(c As Cell, culture As CultureInfo) As String
            If c Is Nothing Then Return ""
            If c.Formula IsNot Nothing Then Return c.Formula
            If TypeOf c.Value Is Double Then Return CDbl(c.Value).ToString(culture)
            If TypeOf c.Value Is Date Then Return CDate(c.Value).ToString(culture.DateTimeFormat.ShortDatePattern, culture)
            Return If(c.Value?.ToString(), "")
        End Function

        Private Shared Sub SetFormula(c As Cell, text As String, culture As CultureInfo)
            Dim d As Double
            c.IsArray = False
            c.Formula = Nothing
            If text IsNot Nothing AndAlso text.StartsWith("=") Then
                c.Formula = text
                c.Value = Nothing
            ElseIf Double.TryParse(text, NumberStyles.Float, culture, d) Then
                c.Value = d
            Else
                c.Value = Normalize(text)
            End If
        End Sub

        Public ReadOnly Property HasFormula As Boolean
            Get
                ' A range that mixes formula and non-formula cells gives False here, where Excel
                ' gives Null.
                Return CellKeys().All(Function(k) Sheet.GetCell(k.Row, k.Col, False)?.Formula IsNot Nothing)
            End Get
        End Property

        Public ReadOnly Property HasArray As Boolean
            Get
                Return CellKeys().Any(Function(k) If(Sheet.GetCell(k.Row, k.Col, False)?.IsArray, False))
            End Get
        End Property

        Public Property Locked As Boolean
            Get
                ' Locked, FormulaHidden and the Font properties read only the first cell here.
                ' Excel gives Null when the cells differ.
                Return If(First()?.Locked, True)
            End Get
            Set(v As Boolean)
                ForEachCell(Sub(c) c.Locked = v)
            End Set
        End Property

        Public Property FormulaHidden As Boolean
            Get
                Return If(First()?.FormulaHidden, False)
            End Get
            Set(v As Boolean)
                ForEachCell(Sub(c) c.FormulaHidden = v)
            End Set
        End Property

        Public ReadOnly Property Font As Font
            Get
                Return New Font(Me)
            End Get
        End Property

        Public ReadOnly Property Address(Optional RowAbsolute As Object = True, Optional ColumnAbsolute As Object = True) As String
            Get
                Dim c = If(CBool(ColumnAbsolute), "$", "")
                Dim r = If(CBool(RowAbsolute), "$", "")
                Return String.Join(",", AreaList.Select(Function(a)
                                                            ' A whole-column area such as A:C prints as
                                                            ' $A$1:$C$1048576 here, where Excel gives $A:$C.
                                                            Dim s = c & Worksheet.ColumnName(a.Left) & r & a.Top
                                                            If a.Bottom = a.Top AndAlso a.Right = a.Left Then Return s
                                                            Return s & ":" & c & Worksheet.ColumnName(a.Right) & r & a.Bottom
                                                        End Function))
            End Get
        End Property

        Public Sub [Select]()
            Sheet.Selection = Me
            Sheet.ActiveCell = CellAt(1, 1)
        End Sub

        ''' <summary>Formula cells whose values are of the given kinds (1 numbers, 2 text, 4
        ''' logicals, 16 errors); one cell searches the sheet's used range. No match is an error,
        ''' as in Excel.</summary>
        Public Function SpecialCells(Type As XlCellType, Optional Value As Object = 23) As Range
            ' Type is ignored and only formula cells are returned. Each value counts as text,
            ' logical or number, so the error kind 16 never matches here, unlike Excel.
            Dim scope = If(Count = 1, Sheet.UsedRange, Me)
            Dim found As New List(Of Area)
            For Each k In scope.CellKeys()
                Dim c = Sheet.GetCell(k.Row, k.Col, False)
                If c Is Nothing OrElse c.Formula Is Nothing Then Continue For
                Dim kind = If(TypeOf c.Value Is String, 2, If(TypeOf c.Value Is Boolean, 4, 1))
                If (CInt(Value) And kind) <> 0 Then found.Add(New Area(k.Row, k.Col, k.Row, k.Col))
            Next
            If found.Count = 0 Then Throw New InvalidOperationException("No cells were found.")
            Return New Range(Sheet, found)
        End Function

        ''' <summary>The cells on the sheet that the formulas refer to, directly or indirectly.</summary>
        Public ReadOnly Property Precedents As Range
            Get
                Dim keys As New SortedSet(Of Long)
                For Each k In CellKeys()
                    keys.UnionWith(Sheet.PrecedentKeys(k.Row * Worksheet.KeyFactor + k.Col))
                Next
                If keys.Count = 0 Then Throw New InvalidOperationException("No cells were found.")
                ' Each cell becomes its own area here, so Address lists them one by one. Excel
                ' joins neighbouring cells into blocks, such as $A$1:$A$3.
                Return New Range(Sheet, keys.Select(AddressOf Area.OfKey).ToList())
            End Get
        End Property

        ''' <summary>Column widths are not kept here.</summary>
        Public Function AutoFit() As Object
            Return True
        End Function
    End Class

    Public Class Areas
        Private ReadOnly Owner As Range

        Friend Sub New(owner As Range)
            Me.Owner = owner
        End Sub

        Public ReadOnly Property Count As Integer
            Get
                Return Owner.AreaList.Count
            End Get
        End Property

        Default Public ReadOnly Property Item(Index As Integer) As Range
            Get
                Return New Range(Owner.Sheet, New List(Of Area) From {Owner.AreaList(Index - 1)})
            End Get
        End Property
    End Class

    Public Class Font
        Private ReadOnly Owner As Range

        Friend Sub New(owner As Range)
            Me.Owner = owner
        End Sub

        Public Property ColorIndex As Object
            Get
                Return If(Owner.First()?.ColorIndex, CInt(XlColorIndex.xlColorIndexAutomatic))
            End Get
            Set(v As Object)
                Owner.ForEachCell(Sub(c) c.ColorIndex = CInt(v))
            End Set
        End Property

        Public Property Bold As Object
            Get
                Return If(Owner.First()?.Bold, False)
            End Get
            Set(v As Object)
                Owner.ForEachCell(Sub(c) c.Bold = CBool(v))
            End Set
        End Property
    End Class

    Public Class Names
        Friend ReadOnly List As New List(Of Name)

        Public ReadOnly Property Count As Integer
            Get
                Return List.Count
            End Get
        End Property

        ''' <summary>By number from 1, or by name.</summary>
        Public Function Item(Index As Object) As Name
            If TypeOf Index Is String Then Return List.First(Function(n) String.Equals(n.Name, CStr(Index), StringComparison.OrdinalIgnoreCase))
            Return List(CInt(Index) - 1)
        End Function
    End Class

    Public Class Name
        Private ReadOnly Book As Workbook
        Public ReadOnly Property Name As String
        Public ReadOnly Property RefersTo As String

        Friend Sub New(book As Workbook, name As String, refersTo As String)
            Me.Book = book
            Me.Name = name
            Me.RefersTo = refersTo
        End Sub

        ''' <summary>The range of "=Sheet!$A$1:$B$2"; an error for a name that refers to no range.</summary>
        Public ReadOnly Property RefersToRange As Range
            Get
                Dim m = Regex.Match(RefersTo, "^=(?:'(?<s>[^']+)'|(?<s>[^!'""]+))!(?<a>[$A-Za-z0-9:,]+)$")
                If Not m.Success Then Throw New InvalidOperationException("The name does not refer to a range.")
                Return Book.Sheets(m.Groups("s").Value).Range(m.Groups("a").Value)
            End Get
        End Property
    End Class

    Public Class ChartObject
        Public ReadOnly Property Name As String
        Public ReadOnly Property Chart As New Chart
        Private ReadOnly Sheet As Worksheet

        Friend Sub New(sheet As Worksheet, name As String)
            Me.Sheet = sheet
            Me.Name = name
        End Sub

        Public Sub [Select]()
            Sheet.Selection = Me
        End Sub
    End Class

    Public Class Chart
        Friend ReadOnly Series As New List(Of Series)

        ''' <summary>All series, or the one at Index from 1.</summary>
        Public Function SeriesCollection(Optional Index As Object = Nothing) As Object
            If Index Is Nothing Then Return Series
            Return Series(CInt(Index) - 1)
        End Function
    End Class

    Public Class Series
        Private ReadOnly Sheet As Worksheet
        Public Property Formula As String

        Friend Sub New(sheet As Worksheet, formula As String)
            Me.Sheet = sheet
            Me.Formula = formula
        End Sub

        Public Sub [Select]()
            Sheet.Selection = Me
        End Sub
    End Class

End Namespace
