Namespace SelleNex
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class GenerateWizard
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

    'Hinweis: Die folgende Prozedur ist für den Windows Form-Designer erforderlich
    'Das Bearbeiten ist mit dem Windows Form-Designer möglich.  
    'Das Bearbeiten mit dem Code-Editor ist nicht möglich.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(GenerateWizard))
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Me.MainWizard = New ETwizard.Wizard()
        Me.IntroPage = New ETwizard.WizardPage()
        Me.PreviewButton = New System.Windows.Forms.Button()
        Me.CloseCheckBox = New System.Windows.Forms.CheckBox()
        Me.ReferenceGroup = New System.Windows.Forms.GroupBox()
        Me.ReferenceButton = New System.Windows.Forms.Button()
        Me.ReferenceLabel = New System.Windows.Forms.Label()
        Me.TypeComboBox = New System.Windows.Forms.ComboBox()
        Me.labS2 = New System.Windows.Forms.Label()
        Me.cmdSource = New System.Windows.Forms.Button()
        Me.txtSource = New System.Windows.Forms.TextBox()
        Me.cmdResultShape = New System.Windows.Forms.Button()
        Me.txtResult = New System.Windows.Forms.TextBox()
        Me.labS1 = New System.Windows.Forms.Label()
        Me.labS0 = New System.Windows.Forms.Label()
        Me.FieldsPage = New ETwizard.WizardPage()
        Me.AttachCheckBox = New System.Windows.Forms.CheckBox()
        Me.labFields = New System.Windows.Forms.Label()
        Me.FieldGrid = New System.Windows.Forms.DataGridView()
        Me.SourceColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TargetColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.FlagColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.OptionListBox = New System.Windows.Forms.ListBox()
        Me.FieldListBox = New System.Windows.Forms.ListBox()
        Me.FieldNameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.SourceNameColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.LengthColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ScaleColumn = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.MainWizard.SuspendLayout()
        Me.IntroPage.SuspendLayout()
        Me.ReferenceGroup.SuspendLayout()
        Me.FieldsPage.SuspendLayout()
        CType(Me.FieldGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'MainWizard
        '
        Me.MainWizard.Controls.Add(Me.IntroPage)
        Me.MainWizard.Controls.Add(Me.FieldsPage)
        Me.MainWizard.HelpTitle = "TextFile"
        Me.MainWizard.Location = New System.Drawing.Point(12, 12)
        Me.MainWizard.MaximumSize = New System.Drawing.Size(460, 290)
        Me.MainWizard.MinimumSize = New System.Drawing.Size(460, 290)
        Me.MainWizard.Name = "Wizard1"
        Me.MainWizard.Pages.Add(Me.IntroPage)
        Me.MainWizard.Pages.Add(Me.FieldsPage)
        Me.MainWizard.Size = New System.Drawing.Size(460, 290)
        Me.MainWizard.StartItemIndex = 0
        Me.MainWizard.TabIndex = 0
        '
        'IntroPage
        '
        Me.IntroPage.BackEnabled = True
        Me.IntroPage.Controls.Add(Me.PreviewButton)
        Me.IntroPage.Controls.Add(Me.CloseCheckBox)
        Me.IntroPage.Controls.Add(Me.ReferenceGroup)
        Me.IntroPage.Controls.Add(Me.TypeComboBox)
        Me.IntroPage.Controls.Add(Me.labS2)
        Me.IntroPage.Controls.Add(Me.cmdSource)
        Me.IntroPage.Controls.Add(Me.txtSource)
        Me.IntroPage.Controls.Add(Me.cmdResultShape)
        Me.IntroPage.Controls.Add(Me.txtResult)
        Me.IntroPage.Controls.Add(Me.labS1)
        Me.IntroPage.Controls.Add(Me.labS0)
        Me.IntroPage.FinishEnabled = True
        Me.IntroPage.HelpText = "TextFile"
        Me.IntroPage.Location = New System.Drawing.Point(0, 50)
        Me.IntroPage.Name = "WizardPage1"
        Me.IntroPage.NextEnabled = False
        Me.IntroPage.Size = New System.Drawing.Size(285, 200)
        Me.IntroPage.TabIndex = 21
        Me.IntroPage.TabStop = False
        '
        'PreviewButton
        '
        Me.PreviewButton.Enabled = False
        Me.PreviewButton.Location = New System.Drawing.Point(226, 29)
        Me.PreviewButton.Name = "cmdPreview"
        Me.PreviewButton.Size = New System.Drawing.Size(53, 21)
        Me.PreviewButton.TabIndex = 34
        Me.PreviewButton.Text = "..."
        Me.PreviewButton.UseVisualStyleBackColor = True
        '
        'CloseCheckBox
        '
        Me.CloseCheckBox.AutoSize = True
        Me.CloseCheckBox.Location = New System.Drawing.Point(189, 73)
        Me.CloseCheckBox.Name = "chkClose"
        Me.CloseCheckBox.Size = New System.Drawing.Size(90, 17)
        Me.CloseCheckBox.TabIndex = 33
        Me.CloseCheckBox.Text = "Close Polygon"
        Me.CloseCheckBox.UseVisualStyleBackColor = True
        Me.CloseCheckBox.Visible = False
        '
        'ReferenceGroup
        '
        Me.ReferenceGroup.Controls.Add(Me.ReferenceButton)
        Me.ReferenceGroup.Controls.Add(Me.ReferenceLabel)
        Me.ReferenceGroup.Location = New System.Drawing.Point(6, 96)
        Me.ReferenceGroup.Name = "fraSRef"
        Me.ReferenceGroup.Size = New System.Drawing.Size(273, 55)
        Me.ReferenceGroup.TabIndex = 32
        Me.ReferenceGroup.TabStop = False
        Me.ReferenceGroup.Text = "Coordinate System"
        Me.ReferenceGroup.Visible = False
        '
        'ReferenceButton
        '
        Me.ReferenceButton.Location = New System.Drawing.Point(10, 31)
        Me.ReferenceButton.Name = "cmdSRef"
        Me.ReferenceButton.Size = New System.Drawing.Size(249, 20)
        Me.ReferenceButton.TabIndex = 1
        Me.ReferenceButton.Text = "Modify..."
        Me.ReferenceButton.UseVisualStyleBackColor = True
        '
        'ReferenceLabel
        '
        Me.ReferenceLabel.AutoSize = True
        Me.ReferenceLabel.Location = New System.Drawing.Point(7, 16)
        Me.ReferenceLabel.Name = "labSRef"
        Me.ReferenceLabel.Size = New System.Drawing.Size(41, 13)
        Me.ReferenceLabel.TabIndex = 0
        Me.ReferenceLabel.Text = "Label1"
        '
        'TypeComboBox
        '
        Me.TypeComboBox.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.TypeComboBox.FormattingEnabled = True
        Me.TypeComboBox.Location = New System.Drawing.Point(15, 71)
        Me.TypeComboBox.Name = "cmbType"
        Me.TypeComboBox.Size = New System.Drawing.Size(168, 21)
        Me.TypeComboBox.TabIndex = 31
        Me.TypeComboBox.Visible = False
        '
        'labS2
        '
        Me.labS2.BackColor = System.Drawing.SystemColors.Control
        Me.labS2.Cursor = System.Windows.Forms.Cursors.Default
        Me.labS2.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labS2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labS2.Location = New System.Drawing.Point(15, 157)
        Me.labS2.Name = "labS2"
        Me.labS2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labS2.Size = New System.Drawing.Size(254, 17)
        Me.labS2.TabIndex = 30
        Me.labS2.Text = "Structure Coordinate System"
        Me.labS2.Visible = False
        '
        'cmdSource
        '
        Me.cmdSource.BackColor = System.Drawing.SystemColors.Control
        Me.cmdSource.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdSource.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdSource.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdSource.Image = CType(resources.GetObject("cmdSource.Image"), System.Drawing.Image)
        Me.cmdSource.Location = New System.Drawing.Point(189, 29)
        Me.cmdSource.Name = "cmdSource"
        Me.cmdSource.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdSource.Size = New System.Drawing.Size(25, 21)
        Me.cmdSource.TabIndex = 29
        Me.cmdSource.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdSource.UseVisualStyleBackColor = False
        '
        'txtSource
        '
        Me.txtSource.AcceptsReturn = True
        Me.txtSource.BackColor = System.Drawing.SystemColors.Window
        Me.txtSource.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtSource.Enabled = False
        Me.txtSource.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtSource.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtSource.Location = New System.Drawing.Point(15, 29)
        Me.txtSource.MaxLength = 0
        Me.txtSource.Name = "txtSource"
        Me.txtSource.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtSource.Size = New System.Drawing.Size(168, 20)
        Me.txtSource.TabIndex = 28
        '
        'cmdResultShape
        '
        Me.cmdResultShape.BackColor = System.Drawing.SystemColors.Control
        Me.cmdResultShape.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdResultShape.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdResultShape.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdResultShape.Image = CType(resources.GetObject("cmdResultShape.Image"), System.Drawing.Image)
        Me.cmdResultShape.Location = New System.Drawing.Point(244, 173)
        Me.cmdResultShape.Name = "cmdResultShape"
        Me.cmdResultShape.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdResultShape.Size = New System.Drawing.Size(25, 21)
        Me.cmdResultShape.TabIndex = 27
        Me.cmdResultShape.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdResultShape.UseVisualStyleBackColor = False
        Me.cmdResultShape.Visible = False
        '
        'txtResult
        '
        Me.txtResult.AcceptsReturn = True
        Me.txtResult.BackColor = System.Drawing.SystemColors.Window
        Me.txtResult.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtResult.Enabled = False
        Me.txtResult.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtResult.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtResult.Location = New System.Drawing.Point(15, 174)
        Me.txtResult.MaxLength = 0
        Me.txtResult.Name = "txtResult"
        Me.txtResult.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtResult.Size = New System.Drawing.Size(223, 20)
        Me.txtResult.TabIndex = 26
        Me.txtResult.Visible = False
        '
        'labS1
        '
        Me.labS1.BackColor = System.Drawing.SystemColors.Control
        Me.labS1.Cursor = System.Windows.Forms.Cursors.Default
        Me.labS1.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labS1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labS1.Location = New System.Drawing.Point(15, 55)
        Me.labS1.Name = "labS1"
        Me.labS1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labS1.Size = New System.Drawing.Size(254, 17)
        Me.labS1.TabIndex = 24
        Me.labS1.Text = "Structure Text File"
        Me.labS1.Visible = False
        '
        'labS0
        '
        Me.labS0.BackColor = System.Drawing.SystemColors.Control
        Me.labS0.Cursor = System.Windows.Forms.Cursors.Default
        Me.labS0.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labS0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labS0.Location = New System.Drawing.Point(15, 13)
        Me.labS0.Name = "labS0"
        Me.labS0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labS0.Size = New System.Drawing.Size(213, 17)
        Me.labS0.TabIndex = 23
        Me.labS0.Text = "Text File as Feature Class"
        '
        'FieldsPage
        '
        Me.FieldsPage.BackEnabled = True
        Me.FieldsPage.Controls.Add(Me.AttachCheckBox)
        Me.FieldsPage.Controls.Add(Me.labFields)
        Me.FieldsPage.Controls.Add(Me.FieldGrid)
        Me.FieldsPage.FinishEnabled = False
        Me.FieldsPage.HelpText = "TextFile"
        Me.FieldsPage.Location = New System.Drawing.Point(0, 50)
        Me.FieldsPage.Name = "WizardPage2"
        Me.FieldsPage.NextEnabled = False
        Me.FieldsPage.Size = New System.Drawing.Size(285, 200)
        Me.FieldsPage.TabIndex = 24
        Me.FieldsPage.TabStop = False
        '
        'AttachCheckBox
        '
        Me.AttachCheckBox.AutoSize = True
        Me.AttachCheckBox.Location = New System.Drawing.Point(9, 14)
        Me.AttachCheckBox.Name = "chkAtt"
        Me.AttachCheckBox.Size = New System.Drawing.Size(158, 17)
        Me.AttachCheckBox.TabIndex = 22
        Me.AttachCheckBox.Text = "Generate Classified Feature"
        Me.AttachCheckBox.UseVisualStyleBackColor = True
        '
        'labFields
        '
        Me.labFields.BackColor = System.Drawing.SystemColors.Control
        Me.labFields.Cursor = System.Windows.Forms.Cursors.Default
        Me.labFields.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labFields.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labFields.Location = New System.Drawing.Point(6, 34)
        Me.labFields.Name = "labFields"
        Me.labFields.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labFields.Size = New System.Drawing.Size(264, 17)
        Me.labFields.TabIndex = 20
        Me.labFields.Text = "Define geometry:"
        Me.labFields.Visible = False
        '
        'FieldGrid
        '
        Me.FieldGrid.AllowUserToAddRows = False
        Me.FieldGrid.AllowUserToDeleteRows = False
        Me.FieldGrid.AllowUserToResizeRows = False
        Me.FieldGrid.ColumnHeadersHeight = 20
        Me.FieldGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.FieldGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.FieldNameColumn, Me.SourceNameColumn, Me.LengthColumn, Me.ScaleColumn})
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.FieldGrid.DefaultCellStyle = DataGridViewCellStyle3
        Me.FieldGrid.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.FieldGrid.Location = New System.Drawing.Point(6, 54)
        Me.FieldGrid.MultiSelect = False
        Me.FieldGrid.Name = "pFlexGrid"
        Me.FieldGrid.RowHeadersVisible = False
        Me.FieldGrid.RowTemplate.Height = 18
        Me.FieldGrid.RowTemplate.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.FieldGrid.Size = New System.Drawing.Size(273, 140)
        Me.FieldGrid.TabIndex = 21
        Me.FieldGrid.Visible = False
        '
        'SourceColumn
        '
        Me.SourceColumn.HeaderText = "Column1"
        Me.SourceColumn.Name = "DataGridViewTextBoxColumn1"
        Me.SourceColumn.ReadOnly = True
        Me.SourceColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.SourceColumn.Width = 80
        '
        'TargetColumn
        '
        Me.TargetColumn.HeaderText = "Column2"
        Me.TargetColumn.Name = "DataGridViewTextBoxColumn2"
        Me.TargetColumn.ReadOnly = True
        Me.TargetColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.TargetColumn.Width = 150
        '
        'FlagColumn
        '
        Me.FlagColumn.HeaderText = "Column3"
        Me.FlagColumn.Name = "DataGridViewTextBoxColumn3"
        Me.FlagColumn.ReadOnly = True
        Me.FlagColumn.Visible = False
        Me.FlagColumn.Width = 80
        '
        'OptionListBox
        '
        Me.OptionListBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OptionListBox.FormattingEnabled = True
        Me.OptionListBox.ItemHeight = 12
        Me.OptionListBox.Location = New System.Drawing.Point(110, 268)
        Me.OptionListBox.Name = "lstOptions"
        Me.OptionListBox.Size = New System.Drawing.Size(43, 16)
        Me.OptionListBox.TabIndex = 22
        Me.OptionListBox.Visible = False
        '
        'FieldListBox
        '
        Me.FieldListBox.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.FieldListBox.FormattingEnabled = True
        Me.FieldListBox.ItemHeight = 12
        Me.FieldListBox.Location = New System.Drawing.Point(110, 291)
        Me.FieldListBox.Name = "lstFields"
        Me.FieldListBox.Size = New System.Drawing.Size(43, 16)
        Me.FieldListBox.TabIndex = 23
        Me.FieldListBox.Visible = False
        '
        'FieldNameColumn
        '
        Me.FieldNameColumn.HeaderText = "Column2"
        Me.FieldNameColumn.MaxInputLength = 50
        Me.FieldNameColumn.Name = "Column2"
        Me.FieldNameColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[True]
        Me.FieldNameColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        '
        'SourceNameColumn
        '
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.SourceNameColumn.DefaultCellStyle = DataGridViewCellStyle4
        Me.SourceNameColumn.HeaderText = "-"
        Me.SourceNameColumn.Name = "Column1"
        Me.SourceNameColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.SourceNameColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.SourceNameColumn.Width = 50
        '
        'LengthColumn
        '
        Me.LengthColumn.FillWeight = 80.0!
        Me.LengthColumn.HeaderText = "Length"
        Me.LengthColumn.MaxInputLength = 3
        Me.LengthColumn.Name = "Column3"
        Me.LengthColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.LengthColumn.Width = 50
        '
        'ScaleColumn
        '
        Me.ScaleColumn.HeaderText = "Decimals"
        Me.ScaleColumn.MaxInputLength = 2
        Me.ScaleColumn.Name = "Column4"
        Me.ScaleColumn.SortMode = System.Windows.Forms.DataGridViewColumnSortMode.NotSortable
        Me.ScaleColumn.Width = 50
        '
        'GenerateWizard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 308)
        Me.Controls.Add(Me.OptionListBox)
        Me.Controls.Add(Me.FieldListBox)
        Me.Controls.Add(Me.MainWizard)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Name = "GenerateWizard"
        Me.Text = "Convert Textfile to Feature Class"
        Me.MainWizard.ResumeLayout(False)
        Me.IntroPage.ResumeLayout(False)
        Me.IntroPage.PerformLayout()
        Me.ReferenceGroup.ResumeLayout(False)
        Me.ReferenceGroup.PerformLayout()
        Me.FieldsPage.ResumeLayout(False)
        Me.FieldsPage.PerformLayout()
        CType(Me.FieldGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MainWizard As ETwizard.Wizard
    Friend WithEvents IntroPage As ETwizard.WizardPage
    Friend WithEvents SourceColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TargetColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents FlagColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Public WithEvents cmdResultShape As System.Windows.Forms.Button
    Public WithEvents txtResult As System.Windows.Forms.TextBox
    Public WithEvents labS1 As System.Windows.Forms.Label
    Public WithEvents labS0 As System.Windows.Forms.Label
    Friend WithEvents FieldsPage As ETwizard.WizardPage
    Public WithEvents labFields As System.Windows.Forms.Label
    Friend WithEvents FieldGrid As System.Windows.Forms.DataGridView
    Friend WithEvents OptionListBox As System.Windows.Forms.ListBox
    Friend WithEvents FieldListBox As System.Windows.Forms.ListBox
    Friend WithEvents TypeComboBox As System.Windows.Forms.ComboBox
    Public WithEvents labS2 As System.Windows.Forms.Label
    Public WithEvents cmdSource As System.Windows.Forms.Button
    Public WithEvents txtSource As System.Windows.Forms.TextBox
    Friend WithEvents ReferenceGroup As System.Windows.Forms.GroupBox
    Friend WithEvents ReferenceButton As System.Windows.Forms.Button
    Friend WithEvents ReferenceLabel As System.Windows.Forms.Label
    Friend WithEvents CloseCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents PreviewButton As System.Windows.Forms.Button
    Friend WithEvents AttachCheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents FieldNameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents SourceNameColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents LengthColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ScaleColumn As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
End Namespace
