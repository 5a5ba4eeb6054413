<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmLicense
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
		Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmLicense))
        Me.lblLF = New System.Windows.Forms.Label()
        Me.btnOrder = New System.Windows.Forms.Button()
        Me.btnReadLicense = New System.Windows.Forms.Button()
        Me.btnDone = New System.Windows.Forms.Button()
        Me.lblLICPath = New System.Windows.Forms.Label()
        Me.lblCUAU = New System.Windows.Forms.Label()
        Me.lblDomain = New System.Windows.Forms.Label()
        Me.lblActUser = New System.Windows.Forms.Label()
        Me.lvActive = New System.Windows.Forms.ListView()
        Me.chUser = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chMachine = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chLogedOn = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.imgFlag_1 = New System.Windows.Forms.PictureBox()
        Me.imgFlag_0 = New System.Windows.Forms.PictureBox()
        Me.imgLEDLila = New System.Windows.Forms.PictureBox()
        Me.imgLEDRed = New System.Windows.Forms.PictureBox()
        Me.imgLEDBlue = New System.Windows.Forms.PictureBox()
        Me.imgLEDYellow = New System.Windows.Forms.PictureBox()
        Me.imgLEDGreen = New System.Windows.Forms.PictureBox()
        Me.lblReg = New System.Windows.Forms.Label()
        Me.Line1 = New System.Windows.Forms.Label()
        Me.lblRegTXT = New System.Windows.Forms.Label()
        Me.lblLicense = New System.Windows.Forms.Label()
        Me.ilLEDs = New System.Windows.Forms.ImageList(Me.components)
        Me.DlgFileOpen = New System.Windows.Forms.OpenFileDialog()
        Me.ttForm = New System.Windows.Forms.ToolTip(Me.components)
        Me.pnlLEDs = New System.Windows.Forms.Panel()
        CType(Me.imgFlag_1, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imgFlag_0, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imgLEDLila, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imgLEDRed, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imgLEDBlue, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imgLEDYellow, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.imgLEDGreen, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pnlLEDs.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblLF
        '
		resources.ApplyResources(Me.lblLF, "lblLF")
        Me.lblLF.ForeColor = System.Drawing.Color.Gray
        Me.lblLF.Name = "lblLF"
        '
        'btnOrder
        '
		resources.ApplyResources(Me.btnOrder, "btnOrder")
        Me.btnOrder.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnOrder.Name = "btnOrder"
        Me.btnOrder.Tag = ""
        Me.ttForm.SetToolTip(Me.btnOrder, resources.GetString("btnOrder.ToolTip"))
        '
        'btnReadLicense
        '
		resources.ApplyResources(Me.btnReadLicense, "btnReadLicense")
        Me.btnReadLicense.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnReadLicense.Name = "btnReadLicense"
        Me.btnReadLicense.Tag = ""
        Me.ttForm.SetToolTip(Me.btnReadLicense, resources.GetString("btnReadLicense.ToolTip"))
        '
        'btnDone
        '
		resources.ApplyResources(Me.btnDone, "btnDone")
        Me.btnDone.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnDone.Name = "btnDone"
        Me.btnDone.Tag = ""
        Me.ttForm.SetToolTip(Me.btnDone, resources.GetString("btnDone.ToolTip"))
        '
        'lblLICPath
        '
		resources.ApplyResources(Me.lblLICPath, "lblLICPath")
        Me.lblLICPath.ForeColor = System.Drawing.Color.Gray
        Me.lblLICPath.Name = "lblLICPath"
        '
        'lblCUAU
        '
		resources.ApplyResources(Me.lblCUAU, "lblCUAU")
        Me.lblCUAU.ForeColor = System.Drawing.Color.Gray
        Me.lblCUAU.Name = "lblCUAU"
        '
        'lblDomain
        '
		resources.ApplyResources(Me.lblDomain, "lblDomain")
        Me.lblDomain.ForeColor = System.Drawing.Color.Gray
        Me.lblDomain.Name = "lblDomain"
        '
        'lblActUser
        '
		resources.ApplyResources(Me.lblActUser, "lblActUser")
        Me.lblActUser.Name = "lblActUser"
        '
        'lvActive
        '
        Me.lvActive.BackColor = System.Drawing.Color.WhiteSmoke
        Me.lvActive.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chUser, Me.chMachine, Me.chLogedOn})
        Me.lvActive.FullRowSelect = True
        Me.lvActive.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.lvActive.HideSelection = False
		resources.ApplyResources(Me.lvActive, "lvActive")
        Me.lvActive.MultiSelect = False
        Me.lvActive.Name = "lvActive"
        Me.lvActive.ShowGroups = False
        Me.lvActive.UseCompatibleStateImageBehavior = False
        Me.lvActive.View = System.Windows.Forms.View.Details
        '
        'chUser
        '
		resources.ApplyResources(Me.chUser, "chUser")
        '
        'chMachine
        '
		resources.ApplyResources(Me.chMachine, "chMachine")
        '
        'chLogedOn
        '
		resources.ApplyResources(Me.chLogedOn, "chLogedOn")
        '
        'imgFlag_1
        '
		resources.ApplyResources(Me.imgFlag_1, "imgFlag_1")
        Me.imgFlag_1.Name = "imgFlag_1"
        Me.imgFlag_1.TabStop = False
        Me.ttForm.SetToolTip(Me.imgFlag_1, resources.GetString("imgFlag_1.ToolTip"))
        '
        'imgFlag_0
        '
		resources.ApplyResources(Me.imgFlag_0, "imgFlag_0")
        Me.imgFlag_0.Name = "imgFlag_0"
        Me.imgFlag_0.TabStop = False
        Me.ttForm.SetToolTip(Me.imgFlag_0, resources.GetString("imgFlag_0.ToolTip"))
        '
        'imgLEDLila
        '
		resources.ApplyResources(Me.imgLEDLila, "imgLEDLila")
        Me.imgLEDLila.Name = "imgLEDLila"
        Me.imgLEDLila.TabStop = False
        Me.imgLEDLila.Tag = ""
        Me.ttForm.SetToolTip(Me.imgLEDLila, resources.GetString("imgLEDLila.ToolTip"))
        '
        'imgLEDRed
        '
		resources.ApplyResources(Me.imgLEDRed, "imgLEDRed")
        Me.imgLEDRed.Name = "imgLEDRed"
        Me.imgLEDRed.TabStop = False
        Me.imgLEDRed.Tag = ""
        Me.ttForm.SetToolTip(Me.imgLEDRed, resources.GetString("imgLEDRed.ToolTip"))
        '
        'imgLEDBlue
        '
		resources.ApplyResources(Me.imgLEDBlue, "imgLEDBlue")
        Me.imgLEDBlue.Name = "imgLEDBlue"
        Me.imgLEDBlue.TabStop = False
        Me.imgLEDBlue.Tag = ""
        Me.ttForm.SetToolTip(Me.imgLEDBlue, resources.GetString("imgLEDBlue.ToolTip"))
        '
        'imgLEDYellow
        '
		resources.ApplyResources(Me.imgLEDYellow, "imgLEDYellow")
        Me.imgLEDYellow.Name = "imgLEDYellow"
        Me.imgLEDYellow.TabStop = False
        Me.imgLEDYellow.Tag = ""
        Me.ttForm.SetToolTip(Me.imgLEDYellow, resources.GetString("imgLEDYellow.ToolTip"))
        '
        'imgLEDGreen
        '
		resources.ApplyResources(Me.imgLEDGreen, "imgLEDGreen")
        Me.imgLEDGreen.Name = "imgLEDGreen"
        Me.imgLEDGreen.TabStop = False
        Me.imgLEDGreen.Tag = ""
        Me.ttForm.SetToolTip(Me.imgLEDGreen, resources.GetString("imgLEDGreen.ToolTip"))
        '
        'lblReg
        '
		resources.ApplyResources(Me.lblReg, "lblReg")
        Me.lblReg.ForeColor = System.Drawing.Color.FromArgb(CType(CType(192, Byte), Integer), CType(CType(0, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblReg.Name = "lblReg"
        '
        'Line1
        '
        Me.Line1.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
		resources.ApplyResources(Me.Line1, "Line1")
        Me.Line1.Name = "Line1"
        '
        'lblRegTXT
        '
		resources.ApplyResources(Me.lblRegTXT, "lblRegTXT")
        Me.lblRegTXT.Name = "lblRegTXT"
        '
        'lblLicense
        '
		resources.ApplyResources(Me.lblLicense, "lblLicense")
        Me.lblLicense.ForeColor = System.Drawing.Color.Blue
        Me.lblLicense.Name = "lblLicense"
        '
        'ilLEDs
        '
		Me.ilLEDs.ImageStream = CType(resources.GetObject("ilLEDs.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilLEDs.TransparentColor = System.Drawing.Color.Transparent
        Me.ilLEDs.Images.SetKeyName(0, "Gelb")
        Me.ilLEDs.Images.SetKeyName(1, "Blau")
        Me.ilLEDs.Images.SetKeyName(2, "Grün")
        Me.ilLEDs.Images.SetKeyName(3, "Lila")
        Me.ilLEDs.Images.SetKeyName(4, "Rot")
        Me.ilLEDs.Images.SetKeyName(5, "Grau")
        Me.ilLEDs.Images.SetKeyName(6, "Key")
        '
        'DlgFileOpen
        '
		resources.ApplyResources(Me.DlgFileOpen, "DlgFileOpen")
        '
        'pnlLEDs
        '
		resources.ApplyResources(Me.pnlLEDs, "pnlLEDs")
        Me.pnlLEDs.BackColor = System.Drawing.Color.Transparent
        Me.pnlLEDs.Controls.Add(Me.imgLEDGreen)
        Me.pnlLEDs.Controls.Add(Me.imgLEDLila)
        Me.pnlLEDs.Controls.Add(Me.imgLEDRed)
        Me.pnlLEDs.Controls.Add(Me.imgLEDBlue)
        Me.pnlLEDs.Controls.Add(Me.imgLEDYellow)
        Me.pnlLEDs.Name = "pnlLEDs"
        '
        'frmLicense
        '
		resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnDone
        Me.Controls.Add(Me.pnlLEDs)
        Me.Controls.Add(Me.lblLF)
        Me.Controls.Add(Me.btnOrder)
        Me.Controls.Add(Me.lblLicense)
        Me.Controls.Add(Me.btnReadLicense)
        Me.Controls.Add(Me.lblRegTXT)
        Me.Controls.Add(Me.btnDone)
        Me.Controls.Add(Me.Line1)
        Me.Controls.Add(Me.lblLICPath)
        Me.Controls.Add(Me.lblReg)
        Me.Controls.Add(Me.lblCUAU)
        Me.Controls.Add(Me.lblDomain)
        Me.Controls.Add(Me.lblActUser)
        Me.Controls.Add(Me.lvActive)
        Me.Controls.Add(Me.imgFlag_1)
        Me.Controls.Add(Me.imgFlag_0)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmLicense"
        CType(Me.imgFlag_1, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imgFlag_0, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imgLEDLila, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imgLEDRed, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imgLEDBlue, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imgLEDYellow, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.imgLEDGreen, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pnlLEDs.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents lblLicense As System.Windows.Forms.Label
    Friend WithEvents lblRegTXT As System.Windows.Forms.Label
    Friend WithEvents Line1 As System.Windows.Forms.Label
    Friend WithEvents lblReg As System.Windows.Forms.Label
    Friend WithEvents imgFlag_1 As System.Windows.Forms.PictureBox
    Friend WithEvents imgFlag_0 As System.Windows.Forms.PictureBox
    Friend WithEvents imgLEDLila As System.Windows.Forms.PictureBox
    Friend WithEvents imgLEDRed As System.Windows.Forms.PictureBox
    Friend WithEvents imgLEDBlue As System.Windows.Forms.PictureBox
    Friend WithEvents imgLEDYellow As System.Windows.Forms.PictureBox
    Friend WithEvents imgLEDGreen As System.Windows.Forms.PictureBox
    Friend WithEvents lblActUser As System.Windows.Forms.Label
    Friend WithEvents lvActive As System.Windows.Forms.ListView
    Friend WithEvents chUser As System.Windows.Forms.ColumnHeader
    Friend WithEvents chMachine As System.Windows.Forms.ColumnHeader
    Friend WithEvents chLogedOn As System.Windows.Forms.ColumnHeader
    Friend WithEvents lblDomain As System.Windows.Forms.Label
    Friend WithEvents lblLICPath As System.Windows.Forms.Label
    Friend WithEvents lblCUAU As System.Windows.Forms.Label
    Friend WithEvents btnDone As System.Windows.Forms.Button
    Friend WithEvents ttForm As System.Windows.Forms.ToolTip
    Friend WithEvents ilLEDs As System.Windows.Forms.ImageList
    Friend WithEvents DlgFileOpen As System.Windows.Forms.OpenFileDialog
    Friend WithEvents btnReadLicense As System.Windows.Forms.Button
    Friend WithEvents btnOrder As System.Windows.Forms.Button
    Friend WithEvents lblLF As System.Windows.Forms.Label
    Friend WithEvents pnlLEDs As System.Windows.Forms.Panel
End Class
