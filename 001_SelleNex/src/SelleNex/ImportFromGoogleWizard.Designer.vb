Namespace SelleNex
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class ImportFromGoogleWizard
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(ImportFromGoogleWizard))
        Me.Wizard = New ETwizard.Wizard()
        Me.WizardPage = New ETwizard.WizardPage()
        Me.cmdInput = New System.Windows.Forms.Button()
        Me.txtIn = New System.Windows.Forms.TextBox()
        Me.LoadCheckBox = New System.Windows.Forms.CheckBox()
        Me.StepTwoLabel = New System.Windows.Forms.Label()
        Me.cmdResultShape = New System.Windows.Forms.Button()
        Me.txtResult = New System.Windows.Forms.TextBox()
        Me.StepZeroLabel = New System.Windows.Forms.Label()
        Me.FileOpenDialog = New System.Windows.Forms.OpenFileDialog()
        Me.Wizard.SuspendLayout()
        Me.WizardPage.SuspendLayout()
        Me.SuspendLayout()
        '
        'Wizard1
        '
        Me.Wizard.Controls.Add(Me.WizardPage)
        Me.Wizard.HelpTitle = "Question"
        Me.Wizard.Location = New System.Drawing.Point(12, 12)
        Me.Wizard.MaximumSize = New System.Drawing.Size(460, 290)
        Me.Wizard.MinimumSize = New System.Drawing.Size(460, 290)
        Me.Wizard.Name = "Wizard1"
        Me.Wizard.Pages.Add(Me.WizardPage)
        Me.Wizard.Size = New System.Drawing.Size(460, 290)
        Me.Wizard.StartItemIndex = 0
        Me.Wizard.TabIndex = 0
        '
        'WizardPage1
        '
        Me.WizardPage.BackEnabled = True
        Me.WizardPage.Controls.Add(Me.cmdInput)
        Me.WizardPage.Controls.Add(Me.txtIn)
        Me.WizardPage.Controls.Add(Me.LoadCheckBox)
        Me.WizardPage.Controls.Add(Me.StepTwoLabel)
        Me.WizardPage.Controls.Add(Me.cmdResultShape)
        Me.WizardPage.Controls.Add(Me.txtResult)
        Me.WizardPage.Controls.Add(Me.StepZeroLabel)
        Me.WizardPage.FinishEnabled = False
        Me.WizardPage.HelpText = "Please insert all values for function!"
        Me.WizardPage.Location = New System.Drawing.Point(0, 50)
        Me.WizardPage.Name = "WizardPage1"
        Me.WizardPage.NextEnabled = False
        Me.WizardPage.Size = New System.Drawing.Size(285, 200)
        Me.WizardPage.TabIndex = 21
        Me.WizardPage.TabStop = False
        '
        'cmdInput
        '
        Me.cmdInput.BackColor = System.Drawing.SystemColors.Control
        Me.cmdInput.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdInput.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdInput.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdInput.Image = CType(resources.GetObject("cmdInput.Image"), System.Drawing.Image)
        Me.cmdInput.Location = New System.Drawing.Point(241, 44)
        Me.cmdInput.Name = "cmdInput"
        Me.cmdInput.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdInput.Size = New System.Drawing.Size(25, 21)
        Me.cmdInput.TabIndex = 23
        Me.cmdInput.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.cmdInput.UseVisualStyleBackColor = False
        '
        'txtIn
        '
        Me.txtIn.AcceptsReturn = True
        Me.txtIn.BackColor = System.Drawing.SystemColors.Window
        Me.txtIn.Cursor = System.Windows.Forms.Cursors.IBeam
        Me.txtIn.Enabled = False
        Me.txtIn.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txtIn.ForeColor = System.Drawing.SystemColors.WindowText
        Me.txtIn.Location = New System.Drawing.Point(15, 45)
        Me.txtIn.MaxLength = 0
        Me.txtIn.Name = "txtIn"
        Me.txtIn.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtIn.Size = New System.Drawing.Size(220, 20)
        Me.txtIn.TabIndex = 22
        '
        'chkLoad
        '
        Me.LoadCheckBox.AutoSize = True
        Me.LoadCheckBox.Location = New System.Drawing.Point(15, 150)
        Me.LoadCheckBox.Name = "chkLoad"
        Me.LoadCheckBox.Size = New System.Drawing.Size(129, 17)
        Me.LoadCheckBox.TabIndex = 21
        Me.LoadCheckBox.Text = "Add result to current map"
        Me.LoadCheckBox.UseVisualStyleBackColor = True
        Me.LoadCheckBox.Visible = False
        '
        'labS2
        '
        Me.StepTwoLabel.BackColor = System.Drawing.SystemColors.Control
        Me.StepTwoLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.StepTwoLabel.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StepTwoLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.StepTwoLabel.Location = New System.Drawing.Point(15, 80)
        Me.StepTwoLabel.Name = "labS2"
        Me.StepTwoLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StepTwoLabel.Size = New System.Drawing.Size(254, 17)
        Me.StepTwoLabel.TabIndex = 20
        Me.StepTwoLabel.Text = "Result database and dataset:"
        Me.StepTwoLabel.Visible = False
        '
        'cmdResultShape
        '
        Me.cmdResultShape.BackColor = System.Drawing.SystemColors.Control
        Me.cmdResultShape.Cursor = System.Windows.Forms.Cursors.Default
        Me.cmdResultShape.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.cmdResultShape.ForeColor = System.Drawing.SystemColors.ControlText
        Me.cmdResultShape.Image = CType(resources.GetObject("cmdResultShape.Image"), System.Drawing.Image)
        Me.cmdResultShape.Location = New System.Drawing.Point(241, 99)
        Me.cmdResultShape.Name = "cmdResultShape"
        Me.cmdResultShape.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.cmdResultShape.Size = New System.Drawing.Size(25, 21)
        Me.cmdResultShape.TabIndex = 19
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
        Me.txtResult.Location = New System.Drawing.Point(15, 100)
        Me.txtResult.MaxLength = 0
        Me.txtResult.Name = "txtResult"
        Me.txtResult.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.txtResult.Size = New System.Drawing.Size(220, 20)
        Me.txtResult.TabIndex = 18
        Me.txtResult.Visible = False
        '
        'labS0
        '
        Me.StepZeroLabel.BackColor = System.Drawing.SystemColors.Control
        Me.StepZeroLabel.Cursor = System.Windows.Forms.Cursors.Default
        Me.StepZeroLabel.Font = New System.Drawing.Font("Arial", 8.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.StepZeroLabel.ForeColor = System.Drawing.SystemColors.ControlText
        Me.StepZeroLabel.Location = New System.Drawing.Point(15, 25)
        Me.StepZeroLabel.Name = "labS0"
        Me.StepZeroLabel.RightToLeft = System.Windows.Forms.RightToLeft.No
        Me.StepZeroLabel.Size = New System.Drawing.Size(254, 17)
        Me.StepZeroLabel.TabIndex = 15
        Me.StepZeroLabel.Text = "Please select input file"
        '
        'fileOpenDialog
        '
        Me.FileOpenDialog.FileName = "OpenFileDialog1"
        '
        'ImportFromGoogleWizard
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(484, 308)
        Me.Controls.Add(Me.Wizard)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.KeyPreview = True
        Me.Name = "ImportFromGoogleWizard"
        Me.Text = "Import Google KML data"
        Me.Wizard.ResumeLayout(False)
        Me.WizardPage.ResumeLayout(False)
        Me.WizardPage.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents Wizard As ETwizard.Wizard
    Friend WithEvents WizardPage As ETwizard.WizardPage
    Public WithEvents cmdResultShape As System.Windows.Forms.Button
    Public WithEvents txtResult As System.Windows.Forms.TextBox
    Public WithEvents StepZeroLabel As System.Windows.Forms.Label
    Friend WithEvents LoadCheckBox As System.Windows.Forms.CheckBox
    Public WithEvents StepTwoLabel As System.Windows.Forms.Label
    Public WithEvents cmdInput As System.Windows.Forms.Button
    Public WithEvents txtIn As System.Windows.Forms.TextBox
    Friend WithEvents FileOpenDialog As System.Windows.Forms.OpenFileDialog
End Class
End Namespace
