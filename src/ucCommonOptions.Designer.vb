<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ucCommonOptions
    Inherits System.Windows.Forms.UserControl

    'UserControl überschreibt den Löschvorgang, um die Komponentenliste zu bereinigen.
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ucCommonOptions))
        Me.grpLanguage = New System.Windows.Forms.GroupBox()
        Me.lblLanguageTXT = New System.Windows.Forms.Label()
        Me.clLanguage = New DordaNex.LanguageComboBox()
        Me.grpProto = New System.Windows.Forms.GroupBox()
        Me.lblMailerLOG = New System.Windows.Forms.LinkLabel()
        Me.cbDoProto = New System.Windows.Forms.CheckBox()
        Me.btnLOGDelete = New System.Windows.Forms.Button()
        Me.btnLOGClipboard = New System.Windows.Forms.Button()
        Me.btnLOGNotepad = New System.Windows.Forms.Button()
        Me.btnLOGExplorer = New System.Windows.Forms.Button()
        Me.btnAddIns = New System.Windows.Forms.Button()
        Me.lblLOGPath = New System.Windows.Forms.LinkLabel()
        Me.ttForm = New System.Windows.Forms.ToolTip(Me.components)
        Me.ilIcons = New System.Windows.Forms.ImageList(Me.components)
        Me.grpLanguage.SuspendLayout()
        Me.grpProto.SuspendLayout()
        Me.SuspendLayout()
        '
        'grpLanguage
        '
        resources.ApplyResources(Me.grpLanguage, "grpLanguage")
        Me.grpLanguage.Controls.Add(Me.lblLanguageTXT)
        Me.grpLanguage.Controls.Add(Me.clLanguage)
        Me.grpLanguage.Name = "grpLanguage"
        Me.grpLanguage.TabStop = False
        '
        'lblLanguageTXT
        '
        resources.ApplyResources(Me.lblLanguageTXT, "lblLanguageTXT")
        Me.lblLanguageTXT.Name = "lblLanguageTXT"
        '
        'clLanguage
        '
        resources.ApplyResources(Me.clLanguage, "clLanguage")
        Me.clLanguage.FormattingEnabled = True
        Me.clLanguage.Name = "clLanguage"
        Me.clLanguage.SelectedItem = Nothing
        '
        'grpProto
        '
        resources.ApplyResources(Me.grpProto, "grpProto")
        Me.grpProto.Controls.Add(Me.lblMailerLOG)
        Me.grpProto.Controls.Add(Me.cbDoProto)
        Me.grpProto.Controls.Add(Me.btnLOGDelete)
        Me.grpProto.Controls.Add(Me.btnLOGClipboard)
        Me.grpProto.Controls.Add(Me.btnLOGNotepad)
        Me.grpProto.Controls.Add(Me.btnLOGExplorer)
        Me.grpProto.Controls.Add(Me.btnAddIns)
        Me.grpProto.Controls.Add(Me.lblLOGPath)
        Me.grpProto.Name = "grpProto"
        Me.grpProto.TabStop = False
        '
        'lblMailerLOG
        '
        resources.ApplyResources(Me.lblMailerLOG, "lblMailerLOG")
        Me.lblMailerLOG.BackColor = System.Drawing.Color.Transparent
        Me.lblMailerLOG.Name = "lblMailerLOG"
        Me.lblMailerLOG.TabStop = True
        Me.ttForm.SetToolTip(Me.lblMailerLOG, resources.GetString("lblMailerLOG.ToolTip"))
        '
        'cbDoProto
        '
        resources.ApplyResources(Me.cbDoProto, "cbDoProto")
        Me.cbDoProto.Name = "cbDoProto"
        Me.cbDoProto.Tag = ""
        '
        'btnLOGDelete
        '
        resources.ApplyResources(Me.btnLOGDelete, "btnLOGDelete")
        Me.btnLOGDelete.Name = "btnLOGDelete"
        Me.btnLOGDelete.Tag = ""
        Me.ttForm.SetToolTip(Me.btnLOGDelete, resources.GetString("btnLOGDelete.ToolTip"))
        '
        'btnLOGClipboard
        '
        resources.ApplyResources(Me.btnLOGClipboard, "btnLOGClipboard")
        Me.btnLOGClipboard.Name = "btnLOGClipboard"
        Me.btnLOGClipboard.Tag = ""
        Me.ttForm.SetToolTip(Me.btnLOGClipboard, resources.GetString("btnLOGClipboard.ToolTip"))
        '
        'btnLOGNotepad
        '
        resources.ApplyResources(Me.btnLOGNotepad, "btnLOGNotepad")
        Me.btnLOGNotepad.Name = "btnLOGNotepad"
        Me.ttForm.SetToolTip(Me.btnLOGNotepad, resources.GetString("btnLOGNotepad.ToolTip"))
        '
        'btnLOGExplorer
        '
        resources.ApplyResources(Me.btnLOGExplorer, "btnLOGExplorer")
        Me.btnLOGExplorer.Name = "btnLOGExplorer"
        Me.ttForm.SetToolTip(Me.btnLOGExplorer, resources.GetString("btnLOGExplorer.ToolTip"))
        '
        'btnAddIns
        '
        resources.ApplyResources(Me.btnAddIns, "btnAddIns")
        Me.btnAddIns.Name = "btnAddIns"
        Me.btnAddIns.Tag = ""
        Me.ttForm.SetToolTip(Me.btnAddIns, resources.GetString("btnAddIns.ToolTip"))
        '
        'lblLOGPath
        '
        resources.ApplyResources(Me.lblLOGPath, "lblLOGPath")
        Me.lblLOGPath.BackColor = System.Drawing.Color.Transparent
        Me.lblLOGPath.Name = "lblLOGPath"
        Me.lblLOGPath.TabStop = True
        Me.ttForm.SetToolTip(Me.lblLOGPath, resources.GetString("lblLOGPath.ToolTip"))
        '
        'ilIcons
        '
        Me.ilIcons.ImageStream = CType(resources.GetObject("ilIcons.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ilIcons.TransparentColor = System.Drawing.Color.Transparent
        Me.ilIcons.Images.SetKeyName(0, "de")
        Me.ilIcons.Images.SetKeyName(1, "en")
        '
        'ucCommonOptions
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        resources.ApplyResources(Me, "$this")
        Me.BackColor = System.Drawing.Color.Transparent
        Me.Controls.Add(Me.grpLanguage)
        Me.Controls.Add(Me.grpProto)
        Me.Name = "ucCommonOptions"
        Me.grpLanguage.ResumeLayout(False)
        Me.grpLanguage.PerformLayout()
        Me.grpProto.ResumeLayout(False)
        Me.grpProto.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents grpLanguage As System.Windows.Forms.GroupBox
    Friend WithEvents grpProto As System.Windows.Forms.GroupBox
    Friend WithEvents cbDoProto As System.Windows.Forms.CheckBox
    Friend WithEvents btnLOGDelete As System.Windows.Forms.Button
    Friend WithEvents btnLOGClipboard As System.Windows.Forms.Button
    Friend WithEvents btnLOGNotepad As System.Windows.Forms.Button
    Friend WithEvents btnLOGExplorer As System.Windows.Forms.Button
    Friend WithEvents btnAddIns As System.Windows.Forms.Button
    Friend WithEvents lblLOGPath As System.Windows.Forms.LinkLabel
    Friend WithEvents ttForm As System.Windows.Forms.ToolTip
    Friend WithEvents lblLanguageTXT As System.Windows.Forms.Label
    Friend WithEvents clLanguage As DordaNex.LanguageComboBox
    Friend WithEvents ilIcons As System.Windows.Forms.ImageList
    Friend WithEvents lblMailerLOG As System.Windows.Forms.LinkLabel
End Class
