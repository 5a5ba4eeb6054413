' Shows an About-style info form that describes the product, its edition and the host application,
' and offers links for ordering, help, the tools catalog and the service mailbox. The constructor
' sets the UI language first, and the Load handler then builds every caption from shared global
' flags and settings. The click handlers only hand off to shared helpers that open URLs, the order
' page or help.
Imports System.Threading, System.Globalization

Public Class frmInfo

    Public Sub New()
        ' The UI culture has to be set before InitializeComponent, so that localized designer
        ' resources load in the chosen language.
        Thread.CurrentThread.CurrentUICulture = New CultureInfo(LangCode)
        InitializeComponent()
    End Sub

    Private Sub frmInfo_ChangeUICues(sender As Object, e As System.Windows.Forms.UICuesEventArgs) Handles MyBase.ChangeUICues
    End Sub

    Private Sub frmInfo_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Any failing step below is skipped, so the form still opens with whatever captions were
        ' set before the failure.
        On Error Resume Next

        SetFormOptics(Me, True, Nothing)

        Using g As Drawing.Graphics = Me.CreateGraphics
            ' Above 96 DPI (more than 100% scaling) the address label keeps its font family but
            ' drops to 7 pt so it still fits.
            If g.DpiX > 96 Then
                lblAdr.Font = New System.Drawing.Font(lblAdr.Font.Name, 7.0!)
            End If
        End Using

        Dim StPG As String = GetApplicationName()
        Dim StVS As String

        Dim intApplVers As Integer = GetApplicationVersion()

        ' Choose is 1-based, so version 9 picks the first label and version 14 picks the sixth.
        ' Version 13 maps to an empty label, and an index outside 1 to 8 gives Nothing.
        StVS = StPG & " " & Choose(intApplVers - 8, "2000", "2002", "2003", "2007", "", "2010", "2013", "2016")
        StVS = StVS & " (" & Application.ProductVersion & ")"
        Dim StTV As String = IIf(CurrLang = eLangID.de, txtProgName_0, txtProgName_1)
        Dim STAT As String = StTV

        ' Only the first matching edition flag adds a suffix. "/Pro" is added only if the name
        ' doesn't already contain it.
        If LightVers Then
            StTV = StTV & "/Light"
        ElseIf DemoVers Then
            StTV = StTV & "/Testversion"
        ElseIf GratisVers Then
            StTV = StTV & IIf(CurrLang = eLangID.de, "/Gratis", "/Free")
        ElseIf EnterpriseVers Then
            StTV = StTV & "/Enterprise"
        ElseIf HasProVers And InStr(StTV, "/Pro") = 0 Then
            StTV = StTV & "/Pro"
        End If
        If NetVers Then
            StTV = StTV & " (N)"
        ElseIf SingleUserVers Then
            StTV = StTV & IIf(CurrLang = eLangID.de, " (E)", " (S)")
        End If

        With Me
            ' The "&&" in the name is collapsed to "&" because the caption shows text literally. "
            ' Bit" is appended only when the bitness text lacks it.
            .Text = Replace(StTV, "&&", "&") & " " & GetBuild() & " | " & StVS & gstrOffBitness & IIf(gstrOffBitness.Contains("Bit"), "", " Bit")
            llServiceMail.Image = ilIcons.Images("MailEdit")
        End With

        btnShowOrder.Text = IIf(CurrLang = eLangID.de, "Vollversion bestellen", "Order full version")
        btnHelp.Visible = HasHelp
        lblProg.Visible = HasHelp
        lblCR.Top = IIf(HasHelp, lblCR.Top, lblProg.Top)

        ' The order button appears if either the order document setting or the order URL setting
        ' is non-empty.
        Dim SgStOD As String = GetSetting(txtApp, txtSect, "BestellDOC", "")

        If SgStOD = "" Then
            SgStOD = GetSetting(txtApp, txtSect, "BestellURL", "")
        End If

        btnShowOrder.Visible = SgStOD <> "" Or 0 <> 0

        lblProdukt.Text = "DranoNia " & txtProgName & vbCrLf &
            IIf(CurrLang = eLangID.de, "für ", "for ") & StPG & " " & txtVers
        lblCR.Text = Year(Now()) & " © DranoNia Publishing, Erika Muster"
        lblTools.Text = IIf(CurrLang = eLangID.de, "Weitere ", "More ") & StPG & IIf(CurrLang = eLangID.de, "-Tools:", " tools:")
        urlToolsKatalog.Text = StPG & IIf(CurrLang = eLangID.de, "-Katalog", " catalog")
        ttForm.SetToolTip(urlToolsKatalog, IIf(CurrLang = eLangID.de, " Klicken Sie hier, um unseren " & StPG & "-Katalog anzuzeigen", " Click here to visit our catalog with " & StPG & " tools"))

    End Sub

    Private Sub btnDone_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnDone.Click
        Me.Close()
    End Sub

    Private Sub btnShowOrder_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnShowOrder.Click
        ShowOrder()
    End Sub

    Private Sub btnHelp_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles btnHelp.Click
        ShowHelp()
    End Sub

    Private Sub lblAddInWorld_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles lblAddInWorld.LinkClicked
        runURL("http://www.addin-katalog.example/katalog", ProcessWindowStyle.Maximized, False)
    End Sub

    Private Sub lblAdr_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles lblAdr.Click
        runURL("http://www.dranonia.example", ProcessWindowStyle.Maximized, False)
    End Sub

    Private Sub llServiceMail_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles llServiceMail.LinkClicked
        ' This host can't handle the mailto link, so the user gets a message box instead. Choosing
        ' button 1 copies the service address to the clipboard.
        If GetApplicationName() = "Outlook" Then
            Dim intRes As Integer = MsgBoxEx("Funktion kann in Outlook aus technischen Gründen nicht genutzt werden. Bitte rufen Sie die Funktion 'Neue Nachricht' auf und adressieren Sie die Nachricht an 'kundenservice@dranonia.example'...",
                                                {"Adresse in Zwischenablage", "OK"}, eIcons.vbInfo, 1, 2, False, "", "", "", -1, -1, 0, Nothing)
            If intRes = 1 Then My.Computer.Clipboard.SetText("kundenservice@dranonia.example")
        Else
            runURL("mailto:kundenservice@dranonia.example", ProcessWindowStyle.Normal, False)
        End If
    End Sub

    Private Sub urlToolsKatalog_LinkClicked(ByVal sender As Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles urlToolsKatalog.LinkClicked
        ' The lower-cased host name is used as the catalog anchor, so the page jumps to that
        ' host's section.
        runURL("http://www.addin-katalog.example/katalog#" & LCase(GetApplicationName()), ProcessWindowStyle.Maximized, False)
    End Sub

End Class
