<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmInpBoxEx
    Inherits System.Windows.Forms.Form

    'Das Formular überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Wird vom Windows Form-Designer benötigt.
    Private components As System.ComponentModel.IContainer

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich.
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmInpBoxEx))
        Me.picIcon = New System.Windows.Forms.PictureBox()
        Me.lblPrompt = New System.Windows.Forms.Label()
        Me.txtInput = New System.Windows.Forms.TextBox()
        Me.cbCheckbox = New System.Windows.Forms.CheckBox()
        Me.picInfo = New System.Windows.Forms.PictureBox()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.ilIcons = New System.Windows.Forms.ImageList(Me.components)
        CType(Me.picIcon, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.picInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'picIcon
        '
        Me.picIcon.Location = New System.Drawing.Point(16, 16)
        Me.picIcon.Size = New System.Drawing.Size(32, 32)
        Me.picIcon.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.picIcon.TabStop = False
        Me.picIcon.Name = "picIcon"
        '
        'lblPrompt
        '
        Me.lblPrompt.Location = New System.Drawing.Point(64, 16)
        Me.lblPrompt.Size = New System.Drawing.Size(352, 40)
        Me.lblPrompt.TabIndex = 4
        Me.lblPrompt.Name = "lblPrompt"
        '
        'txtInput
        '
        Me.txtInput.Location = New System.Drawing.Point(64, 72)
        Me.txtInput.Size = New System.Drawing.Size(352, 20)
        Me.txtInput.TabIndex = 0
        Me.txtInput.Name = "txtInput"
        '
        'cbCheckbox
        '
        Me.cbCheckbox.AutoSize = True
        Me.cbCheckbox.Location = New System.Drawing.Point(64, 104)
        Me.cbCheckbox.TabIndex = 3
        Me.cbCheckbox.Visible = False
        Me.cbCheckbox.Name = "cbCheckbox"
        '
        'picInfo
        '
        Me.picInfo.Location = New System.Drawing.Point(16, 112)
        Me.picInfo.Size = New System.Drawing.Size(24, 24)
        Me.picInfo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.picInfo.TabStop = False
        Me.picInfo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picInfo.Cursor = System.Windows.Forms.Cursors.Hand
        Me.picInfo.Visible = False
        Me.picInfo.Name = "picInfo"
        '
        'btnOK
        '
        Me.btnOK.Location = New System.Drawing.Point(246, 112)
        Me.btnOK.Size = New System.Drawing.Size(80, 26)
        Me.btnOK.TabIndex = 1
        Me.btnOK.Text = "OK"
        Me.btnOK.Name = "btnOK"
        '
        'btnCancel
        '
        Me.btnCancel.Location = New System.Drawing.Point(336, 112)
        Me.btnCancel.Size = New System.Drawing.Size(80, 26)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Abbrechen"
        Me.btnCancel.Name = "btnCancel"
        '
        'ilIcons
        '
        Me.ilIcons.ImageStream = CType(resources.GetObject("ilIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilIcons.TransparentColor = System.Drawing.Color.Transparent
        Me.ilIcons.Images.SetKeyName(0, "Info")
        Me.ilIcons.Images.SetKeyName(1, "Question")
        Me.ilIcons.Images.SetKeyName(2, "Critical")
        Me.ilIcons.Images.SetKeyName(3, "Exclamation")
        '
        'frmInpBoxEx
        '
        Me.AcceptButton = Me.btnOK
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnCancel
        Me.ClientSize = New System.Drawing.Size(432, 150)
        Me.Tag = ""
        Me.Controls.Add(Me.picIcon)
        Me.Controls.Add(Me.lblPrompt)
        Me.Controls.Add(Me.txtInput)
        Me.Controls.Add(Me.cbCheckbox)
        Me.Controls.Add(Me.picInfo)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmInpBoxEx"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        CType(Me.picIcon, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.picInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents picIcon As System.Windows.Forms.PictureBox
    Friend WithEvents lblPrompt As System.Windows.Forms.Label
    Friend WithEvents txtInput As System.Windows.Forms.TextBox
    Friend WithEvents cbCheckbox As System.Windows.Forms.CheckBox
    Friend WithEvents picInfo As System.Windows.Forms.PictureBox
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents ilIcons As System.Windows.Forms.ImageList
End Class
