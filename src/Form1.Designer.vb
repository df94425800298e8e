<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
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
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TextBoxInput = New System.Windows.Forms.TextBox()
        Me.ButtonBrowse = New System.Windows.Forms.Button()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.TextBoxOutput = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.ComboBoxMode = New System.Windows.Forms.ComboBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.TextBoxAdapter = New System.Windows.Forms.TextBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.NumericMinLen = New System.Windows.Forms.NumericUpDown()
        Me.CheckBoxMaxLen = New System.Windows.Forms.CheckBox()
        Me.NumericMaxLen = New System.Windows.Forms.NumericUpDown()
        Me.CheckBoxQuality = New System.Windows.Forms.CheckBox()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.ComboBoxOffset = New System.Windows.Forms.ComboBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.NumericMinQual = New System.Windows.Forms.NumericUpDown()
        Me.ButtonStart = New System.Windows.Forms.Button()
        Me.LabelStatus = New System.Windows.Forms.Label()
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog()
        CType(Me.NumericMinLen, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericMaxLen, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.NumericMinQual, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(12, 15)
        Me.Label1.Name = "Label1"
        Me.Label1.Text = "Input FASTQ file:"
        '
        'TextBoxInput
        '
        Me.TextBoxInput.Location = New System.Drawing.Point(140, 12)
        Me.TextBoxInput.Name = "TextBoxInput"
        Me.TextBoxInput.Size = New System.Drawing.Size(300, 20)
        '
        'ButtonBrowse
        '
        Me.ButtonBrowse.Location = New System.Drawing.Point(446, 10)
        Me.ButtonBrowse.Name = "ButtonBrowse"
        Me.ButtonBrowse.Size = New System.Drawing.Size(75, 23)
        Me.ButtonBrowse.Text = "Browse..."
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(12, 45)
        Me.Label2.Name = "Label2"
        Me.Label2.Text = "Output FASTQ file:"
        '
        'TextBoxOutput
        '
        Me.TextBoxOutput.Location = New System.Drawing.Point(140, 42)
        Me.TextBoxOutput.Name = "TextBoxOutput"
        Me.TextBoxOutput.Size = New System.Drawing.Size(300, 20)
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(12, 75)
        Me.Label3.Name = "Label3"
        Me.Label3.Text = "Trimming:"
        '
        'ComboBoxMode
        '
        Me.ComboBoxMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxMode.Items.AddRange(New Object() {"Adapter", "Poly-A tail", "Leading T run", "None"})
        Me.ComboBoxMode.Location = New System.Drawing.Point(140, 72)
        Me.ComboBoxMode.Name = "ComboBoxMode"
        Me.ComboBoxMode.Size = New System.Drawing.Size(150, 21)
        Me.ComboBoxMode.SelectedIndex = 3
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(12, 105)
        Me.Label4.Name = "Label4"
        Me.Label4.Text = "Adapter:"
        '
        'TextBoxAdapter
        '
        Me.TextBoxAdapter.Location = New System.Drawing.Point(140, 102)
        Me.TextBoxAdapter.Name = "TextBoxAdapter"
        Me.TextBoxAdapter.Size = New System.Drawing.Size(300, 20)
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 135)
        Me.Label5.Name = "Label5"
        Me.Label5.Text = "Minimum length:"
        '
        'NumericMinLen
        '
        Me.NumericMinLen.Location = New System.Drawing.Point(140, 132)
        Me.NumericMinLen.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.NumericMinLen.Name = "NumericMinLen"
        Me.NumericMinLen.Size = New System.Drawing.Size(80, 20)
        Me.NumericMinLen.Value = New Decimal(New Integer() {20, 0, 0, 0})
        '
        'CheckBoxMaxLen
        '
        Me.CheckBoxMaxLen.AutoSize = True
        Me.CheckBoxMaxLen.Location = New System.Drawing.Point(12, 164)
        Me.CheckBoxMaxLen.Name = "CheckBoxMaxLen"
        Me.CheckBoxMaxLen.Text = "Maximum length:"
        '
        'NumericMaxLen
        '
        Me.NumericMaxLen.Location = New System.Drawing.Point(140, 162)
        Me.NumericMaxLen.Maximum = New Decimal(New Integer() {100000, 0, 0, 0})
        Me.NumericMaxLen.Name = "NumericMaxLen"
        Me.NumericMaxLen.Size = New System.Drawing.Size(80, 20)
        Me.NumericMaxLen.Value = New Decimal(New Integer() {100, 0, 0, 0})
        '
        'CheckBoxQuality
        '
        Me.CheckBoxQuality.AutoSize = True
        Me.CheckBoxQuality.Location = New System.Drawing.Point(12, 194)
        Me.CheckBoxQuality.Name = "CheckBoxQuality"
        Me.CheckBoxQuality.Text = "Quality control"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 225)
        Me.Label6.Name = "Label6"
        Me.Label6.Text = "Quality offset:"
        '
        'ComboBoxOffset
        '
        Me.ComboBoxOffset.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxOffset.Items.AddRange(New Object() {"33", "64"})
        Me.ComboBoxOffset.Location = New System.Drawing.Point(140, 222)
        Me.ComboBoxOffset.Name = "ComboBoxOffset"
        Me.ComboBoxOffset.Size = New System.Drawing.Size(80, 21)
        Me.ComboBoxOffset.SelectedIndex = 0
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(12, 255)
        Me.Label7.Name = "Label7"
        Me.Label7.Text = "Minimum quality:"
        '
        'NumericMinQual
        '
        Me.NumericMinQual.Location = New System.Drawing.Point(140, 252)
        Me.NumericMinQual.Maximum = New Decimal(New Integer() {93, 0, 0, 0})
        Me.NumericMinQual.Name = "NumericMinQual"
        Me.NumericMinQual.Size = New System.Drawing.Size(80, 20)
        Me.NumericMinQual.Value = New Decimal(New Integer() {20, 0, 0, 0})
        '
        'ButtonStart
        '
        Me.ButtonStart.Location = New System.Drawing.Point(12, 285)
        Me.ButtonStart.Name = "ButtonStart"
        Me.ButtonStart.Size = New System.Drawing.Size(75, 23)
        Me.ButtonStart.Text = "Start"
        '
        'LabelStatus
        '
        Me.LabelStatus.AutoSize = True
        Me.LabelStatus.Location = New System.Drawing.Point(100, 290)
        Me.LabelStatus.Name = "LabelStatus"
        Me.LabelStatus.Text = "Ready"
        '
        'OpenFileDialog1
        '
        Me.OpenFileDialog1.Filter = "FASTQ files|*.fastq;*.fq|All files|*.*"
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(534, 321)
        Me.Controls.AddRange(New System.Windows.Forms.Control() {Me.Label1, Me.TextBoxInput, Me.ButtonBrowse, Me.Label2, Me.TextBoxOutput, Me.Label3, Me.ComboBoxMode, Me.Label4, Me.TextBoxAdapter, Me.Label5, Me.NumericMinLen, Me.CheckBoxMaxLen, Me.NumericMaxLen, Me.CheckBoxQuality, Me.Label6, Me.ComboBoxOffset, Me.Label7, Me.NumericMinQual, Me.ButtonStart, Me.LabelStatus})
        Me.Name = "Form1"
        Me.Text = "Prefiltering"
        CType(Me.NumericMinLen, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericMaxLen, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.NumericMinQual, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TextBoxInput As System.Windows.Forms.TextBox
    Friend WithEvents ButtonBrowse As System.Windows.Forms.Button
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents TextBoxOutput As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxMode As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents TextBoxAdapter As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents NumericMinLen As System.Windows.Forms.NumericUpDown
    Friend WithEvents CheckBoxMaxLen As System.Windows.Forms.CheckBox
    Friend WithEvents NumericMaxLen As System.Windows.Forms.NumericUpDown
    Friend WithEvents CheckBoxQuality As System.Windows.Forms.CheckBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxOffset As System.Windows.Forms.ComboBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents NumericMinQual As System.Windows.Forms.NumericUpDown
    Friend WithEvents ButtonStart As System.Windows.Forms.Button
    Friend WithEvents LabelStatus As System.Windows.Forms.Label
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog

End Class
