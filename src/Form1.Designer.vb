Partial Public Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents StopNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents StartNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents PointsNumericUpDown As System.Windows.Forms.NumericUpDown
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents StartSweepButton As System.Windows.Forms.Button
    Friend WithEvents ExitButton As System.Windows.Forms.Button
    Friend WithEvents StepTextBox As System.Windows.Forms.TextBox
    Friend WithEvents PointsGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents LinRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents LogRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents FrequencyTextBox As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents ChannelGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents Channel1CheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents Channel2CheckBox As System.Windows.Forms.CheckBox
    Friend WithEvents UnitGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents DbRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents PctRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents SetupGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents SetupTextBox As System.Windows.Forms.TextBox
    Friend WithEvents SetupBrowseButton As System.Windows.Forms.Button
    Friend WithEvents SetupLoadButton As System.Windows.Forms.Button
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    Friend WithEvents SweepProgressBar As System.Windows.Forms.ProgressBar
    Friend WithEvents SweepGroupBox As System.Windows.Forms.GroupBox
    Friend WithEvents FrequencySweepRadioButton As System.Windows.Forms.RadioButton
    Friend WithEvents VoltageSweepRadioButton As System.Windows.Forms.RadioButton
    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Dim resources As System.Resources.ResourceManager = New System.Resources.ResourceManager(GetType(Form1))
        Me.Label6 = New System.Windows.Forms.Label
        Me.Label5 = New System.Windows.Forms.Label
        Me.StopNumericUpDown = New System.Windows.Forms.NumericUpDown
        Me.StartNumericUpDown = New System.Windows.Forms.NumericUpDown
        Me.PointsNumericUpDown = New System.Windows.Forms.NumericUpDown
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.Label1 = New System.Windows.Forms.Label
        Me.StartSweepButton = New System.Windows.Forms.Button
        Me.ExitButton = New System.Windows.Forms.Button
        Me.StepTextBox = New System.Windows.Forms.TextBox
        Me.PointsGroupBox = New System.Windows.Forms.GroupBox
        Me.LogRadioButton = New System.Windows.Forms.RadioButton
        Me.LinRadioButton = New System.Windows.Forms.RadioButton
        Me.FrequencyTextBox = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.ChannelGroupBox = New System.Windows.Forms.GroupBox
        Me.Channel2CheckBox = New System.Windows.Forms.CheckBox
        Me.Channel1CheckBox = New System.Windows.Forms.CheckBox
        Me.UnitGroupBox = New System.Windows.Forms.GroupBox
        Me.DbRadioButton = New System.Windows.Forms.RadioButton
        Me.PctRadioButton = New System.Windows.Forms.RadioButton
        Me.SetupGroupBox = New System.Windows.Forms.GroupBox
        Me.SetupLoadButton = New System.Windows.Forms.Button
        Me.SetupBrowseButton = New System.Windows.Forms.Button
        Me.SetupTextBox = New System.Windows.Forms.TextBox
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.SweepProgressBar = New System.Windows.Forms.ProgressBar
        Me.SweepGroupBox = New System.Windows.Forms.GroupBox
        Me.VoltageSweepRadioButton = New System.Windows.Forms.RadioButton
        Me.FrequencySweepRadioButton = New System.Windows.Forms.RadioButton
        CType(Me.StopNumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.StartNumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.PointsNumericUpDown, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PointsGroupBox.SuspendLayout()
        Me.ChannelGroupBox.SuspendLayout()
        Me.UnitGroupBox.SuspendLayout()
        Me.SetupGroupBox.SuspendLayout()
        Me.SweepGroupBox.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label6
        '
        Me.Label6.Location = New System.Drawing.Point(224, 80)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(32, 23)
        Me.Label6.TabIndex = 17
        Me.Label6.Text = "Hz"
        Me.Label6.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label5
        '
        Me.Label5.Location = New System.Drawing.Point(224, 48)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(32, 23)
        Me.Label5.TabIndex = 16
        Me.Label5.Text = "Hz"
        Me.Label5.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'StopNumericUpDown
        '
        Me.StopNumericUpDown.DecimalPlaces = 2
        Me.StopNumericUpDown.Location = New System.Drawing.Point(128, 80)
        Me.StopNumericUpDown.Maximum = New Decimal(New Integer() {21750, 0, 0, 0})
        Me.StopNumericUpDown.Minimum = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.StopNumericUpDown.Name = "StopNumericUpDown"
        Me.StopNumericUpDown.Size = New System.Drawing.Size(88, 20)
        Me.StopNumericUpDown.TabIndex = 3
        Me.StopNumericUpDown.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.StopNumericUpDown.Value = New Decimal(New Integer() {10000, 0, 0, 0})
        '
        'StartNumericUpDown
        '
        Me.StartNumericUpDown.DecimalPlaces = 2
        Me.StartNumericUpDown.Location = New System.Drawing.Point(128, 48)
        Me.StartNumericUpDown.Maximum = New Decimal(New Integer() {21750, 0, 0, 0})
        Me.StartNumericUpDown.Minimum = New Decimal(New Integer() {1, 0, 0, 131072})
        Me.StartNumericUpDown.Name = "StartNumericUpDown"
        Me.StartNumericUpDown.Size = New System.Drawing.Size(88, 20)
        Me.StartNumericUpDown.TabIndex = 2
        Me.StartNumericUpDown.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.StartNumericUpDown.Value = New Decimal(New Integer() {100, 0, 0, 0})
        '
        'PointsNumericUpDown
        '
        Me.PointsNumericUpDown.Location = New System.Drawing.Point(128, 24)
        Me.PointsNumericUpDown.Maximum = New Decimal(New Integer() {1000, 0, 0, 0})
        Me.PointsNumericUpDown.Minimum = New Decimal(New Integer() {2, 0, 0, 0})
        Me.PointsNumericUpDown.Name = "PointsNumericUpDown"
        Me.PointsNumericUpDown.Size = New System.Drawing.Size(88, 20)
        Me.PointsNumericUpDown.TabIndex = 0
        Me.PointsNumericUpDown.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        Me.PointsNumericUpDown.Value = New Decimal(New Integer() {21, 0, 0, 0})
        '
        'Label3
        '
        Me.Label3.Location = New System.Drawing.Point(16, 24)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(100, 24)
        Me.Label3.TabIndex = 12
        Me.Label3.Text = "Count"
        Me.Label3.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label2
        '
        Me.Label2.Location = New System.Drawing.Point(16, 80)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(100, 24)
        Me.Label2.TabIndex = 11
        Me.Label2.Text = "Stop"
        Me.Label2.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(16, 48)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(100, 24)
        Me.Label1.TabIndex = 10
        Me.Label1.Text = "Start"
        Me.Label1.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'StartSweepButton
        '
        Me.StartSweepButton.Enabled = False
        Me.StartSweepButton.Location = New System.Drawing.Point(176, 224)
        Me.StartSweepButton.Name = "StartSweepButton"
        Me.StartSweepButton.Size = New System.Drawing.Size(88, 24)
        Me.StartSweepButton.TabIndex = 5
        Me.StartSweepButton.Text = "Start Sweep"
        '
        'ExitButton
        '
        Me.ExitButton.Location = New System.Drawing.Point(448, 280)
        Me.ExitButton.Name = "ExitButton"
        Me.ExitButton.Size = New System.Drawing.Size(88, 24)
        Me.ExitButton.TabIndex = 6
        Me.ExitButton.Text = "Exit"
        '
        'StepTextBox
        '
        Me.StepTextBox.Location = New System.Drawing.Point(312, 224)
        Me.StepTextBox.Name = "StepTextBox"
        Me.StepTextBox.ReadOnly = True
        Me.StepTextBox.Size = New System.Drawing.Size(40, 20)
        Me.StepTextBox.TabIndex = 20
        Me.StepTextBox.Text = ""
        Me.StepTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'PointsGroupBox
        '
        Me.PointsGroupBox.Controls.Add(Me.LogRadioButton)
        Me.PointsGroupBox.Controls.Add(Me.LinRadioButton)
        Me.PointsGroupBox.Controls.Add(Me.PointsNumericUpDown)
        Me.PointsGroupBox.Controls.Add(Me.Label3)
        Me.PointsGroupBox.Location = New System.Drawing.Point(272, 128)
        Me.PointsGroupBox.Name = "PointsGroupBox"
        Me.PointsGroupBox.Size = New System.Drawing.Size(264, 88)
        Me.PointsGroupBox.TabIndex = 4
        Me.PointsGroupBox.TabStop = False
        Me.PointsGroupBox.Text = "Points"
        '
        'LogRadioButton
        '
        Me.LogRadioButton.Checked = True
        Me.LogRadioButton.Location = New System.Drawing.Point(128, 56)
        Me.LogRadioButton.Name = "LogRadioButton"
        Me.LogRadioButton.TabIndex = 2
        Me.LogRadioButton.TabStop = True
        Me.LogRadioButton.Text = "Logarithmic"
        '
        'LinRadioButton
        '
        Me.LinRadioButton.Location = New System.Drawing.Point(16, 56)
        Me.LinRadioButton.Name = "LinRadioButton"
        Me.LinRadioButton.TabIndex = 1
        Me.LinRadioButton.Text = "Linear"
        '
        'FrequencyTextBox
        '
        Me.FrequencyTextBox.Location = New System.Drawing.Point(424, 224)
        Me.FrequencyTextBox.Name = "FrequencyTextBox"
        Me.FrequencyTextBox.ReadOnly = True
        Me.FrequencyTextBox.Size = New System.Drawing.Size(72, 20)
        Me.FrequencyTextBox.TabIndex = 22
        Me.FrequencyTextBox.Text = ""
        Me.FrequencyTextBox.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'Label4
        '
        Me.Label4.Location = New System.Drawing.Point(360, 216)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(64, 32)
        Me.Label4.TabIndex = 24
        Me.Label4.Text = "Frequency"
        Me.Label4.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label7
        '
        Me.Label7.Location = New System.Drawing.Point(280, 216)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(32, 32)
        Me.Label7.TabIndex = 23
        Me.Label7.Text = "Step"
        Me.Label7.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(504, 216)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(32, 32)
        Me.Label8.TabIndex = 25
        Me.Label8.Text = "Hz"
        Me.Label8.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ChannelGroupBox
        '
        Me.ChannelGroupBox.Controls.Add(Me.Channel2CheckBox)
        Me.ChannelGroupBox.Controls.Add(Me.Channel1CheckBox)
        Me.ChannelGroupBox.Location = New System.Drawing.Point(0, 112)
        Me.ChannelGroupBox.Name = "ChannelGroupBox"
        Me.ChannelGroupBox.Size = New System.Drawing.Size(264, 48)
        Me.ChannelGroupBox.TabIndex = 1
        Me.ChannelGroupBox.TabStop = False
        Me.ChannelGroupBox.Text = "Channel"
        '
        'Channel2CheckBox
        '
        Me.Channel2CheckBox.Location = New System.Drawing.Point(128, 16)
        Me.Channel2CheckBox.Name = "Channel2CheckBox"
        Me.Channel2CheckBox.TabIndex = 1
        Me.Channel2CheckBox.Text = "Channel 2"
        '
        'Channel1CheckBox
        '
        Me.Channel1CheckBox.Checked = True
        Me.Channel1CheckBox.CheckState = System.Windows.Forms.CheckState.Checked
        Me.Channel1CheckBox.Location = New System.Drawing.Point(16, 16)
        Me.Channel1CheckBox.Name = "Channel1CheckBox"
        Me.Channel1CheckBox.TabIndex = 0
        Me.Channel1CheckBox.Text = "Channel 1"
        '
        'UnitGroupBox
        '
        Me.UnitGroupBox.Controls.Add(Me.DbRadioButton)
        Me.UnitGroupBox.Controls.Add(Me.PctRadioButton)
        Me.UnitGroupBox.Location = New System.Drawing.Point(0, 168)
        Me.UnitGroupBox.Name = "UnitGroupBox"
        Me.UnitGroupBox.Size = New System.Drawing.Size(264, 48)
        Me.UnitGroupBox.TabIndex = 2
        Me.UnitGroupBox.TabStop = False
        Me.UnitGroupBox.Text = "Unit"
        '
        'DbRadioButton
        '
        Me.DbRadioButton.Checked = True
        Me.DbRadioButton.Location = New System.Drawing.Point(128, 16)
        Me.DbRadioButton.Name = "DbRadioButton"
        Me.DbRadioButton.TabIndex = 1
        Me.DbRadioButton.TabStop = True
        Me.DbRadioButton.Text = "dB"
        '
        'PctRadioButton
        '
        Me.PctRadioButton.Location = New System.Drawing.Point(16, 16)
        Me.PctRadioButton.Name = "PctRadioButton"
        Me.PctRadioButton.TabIndex = 0
        Me.PctRadioButton.Text = "%"
        '
        'SetupGroupBox
        '
        Me.SetupGroupBox.Controls.Add(Me.SetupLoadButton)
        Me.SetupGroupBox.Controls.Add(Me.SetupBrowseButton)
        Me.SetupGroupBox.Controls.Add(Me.SetupTextBox)
        Me.SetupGroupBox.Location = New System.Drawing.Point(0, 8)
        Me.SetupGroupBox.Name = "SetupGroupBox"
        Me.SetupGroupBox.Size = New System.Drawing.Size(264, 96)
        Me.SetupGroupBox.TabIndex = 0
        Me.SetupGroupBox.TabStop = False
        Me.SetupGroupBox.Text = "Setup"
        '
        'SetupLoadButton
        '
        Me.SetupLoadButton.Location = New System.Drawing.Point(176, 56)
        Me.SetupLoadButton.Name = "SetupLoadButton"
        Me.SetupLoadButton.TabIndex = 2
        Me.SetupLoadButton.Text = "Load"
        '
        'SetupBrowseButton
        '
        Me.SetupBrowseButton.Location = New System.Drawing.Point(8, 56)
        Me.SetupBrowseButton.Name = "SetupBrowseButton"
        Me.SetupBrowseButton.TabIndex = 1
        Me.SetupBrowseButton.Text = "Browse"
        '
        'SetupTextBox
        '
        Me.SetupTextBox.Location = New System.Drawing.Point(8, 24)
        Me.SetupTextBox.Name = "SetupTextBox"
        Me.SetupTextBox.Size = New System.Drawing.Size(248, 20)
        Me.SetupTextBox.TabIndex = 0
        Me.SetupTextBox.Text = "D:/UPV/Setups/THD_Swp.set"
        '
        'SweepProgressBar
        '
        Me.SweepProgressBar.Location = New System.Drawing.Point(272, 256)
        Me.SweepProgressBar.Name = "SweepProgressBar"
        Me.SweepProgressBar.Size = New System.Drawing.Size(264, 16)
        Me.SweepProgressBar.Step = 1
        Me.SweepProgressBar.TabIndex = 29
        '
        'SweepGroupBox
        '
        Me.SweepGroupBox.Controls.Add(Me.VoltageSweepRadioButton)
        Me.SweepGroupBox.Controls.Add(Me.FrequencySweepRadioButton)
        Me.SweepGroupBox.Controls.Add(Me.Label1)
        Me.SweepGroupBox.Controls.Add(Me.Label2)
        Me.SweepGroupBox.Controls.Add(Me.StartNumericUpDown)
        Me.SweepGroupBox.Controls.Add(Me.StopNumericUpDown)
        Me.SweepGroupBox.Controls.Add(Me.Label5)
        Me.SweepGroupBox.Controls.Add(Me.Label6)
        Me.SweepGroupBox.Location = New System.Drawing.Point(272, 8)
        Me.SweepGroupBox.Name = "SweepGroupBox"
        Me.SweepGroupBox.Size = New System.Drawing.Size(264, 112)
        Me.SweepGroupBox.TabIndex = 3
        Me.SweepGroupBox.TabStop = False
        Me.SweepGroupBox.Text = "Sweep"
        '
        'VoltageSweepRadioButton
        '
        Me.VoltageSweepRadioButton.Location = New System.Drawing.Point(144, 16)
        Me.VoltageSweepRadioButton.Name = "VoltageSweepRadioButton"
        Me.VoltageSweepRadioButton.TabIndex = 1
        Me.VoltageSweepRadioButton.Text = "Voltage"
        '
        'FrequencySweepRadioButton
        '
        Me.FrequencySweepRadioButton.Checked = True
        Me.FrequencySweepRadioButton.Location = New System.Drawing.Point(16, 16)
        Me.FrequencySweepRadioButton.Name = "FrequencySweepRadioButton"
        Me.FrequencySweepRadioButton.TabIndex = 0
        Me.FrequencySweepRadioButton.TabStop = True
        Me.FrequencySweepRadioButton.Text = "Frequency"
        '
        'Form1
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(544, 309)
        Me.Controls.Add(Me.SweepGroupBox)
        Me.Controls.Add(Me.SweepProgressBar)
        Me.Controls.Add(Me.SetupGroupBox)
        Me.Controls.Add(Me.UnitGroupBox)
        Me.Controls.Add(Me.ChannelGroupBox)
        Me.Controls.Add(Me.Label8)
        Me.Controls.Add(Me.Label4)
        Me.Controls.Add(Me.Label7)
        Me.Controls.Add(Me.FrequencyTextBox)
        Me.Controls.Add(Me.PointsGroupBox)
        Me.Controls.Add(Me.StepTextBox)
        Me.Controls.Add(Me.ExitButton)
        Me.Controls.Add(Me.StartSweepButton)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximumSize = New System.Drawing.Size(552, 336)
        Me.MinimumSize = New System.Drawing.Size(552, 336)
        Me.Name = "Form1"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen
        Me.Text = "THD Sweep"
        CType(Me.StopNumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.StartNumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.PointsNumericUpDown, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PointsGroupBox.ResumeLayout(False)
        Me.ChannelGroupBox.ResumeLayout(False)
        Me.UnitGroupBox.ResumeLayout(False)
        Me.SetupGroupBox.ResumeLayout(False)
        Me.SweepGroupBox.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
