<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmMain))
        Me.lblStatus = New System.Windows.Forms.Label()
        Me.pbDoIt = New System.Windows.Forms.ProgressBar()
        Me.btnRef = New System.Windows.Forms.Button()
        Me.clDisplayBy = New System.Windows.Forms.ComboBox()
        Me.lblDisplayBy = New System.Windows.Forms.Label()
        Me.lvNamesRef = New System.Windows.Forms.ListView()
        Me.chNR1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chNR2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chNR3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chNR4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.lblCrossRefFor = New System.Windows.Forms.Label()
        Me.btnGoBack = New System.Windows.Forms.Button()
        Me.lvCrossRef = New System.Windows.Forms.ListView()
        Me.chCR1 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chCR2 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chCR3 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.chCR4 = CType(New System.Windows.Forms.ColumnHeader(), System.Windows.Forms.ColumnHeader)
        Me.grpMisc = New System.Windows.Forms.GroupBox()
        Me.btnFormulaNames = New System.Windows.Forms.Button()
        Me.cbIconsOnly = New System.Windows.Forms.CheckBox()
        Me.cbEnglishFormulas = New System.Windows.Forms.CheckBox()
        Me.btnLicense = New System.Windows.Forms.Button()
        Me.btnInfo = New System.Windows.Forms.Button()
        Me.btnHelp = New System.Windows.Forms.Button()
        Me.picLogo = New System.Windows.Forms.PictureBox()
        Me.btnDone = New System.Windows.Forms.Button()
        Me.btnSaveMwstSettings = New System.Windows.Forms.Button()
        Me.grpMwstVorgaben = New System.Windows.Forms.GroupBox()
        Me.btnDelList = New System.Windows.Forms.Button()
        Me.lblMwstInfo_2 = New System.Windows.Forms.Label()
        Me.btnCH = New System.Windows.Forms.Button()
        Me.btnAT = New System.Windows.Forms.Button()
        Me.btnDE = New System.Windows.Forms.Button()
        Me.lblMwstInfo_1 = New System.Windows.Forms.Label()
        Me.picMwstInfo = New System.Windows.Forms.PictureBox()
        Me.grpMwstVerwalten = New System.Windows.Forms.GroupBox()
        Me.lblDefMwstHint = New System.Windows.Forms.Label()
        Me.btnMwstSpinUp = New System.Windows.Forms.Button()
        Me.btnMwstSpinDown = New System.Windows.Forms.Button()
        Me.picDefMwstHint = New System.Windows.Forms.PictureBox()
        Me.btnMwstDel = New System.Windows.Forms.Button()
        Me.btnMwstAdd = New System.Windows.Forms.Button()
        Me.btnMwstSortDESC = New System.Windows.Forms.Button()
        Me.btnMwstSortASC = New System.Windows.Forms.Button()
        Me.lstMwstSaetze = New System.Windows.Forms.ListBox()
        Me.ttForm = New System.Windows.Forms.ToolTip(Me.components)
        Me.btnTransparent = New System.Windows.Forms.Button()
        Me.regMain = New System.Windows.Forms.TabControl()
        Me.pgMwst = New System.Windows.Forms.TabPage()
        Me.pgNameRef = New System.Windows.Forms.TabPage()
        Me.pgCrossRef = New System.Windows.Forms.TabPage()
        Me.pgOptions = New System.Windows.Forms.TabPage()
        Me.ucCommOptions = New DordaNex.ucCommonOptions()
        Me.grpMisc.SuspendLayout()
        CType(Me.picLogo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpMwstVorgaben.SuspendLayout()
        CType(Me.picMwstInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.grpMwstVerwalten.SuspendLayout()
        CType(Me.picDefMwstHint, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.regMain.SuspendLayout()
        Me.pgMwst.SuspendLayout()
        Me.pgNameRef.SuspendLayout()
        Me.pgCrossRef.SuspendLayout()
        Me.pgOptions.SuspendLayout()
        Me.SuspendLayout()
        '
        'lblStatus
        '
        resources.ApplyResources(Me.lblStatus, "lblStatus")
        Me.lblStatus.ForeColor = System.Drawing.Color.FromArgb(CType(CType(255, Byte), Integer), CType(CType(128, Byte), Integer), CType(CType(0, Byte), Integer))
        Me.lblStatus.Name = "lblStatus"
        '
        'pbDoIt
        '
        resources.ApplyResources(Me.pbDoIt, "pbDoIt")
        Me.pbDoIt.Name = "pbDoIt"
        Me.pbDoIt.Style = System.Windows.Forms.ProgressBarStyle.Continuous
        '
        'btnRef
        '
        resources.ApplyResources(Me.btnRef, "btnRef")
        Me.btnRef.Name = "btnRef"
        '
        'clDisplayBy
        '
        Me.clDisplayBy.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.clDisplayBy.DropDownWidth = 140
        Me.clDisplayBy.Items.AddRange(New Object() {resources.GetString("clDisplayBy.Items"), resources.GetString("clDisplayBy.Items1"), resources.GetString("clDisplayBy.Items2")})
        resources.ApplyResources(Me.clDisplayBy, "clDisplayBy")
        Me.clDisplayBy.Name = "clDisplayBy"
        '
        'lblDisplayBy
        '
        resources.ApplyResources(Me.lblDisplayBy, "lblDisplayBy")
        Me.lblDisplayBy.Name = "lblDisplayBy"
        '
        'lvNamesRef
        '
        Me.lvNamesRef.BackColor = System.Drawing.Color.WhiteSmoke
        Me.lvNamesRef.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lvNamesRef.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chNR1, Me.chNR2, Me.chNR3, Me.chNR4})
        resources.ApplyResources(Me.lvNamesRef, "lvNamesRef")
        Me.lvNamesRef.FullRowSelect = True
        Me.lvNamesRef.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvNamesRef.HideSelection = False
        Me.lvNamesRef.Name = "lvNamesRef"
        Me.lvNamesRef.ShowGroups = False
        Me.lvNamesRef.UseCompatibleStateImageBehavior = False
        Me.lvNamesRef.View = System.Windows.Forms.View.Details
        '
        'lblCrossRefFor
        '
        resources.ApplyResources(Me.lblCrossRefFor, "lblCrossRefFor")
        Me.lblCrossRefFor.Name = "lblCrossRefFor"
        '
        'btnGoBack
        '
        resources.ApplyResources(Me.btnGoBack, "btnGoBack")
        Me.btnGoBack.Name = "btnGoBack"
        '
        'lvCrossRef
        '
        Me.lvCrossRef.BackColor = System.Drawing.Color.WhiteSmoke
        Me.lvCrossRef.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.lvCrossRef.Columns.AddRange(New System.Windows.Forms.ColumnHeader() {Me.chCR1, Me.chCR2, Me.chCR3, Me.chCR4})
        resources.ApplyResources(Me.lvCrossRef, "lvCrossRef")
        Me.lvCrossRef.FullRowSelect = True
        Me.lvCrossRef.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.Nonclickable
        Me.lvCrossRef.HideSelection = False
        Me.lvCrossRef.Name = "lvCrossRef"
        Me.lvCrossRef.ShowGroups = False
        Me.lvCrossRef.UseCompatibleStateImageBehavior = False
        Me.lvCrossRef.View = System.Windows.Forms.View.Details
        '
        'grpMisc
        '
        resources.ApplyResources(Me.grpMisc, "grpMisc")
        Me.grpMisc.Controls.Add(Me.btnFormulaNames)
        Me.grpMisc.Controls.Add(Me.cbIconsOnly)
        Me.grpMisc.Controls.Add(Me.cbEnglishFormulas)
        Me.grpMisc.Name = "grpMisc"
        Me.grpMisc.TabStop = False
        '
        'btnFormulaNames
        '
        resources.ApplyResources(Me.btnFormulaNames, "btnFormulaNames")
        Me.btnFormulaNames.Cursor = System.Windows.Forms.Cursors.Hand
        Me.btnFormulaNames.Name = "btnFormulaNames"
        Me.ttForm.SetToolTip(Me.btnFormulaNames, resources.GetString("btnFormulaNames.ToolTip"))
        '
        'cbIconsOnly
        '
        resources.ApplyResources(Me.cbIconsOnly, "cbIconsOnly")
        Me.cbIconsOnly.Name = "cbIconsOnly"
        Me.ttForm.SetToolTip(Me.cbIconsOnly, resources.GetString("cbIconsOnly.ToolTip"))
        '
        'cbEnglishFormulas
        '
        resources.ApplyResources(Me.cbEnglishFormulas, "cbEnglishFormulas")
        Me.cbEnglishFormulas.Name = "cbEnglishFormulas"
        Me.ttForm.SetToolTip(Me.cbEnglishFormulas, resources.GetString("cbEnglishFormulas.ToolTip"))
        '
        'btnLicense
        '
        resources.ApplyResources(Me.btnLicense, "btnLicense")
        Me.btnLicense.Name = "btnLicense"
        Me.ttForm.SetToolTip(Me.btnLicense, resources.GetString("btnLicense.ToolTip"))
        '
        'btnInfo
        '
        resources.ApplyResources(Me.btnInfo, "btnInfo")
        Me.btnInfo.Name = "btnInfo"
        Me.ttForm.SetToolTip(Me.btnInfo, resources.GetString("btnInfo.ToolTip"))
        '
        'btnHelp
        '
        resources.ApplyResources(Me.btnHelp, "btnHelp")
        Me.btnHelp.Name = "btnHelp"
        Me.ttForm.SetToolTip(Me.btnHelp, resources.GetString("btnHelp.ToolTip"))
        '
        'picLogo
        '
        Me.picLogo.Cursor = System.Windows.Forms.Cursors.Hand
        resources.ApplyResources(Me.picLogo, "picLogo")
        Me.picLogo.Name = "picLogo"
        Me.picLogo.TabStop = False
        Me.picLogo.Tag = ""
        Me.ttForm.SetToolTip(Me.picLogo, resources.GetString("picLogo.ToolTip"))
        '
        'btnDone
        '
        resources.ApplyResources(Me.btnDone, "btnDone")
        Me.btnDone.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnDone.Name = "btnDone"
        Me.ttForm.SetToolTip(Me.btnDone, resources.GetString("btnDone.ToolTip"))
        '
        'btnSaveMwstSettings
        '
        resources.ApplyResources(Me.btnSaveMwstSettings, "btnSaveMwstSettings")
        Me.btnSaveMwstSettings.Name = "btnSaveMwstSettings"
        '
        'grpMwstVorgaben
        '
        Me.grpMwstVorgaben.Controls.Add(Me.btnDelList)
        Me.grpMwstVorgaben.Controls.Add(Me.lblMwstInfo_2)
        Me.grpMwstVorgaben.Controls.Add(Me.btnCH)
        Me.grpMwstVorgaben.Controls.Add(Me.btnAT)
        Me.grpMwstVorgaben.Controls.Add(Me.btnDE)
        Me.grpMwstVorgaben.Controls.Add(Me.lblMwstInfo_1)
        Me.grpMwstVorgaben.Controls.Add(Me.picMwstInfo)
        resources.ApplyResources(Me.grpMwstVorgaben, "grpMwstVorgaben")
        Me.grpMwstVorgaben.Name = "grpMwstVorgaben"
        Me.grpMwstVorgaben.TabStop = False
        '
        'btnDelList
        '
        resources.ApplyResources(Me.btnDelList, "btnDelList")
        Me.btnDelList.Name = "btnDelList"
        '
        'lblMwstInfo_2
        '
        resources.ApplyResources(Me.lblMwstInfo_2, "lblMwstInfo_2")
        Me.lblMwstInfo_2.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.lblMwstInfo_2.Name = "lblMwstInfo_2"
        '
        'btnCH
        '
        resources.ApplyResources(Me.btnCH, "btnCH")
        Me.btnCH.Name = "btnCH"
        '
        'btnAT
        '
        resources.ApplyResources(Me.btnAT, "btnAT")
        Me.btnAT.Name = "btnAT"
        '
        'btnDE
        '
        resources.ApplyResources(Me.btnDE, "btnDE")
        Me.btnDE.Name = "btnDE"
        '
        'lblMwstInfo_1
        '
        resources.ApplyResources(Me.lblMwstInfo_1, "lblMwstInfo_1")
        Me.lblMwstInfo_1.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.lblMwstInfo_1.Name = "lblMwstInfo_1"
        '
        'picMwstInfo
        '
        Me.picMwstInfo.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.picMwstInfo, "picMwstInfo")
        Me.picMwstInfo.Name = "picMwstInfo"
        Me.picMwstInfo.TabStop = False
        '
        'grpMwstVerwalten
        '
        Me.grpMwstVerwalten.Controls.Add(Me.lblDefMwstHint)
        Me.grpMwstVerwalten.Controls.Add(Me.btnMwstSpinUp)
        Me.grpMwstVerwalten.Controls.Add(Me.btnMwstSpinDown)
        Me.grpMwstVerwalten.Controls.Add(Me.picDefMwstHint)
        Me.grpMwstVerwalten.Controls.Add(Me.btnMwstDel)
        Me.grpMwstVerwalten.Controls.Add(Me.btnMwstAdd)
        Me.grpMwstVerwalten.Controls.Add(Me.btnMwstSortDESC)
        Me.grpMwstVerwalten.Controls.Add(Me.btnMwstSortASC)
        Me.grpMwstVerwalten.Controls.Add(Me.lstMwstSaetze)
        resources.ApplyResources(Me.grpMwstVerwalten, "grpMwstVerwalten")
        Me.grpMwstVerwalten.Name = "grpMwstVerwalten"
        Me.grpMwstVerwalten.TabStop = False
        '
        'lblDefMwstHint
        '
        resources.ApplyResources(Me.lblDefMwstHint, "lblDefMwstHint")
        Me.lblDefMwstHint.ForeColor = System.Drawing.Color.FromArgb(CType(CType(21, Byte), Integer), CType(CType(66, Byte), Integer), CType(CType(139, Byte), Integer))
        Me.lblDefMwstHint.Name = "lblDefMwstHint"
        '
        'btnMwstSpinUp
        '
        resources.ApplyResources(Me.btnMwstSpinUp, "btnMwstSpinUp")
        Me.btnMwstSpinUp.Name = "btnMwstSpinUp"
        Me.ttForm.SetToolTip(Me.btnMwstSpinUp, resources.GetString("btnMwstSpinUp.ToolTip"))
        '
        'btnMwstSpinDown
        '
        resources.ApplyResources(Me.btnMwstSpinDown, "btnMwstSpinDown")
        Me.btnMwstSpinDown.Name = "btnMwstSpinDown"
        Me.ttForm.SetToolTip(Me.btnMwstSpinDown, resources.GetString("btnMwstSpinDown.ToolTip"))
        '
        'picDefMwstHint
        '
        Me.picDefMwstHint.BackColor = System.Drawing.Color.Transparent
        resources.ApplyResources(Me.picDefMwstHint, "picDefMwstHint")
        Me.picDefMwstHint.Name = "picDefMwstHint"
        Me.picDefMwstHint.TabStop = False
        '
        'btnMwstDel
        '
        resources.ApplyResources(Me.btnMwstDel, "btnMwstDel")
        Me.btnMwstDel.Name = "btnMwstDel"
        Me.ttForm.SetToolTip(Me.btnMwstDel, resources.GetString("btnMwstDel.ToolTip"))
        '
        'btnMwstAdd
        '
        resources.ApplyResources(Me.btnMwstAdd, "btnMwstAdd")
        Me.btnMwstAdd.Name = "btnMwstAdd"
        Me.ttForm.SetToolTip(Me.btnMwstAdd, resources.GetString("btnMwstAdd.ToolTip"))
        '
        'btnMwstSortDESC
        '
        resources.ApplyResources(Me.btnMwstSortDESC, "btnMwstSortDESC")
        Me.btnMwstSortDESC.Name = "btnMwstSortDESC"
        Me.ttForm.SetToolTip(Me.btnMwstSortDESC, resources.GetString("btnMwstSortDESC.ToolTip"))
        '
        'btnMwstSortASC
        '
        resources.ApplyResources(Me.btnMwstSortASC, "btnMwstSortASC")
        Me.btnMwstSortASC.Name = "btnMwstSortASC"
        Me.ttForm.SetToolTip(Me.btnMwstSortASC, resources.GetString("btnMwstSortASC.ToolTip"))
        '
        'lstMwstSaetze
        '
        resources.ApplyResources(Me.lstMwstSaetze, "lstMwstSaetze")
        Me.lstMwstSaetze.Name = "lstMwstSaetze"
        '
        'btnTransparent
        '
        resources.ApplyResources(Me.btnTransparent, "btnTransparent")
        Me.btnTransparent.Name = "btnTransparent"
        Me.ttForm.SetToolTip(Me.btnTransparent, resources.GetString("btnTransparent.ToolTip"))
        '
        'regMain
        '
        Me.regMain.Controls.Add(Me.pgMwst)
        Me.regMain.Controls.Add(Me.pgNameRef)
        Me.regMain.Controls.Add(Me.pgCrossRef)
        Me.regMain.Controls.Add(Me.pgOptions)
        resources.ApplyResources(Me.regMain, "regMain")
        Me.regMain.Name = "regMain"
        Me.regMain.SelectedIndex = 0
        '
        'pgMwst
        '
        Me.pgMwst.Controls.Add(Me.btnSaveMwstSettings)
        Me.pgMwst.Controls.Add(Me.grpMwstVerwalten)
        Me.pgMwst.Controls.Add(Me.grpMwstVorgaben)
        resources.ApplyResources(Me.pgMwst, "pgMwst")
        Me.pgMwst.Name = "pgMwst"
        Me.pgMwst.UseVisualStyleBackColor = True
        '
        'pgNameRef
        '
        Me.pgNameRef.Controls.Add(Me.lblStatus)
        Me.pgNameRef.Controls.Add(Me.lblDisplayBy)
        Me.pgNameRef.Controls.Add(Me.pbDoIt)
        Me.pgNameRef.Controls.Add(Me.lvNamesRef)
        Me.pgNameRef.Controls.Add(Me.btnRef)
        Me.pgNameRef.Controls.Add(Me.clDisplayBy)
        resources.ApplyResources(Me.pgNameRef, "pgNameRef")
        Me.pgNameRef.Name = "pgNameRef"
        Me.pgNameRef.UseVisualStyleBackColor = True
        '
        'pgCrossRef
        '
        Me.pgCrossRef.Controls.Add(Me.lblCrossRefFor)
        Me.pgCrossRef.Controls.Add(Me.btnGoBack)
        Me.pgCrossRef.Controls.Add(Me.lvCrossRef)
        resources.ApplyResources(Me.pgCrossRef, "pgCrossRef")
        Me.pgCrossRef.Name = "pgCrossRef"
        Me.pgCrossRef.UseVisualStyleBackColor = True
        '
        'pgOptions
        '
        Me.pgOptions.Controls.Add(Me.ucCommOptions)
        Me.pgOptions.Controls.Add(Me.grpMisc)
        resources.ApplyResources(Me.pgOptions, "pgOptions")
        Me.pgOptions.Name = "pgOptions"
        Me.pgOptions.UseVisualStyleBackColor = True
        '
        'ucCommOptions
        '
        Me.ucCommOptions.ArrangeVertically = False
        resources.ApplyResources(Me.ucCommOptions, "ucCommOptions")
        Me.ucCommOptions.BackColor = System.Drawing.Color.Transparent
        Me.ucCommOptions.HideLanguageSettings = False
        Me.ucCommOptions.Name = "ucCommOptions"
        '
        'frmMain
        '
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.btnDone
        Me.Controls.Add(Me.regMain)
        Me.Controls.Add(Me.btnLicense)
        Me.Controls.Add(Me.btnInfo)
        Me.Controls.Add(Me.btnTransparent)
        Me.Controls.Add(Me.picLogo)
        Me.Controls.Add(Me.btnHelp)
        Me.Controls.Add(Me.btnDone)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmMain"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.grpMisc.ResumeLayout(False)
        Me.grpMisc.PerformLayout()
        CType(Me.picLogo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpMwstVorgaben.ResumeLayout(False)
        Me.grpMwstVorgaben.PerformLayout()
        CType(Me.picMwstInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.grpMwstVerwalten.ResumeLayout(False)
        Me.grpMwstVerwalten.PerformLayout()
        CType(Me.picDefMwstHint, System.ComponentModel.ISupportInitialize).EndInit()
        Me.regMain.ResumeLayout(False)
        Me.pgMwst.ResumeLayout(False)
        Me.pgMwst.PerformLayout()
        Me.pgNameRef.ResumeLayout(False)
        Me.pgNameRef.PerformLayout()
        Me.pgCrossRef.ResumeLayout(False)
        Me.pgCrossRef.PerformLayout()
        Me.pgOptions.ResumeLayout(False)
        Me.pgOptions.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents btnInfo As System.Windows.Forms.Button
    Friend WithEvents ttForm As System.Windows.Forms.ToolTip
    Friend WithEvents btnHelp As System.Windows.Forms.Button
    Friend WithEvents picLogo As System.Windows.Forms.PictureBox
    Friend WithEvents btnDone As System.Windows.Forms.Button
    Friend WithEvents btnLicense As System.Windows.Forms.Button
    Friend WithEvents grpMisc As System.Windows.Forms.GroupBox
    Friend WithEvents grpMwstVorgaben As System.Windows.Forms.GroupBox
    Friend WithEvents grpMwstVerwalten As System.Windows.Forms.GroupBox
    Friend WithEvents lstMwstSaetze As System.Windows.Forms.ListBox
    Friend WithEvents btnMwstSpinUp As System.Windows.Forms.Button
    Friend WithEvents btnMwstSpinDown As System.Windows.Forms.Button
    Friend WithEvents btnMwstDel As System.Windows.Forms.Button
    Friend WithEvents btnMwstAdd As System.Windows.Forms.Button
    Friend WithEvents btnMwstSortDESC As System.Windows.Forms.Button
    Friend WithEvents btnMwstSortASC As System.Windows.Forms.Button
    Friend WithEvents btnDelList As System.Windows.Forms.Button
    Friend WithEvents lblMwstInfo_2 As System.Windows.Forms.Label
    Friend WithEvents btnCH As System.Windows.Forms.Button
    Friend WithEvents btnAT As System.Windows.Forms.Button
    Friend WithEvents btnDE As System.Windows.Forms.Button
    Friend WithEvents lblMwstInfo_1 As System.Windows.Forms.Label
    Friend WithEvents picMwstInfo As System.Windows.Forms.PictureBox
    Friend WithEvents btnSaveMwstSettings As System.Windows.Forms.Button
    Friend WithEvents cbEnglishFormulas As System.Windows.Forms.CheckBox
    Friend WithEvents cbIconsOnly As System.Windows.Forms.CheckBox
    Friend WithEvents btnRef As System.Windows.Forms.Button
    Friend WithEvents clDisplayBy As System.Windows.Forms.ComboBox
    Friend WithEvents lblDisplayBy As System.Windows.Forms.Label
    Friend WithEvents lvNamesRef As System.Windows.Forms.ListView
    Friend WithEvents chNR1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents chNR2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents chNR3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents chNR4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents pbDoIt As System.Windows.Forms.ProgressBar
    Friend WithEvents lvCrossRef As System.Windows.Forms.ListView
    Friend WithEvents chCR1 As System.Windows.Forms.ColumnHeader
    Friend WithEvents chCR2 As System.Windows.Forms.ColumnHeader
    Friend WithEvents chCR3 As System.Windows.Forms.ColumnHeader
    Friend WithEvents chCR4 As System.Windows.Forms.ColumnHeader
    Friend WithEvents btnGoBack As System.Windows.Forms.Button
    Friend WithEvents lblCrossRefFor As System.Windows.Forms.Label
    Friend WithEvents btnTransparent As System.Windows.Forms.Button
    Friend WithEvents btnFormulaNames As System.Windows.Forms.Button
    Friend WithEvents lblDefMwstHint As System.Windows.Forms.Label
    Friend WithEvents picDefMwstHint As System.Windows.Forms.PictureBox
    Friend WithEvents regMain As System.Windows.Forms.TabControl
    Friend WithEvents pgMwst As System.Windows.Forms.TabPage
    Friend WithEvents pgNameRef As System.Windows.Forms.TabPage
    Friend WithEvents pgCrossRef As System.Windows.Forms.TabPage
    Friend WithEvents pgOptions As System.Windows.Forms.TabPage
    Friend WithEvents ucCommOptions As DordaNex.ucCommonOptions

End Class
