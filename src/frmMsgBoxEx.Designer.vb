<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMsgBoxEx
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMsgBoxEx))
        Me.picIcon = New System.Windows.Forms.PictureBox()
        Me.lblPrompt = New System.Windows.Forms.Label()
        Me.cbDontShow = New System.Windows.Forms.CheckBox()
        Me.picInfo = New System.Windows.Forms.PictureBox()
        Me.btn1 = New System.Windows.Forms.Button()
        Me.btn2 = New System.Windows.Forms.Button()
        Me.btn3 = New System.Windows.Forms.Button()
        Me.btn4 = New System.Windows.Forms.Button()
        Me.ilIcons = New System.Windows.Forms.ImageList(Me.components)
        Me.tmrAutoClose = New System.Windows.Forms.Timer(Me.components)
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
        Me.lblPrompt.AutoSize = True
        Me.lblPrompt.Location = New System.Drawing.Point(64, 16)
        Me.lblPrompt.MaximumSize = New System.Drawing.Size(352, 0)
        Me.lblPrompt.MinimumSize = New System.Drawing.Size(0, 32)
        Me.lblPrompt.TabIndex = 0
        Me.lblPrompt.Name = "lblPrompt"
        '
        'cbDontShow
        '
        Me.cbDontShow.AutoSize = True
        Me.cbDontShow.Location = New System.Drawing.Point(64, 56)
        Me.cbDontShow.TabIndex = 5
        Me.cbDontShow.Visible = False
        Me.cbDontShow.Name = "cbDontShow"
        '
        'picInfo
        '
        Me.picInfo.Location = New System.Drawing.Point(16, 80)
        Me.picInfo.Size = New System.Drawing.Size(24, 24)
        Me.picInfo.SizeMode = System.Windows.Forms.PictureBoxSizeMode.Zoom
        Me.picInfo.TabStop = False
        Me.picInfo.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.picInfo.Cursor = System.Windows.Forms.Cursors.Hand
        Me.picInfo.Visible = False
        Me.picInfo.Name = "picInfo"
        '
        'btn1
        '
        Me.btn1.Location = New System.Drawing.Point(330, 80)
        Me.btn1.Size = New System.Drawing.Size(90, 26)
        Me.btn1.TabIndex = 1
        Me.btn1.Visible = False
        Me.btn1.Name = "btn1"
        '
        'btn2
        '
        Me.btn2.Location = New System.Drawing.Point(330, 80)
        Me.btn2.Size = New System.Drawing.Size(90, 26)
        Me.btn2.TabIndex = 2
        Me.btn2.Visible = False
        Me.btn2.Name = "btn2"
        '
        'btn3
        '
        Me.btn3.Location = New System.Drawing.Point(330, 80)
        Me.btn3.Size = New System.Drawing.Size(90, 26)
        Me.btn3.TabIndex = 3
        Me.btn3.Visible = False
        Me.btn3.Name = "btn3"
        '
        'btn4
        '
        Me.btn4.Location = New System.Drawing.Point(330, 80)
        Me.btn4.Size = New System.Drawing.Size(90, 26)
        Me.btn4.TabIndex = 4
        Me.btn4.Visible = False
        Me.btn4.Name = "btn4"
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
        'frmMsgBoxEx
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(432, 120)
        Me.Controls.Add(Me.picIcon)
        Me.Controls.Add(Me.lblPrompt)
        Me.Controls.Add(Me.cbDontShow)
        Me.Controls.Add(Me.picInfo)
        Me.Controls.Add(Me.btn1)
        Me.Controls.Add(Me.btn2)
        Me.Controls.Add(Me.btn3)
        Me.Controls.Add(Me.btn4)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMsgBoxEx"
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
    Friend WithEvents cbDontShow As System.Windows.Forms.CheckBox
    Friend WithEvents picInfo As System.Windows.Forms.PictureBox
    Friend WithEvents btn1 As System.Windows.Forms.Button
    Friend WithEvents btn2 As System.Windows.Forms.Button
    Friend WithEvents btn3 As System.Windows.Forms.Button
    Friend WithEvents btn4 As System.Windows.Forms.Button
    Friend WithEvents ilIcons As System.Windows.Forms.ImageList
    Friend WithEvents tmrAutoClose As System.Windows.Forms.Timer
End Class
