Imports Xunit
Imports R = DordaNex.My.Resources.AddInResources

''' <summary>The rules and error paths the jobs rest on.</summary>
Public Class RuleTests

    <Fact>
    Public Sub ConversionIsRefusedWhileEditingForTextAndForTwoAreas()
        Using h As New Host
            ' While a cell is being edited the conversion is refused and B2 keeps 100.
            h.App.CellEditMode = True
            h.SelectCells("B2")
            h.Addin.ClickControl("rbtnNettoBrutto")
            Assert.Equal(100.0, h.Cell("B2").Value)
            h.App.CellEditMode = False
            ' Two single-cell areas are refused as a multiple selection.
            h.SelectCells("B2,B3")
            h.Addin.ClickControl("rbtnNettoBrutto")
            Assert.Equal(100.0, h.Cell("B2").Value)
            ' A2 holds text, so the conversion fails with ErrorBNNBConvert.
            h.SelectCells("A2:B2")
            Dim wrapped As Integer, height As Integer
            h.Answer(Of frmMsgBoxEx)(Sub(f)
                                         ' The prompt label's height must equal the text wrapped
                                         ' at 352 pixels, so long messages grow the label rather
                                         ' than being cut.
                                         wrapped = TextRenderer.MeasureText(f.lblPrompt.Text, f.lblPrompt.Font, New Drawing.Size(352, Integer.MaxValue), TextFormatFlags.WordBreak).Height
                                         height = f.lblPrompt.Height
                                         f.btn1.PerformClick()
                                     End Sub)
            h.Addin.ClickControl("rbtnNettoBrutto")
            Assert.Equal(wrapped, height)
            Assert.Equal({R.ErrorCellEditing, R.ErrorFormularResultsMultiSelect}, h.Shown.Skip(1).Take(2))
            ' Only the text before the first placeholder is compared, since the rest is filled in
            ' when the message is built.
            Assert.StartsWith(R.ErrorBNNBConvert.Substring(0, R.ErrorBNNBConvert.IndexOf("{")), h.Shown(3))
        End Using
    End Sub

    <Fact>
    Public Sub CopyFormulasIsRefusedUnlessTwoEqualAreasWithoutArrayOrProtection()
        ' D1:D2 becomes an array formula, so copying from it can be refused.
        Using h As New Host(Host.Book.Replace("D1 #2026-12-16#", "D1 {=B2:B3*2} -> 200" & vbLf & "D2 {=B2:B3*2} -> 100"))
            ' Each selection fails one rule, in this order. One area is too few and three areas
            ' too many. B2:C4 and F2:H3 both hold 6 cells but differ in shape. The last one's
            ' source is an array formula.
            For Each sel In {"C2", "C2,E2,F2", "B2:C4,F2:H3", "D1:D2,F1:F2"}
                h.SelectCells(sel)
                h.Addin.ClickControl("rbtnFormelnKopieren")
            Next
            h.App.ActiveSheet.Protect()
            h.SelectCells("C2:C3,F2:F3")
            ' On the protected sheet the copy is refused and F2 stays empty.
            h.Addin.ClickControl("rbtnFormelnKopieren")
            Assert.Equal({R.ErrorCopyFormularsSelection, R.ErrorCopyFormularsSelectionSize, R.ErrorCopyFormularsSameSize, R.ErrorCopyFormularsArray, R.ErrorCopyFormularsProtected}, h.Shown.Skip(1))
            Assert.Equal("", h.Cell("F2").Formula)
        End Using
    End Sub

    <Fact>
    Public Sub FormulaResultsNeedAFormulaCellOrOneArea()
        Using h As New Host
            ' B2 holds a number, not a formula, so there is nothing to replace.
            h.SelectCells("B2")
            h.Addin.ClickControl("rbtnFormelErgebnisse")
            ' Two areas are refused, and C2 keeps its formula.
            h.SelectCells("C2,C3")
            h.Addin.ClickControl("rbtnFormelErgebnisse")
            Assert.Equal({R.ErrorFormularResultsSelection, R.ErrorFormularResultsMultiSelect}, h.Shown.Skip(1))
            Assert.True(h.Cell("C2").HasFormula)
        End Using
    End Sub

    <Fact>
    Public Sub ASheetWithoutFormulasStaysUnprotectedAndUnlisted()
        Using h As New Host
            ' Tabelle2 holds only a constant, so each of the three tools finds no formula.
            h.App.Sheets("Tabelle2").Activate()
            h.Addin.ClickControl("rbtnFormelnSchuetzen")
            h.Addin.ClickControl("rbtnFormelnAuflisten")
            h.Addin.ClickControl("rbtnZirkelbezuege")
            Assert.False(h.App.ActiveSheet.ProtectContents)
            Assert.Equal(2, h.App.Sheets.Count)
            Assert.Equal({R.ErrorFormularsProtectNoFormulars, R.ErrorFormularsListNoFormulars, R.ErrorCircularsNotFound}, h.Shown.Skip(1))
        End Using
    End Sub

    <Fact>
    Public Sub NoSheetIsAddedToAProtectedWorkbook()
        ' The first line protects the workbook structure. The self-referencing D1 gives the
        ' circular reference tool something to list.
        Using h As New Host("protect structure" & vbLf & Host.Book.Replace("D1 #2026-12-16#", "D1 =D1+1 -> 0"))
            h.Addin.ClickControl("rbtnFormelnAuflisten")
            h.Addin.ClickControl("rbtnZirkelbezuege")
            ' Both tools are refused before adding a sheet, so the count stays at 2.
            Assert.Equal(2, h.App.Sheets.Count)
            Assert.Equal({R.ErrorWorkbookProtected, R.ErrorWorkbookProtected}, h.Shown.Skip(1))
        End Using
    End Sub

    <Fact>
    Public Sub AnUnusedNameAndAWorkbookWithoutNamesAreReported()
        Using h As New Host
            h.Answer(Of frmMain)(Sub(f)
                                     f.lvNamesRef.SelectedItems.Clear()
                                     ' Sorted by name, item 0 is Leer, which no formula or chart
                                     ' uses.
                                     f.lvNamesRef.Items(0).Selected = True
                                     f.btnRef.PerformClick()
                                     f.Close()
                                 End Sub)
            h.Addin.ClickControl("rbtnNamensRef")
            Assert.Equal(String.Format(R.NameNotUsed, "Leer"), h.Shown.Last())
        End Using
        ' A workbook with a formula but no names.
        Using h As New Host("sheet Tabelle1" & vbLf & "A1 =1+1 -> 2")
            h.Addin.ClickControl("rbtnNamensRef")
            Assert.Equal(R.ErrorNamesRefNoNames, h.Shown.Last())
        End Using
    End Sub

    <Fact>
    Public Sub EveryFormulaToolStopsWhenTooFewLicences()
        Using h As New Host
            h.App.ActiveWorkbook.PrintOut()
            NoTimerSend = False
            LICChecker.tmrCheck.Interval = 10
            ' The check timer runs every 10 ms until TooFewLICs turns on, then it is stopped
            ' before the tools are clicked.
            LICChecker.tmrCheck.Enabled = True
            Dim until = Now.AddSeconds(10)
            While Not LICChecker.TooFewLICs AndAlso Now < until
                Threading.Thread.Sleep(20)
            End While
            LICChecker.tmrCheck.Enabled = False
            h.SelectCells("C2:C3")
            Dim tools = {"rbtnNettoBrutto", "rbtnFormelnKopieren", "rbtnFormelErgebnisse", "rbtnFormelnSchuetzen", "rbtnFormelnAuflisten", "rbtnZirkelbezuege", "rbtnNamensRef"}
            For Each id In tools
                h.Addin.ClickControl(id)
            Next
            ' Each tool shows the same licence message once and then stops: the formula in C2 and
            ' the sheet's protection stay unchanged.
            Assert.Equal(Enumerable.Repeat("Add-In ist nicht korrekt lizenziert...", tools.Length), h.Shown.Skip(1))
            Assert.True(h.Cell("C2").HasFormula)
            Assert.False(h.App.ActiveSheet.ProtectContents)
        End Using
    End Sub

End Class
