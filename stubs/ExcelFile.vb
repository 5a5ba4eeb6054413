' Stand-in for Excel's workbook file: the plain-text file that the Excel stand-in opens and saves.
' One item a line, readable by eye:
'   protect structure                 the workbook's structure is protected
'   name Umsatz =Tabelle1!$B$2:$B$4   a workbook name and what it refers to
'   sheet Tabelle1                    the cells and charts below belong to this sheet
'   protect contents                  the sheet is protected
'   A1 100                            a number
'   A2 'Hallo                         text
'   A3 #2026-12-16#                   a date (#2026-12-16 08:30:00# with a time)
'   A4 =A1*2 -> 200                   a formula with the value it last gave
'   B1 {=A1:A2*2} -> 2                a cell of an array formula
'   A5 [unlocked hidden color=5 bold] 100   Locked off, FormulaHidden on, font colour index, bold
'   chart Diagramm 1                  a chart object on the sheet
'   series =SERIES(,Tabelle1!$A$2:$A$4,Tabelle1!$B$2:$B$4,1)   one of the chart's series
Imports System.Globalization
Imports System.Text
Imports System.Text.RegularExpressions

Namespace Microsoft.Office.Interop.Excel

    ''' <summary>
    ''' Read walks the lines in order, keeping the current sheet and chart, so "protect contents",
    ''' cell and chart lines act on the last "sheet" line, and "series" lines act on the last
    ''' "chart" line. The first sheet read becomes the active sheet. Write gives the same line
    ''' format back, with cells in key order and blank cells left out. When a sheet is given, the
    ''' structure protection and the names are not written. ParseValue and WriteValue turn values
    ''' into text and back: text gets a leading apostrophe, dates go between # signs, and numbers
    ''' use the invariant culture.
    ''' </summary>
    Friend Module ExcelFile
        Private ReadOnly CellLine As New Regex("^(?<a>[A-Z]{1,3}\d+)(?:\s+\[(?<f>[^\]]*)\])?(?:\s+(?<v>.*))?$")

        Sub Read(wb As Workbook, lines As String())
            Dim ws As Worksheet = Nothing, chart As ChartObject = Nothing
            For i = 0 To lines.Length - 1
                Dim line = lines(i).Trim()
                If line = "" Then Continue For
                Dim word = line.Split(" "c)(0), rest = line.Substring(word.Length).Trim()
                Select Case word
                    Case "protect"
                        If rest = "structure" Then wb.ProtectStructure = True Else ws.ProtectContents = True
                    Case "name"
                        Dim n = rest.IndexOf(" "c)
                        wb.Names.List.Add(New Name(wb, rest.Substring(0, n), rest.Substring(n + 1).Trim()))
                    Case "sheet"
                        ws = New Worksheet(wb, rest)
                        wb.Sheets.List.Add(ws)
                        If wb.ActiveSheet Is Nothing Then wb.ActiveSheet = ws
                    Case "chart"
                        chart = New ChartObject(ws, rest)
                        ws.Charts.Add(chart)
                    Case "series"
                        chart.Chart.Series.Add(New Series(ws, rest))
                    Case Else
                        Dim m = CellLine.Match(line)
                        If Not m.Success OrElse ws Is Nothing Then Throw New FormatException("Line " & (i + 1) & " is not a workbook line: " & line)
                        Dim a = Worksheet.ParseArea(m.Groups("a").Value)
                        Dim c = ws.GetCell(a.Top, a.Left, True)
                        For Each f In m.Groups("f").Value.Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
                            If f = "unlocked" Then c.Locked = False
                            If f = "hidden" Then c.FormulaHidden = True
                            If f = "bold" Then c.Bold = True
                            If f.StartsWith("color=") Then c.ColorIndex = CInt(f.Substring(6))
                        Next
                        Dim v = m.Groups("v").Value
                        If v.StartsWith("=") OrElse v.StartsWith("{=") Then
                            Dim arrow = v.LastIndexOf(" -> ")
                            c.Formula = If(arrow < 0, v, v.Substring(0, arrow)).Trim()
                            c.IsArray = c.Formula.StartsWith("{")
                            If c.IsArray Then c.Formula = c.Formula.Trim("{"c, "}"c)
                            c.Value = If(arrow < 0, Nothing, ParseValue(v.Substring(arrow + 4).Trim()))
                        Else
                            c.Value = ParseValue(v)
                        End If
                End Select
            Next
        End Sub

        Private Function ParseValue(s As String) As Object
            Dim d As Double
            If s = "" Then Return Nothing
            If s.StartsWith("'") Then Return s.Substring(1)
            If s.Length > 2 AndAlso s.StartsWith("#") AndAlso s.EndsWith("#") Then
                Return Date.ParseExact(s.Trim("#"c), {"yyyy-MM-dd", "yyyy-MM-dd HH:mm:ss"}, CultureInfo.InvariantCulture, DateTimeStyles.None)
            End If
            If Double.TryParse(s, NumberStyles.Float, CultureInfo.InvariantCulture, d) Then Return d
            Return s
        End Function

        Private Function WriteValue(v As Object) As String
            If v Is Nothing Then Return ""
            If TypeOf v Is String Then Return "'" & CStr(v)
            If TypeOf v Is Date Then Return "#" & CDate(v).ToString(If(CDate(v).TimeOfDay.Ticks = 0, "yyyy-MM-dd", "yyyy-MM-dd HH:mm:ss"), CultureInfo.InvariantCulture) & "#"
            Return Convert.ToString(v, CultureInfo.InvariantCulture)
        End Function

        ''' <summary>The whole workbook, or only the sheet given.</summary>
        Function Write(wb As Workbook, onlySheet As Worksheet) As String
            Dim sb As New StringBuilder
            If onlySheet Is Nothing Then
                If wb.ProtectStructure Then sb.AppendLine("protect structure")
                For Each n In wb.Names.List
                    sb.AppendLine("name " & n.Name & " " & n.RefersTo)
                Next
            End If
            For Each ws In wb.Sheets.List
                If onlySheet IsNot Nothing AndAlso ws IsNot onlySheet Then Continue For
                sb.AppendLine("sheet " & ws.Name)
                If ws.ProtectContents Then sb.AppendLine("protect contents")
                For Each key In ws.CellMap.Keys.OrderBy(Function(k) k)
                    Dim c = ws.CellMap(key)
                    If c.IsBlank Then Continue For
                    Dim flags As New List(Of String)
                    If Not c.Locked Then flags.Add("unlocked")
                    If c.FormulaHidden Then flags.Add("hidden")
                    If c.ColorIndex <> XlColorIndex.xlColorIndexAutomatic Then flags.Add("color=" & c.ColorIndex)
                    If c.Bold Then flags.Add("bold")
                    Dim content = WriteValue(c.Value)
                    If c.Formula IsNot Nothing Then
                        content = If(c.IsArray, "{" & c.Formula & "}", c.Formula) & If(c.Value Is Nothing, "", " -> " & content)
                    End If
                    sb.AppendLine((Worksheet.ColumnName(CInt(key Mod Worksheet.KeyFactor)) & (key \ Worksheet.KeyFactor) & If(flags.Count = 0, "", " [" & String.Join(" ", flags) & "]") & " " & content).TrimEnd())
                Next
                For Each ch In ws.Charts
                    sb.AppendLine("chart " & ch.Name)
                    For Each s In ch.Chart.Series
                        sb.AppendLine("series " & s.Formula)
                    Next
                Next
            Next
            Return sb.ToString()
        End Function
    End Module

End Namespace
