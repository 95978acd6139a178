Imports App.GraphicElements

Namespace SelleNex
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class ExportToGoogleWizard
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
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ExportToGoogleWizard))
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle
        Me.FileSaveDialog = New System.Windows.Forms.SaveFileDialog
        Me.LayerDataSet = New System.Data.DataSet
        Me.LayersTable = New System.Data.DataTable
        Me.LayerColumn = New System.Data.DataColumn
        Me.NameColumn = New System.Data.DataColumn
        Me.TransparencyColumn = New System.Data.DataColumn
        Me.ZFromColumn = New System.Data.DataColumn
        Me.ZValueColumn = New System.Data.DataColumn
        Me.ZUnitsColumn = New System.Data.DataColumn
        Me.AltitudeColumn = New System.Data.DataColumn
        Me.ExtrudeColumn = New System.Data.DataColumn
        Me.SymbolColumn = New System.Data.DataColumn
        Me.ScaleColumn = New System.Data.DataColumn
        Me.LabelColumn = New System.Data.DataColumn
        Me.OptionList = New System.Windows.Forms.ListBox
        Me.SymbolList = New System.Windows.Forms.ListView
        Me.SymbolImages = New System.Windows.Forms.ImageList(Me.components)
        Me.MainWizard = New ETwizard.Wizard
        Me.ResultPage = New ETwizard.WizardPage
        Me.cmdResultShape = New System.Windows.Forms.Button
        Me.txtResult = New System.Windows.Forms.TextBox
        Me.PrecisionBox = New System.Windows.Forms.TextBox
        Me.PrecisionLabel = New System.Windows.Forms.Label
        Me.OptionsGroup = New System.Windows.Forms.GroupBox
        Me.VisibleOption = New System.Windows.Forms.RadioButton
        Me.SelectedOption = New System.Windows.Forms.RadioButton
        Me.DefaultOption = New System.Windows.Forms.RadioButton
        Me.AllOption = New System.Windows.Forms.RadioButton
        Me.NameBox = New System.Windows.Forms.TextBox
        Me.DescriptionBox = New System.Windows.Forms.TextBox
        Me.labS2 = New System.Windows.Forms.Label
        Me.labS1 = New System.Windows.Forms.Label
        Me.labS0 = New System.Windows.Forms.Label
        Me.LayerPage = New ETwizard.WizardPage
        Me.HelpPanel = New System.Windows.Forms.Panel
        Me.HelpLabel = New System.Windows.Forms.Label
        Me.LayerGrid = New System.Windows.Forms.DataGridView
        Me.LayerTextColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.NameTextColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.TransparencyTextColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ZFromTextColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ZValueTextColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ZUnitsTextColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.AltitudeTextColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ExtrudeCheckColumn = New System.Windows.Forms.DataGridViewCheckBoxColumn
        Me.LabelCheckColumn = New System.Windows.Forms.DataGridViewCheckBoxColumn
        Me.SymbolTextColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        Me.ScaleTextColumn = New System.Windows.Forms.DataGridViewTextBoxColumn
        ' LayerDataSet takes its table at once (no BeginInit): under Mono a DataSet in initialization
        ' adds its tables only at EndInit, after LayerGrid has bound to the table by name.
        CType(Me.LayersTable, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.MainWizard.SuspendLayout()
        Me.ResultPage.SuspendLayout()
        Me.OptionsGroup.SuspendLayout()
        Me.LayerPage.SuspendLayout()
        Me.HelpPanel.SuspendLayout()
        CType(Me.LayerGrid, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'LayerDataSet
        '
        Me.LayerDataSet.DataSetName = StringTable.VMsg(279617)
        Me.LayerDataSet.Tables.AddRange(New System.Data.DataTable() {Me.LayersTable})
        '
        'LayersTable
        '
        Me.LayersTable.Columns.AddRange(New System.Data.DataColumn() {Me.LayerColumn, Me.NameColumn, Me.TransparencyColumn, Me.ZFromColumn, Me.ZValueColumn, Me.ZUnitsColumn, Me.AltitudeColumn, Me.ExtrudeColumn, Me.SymbolColumn, Me.ScaleColumn, Me.LabelColumn})
        Me.LayersTable.TableName = StringTable.VMsg(279642)
        '
        'LayerColumn
        '
        Me.LayerColumn.ColumnName = StringTable.VMsg(279655)
        '
        'NameColumn
        '
        Me.NameColumn.Caption = StringTable.VMsg(213508)
        Me.NameColumn.ColumnName = StringTable.VMsg(279666)
        '
        'TransparencyColumn
        '
        Me.TransparencyColumn.Caption = StringTable.VMsg(279677)
        Me.TransparencyColumn.ColumnName = StringTable.VMsg(279677)
        Me.TransparencyColumn.DataType = GetType(Short)
        Me.TransparencyColumn.DefaultValue = CType(0, Short)
        '
        'ZFromColumn
        '
        Me.ZFromColumn.Caption = StringTable.VMsg(279690)
        Me.ZFromColumn.ColumnName = StringTable.VMsg(279701)
        '
        'ZValueColumn
        '
        Me.ZValueColumn.Caption = StringTable.VMsg(279712)
        Me.ZValueColumn.ColumnName = StringTable.VMsg(279712)
        '
        'ZUnitsColumn
        '
        Me.ZUnitsColumn.Caption = StringTable.VMsg(279725)
        Me.ZUnitsColumn.ColumnName = StringTable.VMsg(279725)
        '
        'AltitudeColumn
        '
        Me.AltitudeColumn.Caption = StringTable.VMsg(279738)
        Me.AltitudeColumn.ColumnName = StringTable.VMsg(279738)
        '
        'ExtrudeColumn
        '
        Me.ExtrudeColumn.Caption = StringTable.VMsg(279755)
        Me.ExtrudeColumn.ColumnName = StringTable.VMsg(279755)
        Me.ExtrudeColumn.DataType = GetType(Boolean)
        Me.ExtrudeColumn.DefaultValue = False
        '
        'SymbolColumn
        '
        Me.SymbolColumn.Caption = StringTable.VMsg(279770)
        Me.SymbolColumn.ColumnName = StringTable.VMsg(279770)
        '
        'ScaleColumn
        '
        Me.ScaleColumn.Caption = StringTable.VMsg(279783)
        Me.ScaleColumn.ColumnName = StringTable.VMsg(279783)
        Me.ScaleColumn.DataType = GetType(Double)
        Me.ScaleColumn.DefaultValue = 0.8R
        '
        'LabelColumn
        '
        Me.LabelColumn.Caption = StringTable.VMsg(9149)
        Me.LabelColumn.ColumnName = StringTable.VMsg(9149)
        Me.LabelColumn.DataType = GetType(Boolean)
        Me.LabelColumn.DefaultValue = False
        '
        'OptionList
        '
        Me.OptionList.Font = New System.Drawing.Font(StringTable.VMsg(184542), 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.OptionList.FormattingEnabled = True
        Me.OptionList.ItemHeight = 12
        Me.OptionList.Location = New System.Drawing.Point(86, 1)
        Me.OptionList.Name = StringTable.VMsg(255819)
        Me.OptionList.Size = New System.Drawing.Size(49, 16)
        Me.OptionList.TabIndex = 21
        Me.OptionList.Visible = False
        '
        'SymbolList
        '
        Me.SymbolList.FullRowSelect = True
        Me.SymbolList.HeaderStyle = System.Windows.Forms.ColumnHeaderStyle.None
        Me.SymbolList.Location = New System.Drawing.Point(474, 214)
        Me.SymbolList.MultiSelect = False
        Me.SymbolList.Name = StringTable.VMsg(279796)
        Me.SymbolList.Size = New System.Drawing.Size(80, 80)
        Me.SymbolList.SmallImageList = Me.SymbolImages
        Me.SymbolList.TabIndex = 22
        Me.SymbolList.UseCompatibleStateImageBehavior = False
        Me.SymbolList.View = System.Windows.Forms.View.Details
        Me.SymbolList.Visible = False
        '
        'SymbolImages
        '
        Me.SymbolImages.ImageStream = CType(resources.GetObject(StringTable.VMsg(279817)), System.Windows.Forms.ImageListStreamer)
        Me.SymbolImages.TransparentColor = System.Drawing.Color.Transparent
        Me.SymbolImages.Images.SetKeyName(0, StringTable.VMsg(279872))
        Me.SymbolImages.Images.SetKeyName(1, StringTable.VMsg(279913))
        Me.SymbolImages.Images.SetKeyName(2, StringTable.VMsg(279954))
        Me.SymbolImages.Images.SetKeyName(3, StringTable.VMsg(279987))
        Me.SymbolImages.Images.SetKeyName(4, StringTable.VMsg(280006))
        Me.SymbolImages.Images.SetKeyName(5, StringTable.VMsg(280027))
        Me.SymbolImages.Images.SetKeyName(6, StringTable.VMsg(280050))
        Me.SymbolImages.Images.SetKeyName(7, StringTable.VMsg(280075))
        Me.SymbolImages.Images.SetKeyName(8, StringTable.VMsg(280092))
        Me.SymbolImages.Images.SetKeyName(9, StringTable.VMsg(280119))
        Me.SymbolImages.Images.SetKeyName(10, StringTable.VMsg(280140))
        Me.SymbolImages.Images.SetKeyName(11, StringTable.VMsg(280169))
        '
        'MainWizard
        '
        Me.MainWizard.Controls.Add(Me.ResultPage)
        Me.MainWizard.Controls.Add(Me.LayerPage)
        Me.MainWizard.HelpTitle = StringTable.VMsg(280200)
        Me.MainWizard.Location = New System.Drawing.Point(9, 12)
        Me.MainWizard.MaximumSize = New System.Drawing.Size(680, 290)
        Me.MainWizard.MinimumSize = New System.Drawing.Size(460, 290)
        Me.MainWizard.Name = StringTable.VMsg(246930)
        Me.MainWizard.Pages.Add(Me.ResultPage)
        Me.MainWizard.Pages.Add(Me.LayerPage)
        Me.MainWizard.Size = New System.Drawing.Size(680, 290)
        Me.MainWizard.StartItemIndex = 0
        Me.MainWizard.TabIndex = 0
        '
        'ResultPage
        '
        Me.ResultPage.BackEnabled = True
        Me.ResultPage.Controls.Add(Me.cmdResultShape)
        Me.ResultPage.Controls.Add(Me.txtResult)
        Me.ResultPage.Controls.Add(Me.PrecisionBox)
        Me.ResultPage.Controls.Add(Me.PrecisionLabel)
        Me.ResultPage.Controls.Add(Me.OptionsGroup)
        Me.ResultPage.Controls.Add(Me.NameBox)
        Me.ResultPage.Controls.Add(Me.DescriptionBox)
        Me.ResultPage.Controls.Add(Me.labS2)
        Me.ResultPage.Controls.Add(Me.labS1)
        Me.ResultPage.Controls.Add(Me.labS0)
        Me.ResultPage.FinishEnabled = False
        Me.ResultPage.HelpText = StringTable.VMsg(280233)
        Me.ResultPage.Location = New System.Drawing.Point(0, 50)
        Me.ResultPage.Name = StringTable.VMsg(247117)
        Me.ResultPage.NextEnabled = False
        Me.ResultPage.Size = New System.Drawing.Size(285, 200)
        Me.ResultPage.TabIndex = 21
        Me.ResultPage.TabStop = False
        '
        'cmdResultShape
        '
        Me.cmdResultShape.BackColor = System.Drawing.SystemColors.Control
        Me.cmdResultShape.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdResultShape.Font = New System.Drawing.Font(StringTable.VMsg(178524), 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdResultShape.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdResultShape.Image = CType(resources.GetObject(StringTable.VMsg(181710)), System.Drawing.Image)
        Me.cmdResultShape.Location = New System.Drawing.Point(241, 107)
        Me.cmdResultShape.Name = StringTable.VMsg(181751)
        Me.cmdResultShape.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdResultShape.Size = New System.Drawing.Size(25, 21)
        Me.cmdResultShape.TabIndex = 19
        Me.cmdResultShape.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdResultShape.UseVisualStyleBackColor = False
        '
        'txtResult
        '
        Me.txtResult.AcceptsReturn = True
        Me.txtResult.BackColor = System.Drawing.SystemColors.Window
        Me.txtResult.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtResult.Enabled = False
        Me.txtResult.Font = New System.Drawing.Font(StringTable.VMsg(178524), 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtResult.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtResult.Location = New System.Drawing.Point(15, 108)
        Me.txtResult.MaxLength = 0
        Me.txtResult.Name = StringTable.VMsg(181780)
        Me.txtResult.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtResult.Size = New System.Drawing.Size(220, 20)
        Me.txtResult.TabIndex = 18
        '
        'PrecisionBox
        '
        Me.PrecisionBox.Location = New System.Drawing.Point(253, 174)
        Me.PrecisionBox.Name = StringTable.VMsg(280389)
        Me.PrecisionBox.Size = New System.Drawing.Size(22, 20)
        Me.PrecisionBox.TabIndex = 41
        Me.PrecisionBox.Text = StringTable.VMsg(177191)
        '
        'PrecisionLabel
        '
        Me.PrecisionLabel.AutoSize = True
        Me.PrecisionLabel.Location = New System.Drawing.Point(12, 178)
        Me.PrecisionLabel.Name = StringTable.VMsg(280404)
        Me.PrecisionLabel.Size = New System.Drawing.Size(235, 13)
        Me.PrecisionLabel.TabIndex = 40
        Me.PrecisionLabel.Text = StringTable.VMsg(280419)
        '
        'OptionsGroup
        '
        Me.OptionsGroup.Controls.Add(Me.VisibleOption)
        Me.OptionsGroup.Controls.Add(Me.SelectedOption)
        Me.OptionsGroup.Controls.Add(Me.DefaultOption)
        Me.OptionsGroup.Controls.Add(Me.AllOption)
        Me.OptionsGroup.Location = New System.Drawing.Point(6, 130)
        Me.OptionsGroup.Name = StringTable.VMsg(280520)
        Me.OptionsGroup.Size = New System.Drawing.Size(273, 38)
        Me.OptionsGroup.TabIndex = 39
        Me.OptionsGroup.TabStop = False
        Me.OptionsGroup.Text = StringTable.VMsg(280541)
        '
        'VisibleOption
        '
        Me.VisibleOption.AutoSize = True
        Me.VisibleOption.Location = New System.Drawing.Point(205, 17)
        Me.VisibleOption.Name = StringTable.VMsg(280604)
        Me.VisibleOption.Size = New System.Drawing.Size(55, 17)
        Me.VisibleOption.TabIndex = 4
        Me.VisibleOption.Text = StringTable.VMsg(280615)
        Me.VisibleOption.UseVisualStyleBackColor = True
        '
        'SelectedOption
        '
        Me.SelectedOption.AutoSize = True
        Me.SelectedOption.Location = New System.Drawing.Point(129, 17)
        Me.SelectedOption.Name = StringTable.VMsg(280630)
        Me.SelectedOption.Size = New System.Drawing.Size(69, 17)
        Me.SelectedOption.TabIndex = 3
        Me.SelectedOption.Text = StringTable.VMsg(280641)
        Me.SelectedOption.UseVisualStyleBackColor = True
        '
        'DefaultOption
        '
        Me.DefaultOption.AutoSize = True
        Me.DefaultOption.Font = New System.Drawing.Font(StringTable.VMsg(184542), 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DefaultOption.Location = New System.Drawing.Point(54, 17)
        Me.DefaultOption.Name = StringTable.VMsg(280660)
        Me.DefaultOption.Size = New System.Drawing.Size(69, 17)
        Me.DefaultOption.TabIndex = 2
        Me.DefaultOption.Text = StringTable.VMsg(280671)
        Me.DefaultOption.UseVisualStyleBackColor = True
        '
        'AllOption
        '
        Me.AllOption.AutoSize = True
        Me.AllOption.Checked = True
        Me.AllOption.Font = New System.Drawing.Font(StringTable.VMsg(184542), 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.AllOption.Location = New System.Drawing.Point(12, 17)
        Me.AllOption.Name = StringTable.VMsg(280692)
        Me.AllOption.Size = New System.Drawing.Size(36, 17)
        Me.AllOption.TabIndex = 0
        Me.AllOption.TabStop = True
        Me.AllOption.Text = StringTable.VMsg(155539)
        Me.AllOption.UseVisualStyleBackColor = True
        '
        'NameBox
        '
        Me.NameBox.Location = New System.Drawing.Point(15, 28)
        Me.NameBox.Name = StringTable.VMsg(280703)
        Me.NameBox.Size = New System.Drawing.Size(251, 20)
        Me.NameBox.TabIndex = 31
        '
        'DescriptionBox
        '
        Me.DescriptionBox.Location = New System.Drawing.Point(15, 68)
        Me.DescriptionBox.Name = StringTable.VMsg(280718)
        Me.DescriptionBox.Size = New System.Drawing.Size(251, 20)
        Me.DescriptionBox.TabIndex = 28
        '
        'labS2
        '
        Me.labS2.BackColor = System.Drawing.SystemColors.Control
        Me.labS2.Cursor = System.Windows.Forms.Cursors.Default
        Me.labS2.Font = New System.Drawing.Font(StringTable.VMsg(178524), 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labS2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labS2.Location = New System.Drawing.Point(12, 92)
        Me.labS2.Name = StringTable.VMsg(247707)
        Me.labS2.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labS2.Size = New System.Drawing.Size(254, 17)
        Me.labS2.TabIndex = 20
        Me.labS2.Text = StringTable.VMsg(280747)
        '
        'labS1
        '
        Me.labS1.BackColor = System.Drawing.SystemColors.Control
        Me.labS1.Cursor = System.Windows.Forms.Cursors.Default
        Me.labS1.Font = New System.Drawing.Font(StringTable.VMsg(178524), 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labS1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labS1.Location = New System.Drawing.Point(12, 52)
        Me.labS1.Name = StringTable.VMsg(247436)
        Me.labS1.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labS1.Size = New System.Drawing.Size(254, 17)
        Me.labS1.TabIndex = 16
        Me.labS1.Text = StringTable.VMsg(280814)
        '
        'labS0
        '
        Me.labS0.BackColor = System.Drawing.SystemColors.Control
        Me.labS0.Cursor = System.Windows.Forms.Cursors.Default
        Me.labS0.Font = New System.Drawing.Font(StringTable.VMsg(178524), 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.labS0.ForeColor = System.Drawing.SystemColors.ControlText
        Me.labS0.Location = New System.Drawing.Point(12, 12)
        Me.labS0.Name = StringTable.VMsg(247509)
        Me.labS0.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.labS0.Size = New System.Drawing.Size(254, 17)
        Me.labS0.TabIndex = 15
        Me.labS0.Text = StringTable.VMsg(280863)
        '
        'LayerPage
        '
        Me.LayerPage.BackEnabled = True
        Me.LayerPage.Controls.Add(Me.HelpPanel)
        Me.LayerPage.Controls.Add(Me.LayerGrid)
        Me.LayerPage.FinishEnabled = False
        Me.LayerPage.HelpText = StringTable.VMsg(255473)
        Me.LayerPage.Location = New System.Drawing.Point(0, 50)
        Me.LayerPage.Name = StringTable.VMsg(247571)
        Me.LayerPage.NextEnabled = False
        Me.LayerPage.Size = New System.Drawing.Size(285, 200)
        Me.LayerPage.TabIndex = 22
        Me.LayerPage.TabStop = False
        '
        'HelpPanel
        '
        Me.HelpPanel.BackColor = System.Drawing.SystemColors.Info
        Me.HelpPanel.Controls.Add(Me.HelpLabel)
        Me.HelpPanel.Location = New System.Drawing.Point(5, 134)
        Me.HelpPanel.Name = StringTable.VMsg(180454)
        Me.HelpPanel.Size = New System.Drawing.Size(660, 60)
        Me.HelpPanel.TabIndex = 1
        '
        'HelpLabel
        '
        Me.HelpLabel.Location = New System.Drawing.Point(5, 5)
        Me.HelpLabel.Name = StringTable.VMsg(280920)
        Me.HelpLabel.Size = New System.Drawing.Size(650, 50)
        Me.HelpLabel.TabIndex = 0
        '
        'LayerGrid
        '
        Me.LayerGrid.AllowUserToAddRows = False
        Me.LayerGrid.AllowUserToDeleteRows = False
        Me.LayerGrid.AllowUserToResizeColumns = False
        Me.LayerGrid.AllowUserToResizeRows = False
        Me.LayerGrid.AutoGenerateColumns = False
        Me.LayerGrid.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.[Single]
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleCenter
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font(StringTable.VMsg(184542), 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.LayerGrid.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.LayerGrid.ColumnHeadersHeight = 20
        Me.LayerGrid.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.LayerGrid.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.LayerTextColumn, Me.NameTextColumn, Me.TransparencyTextColumn, Me.ZFromTextColumn, Me.ZValueTextColumn, Me.ZUnitsTextColumn, Me.AltitudeTextColumn, Me.ExtrudeCheckColumn, Me.LabelCheckColumn, Me.SymbolTextColumn, Me.ScaleTextColumn})
        Me.LayerGrid.DataMember = StringTable.VMsg(279642)
        Me.LayerGrid.DataSource = Me.LayerDataSet
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle2.Font = New System.Drawing.Font(StringTable.VMsg(184542), 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.LayerGrid.DefaultCellStyle = DataGridViewCellStyle2
        Me.LayerGrid.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.LayerGrid.Location = New System.Drawing.Point(5, 8)
        Me.LayerGrid.Margin = New System.Windows.Forms.Padding(0)
        Me.LayerGrid.MultiSelect = False
        Me.LayerGrid.Name = StringTable.VMsg(255597)
        Me.LayerGrid.RowHeadersVisible = False
        Me.LayerGrid.RowTemplate.Height = 20
        Me.LayerGrid.RowTemplate.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.LayerGrid.ShowRowErrors = False
        Me.LayerGrid.Size = New System.Drawing.Size(660, 122)
        Me.LayerGrid.TabIndex = 0
        Me.LayerGrid.Visible = False
        '
        'LayerTextColumn
        '
        Me.LayerTextColumn.DataPropertyName = StringTable.VMsg(279655)
        Me.LayerTextColumn.HeaderText = StringTable.VMsg(279655)
        Me.LayerTextColumn.Name = StringTable.VMsg(280935)
        Me.LayerTextColumn.ReadOnly = True
        Me.LayerTextColumn.Width = 90
        '
        'NameTextColumn
        '
        Me.NameTextColumn.DataPropertyName = StringTable.VMsg(279666)
        Me.NameTextColumn.HeaderText = StringTable.VMsg(213508)
        Me.NameTextColumn.Name = StringTable.VMsg(280996)
        Me.NameTextColumn.ReadOnly = True
        Me.NameTextColumn.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.NameTextColumn.Width = 90
        '
        'TransparencyTextColumn
        '
        Me.TransparencyTextColumn.DataPropertyName = StringTable.VMsg(279677)
        Me.TransparencyTextColumn.HeaderText = StringTable.VMsg(279677)
        Me.TransparencyTextColumn.Name = StringTable.VMsg(281057)
        Me.TransparencyTextColumn.Width = 50
        '
        'ZFromTextColumn
        '
        Me.ZFromTextColumn.DataPropertyName = StringTable.VMsg(279701)
        Me.ZFromTextColumn.HeaderText = StringTable.VMsg(279701)
        Me.ZFromTextColumn.Name = StringTable.VMsg(281120)
        Me.ZFromTextColumn.ReadOnly = True
        Me.ZFromTextColumn.Width = 45
        '
        'ZValueTextColumn
        '
        Me.ZValueTextColumn.DataPropertyName = StringTable.VMsg(279712)
        Me.ZValueTextColumn.HeaderText = StringTable.VMsg(279712)
        Me.ZValueTextColumn.Name = StringTable.VMsg(281181)
        Me.ZValueTextColumn.Width = 80
        '
        'ZUnitsTextColumn
        '
        Me.ZUnitsTextColumn.DataPropertyName = StringTable.VMsg(279725)
        Me.ZUnitsTextColumn.HeaderText = StringTable.VMsg(279725)
        Me.ZUnitsTextColumn.Name = StringTable.VMsg(281244)
        Me.ZUnitsTextColumn.ReadOnly = True
        Me.ZUnitsTextColumn.Width = 45
        '
        'AltitudeTextColumn
        '
        Me.AltitudeTextColumn.DataPropertyName = StringTable.VMsg(279738)
        Me.AltitudeTextColumn.HeaderText = StringTable.VMsg(279738)
        Me.AltitudeTextColumn.Name = StringTable.VMsg(281307)
        Me.AltitudeTextColumn.ReadOnly = True
        Me.AltitudeTextColumn.Width = 50
        '
        'ExtrudeCheckColumn
        '
        Me.ExtrudeCheckColumn.DataPropertyName = StringTable.VMsg(279755)
        Me.ExtrudeCheckColumn.HeaderText = StringTable.VMsg(279755)
        Me.ExtrudeCheckColumn.Name = StringTable.VMsg(281374)
        Me.ExtrudeCheckColumn.Width = 50
        '
        'LabelCheckColumn
        '
        Me.LabelCheckColumn.DataPropertyName = StringTable.VMsg(9149)
        Me.LabelCheckColumn.HeaderText = StringTable.VMsg(9149)
        Me.LabelCheckColumn.Name = StringTable.VMsg(281441)
        Me.LabelCheckColumn.Width = 40
        '
        'SymbolTextColumn
        '
        Me.SymbolTextColumn.DataPropertyName = StringTable.VMsg(279770)
        Me.SymbolTextColumn.HeaderText = StringTable.VMsg(279770)
        Me.SymbolTextColumn.Name = StringTable.VMsg(281504)
        Me.SymbolTextColumn.ReadOnly = True
        Me.SymbolTextColumn.Width = 70
        '
        'ScaleTextColumn
        '
        Me.ScaleTextColumn.DataPropertyName = StringTable.VMsg(279783)
        Me.ScaleTextColumn.HeaderText = StringTable.VMsg(54880)
        Me.ScaleTextColumn.Name = StringTable.VMsg(281567)
        Me.ScaleTextColumn.Width = 40
        '
        'ExportToGoogleWizard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(694, 308)
        Me.Controls.Add(Me.SymbolList)
        Me.Controls.Add(Me.OptionList)
        Me.Controls.Add(Me.MainWizard)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.MaximumSize = New System.Drawing.Size(700, 340)
        Me.MinimumSize = New System.Drawing.Size(700, 340)
        Me.Name = StringTable.VMsg(281630)
        Me.ShowInTaskbar = False
        Me.Text = StringTable.VMsg(281671)
        CType(Me.LayerDataSet, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.LayersTable, System.ComponentModel.ISupportInitialize).EndInit()
        Me.MainWizard.ResumeLayout(False)
        Me.ResultPage.ResumeLayout(False)
        Me.ResultPage.PerformLayout()
        Me.OptionsGroup.ResumeLayout(False)
        Me.OptionsGroup.PerformLayout()
        Me.LayerPage.ResumeLayout(False)
        Me.HelpPanel.ResumeLayout(False)
        CType(Me.LayerGrid, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents MainWizard As ETwizard.Wizard
    Friend WithEvents ResultPage As ETwizard.WizardPage
    Public WithEvents cmdResultShape As System.Windows.Forms.Button
    Public WithEvents txtResult As System.Windows.Forms.TextBox
    Public WithEvents labS1 As System.Windows.Forms.Label
    Public WithEvents labS0 As System.Windows.Forms.Label
    Public WithEvents labS2 As System.Windows.Forms.Label
    Friend WithEvents DescriptionBox As System.Windows.Forms.TextBox
    Friend WithEvents NameBox As System.Windows.Forms.TextBox
    Friend WithEvents FileSaveDialog As System.Windows.Forms.SaveFileDialog
    Friend WithEvents OptionsGroup As System.Windows.Forms.GroupBox
    Friend WithEvents VisibleOption As System.Windows.Forms.RadioButton
    Friend WithEvents SelectedOption As System.Windows.Forms.RadioButton
    Friend WithEvents DefaultOption As System.Windows.Forms.RadioButton
    Friend WithEvents AllOption As System.Windows.Forms.RadioButton
    Friend WithEvents PrecisionBox As System.Windows.Forms.TextBox
    Friend WithEvents PrecisionLabel As System.Windows.Forms.Label
    Friend WithEvents LayerPage As ETwizard.WizardPage
    Friend WithEvents LayerDataSet As System.Data.DataSet
    Friend WithEvents LayersTable As System.Data.DataTable
    Friend WithEvents LayerColumn As System.Data.DataColumn
    Friend WithEvents NameColumn As System.Data.DataColumn
    Friend WithEvents TransparencyColumn As System.Data.DataColumn
    Friend WithEvents ZFromColumn As System.Data.DataColumn
    Friend WithEvents ZValueColumn As System.Data.DataColumn
    Friend WithEvents ZUnitsColumn As System.Data.DataColumn
    Friend WithEvents AltitudeColumn As System.Data.DataColumn
    Friend WithEvents LayerGrid As System.Windows.Forms.DataGridView
    Friend WithEvents OptionList As System.Windows.Forms.ListBox
    Friend WithEvents ExtrudeColumn As System.Data.DataColumn
    Friend WithEvents SymbolColumn As System.Data.DataColumn
    Friend WithEvents ScaleColumn As System.Data.DataColumn
    Friend WithEvents LabelColumn As System.Data.DataColumn
    Friend WithEvents SymbolList As System.Windows.Forms.ListView
    Friend WithEvents SymbolImages As System.Windows.Forms.ImageList
    Friend WithEvents HelpPanel As System.Windows.Forms.Panel
    Friend WithEvents HelpLabel As System.Windows.Forms.Label
    Friend WithEvents LayerTextColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents NameTextColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents TransparencyTextColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ZFromTextColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ZValueTextColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ZUnitsTextColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents AltitudeTextColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ExtrudeCheckColumn As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents LabelCheckColumn As System.Windows.Forms.DataGridViewCheckBoxColumn
    Friend WithEvents SymbolTextColumn As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ScaleTextColumn As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
End Namespace
