Imports Xunit
Imports R = DordaNex.My.Resources.AddInResources

''' <summary>One test a job, through the add-in as the host joins it.</summary>
Public Class JobTests

    <Fact>
    Public Sub ConnectReadsTheRatesAndShutdownClosesTheLog()
        ' The log path is read while the add-in is connected, but the file is read only after
        ' Dispose, so the shutdown lines are in it by then.
        Dim log As String
        ' Settings come as name/value pairs: two stored VAT rates, and DoProto set to "1", which
        ' this test expects to produce the log file.
        Using h As New Host(Host.Book, "MwstSaetze", "7%|19%", "DoProto", "1")
            Assert.Contains("idQ=""OBVATO:DranoNia""", h.Addin.RibbonXml.ToString())
            Assert.Contains("xmlns:OBVATO=""DranoNiaAddIns""", h.Addin.RibbonXml.ToString())
            ' The first stored rate, 7%, becomes the menu label, not the 19% stored after it.
            Assert.Equal("7%", h.Addin.LabelOf("rpuMwst"))
            Assert.Equal(",", gstrDecChar)
            log = AppDataPath() & "ErrorLOG.txt"
        End Using
        ' After Disconnect the add-in holds no log, and the file can still be read.
        Assert.Null(sLOG)
        Dim text = IO.File.ReadAllText(log)
        Assert.Contains("Startup: ", text)
        ' Shutdown closes the log with a rule of 75 carets, then vbCrLf, then the platform
        ' newline, and nothing follows.
        Assert.EndsWith(New String("^"c, 75) & vbCrLf & Environment.NewLine, text)
    End Sub

    <Fact>
    Public Sub IconsOnlyHidesAllCaptionsButTheShortVatOnes()
        Using h As New Host(Host.Book, "IconsOnly", "1")
            ' Every caption in this list comes back empty.
            For Each id In {"rbtnFormelnKopieren", "rbtnFormelErgebnisse", "rbtnFormelnSchuetzen", "rbtnFormelnAuflisten", "rbtnZirkelbezuege", "rbtnNamensRef", "rbtnHelp", "rbtnInfo", "rbtnOptions"}
                Assert.Equal("", h.Addin.LabelOf(id))
            Next
            ' The two VAT conversion buttons keep a caption, taken from the short resource texts.
            Assert.Equal(R.BruttoNettoShort, h.Addin.LabelOf("rbtnBruttoNetto"))
            Assert.Equal(R.NettoBruttoShort, h.Addin.LabelOf("rbtnNettoBrutto"))
        End Using
    End Sub

    <Fact>
    Public Sub VatMenuSetsTheRate()
        Using h As New Host
            Dim items = h.Addin.OpenMenu("rpuMwst")
            ' With no stored rates the menu offers 19%, 16% and 7%, then an entry without caption,
            ' then the entry for another rate.
            Assert.Equal({"19%", "16%", "7%", Nothing, R.Other}, items.Select(Function(i) i.Caption))
            ' rbtnMwst_1 is the second entry, so the label becomes 16%.
            h.Addin.ClickControl("rbtnMwst_1")
            Assert.Equal("16%", h.Addin.LabelOf("rpuMwst"))
            ' Opening the menu again leaves the chosen rate alone.
            h.Addin.OpenMenu("rpuMwst")
            Assert.Equal("16%", h.Addin.LabelOf("rpuMwst"))
            ' The answer is queued before the click that opens the input box. The typed "5.5" is
            ' shown with the comma decimal separator as "5,5%".
            h.Type("5.5")
            h.Addin.ClickControl("rbtnMwstAnderer")
            Assert.Equal("5,5%", h.Addin.LabelOf("rpuMwst"))
            ' Cancelling the input box keeps the previous rate.
            h.Type(Nothing)
            h.Addin.ClickControl("rbtnMwstAnderer")
            Assert.Equal("5,5%", h.Addin.LabelOf("rpuMwst"))
        End Using
    End Sub

    <Fact>
    Public Sub GrossToNetAndNetToGross()
        Using h As New Host
            h.SelectCells("B2:B3")
            ' At 19%, 100 becomes 119 and 50 becomes 59.5. The reverse conversion divides back to
            ' 100 and 50.
            h.Addin.ClickControl("rbtnNettoBrutto")
            Assert.Equal({119.0, 59.5}, {h.Cell("B2").Value, h.Cell("B3").Value})
            h.Addin.ClickControl("rbtnBruttoNetto")
            Assert.Equal({100.0, 50.0}, {h.Cell("B2").Value, h.Cell("B3").Value})
            ' The empty A3 stays empty, while B3 in the same selection is converted to 59.5.
            h.SelectCells("A3:B3")
            h.Addin.ClickControl("rbtnNettoBrutto")
            Assert.Equal({Nothing, 59.5}, {h.Cell("A3").Value, h.Cell("B3").Value})
            h.Addin.OpenMenu("rpuMwst")
            h.Type("x")
            h.Addin.ClickControl("rbtnMwstAnderer")
            h.Addin.ClickControl("rbtnNettoBrutto")
            ' After "x" is given as the rate, the conversion reports ErrorBNNBConvert. Only the
            ' text before its first placeholder is compared, since the rest is filled in when the
            ' message is built.
            Assert.StartsWith(R.ErrorBNNBConvert.Substring(0, R.ErrorBNNBConvert.IndexOf("{")), h.Shown.Last())
        End Using
    End Sub

    <Fact>
    Public Sub CopyFormulasAsWritten()
        Using h As New Host
            ' Two areas of the same size: formulas are copied from the first to the second.
            h.SelectCells("C2:C3,E5:E6")
            h.Addin.ClickControl("rbtnFormelnKopieren")
            ' The formula is copied as written, so E5 gets =B2*1.19 and not a reference shifted to
            ' row 5.
            Assert.Equal("=B2*1.19", h.Cell("E5").Formula)
            Assert.Equal("=B3*1.19", h.Cell("E6").Formula)
        End Using
    End Sub

    <Fact>
    Public Sub FormulaResultsReplaceTheFormulas()
        Using h As New Host
            h.SelectCells("C2:C3")
            h.Addin.ClickControl("rbtnFormelErgebnisse")
            Assert.False(h.Cell("C2").HasFormula)
            ' The cells keep the values the formulas had: 119 and 59.5.
            Assert.Equal({119.0, 59.5}, {h.Cell("C2").Value, h.Cell("C3").Value})
        End Using
    End Sub

    <Fact>
    Public Sub ProtectFormulas()
        Using h As New Host
            ' No cells are selected first, so the whole active sheet is handled.
            h.Addin.ClickControl("rbtnFormelnSchuetzen")
            Dim f = h.Cell("C2"), n = h.Cell("B2"), d = h.Cell("D1"), t = h.Cell("A1")
            ' Only the formula cell is locked and hidden. The number B2, the date D1 and the text
            ' A1 are all left unlocked.
            Assert.Equal({True, True, False, False, False}, {f.Locked, f.FormulaHidden, n.Locked, d.Locked, t.Locked})
            ' The formula cell and the date keep Excel's automatic colour index, -4105. Only the
            ' plain number B2 gets colour index 5.
            Assert.Equal({-4105, 5, -4105}, {f.Font.ColorIndex, n.Font.ColorIndex, d.Font.ColorIndex})
            Assert.True(h.App.ActiveSheet.ProtectContents)
        End Using
    End Sub

    <Fact>
    Public Sub ListFormulasOnTheirOwnSheet()
        Using h As New Host
            h.Addin.ClickControl("rbtnFormelnAuflisten")
            ' A second click adds no further sheet: two sheets plus one list sheet makes 3.
            h.Addin.ClickControl("rbtnFormelnAuflisten")
            Assert.Equal(3, h.App.Sheets.Count)
            Dim ws = h.App.ActiveSheet
            Assert.Equal("Formeln in Tabelle1", ws.Name)
            ' Each formula appears in the row of its source cell. So C2 is in row 2 and B5 in row
            ' 5, with C3 and C4 in the rows between. The formula text starts with a space, and the
            ' third column holds the computed value.
            Assert.Equal({"Bezug", "Formel", "Wert", "C2", " =B2*1.19", 119.0, "B5", " =SUM(Umsatz)", 170.0},
                         {ws.Range("A1").Value, ws.Range("B1").Value, ws.Range("C1").Value, ws.Range("A2").Value, ws.Range("B2").Value, ws.Range("C2").Value, ws.Range("A5").Value, ws.Range("B5").Value, ws.Range("C5").Value})
            Assert.True(ws.Range("A1:C1").Font.Bold)
        End Using
    End Sub

    <Fact>
    Public Sub CircularReferencesAreListed()
        ' D1 refers to itself, and E1 and F1 refer to each other. E2 is an ordinary formula.
        Using h As New Host(Host.Book.Replace("D1 #2026-12-16#", "D1 =D1+1 -> 0" & vbLf & "E1 =F1+1 -> 0" & vbLf & "F1 =E1*2 -> 0" & vbLf & "E2 =1+1 -> 2"))
            h.Addin.ClickControl("rbtnZirkelbezuege")
            Dim ws = h.App.Sheets(R.CircularRefs & " in Tabelle1")
            ' Only D1, E1 and F1 are listed, in that order; A4 is empty, so E2 and the sheet's
            ' other formulas are not listed.
            Assert.Equal({"D1", " =D1+1", "E1", " =F1+1", "F1", " =E1*2", Nothing}, {ws.Range("A1").Value, ws.Range("B1").Value, ws.Range("A2").Value, ws.Range("B2").Value, ws.Range("A3").Value, ws.Range("B3").Value, ws.Range("A4").Value})
        End Using
    End Sub

    <Fact>
    Public Sub NamesAndTheirCrossReferences()
        Using h As New Host
            Dim names As New List(Of String), refs As New List(Of String)
            h.Answer(Of frmMain)(Sub(f)
                                     For i = 0 To 2
                                         ' Display modes 0 to 2 list the names by name, by sheet
                                         ' and by type. The constant Satz has no sheet and shows
                                         ' "./." there.
                                         f.clDisplayBy.SelectedIndex = i
                                         names.Add(String.Join("|", f.lvNamesRef.Items.Cast(Of ListViewItem).Select(Function(x) x.Text & ":" & x.SubItems(1).Text)))
                                     Next
                                     f.lvNamesRef.SelectedItems.Clear()
                                     ' In the last mode, the by-type view, item 2 is Umsatz.
                                     ' Selecting it selects its range $B$2:$B$4 in the sheet.
                                     f.lvNamesRef.Items(2).Selected = True
                                     names.Add(h.App.Selection.Address)
                                     ' Umsatz is used by the SUM in B5 and by the chart series,
                                     ' which names it through the workbook.
                                     f.btnRef.PerformClick()
                                     refs.AddRange(f.lvCrossRef.Items.Cast(Of ListViewItem).Select(Function(x) x.SubItems(2).Text & ":" & x.SubItems(3).Text))
                                     f.btnGoBack.PerformClick()
                                     ' After going back, the tab control holds only the names
                                     ' page, and the form is still visible.
                                     names.Add(String.Join("|", f.regMain.TabPages.Cast(Of TabPage).Select(Function(p) p.Name & ":" & p.Visible)) & ":" & f.Visible)
                                     f.Close()
                                 End Sub)
            h.Addin.ClickControl("rbtnNamensRef")
            Assert.Equal({"Leer:Tabelle1|Satz:./.|Umsatz:Tabelle1", "./.:Satz|Tabelle1:Leer|Tabelle1:Umsatz", "Wert:Satz|Zelle/Bereich:Leer|Zelle/Bereich:Umsatz", "$B$2:$B$4", "pgNameRef:True:True"}, names)
            Assert.Equal({"B5:Formel", "Diagramm 1:Diagramm"}, refs)
        End Using
    End Sub

    <Fact>
    Public Sub VatRatesAreEditedAndSaved()
        Using h As New Host
            Dim lists As New List(Of String)
            h.Answer(Of frmMain)(Sub(f)
                                     Dim list = Function() String.Join("|", f.lstMwstSaetze.Items.Cast(Of Object))
                                     Dim closed = 0
                                     AddHandler f.FormClosed, Sub() closed += 1
                                     f.regMain.SelectedTab = f.pgMwst
                                     ' Each input box answer is queued just before the click that
                                     ' opens that input box.
                                     h.Type("6.5")
                                     f.btnMwstAdd.PerformClick()
                                     ' 19% is already in the list, so the add is refused with
                                     ' ErrorVATRateExists and the list stays as it was.
                                     h.Type("19")
                                     f.btnMwstAdd.PerformClick()
                                     lists.Add(list())
                                     f.btnMwstSortASC.PerformClick()
                                     lists.Add(list())
                                     f.btnMwstSortDESC.PerformClick()
                                     ' Starting from 19|16|7|6.5, 16% moves up to the top and then
                                     ' down twice, to index 2. Deleting it leaves 19|7|6.5.
                                     f.lstMwstSaetze.SelectedIndex = 1
                                     f.btnMwstSpinUp.PerformClick()
                                     f.btnMwstSpinDown.PerformClick()
                                     f.btnMwstSpinDown.PerformClick()
                                     f.btnMwstDel.PerformClick()
                                     lists.Add(list())
                                     f.btnSaveMwstSettings.PerformClick()
                                     ' Each country button loads its own preset list, replacing
                                     ' the current one.
                                     For Each b In {f.btnAT, f.btnCH, f.btnDE}
                                         b.PerformClick()
                                         lists.Add(list())
                                     Next
                                     ' Queued answers are used only by the next dialog of their
                                     ' type. While the head of the queue does not match, any
                                     ' message box is closed with its first button.
                                     h.Type(Nothing)
                                     f.btnDelList.PerformClick()
                                     f.btnSaveMwstSettings.PerformClick()
                                     lists.Add(list())
                                     h.Press(3)
                                     f.btnDone.PerformClick()
                                     h.Press(1)
                                     f.btnDone.PerformClick()
                                     ' Neither of the first two Done clicks closes the form, so
                                     ' closed is still 0.
                                     lists.Add("closed " & closed)
                                     h.Press(2)
                                     f.btnDone.PerformClick()
                                 End Sub)
            h.Addin.ClickControl("rbtnOptions")
            Assert.Equal({"19%|16%|7%|6,5%", "6,5%|7%|16%|19%", "19%|7%|6,5%", "20%|12%|10%", "8%|6,5%|3,8%|2,5%|2%", "19%|16%|7%", "", "closed 0"}, lists)
            ' The stored rates are those saved before the presets were loaded, so the emptied list
            ' never reaches the settings.
            Assert.Equal("19%|7%|6,5%", GetSetting("DranoNia", "XlWFormelTools", "MwstSaetze"))
            Dim question = "Einstellungen wurden geändert - Änderungen speichern?"
            ' Skip(1) drops the licence message shown at start-up.
            Assert.Equal({String.Format(R.ErrorVATRateExists, "19%"), R.ErrorNoVATRates, question, question, R.ErrorNoVATRates, question}, h.Shown.Skip(1))
            ' The menu label shows the first stored rate.
            Assert.Equal("19%", h.Addin.LabelOf("rpuMwst"))
        End Using
    End Sub

    <Fact>
    Public Sub OptionsAreStoredAndTheLanguageSwitches()
        Using h As New Host(Host.Book, "DoProto", "0")
            Dim pages As New List(Of String)
            h.Answer(Of frmMain)(Sub(f)
                                     ' The first form shows the German page title.
                                     pages.Add(f.pgOptions.Text)
                                     f.cbEnglishFormulas.Checked = True
                                     f.cbIconsOnly.Checked = True
                                     f.ucCommOptions.cbDoProto.Checked = True
                                     ' Flipping between index 0 and 1 switches the language
                                     ' whichever one is set. A second frmMain then shows, which
                                     ' the next queued answer receives.
                                     f.ucCommOptions.clLanguage.SelectedIndex = 1 - f.ucCommOptions.clLanguage.SelectedIndex
                                 End Sub)
            h.Answer(Of frmMain)(Sub(f)
                                     pages.Add(f.pgOptions.Text)
                                     f.cbIconsOnly.Checked = False
                                     f.btnDone.PerformClick()
                                 End Sub)
            h.Addin.ClickControl("rbtnOptions")
            Assert.Equal({"Optionen", "Options"}, pages)
            ' EnglishFormulas and DoProto stay on from the first form, and IconsOnly is off again
            ' from the second. The language is stored as "en".
            Assert.Equal({"1", "0", "1", "en", "1"}, {"EnglishFormulas", "IconsOnly", "DoProto", "LangCode", "CurrLang"}.Select(Function(k) GetSetting("DranoNia", "XlWFormelTools", k)))
            Assert.Equal("Help", h.Addin.LabelOf("rbtnHelp"))
            Assert.Equal("Gross → net", h.Addin.LabelOf("rbtnBruttoNetto"))
            Assert.Equal("DranoNia Excel Weekly Formula Tools", h.Addin.LabelOf("OBVATO:adxRibbonGroupXlFT"))
            ' With DoProto now on, WriteLOG appends to the log file in the app data folder.
            WriteLOG("written", True)
            Assert.Contains("written", IO.File.ReadAllText(AppDataPath() & "ErrorLOG.txt"))
        End Using
    End Sub

    <Fact>
    Public Sub LanguageSwitchKeepsTheVatRateShown()
        Using h As New Host
            h.Addin.OpenMenu("rpuMwst")
            ' rbtnMwst_2 is the third entry, 7%.
            h.Addin.ClickControl("rbtnMwst_2")
            For Each lang In {"Options", "Optionen"}
                ' Each round switches the language, then presses Done on the second form, which
                ' follows the switch.
                h.Answer(Of frmMain)(Sub(f) f.ucCommOptions.clLanguage.SelectedIndex = 1 - f.ucCommOptions.clLanguage.SelectedIndex)
                h.Answer(Of frmMain)(Sub(f) f.btnDone.PerformClick())
                h.Addin.ClickControl("rbtnOptions")
                Assert.Equal(lang, h.Addin.LabelOf("rbtnOptions"))
                Assert.Equal("7%", h.Addin.LabelOf("rpuMwst"))
            Next
            h.SelectCells("B2")
            h.Addin.ClickControl("rbtnNettoBrutto")
            ' The rate chosen before both switches still applies: 100 at 7% gives 107.
            Assert.Equal(107.0, h.Cell("B2").Value)
        End Using
    End Sub

    <Fact>
    Public Sub InfoHelpAndOrder()
        Dim marker = IO.Path.GetTempFileName()
        ' The marker is deleted, so its existence later can only come from the order script.
        IO.File.Delete(marker)
        Dim order = IO.Path.GetTempFileName()
        ' The order document is a shell script that creates the marker; chmod makes it executable.
        IO.File.WriteAllText(order, "#!/bin/sh" & vbLf & "touch '" & marker & "'" & vbLf)
        Process.Start("chmod", "+x " & order).WaitForExit()
        Using h As New Host(Host.Book, "BestellDOC", order)
            Dim title As String = Nothing
            h.Answer(Of frmInfo)(Sub(f)
                                     title = f.Text
                                     ' Showing the order runs the document named by the BestellDOC
                                     ' setting, so the script runs and the test polls for its
                                     ' marker.
                                     f.btnShowOrder.PerformClick()
                                 End Sub)
            h.Addin.ClickControl("rbtnInfo")
            Assert.StartsWith("Formel-Tools v1.0.0.0 | Excel 2016", title)
            h.Addin.ClickControl("rbtnHelp")
            Assert.StartsWith("Sie finden eine Kurzanleitung", h.Shown.Last())
            Dim until = Now.AddSeconds(10)
            While Not IO.File.Exists(marker) AndAlso Now < until
                Threading.Thread.Sleep(50)
            End While
            Assert.True(IO.File.Exists(marker))
        End Using
    End Sub

    <Fact>
    Public Sub LicenceIsMissingAndAnyFileIsRefused()
        Using h As New Host
            Assert.Equal(-1, LICInfos.intLicType)
            ' Shown(0) is the message from the licence check at start-up.
            Assert.StartsWith("Lizenzdatei nicht gefunden", h.Shown(0))
            Dim lic = IO.Path.Combine(IO.Path.GetTempPath(), "OBVATO_FORMELTOOLS.lic")
            IO.File.WriteAllText(lic, "Lizenz = 1")
            Dim state As String = Nothing
            h.Answer(Of frmMain)(Sub(f)
                                     f.btnLicense.PerformClick()
                                     f.Close()
                                 End Sub)
            h.Answer(Of frmLicense)(Sub(f)
                                        state = f.lblLicense.Text
                                        ' The answer for the file dialog is queued from inside the
                                        ' licence form's answer, so it is at the head of the queue
                                        ' when that dialog shows. Any Form type matches it.
                                        h.Answer(Of Form)(Sub(d) Host.ChooseFile(d, lic))
                                        f.btnReadLicense.PerformClick()
                                    End Sub)
            h.Addin.ClickControl("rbtnOptions")
            Assert.Equal("Installation", state)
            ' The chosen file is copied to the app data folder even though it fails verification.
            Assert.True(IO.File.Exists(AppDataPath() & "OBVATO_FORMELTOOLS.lic"))
            Assert.StartsWith("Lizenz kann nicht verifiziert werden", h.Shown.Last())
            ' The licence type is -1 both before and after reading the file.
            Assert.Equal(-1, LICInfos.intLicType)
        End Using
    End Sub

    <Fact>
    Public Sub MessageAndInputBoxesReturnTheAnswer()
        Using h As New Host
            h.Press(2)
            ' The result is the number of the button pressed, counting from 1.
            Assert.Equal(2, MsgBoxEx("?", {"A", "B", "C"}))
            h.Press(1, True)
            ' With the don't-show box checked, button 1 returns 257, which is 256 above the plain
            ' 1.
            Assert.Equal(257, MsgBoxEx("?", {"A", "B"}, eIcons.vbQuestion, 0, 0, True))
            h.Press(1)
            Assert.True(MsgBoxJN("?"))
            h.Press(2)
            ' Button 1 gives True and button 2 gives False.
            Assert.False(MsgBoxJN("?"))
            h.Type("abc")
            Assert.Equal("abc", InpBoxEx("?"))
            h.Type(Nothing)
            ' A cancelled input box returns the empty string.
            Assert.Equal("", InpBoxEx("?"))
        End Using
    End Sub

End Class
