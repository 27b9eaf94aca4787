<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmUploadFileChange
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        OpenFileDialog1 = New OpenFileDialog()
        mnuOptions = New ToolStripMenuItem()
        mnuSave = New ToolStripMenuItem()
        mnuFile = New ToolStripMenuItem()
        mnuClose = New ToolStripMenuItem()
        mnuMain = New MenuStrip()
        txtURL = New GUI.Controls.TELTANORTextBox()
        cboDocType = New GUI.Controls.TELTANORComboBox()
        lblType = New Label()
        cboFileType = New GUI.Controls.TELTANORComboBox()
        Label6 = New Label()
        txtDesc = New GUI.Controls.TELTANORTextBox()
        Label7 = New Label()
        GroupBox1 = New GroupBox()
        lblFile = New Label()
        ToolStrip1 = New ToolStrip()
        tsbSave = New ToolStripButton()
        tsbClose = New ToolStripButton()
        mnuMain.SuspendLayout()
        GroupBox1.SuspendLayout()
        ToolStrip1.SuspendLayout()
        SuspendLayout()
        ' 
        ' OpenFileDialog1
        ' 
        OpenFileDialog1.FileName = "OpenFileDialog1"
        ' 
        ' mnuOptions
        ' 
        mnuOptions.DropDownItems.AddRange(New ToolStripItem() {mnuSave})
        mnuOptions.Name = "mnuOptions"
        mnuOptions.Size = New Size(61, 20)
        mnuOptions.Text = "Options"
        ' 
        ' mnuSave
        ' 
        mnuSave.Name = "mnuSave"
        mnuSave.ShortcutKeys = Keys.F9
        mnuSave.Size = New Size(117, 22)
        mnuSave.Text = "Save"
        mnuSave.ToolTipText = "Save this Form"
        ' 
        ' mnuFile
        ' 
        mnuFile.DropDownItems.AddRange(New ToolStripItem() {mnuClose})
        mnuFile.Name = "mnuFile"
        mnuFile.Size = New Size(37, 20)
        mnuFile.Text = "&File"
        ' 
        ' mnuClose
        ' 
        mnuClose.Name = "mnuClose"
        mnuClose.ShortcutKeys = Keys.F12
        mnuClose.Size = New Size(128, 22)
        mnuClose.Text = "Close"
        mnuClose.ToolTipText = "Close this Form"
        ' 
        ' mnuMain
        ' 
        mnuMain.Items.AddRange(New ToolStripItem() {mnuFile, mnuOptions})
        mnuMain.Location = New Point(0, 0)
        mnuMain.Name = "mnuMain"
        mnuMain.Size = New Size(610, 24)
        mnuMain.TabIndex = 42
        mnuMain.Text = "MenuStrip1"
        ' 
        ' txtURL
        ' 
        txtURL.AllowNegativeNumbers = False
        txtURL.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        txtURL.AssociateLabel = Nothing
        txtURL.AssociateLabelAutoSize = False
        txtURL.AssociateLabelHighlightOnFocus = False
        txtURL.AssociateLabelPadding = 0
        txtURL.AssociateLabelPosition = ConstantsAndStructures.TELTANOREnumerations.TELTANORCaptionlabelPosition.Top
        txtURL.AssociateLabelText = Nothing
        txtURL.BackColor = Color.FromArgb(CByte(255), CByte(255), CByte(255))
        txtURL.BackColorOnFocus = Color.White
        txtURL.BackColorOnUnEditable = Color.FromArgb(CByte(255), CByte(250), CByte(205))
        txtURL.ChangeBackColorOnFocus = True
        txtURL.ContentSpec = ConstantsAndStructures.TELTANOREnumerations.TELTANORTextSpec.AllCharacters
        txtURL.Editable = True
        txtURL.EnforceLowerCase = False
        txtURL.EnforceNormalCase = False
        txtURL.EnforceUpperCase = False
        txtURL.HasAssociateLabel = False
        txtURL.Location = New Point(123, 15)
        txtURL.MaxLength = 1000
        txtURL.MoneyPrecision = 2
        txtURL.Name = "txtURL"
        txtURL.Size = New Size(442, 20)
        txtURL.StripTabsAndNewlinesFromClipboardText = False
        txtURL.StripTabsFromClipboardText = True
        txtURL.TabIndex = 0
        ' 
        ' cboDocType
        ' 
        cboDocType.AssociateLabel = Nothing
        cboDocType.AssociateLabelAutoSize = False
        cboDocType.AssociateLabelHighlightOnFocus = False
        cboDocType.AssociateLabelPadding = 0
        cboDocType.AssociateLabelPosition = ConstantsAndStructures.TELTANOREnumerations.TELTANORCaptionlabelPosition.Top
        cboDocType.AssociateLabelText = Nothing
        cboDocType.AutoCompleteMode = AutoCompleteMode.Append
        cboDocType.AutoCompleteSource = AutoCompleteSource.ListItems
        cboDocType.BackColor = Color.White
        cboDocType.BackColorOnUnEditable = Color.LemonChiffon
        cboDocType.DropDownStyle = ComboBoxStyle.DropDownList
        cboDocType.DropDownWidth = 200
        cboDocType.Editable = True
        cboDocType.Font = New Font("Courier New", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        cboDocType.FormattingEnabled = True
        cboDocType.GrowOnGotFocus = False
        cboDocType.GrowToFit = ConstantsAndStructures.TELTANOREnumerations.TELTANORControlGrowToFitSpecs.None
        cboDocType.HasAssociateLabel = False
        cboDocType.IsMasterFile = False
        cboDocType.Location = New Point(123, 69)
        cboDocType.Name = "cboDocType"
        cboDocType.Size = New Size(66, 22)
        cboDocType.TabIndex = 2
        ' 
        ' lblType
        ' 
        lblType.ImageAlign = ContentAlignment.BottomLeft
        lblType.Location = New Point(-1, 72)
        lblType.Name = "lblType"
        lblType.Size = New Size(107, 13)
        lblType.TabIndex = 277
        lblType.Text = "Document Type:"
        lblType.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' cboFileType
        ' 
        cboFileType.AssociateLabel = Nothing
        cboFileType.AssociateLabelAutoSize = False
        cboFileType.AssociateLabelHighlightOnFocus = False
        cboFileType.AssociateLabelPadding = 0
        cboFileType.AssociateLabelPosition = ConstantsAndStructures.TELTANOREnumerations.TELTANORCaptionlabelPosition.Top
        cboFileType.AssociateLabelText = Nothing
        cboFileType.AutoCompleteMode = AutoCompleteMode.Append
        cboFileType.AutoCompleteSource = AutoCompleteSource.ListItems
        cboFileType.BackColor = Color.White
        cboFileType.BackColorOnUnEditable = Color.LemonChiffon
        cboFileType.DropDownStyle = ComboBoxStyle.DropDownList
        cboFileType.DropDownWidth = 50
        cboFileType.Editable = True
        cboFileType.Font = New Font("Courier New", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CByte(0))
        cboFileType.FormattingEnabled = True
        cboFileType.GrowOnGotFocus = False
        cboFileType.GrowToFit = ConstantsAndStructures.TELTANOREnumerations.TELTANORControlGrowToFitSpecs.None
        cboFileType.HasAssociateLabel = False
        cboFileType.IsMasterFile = False
        cboFileType.Location = New Point(123, 41)
        cboFileType.Name = "cboFileType"
        cboFileType.Size = New Size(53, 22)
        cboFileType.TabIndex = 1
        ' 
        ' Label6
        ' 
        Label6.AutoSize = True
        Label6.Location = New Point(53, 44)
        Label6.Name = "Label6"
        Label6.Size = New Size(53, 13)
        Label6.TabIndex = 275
        Label6.Text = "File Type:"
        Label6.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' txtDesc
        ' 
        txtDesc.AllowNegativeNumbers = False
        txtDesc.Anchor = AnchorStyles.Top Or AnchorStyles.Left Or AnchorStyles.Right
        txtDesc.AssociateLabel = Nothing
        txtDesc.AssociateLabelAutoSize = False
        txtDesc.AssociateLabelHighlightOnFocus = False
        txtDesc.AssociateLabelPadding = 0
        txtDesc.AssociateLabelPosition = ConstantsAndStructures.TELTANOREnumerations.TELTANORCaptionlabelPosition.Top
        txtDesc.AssociateLabelText = Nothing
        txtDesc.BackColor = Color.FromArgb(CByte(255), CByte(255), CByte(255))
        txtDesc.BackColorOnFocus = Color.White
        txtDesc.BackColorOnUnEditable = Color.FromArgb(CByte(255), CByte(250), CByte(205))
        txtDesc.ChangeBackColorOnFocus = True
        txtDesc.ContentSpec = ConstantsAndStructures.TELTANOREnumerations.TELTANORTextSpec.AllCharacters
        txtDesc.Editable = True
        txtDesc.EnforceLowerCase = False
        txtDesc.EnforceNormalCase = False
        txtDesc.EnforceUpperCase = False
        txtDesc.HasAssociateLabel = False
        txtDesc.Location = New Point(123, 97)
        txtDesc.MaxLength = 60
        txtDesc.MoneyPrecision = 2
        txtDesc.Name = "txtDesc"
        txtDesc.Size = New Size(442, 20)
        txtDesc.StripTabsAndNewlinesFromClipboardText = False
        txtDesc.StripTabsFromClipboardText = True
        txtDesc.TabIndex = 3
        ' 
        ' Label7
        ' 
        Label7.AutoSize = True
        Label7.Location = New Point(43, 100)
        Label7.Name = "Label7"
        Label7.Size = New Size(63, 13)
        Label7.TabIndex = 272
        Label7.Text = "Description:"
        Label7.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' GroupBox1
        ' 
        GroupBox1.Anchor = AnchorStyles.Top Or AnchorStyles.Bottom Or AnchorStyles.Left Or AnchorStyles.Right
        GroupBox1.Controls.Add(txtURL)
        GroupBox1.Controls.Add(cboDocType)
        GroupBox1.Controls.Add(lblType)
        GroupBox1.Controls.Add(cboFileType)
        GroupBox1.Controls.Add(Label6)
        GroupBox1.Controls.Add(lblFile)
        GroupBox1.Controls.Add(txtDesc)
        GroupBox1.Controls.Add(Label7)
        GroupBox1.Location = New Point(12, 90)
        GroupBox1.Name = "GroupBox1"
        GroupBox1.Size = New Size(579, 131)
        GroupBox1.TabIndex = 44
        GroupBox1.TabStop = False
        ' 
        ' lblFile
        ' 
        lblFile.ImageAlign = ContentAlignment.BottomLeft
        lblFile.Location = New Point(6, 16)
        lblFile.Name = "lblFile"
        lblFile.Size = New Size(100, 17)
        lblFile.TabIndex = 273
        lblFile.Text = "File :"
        lblFile.TextAlign = ContentAlignment.MiddleRight
        ' 
        ' ToolStrip1
        ' 
        ToolStrip1.ImageScalingSize = New Size(24, 24)
        ToolStrip1.Items.AddRange(New ToolStripItem() {tsbSave, tsbClose})
        ToolStrip1.Location = New Point(0, 24)
        ToolStrip1.Name = "ToolStrip1"
        ToolStrip1.Size = New Size(610, 25)
        ToolStrip1.TabIndex = 45
        ToolStrip1.Text = "ToolStrip1"
        ' 
        ' tsbSave
        ' 
        tsbSave.ImageTransparentColor = Color.Magenta
        tsbSave.Name = "tsbSave"
        tsbSave.Size = New Size(35, 22)
        tsbSave.Text = "Save"
        ' 
        ' tsbClose
        ' 
        tsbClose.ImageTransparentColor = Color.Magenta
        tsbClose.Name = "tsbClose"
        tsbClose.Size = New Size(40, 22)
        tsbClose.Text = "Close"
        ' 
        ' frmUploadFileChange
        ' 
        AutoScaleDimensions = New SizeF(6F, 13F)
        AutoScaleMode = AutoScaleMode.Font
        ClientSize = New Size(610, 236)
        Controls.Add(ToolStrip1)
        Controls.Add(mnuMain)
        Controls.Add(GroupBox1)
        Name = "frmUploadFileChange"
        Text = "frmUploadFileChange"
        mnuMain.ResumeLayout(False)
        mnuMain.PerformLayout()
        GroupBox1.ResumeLayout(False)
        GroupBox1.PerformLayout()
        ToolStrip1.ResumeLayout(False)
        ToolStrip1.PerformLayout()
        ResumeLayout(False)
        PerformLayout()
    End Sub

    Friend WithEvents OpenFileDialog1 As OpenFileDialog
    Friend WithEvents mnuOptions As ToolStripMenuItem
    Friend WithEvents mnuSave As ToolStripMenuItem
    Friend WithEvents mnuFile As ToolStripMenuItem
    Friend WithEvents mnuClose As ToolStripMenuItem
    Friend WithEvents mnuMain As MenuStrip
    Friend WithEvents txtURL As GUI.Controls.TELTANORTextBox
    Friend WithEvents cboDocType As GUI.Controls.TELTANORComboBox
    Friend WithEvents lblType As Label
    Friend WithEvents cboFileType As GUI.Controls.TELTANORComboBox
    Friend WithEvents Label6 As Label
    Friend WithEvents txtDesc As GUI.Controls.TELTANORTextBox
    Friend WithEvents Label7 As Label
    Friend WithEvents GroupBox1 As GroupBox
    Friend WithEvents lblFile As Label
    Friend WithEvents ToolStrip1 As ToolStrip
    Friend WithEvents tsbSave As ToolStripButton
    Friend WithEvents tsbClose As ToolStripButton
End Class
