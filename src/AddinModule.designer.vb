Imports System.ComponentModel

<Global.System.Runtime.InteropServices.GuidAttribute("427793EF-D239-43EC-B635-CCB28A5E1D99"), _
 Global.System.Runtime.InteropServices.ProgIdAttribute("DordaNex.AddinModule")> _
Partial Public Class AddinModule

    Inherits AddinExpress.MSO.ADXAddinModule

    Private components As IContainer

    Friend WithEvents adxOBVATORibbonTab As AddinExpress.MSO.ADXRibbonTab
    Friend WithEvents adxRibbonGroupXlFT As AddinExpress.MSO.ADXRibbonGroup
    Friend WithEvents AdxRibbonBox1 As AddinExpress.MSO.ADXRibbonBox
    Friend WithEvents rbtnBruttoNetto As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonSeparator1 As AddinExpress.MSO.ADXRibbonSeparator
    Friend WithEvents AdxRibbonBox2 As AddinExpress.MSO.ADXRibbonBox
    Friend WithEvents rbtnInfo As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents rbtnHelp As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents rbtnOptions As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents adxExcelEvents As AddinExpress.MSO.ADXExcelAppEvents
    Friend WithEvents rpuMwst As AddinExpress.MSO.ADXRibbonMenu
    Friend WithEvents rbtnNettoBrutto As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonBox3 As AddinExpress.MSO.ADXRibbonBox
    Friend WithEvents rbtnFormelnKopieren As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents AdxRibbonSeparator2 As AddinExpress.MSO.ADXRibbonSeparator
    Friend WithEvents rbtnFormelErgebnisse As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents rbtnFormelnSchuetzen As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents rbtnFormelnAuflisten As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents rbtnZirkelbezuege As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents rbtnNamensRef As AddinExpress.MSO.ADXRibbonButton
    Friend WithEvents bgwInitLICCheck As System.ComponentModel.BackgroundWorker

    'This method is required for Windows Forms designer support.
    'Do not change the method contents inside the source code editor. The Forms designer might
    'not be able to load this method if it was changed manually.
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(AddinModule))
        Me.adxOBVATORibbonTab = New AddinExpress.MSO.ADXRibbonTab(Me.components)
        Me.adxRibbonGroupXlFT = New AddinExpress.MSO.ADXRibbonGroup(Me.components)
        Me.AdxRibbonBox1 = New AddinExpress.MSO.ADXRibbonBox(Me.components)
        Me.rpuMwst = New AddinExpress.MSO.ADXRibbonMenu(Me.components)
        Me.rbtnBruttoNetto = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rbtnNettoBrutto = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.AdxRibbonSeparator1 = New AddinExpress.MSO.ADXRibbonSeparator(Me.components)
        Me.AdxRibbonBox3 = New AddinExpress.MSO.ADXRibbonBox(Me.components)
        Me.rbtnFormelnKopieren = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rbtnFormelErgebnisse = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rbtnFormelnSchuetzen = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rbtnFormelnAuflisten = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rbtnZirkelbezuege = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rbtnNamensRef = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.AdxRibbonSeparator2 = New AddinExpress.MSO.ADXRibbonSeparator(Me.components)
        Me.AdxRibbonBox2 = New AddinExpress.MSO.ADXRibbonBox(Me.components)
        Me.rbtnHelp = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rbtnInfo = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.rbtnOptions = New AddinExpress.MSO.ADXRibbonButton(Me.components)
        Me.adxExcelEvents = New AddinExpress.MSO.ADXExcelAppEvents(Me.components)
        Me.bgwInitLICCheck = New System.ComponentModel.BackgroundWorker()
        resources.ApplyResources(Me.adxOBVATORibbonTab, "adxOBVATORibbonTab")
        Me.adxOBVATORibbonTab.Controls.Add(Me.adxRibbonGroupXlFT)
        Me.adxOBVATORibbonTab.Id = "DranoNia"
        Me.adxOBVATORibbonTab.Ribbons = CType(524288UI, AddinExpress.MSO.ADXRibbons)
        Me.adxOBVATORibbonTab.Shared = True
        resources.ApplyResources(Me.adxRibbonGroupXlFT, "adxRibbonGroupXlFT")
        Me.adxRibbonGroupXlFT.Controls.Add(Me.AdxRibbonBox1)
        Me.adxRibbonGroupXlFT.Controls.Add(Me.AdxRibbonSeparator1)
        Me.adxRibbonGroupXlFT.Controls.Add(Me.AdxRibbonBox3)
        Me.adxRibbonGroupXlFT.Controls.Add(Me.AdxRibbonSeparator2)
        Me.adxRibbonGroupXlFT.Controls.Add(Me.AdxRibbonBox2)
        Me.adxRibbonGroupXlFT.Id = "adxRibbonGroupXlFT"
        Me.adxRibbonGroupXlFT.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.adxRibbonGroupXlFT.Ribbons = CType(524288UI, AddinExpress.MSO.ADXRibbons)
        Me.adxRibbonGroupXlFT.Shared = True
        Me.AdxRibbonBox1.BoxStyle = AddinExpress.MSO.ADXRibbonXBoxStyle.Vertical
        Me.AdxRibbonBox1.Controls.Add(Me.rpuMwst)
        Me.AdxRibbonBox1.Controls.Add(Me.rbtnBruttoNetto)
        Me.AdxRibbonBox1.Controls.Add(Me.rbtnNettoBrutto)
        Me.AdxRibbonBox1.Id = "AdxRibbonBox1"
        Me.AdxRibbonBox1.Ribbons = CType(524288UI, AddinExpress.MSO.ADXRibbons)
        resources.ApplyResources(Me.rpuMwst, "rpuMwst")
        Me.rpuMwst.Dynamic = True
        Me.rpuMwst.Id = "rpuMwst"
        Me.rpuMwst.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rpuMwst.Ribbons = CType(524288UI, AddinExpress.MSO.ADXRibbons)
        resources.ApplyResources(Me.rbtnBruttoNetto, "rbtnBruttoNetto")
        Me.rbtnBruttoNetto.Glyph = resources.GetObject("rbtnBruttoNetto.Glyph")
        Me.rbtnBruttoNetto.Id = "rbtnBruttoNetto"
        Me.rbtnBruttoNetto.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnBruttoNetto.Ribbons = CType(524288UI, AddinExpress.MSO.ADXRibbons)
        resources.ApplyResources(Me.rbtnNettoBrutto, "rbtnNettoBrutto")
        Me.rbtnNettoBrutto.Glyph = resources.GetObject("rbtnNettoBrutto.Glyph")
        Me.rbtnNettoBrutto.Id = "rbtnNettoBrutto"
        Me.rbtnNettoBrutto.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnNettoBrutto.Ribbons = CType(524288UI, AddinExpress.MSO.ADXRibbons)
        Me.AdxRibbonSeparator1.Id = "AdxRibbonSeparator1"
        Me.AdxRibbonSeparator1.Ribbons = CType(524288UI, AddinExpress.MSO.ADXRibbons)
        Me.AdxRibbonBox3.BoxStyle = AddinExpress.MSO.ADXRibbonXBoxStyle.Vertical
        Me.AdxRibbonBox3.Controls.Add(Me.rbtnFormelnKopieren)
        Me.AdxRibbonBox3.Controls.Add(Me.rbtnFormelErgebnisse)
        Me.AdxRibbonBox3.Controls.Add(Me.rbtnFormelnSchuetzen)
        Me.AdxRibbonBox3.Controls.Add(Me.rbtnFormelnAuflisten)
        Me.AdxRibbonBox3.Controls.Add(Me.rbtnZirkelbezuege)
        Me.AdxRibbonBox3.Controls.Add(Me.rbtnNamensRef)
        Me.AdxRibbonBox3.Id = "AdxRibbonBox3"
        Me.AdxRibbonBox3.Ribbons = CType(524288UI, AddinExpress.MSO.ADXRibbons)
        resources.ApplyResources(Me.rbtnFormelnKopieren, "rbtnFormelnKopieren")
        Me.rbtnFormelnKopieren.Glyph = resources.GetObject("rbtnFormelnKopieren.Glyph")
        Me.rbtnFormelnKopieren.Id = "rbtnFormelnKopieren"
        Me.rbtnFormelnKopieren.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnFormelnKopieren.Ribbons = CType(524288UI, AddinExpress.MSO.ADXRibbons)
        resources.ApplyResources(Me.rbtnFormelErgebnisse, "rbtnFormelErgebnisse")
        Me.rbtnFormelErgebnisse.Glyph = resources.GetObject("rbtnFormelErgebnisse.Glyph")
        Me.rbtnFormelErgebnisse.Id = "rbtnFormelErgebnisse"
        Me.rbtnFormelErgebnisse.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnFormelErgebnisse.Ribbons = CType(524288UI, AddinExpress.MSO.ADXRibbons)
        resources.ApplyResources(Me.rbtnFormelnSchuetzen, "rbtnFormelnSchuetzen")
        Me.rbtnFormelnSchuetzen.Glyph = resources.GetObject("rbtnFormelnSchuetzen.Glyph")
        Me.rbtnFormelnSchuetzen.Id = "rbtnFormelnSchuetzen"
        Me.rbtnFormelnSchuetzen.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnFormelnSchuetzen.Ribbons = CType(524288UI, AddinExpress.MSO.ADXRibbons)
        resources.ApplyResources(Me.rbtnFormelnAuflisten, "rbtnFormelnAuflisten")
        Me.rbtnFormelnAuflisten.Glyph = resources.GetObject("rbtnFormelnAuflisten.Glyph")
        Me.rbtnFormelnAuflisten.Id = "rbtnFormelnAuflisten"
        Me.rbtnFormelnAuflisten.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnFormelnAuflisten.Ribbons = CType(524288UI, AddinExpress.MSO.ADXRibbons)
        resources.ApplyResources(Me.rbtnZirkelbezuege, "rbtnZirkelbezuege")
        Me.rbtnZirkelbezuege.Glyph = resources.GetObject("rbtnZirkelbezuege.Glyph")
        Me.rbtnZirkelbezuege.Id = "rbtnZirkelbezuege"
        Me.rbtnZirkelbezuege.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnZirkelbezuege.Ribbons = CType(524288UI, AddinExpress.MSO.ADXRibbons)
        resources.ApplyResources(Me.rbtnNamensRef, "rbtnNamensRef")
        Me.rbtnNamensRef.Glyph = resources.GetObject("rbtnNamensRef.Glyph")
        Me.rbtnNamensRef.Id = "rbtnNamensRef"
        Me.rbtnNamensRef.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnNamensRef.Ribbons = CType(524288UI, AddinExpress.MSO.ADXRibbons)
        Me.AdxRibbonSeparator2.Id = "AdxRibbonSeparator2"
        Me.AdxRibbonSeparator2.Ribbons = CType(524288UI, AddinExpress.MSO.ADXRibbons)
        Me.AdxRibbonBox2.BoxStyle = AddinExpress.MSO.ADXRibbonXBoxStyle.Vertical
        Me.AdxRibbonBox2.Controls.Add(Me.rbtnHelp)
        Me.AdxRibbonBox2.Controls.Add(Me.rbtnInfo)
        Me.AdxRibbonBox2.Controls.Add(Me.rbtnOptions)
        Me.AdxRibbonBox2.Id = "AdxRibbonBox2"
        Me.AdxRibbonBox2.Ribbons = CType(524288UI, AddinExpress.MSO.ADXRibbons)
        resources.ApplyResources(Me.rbtnHelp, "rbtnHelp")
        Me.rbtnHelp.Glyph = resources.GetObject("rbtnHelp.Glyph")
        Me.rbtnHelp.Id = "rbtnHelp"
        Me.rbtnHelp.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnHelp.Ribbons = CType(524288UI, AddinExpress.MSO.ADXRibbons)
        resources.ApplyResources(Me.rbtnInfo, "rbtnInfo")
        Me.rbtnInfo.Glyph = resources.GetObject("rbtnInfo.Glyph")
        Me.rbtnInfo.Id = "rbtnInfo"
        Me.rbtnInfo.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnInfo.Ribbons = CType(524288UI, AddinExpress.MSO.ADXRibbons)
        resources.ApplyResources(Me.rbtnOptions, "rbtnOptions")
        Me.rbtnOptions.Glyph = resources.GetObject("rbtnOptions.Glyph")
        Me.rbtnOptions.Id = "rbtnOptions"
        Me.rbtnOptions.ImageTransparentColor = System.Drawing.Color.Transparent
        Me.rbtnOptions.Ribbons = CType(524288UI, AddinExpress.MSO.ADXRibbons)
        resources.ApplyResources(Me, "$this")
        Me.Namespace = "DranoNiaAddIns"
        Me.SupportedApps = CType(AddinExpress.MSO.ADXOfficeHostApp.ohaExcel, AddinExpress.MSO.ADXOfficeHostApp)
    End Sub

    Public Overrides Function GetContainer() As IContainer
        If components Is Nothing Then
            components = New System.ComponentModel.Container
        End If
        Return components
    End Function

#Region " Add-in Express automatic code"
    <Global.System.Runtime.InteropServices.ComRegisterFunctionAttribute()> _
    Public Shared Sub AddinRegister(ByVal t As Type)
        AddinExpress.MSO.ADXAddinModule.ADXRegister(t)
    End Sub
    <Global.System.Runtime.InteropServices.ComUnregisterFunctionAttribute()> _
    Public Shared Sub AddinUnregister(ByVal t As Type)
        AddinExpress.MSO.ADXAddinModule.ADXUnregister(t)
    End Sub
    Public Overrides Sub UninstallControls()
        MyBase.UninstallControls()
    End Sub
#End Region

End Class
