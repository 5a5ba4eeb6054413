Imports Xunit
Imports DordaNex

''' <summary>One test a job, through the add-in as the host joins it.</summary>
Public Class JobTests

    <Fact>
    Public Sub ConnectAndDisconnect()
        Using h As New Host
            Assert.Contains("idQ=""OBVATO:DranoNia""", h.Addin.RibbonXml.ToString())
            Assert.Equal("19%", h.Addin.LabelOf("rpuMwst"))
            Assert.Contains("Lizenzdatei nicht gefunden", h.Shown(0))
        End Using
    End Sub

    <Fact>
    Public Sub NetToGrossAndBack()
        Using h As New Host
            h.SelectCells("B2:B3")
            h.Addin.ClickControl("rbtnNettoBrutto")
            Assert.Equal(119.0, h.Cell("B2").Value)
            Assert.Equal(59.5, h.Cell("B3").Value)
            h.Addin.ClickControl("rbtnBruttoNetto")
            Assert.Equal(100.0, h.Cell("B2").Value)
        End Using
    End Sub

End Class
