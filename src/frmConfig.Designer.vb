<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConfig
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
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmConfig))
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.speedFrame = New telletra.MyFrameBox()
        Me.speedUnitsCombo = New telletra.MyComboBox()
        Me.speedUnitsLabel = New System.Windows.Forms.Label()
        Me.SpeedButton = New System.Windows.Forms.Button()
        Me.speedValueLabel = New System.Windows.Forms.Label()
        Me.speedCheck = New System.Windows.Forms.CheckBox()
        Me.lambdaFrame = New telletra.MyFrameBox()
        Me.lambdaFuelTypeLabel = New System.Windows.Forms.Label()
        Me.lambdaFuelTypeCombo = New telletra.MyComboBox()
        Me.lambdaUnitsCombo = New telletra.MyComboBox()
        Me.lambdaUnitsLabel = New System.Windows.Forms.Label()
        Me.lambdaValueLabel = New System.Windows.Forms.Label()
        Me.lambdaCheck = New System.Windows.Forms.CheckBox()
        Me.controllerFrame = New telletra.MyFrameBox()
        Me.controllerLabel = New System.Windows.Forms.Label()
        Me.controllerCombo = New telletra.MyComboBox()
        Me.rpmFrame = New telletra.MyFrameBox()
        Me.rpmValueLabel = New System.Windows.Forms.Label()
        Me.rpmMultCombo = New telletra.MyComboBox()
        Me.rpmMultLabel = New System.Windows.Forms.Label()
        Me.rpmCheck = New System.Windows.Forms.CheckBox()
        Me.mapFrame = New telletra.MyFrameBox()
        Me.mapUnitsCombo = New telletra.MyComboBox()
        Me.mapUnitsLabel = New System.Windows.Forms.Label()
        Me.mapCombo = New telletra.MyComboBox()
        Me.mapValueLabel = New System.Windows.Forms.Label()
        Me.mapCheck = New System.Windows.Forms.CheckBox()
        Me.tpsFrame = New telletra.MyFrameBox()
        Me.tpsValueLabel = New System.Windows.Forms.Label()
        Me.tpsCheck = New System.Windows.Forms.CheckBox()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.speedFrame.SuspendLayout()
        Me.lambdaFrame.SuspendLayout()
        Me.controllerFrame.SuspendLayout()
        Me.rpmFrame.SuspendLayout()
        Me.mapFrame.SuspendLayout()
        Me.tpsFrame.SuspendLayout()
        Me.SuspendLayout()
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.Location = New System.Drawing.Point(729, 273)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(280, 247)
        Me.PictureBox1.SizeMode = System.Windows.Forms.PictureBoxSizeMode.AutoSize
        Me.PictureBox1.TabIndex = 11
        Me.PictureBox1.TabStop = False
        '
        'speedFrame
        '
        Me.speedFrame.BorderColor = System.Drawing.Color.Black
        Me.speedFrame.Controls.Add(Me.speedUnitsCombo)
        Me.speedFrame.Controls.Add(Me.speedUnitsLabel)
        Me.speedFrame.Controls.Add(Me.SpeedButton)
        Me.speedFrame.Controls.Add(Me.speedValueLabel)
        Me.speedFrame.Controls.Add(Me.speedCheck)
        Me.speedFrame.Location = New System.Drawing.Point(611, 18)
        Me.speedFrame.Name = "speedFrame"
        Me.speedFrame.Size = New System.Drawing.Size(133, 60)
        Me.speedFrame.TabIndex = 5
        Me.speedFrame.TabStop = False
        Me.speedFrame.Text = "Speed"
        '
        'speedUnitsCombo
        '
        Me.speedUnitsCombo.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.speedUnitsCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.speedUnitsCombo.FormattingEnabled = True
        Me.speedUnitsCombo.Location = New System.Drawing.Point(132, 162)
        Me.speedUnitsCombo.MyFormatFlag = System.Windows.Forms.TextFormatFlags.[Default]
        Me.speedUnitsCombo.Name = "speedUnitsCombo"
        Me.speedUnitsCombo.Size = New System.Drawing.Size(121, 21)
        Me.speedUnitsCombo.TabIndex = 7
        '
        'speedUnitsLabel
        '
        Me.speedUnitsLabel.AutoSize = True
        Me.speedUnitsLabel.Location = New System.Drawing.Point(115, 115)
        Me.speedUnitsLabel.Name = "speedUnitsLabel"
        Me.speedUnitsLabel.Size = New System.Drawing.Size(31, 13)
        Me.speedUnitsLabel.TabIndex = 6
        Me.speedUnitsLabel.Text = "Units"
        '
        'SpeedButton
        '
        Me.SpeedButton.Location = New System.Drawing.Point(15, 160)
        Me.SpeedButton.Name = "SpeedButton"
        Me.SpeedButton.Size = New System.Drawing.Size(75, 23)
        Me.SpeedButton.TabIndex = 5
        Me.SpeedButton.Text = "Learn Mode"
        Me.SpeedButton.UseVisualStyleBackColor = True
        '
        'speedValueLabel
        '
        Me.speedValueLabel.AutoSize = True
        Me.speedValueLabel.Location = New System.Drawing.Point(31, 115)
        Me.speedValueLabel.Name = "speedValueLabel"
        Me.speedValueLabel.Size = New System.Drawing.Size(41, 13)
        Me.speedValueLabel.TabIndex = 3
        Me.speedValueLabel.Text = "Speed "
        '
        'speedCheck
        '
        Me.speedCheck.AutoSize = True
        Me.speedCheck.Location = New System.Drawing.Point(31, 19)
        Me.speedCheck.Name = "speedCheck"
        Me.speedCheck.Size = New System.Drawing.Size(59, 17)
        Me.speedCheck.TabIndex = 0
        Me.speedCheck.Text = "Enable"
        Me.speedCheck.UseVisualStyleBackColor = True
        '
        'lambdaFrame
        '
        Me.lambdaFrame.BorderColor = System.Drawing.Color.Black
        Me.lambdaFrame.Controls.Add(Me.lambdaFuelTypeLabel)
        Me.lambdaFrame.Controls.Add(Me.lambdaFuelTypeCombo)
        Me.lambdaFrame.Controls.Add(Me.lambdaUnitsCombo)
        Me.lambdaFrame.Controls.Add(Me.lambdaUnitsLabel)
        Me.lambdaFrame.Controls.Add(Me.lambdaValueLabel)
        Me.lambdaFrame.Controls.Add(Me.lambdaCheck)
        Me.lambdaFrame.Location = New System.Drawing.Point(44, 325)
        Me.lambdaFrame.Name = "lambdaFrame"
        Me.lambdaFrame.Size = New System.Drawing.Size(259, 215)
        Me.lambdaFrame.TabIndex = 4
        Me.lambdaFrame.TabStop = False
        Me.lambdaFrame.Text = "Lambda/AFR"
        '
        'lambdaFuelTypeLabel
        '
        Me.lambdaFuelTypeLabel.AutoSize = True
        Me.lambdaFuelTypeLabel.Location = New System.Drawing.Point(29, 135)
        Me.lambdaFuelTypeLabel.Name = "lambdaFuelTypeLabel"
        Me.lambdaFuelTypeLabel.Size = New System.Drawing.Size(54, 13)
        Me.lambdaFuelTypeLabel.TabIndex = 10
        Me.lambdaFuelTypeLabel.Text = "Fuel Type"
        '
        'lambdaFuelTypeCombo
        '
        Me.lambdaFuelTypeCombo.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.lambdaFuelTypeCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lambdaFuelTypeCombo.FormattingEnabled = True
        Me.lambdaFuelTypeCombo.Location = New System.Drawing.Point(105, 144)
        Me.lambdaFuelTypeCombo.MyFormatFlag = System.Windows.Forms.TextFormatFlags.[Default]
        Me.lambdaFuelTypeCombo.Name = "lambdaFuelTypeCombo"
        Me.lambdaFuelTypeCombo.Size = New System.Drawing.Size(121, 21)
        Me.lambdaFuelTypeCombo.TabIndex = 9
        '
        'lambdaUnitsCombo
        '
        Me.lambdaUnitsCombo.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.lambdaUnitsCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.lambdaUnitsCombo.FormattingEnabled = True
        Me.lambdaUnitsCombo.Location = New System.Drawing.Point(77, 76)
        Me.lambdaUnitsCombo.MyFormatFlag = System.Windows.Forms.TextFormatFlags.[Default]
        Me.lambdaUnitsCombo.Name = "lambdaUnitsCombo"
        Me.lambdaUnitsCombo.Size = New System.Drawing.Size(121, 21)
        Me.lambdaUnitsCombo.TabIndex = 8
        '
        'lambdaUnitsLabel
        '
        Me.lambdaUnitsLabel.AutoSize = True
        Me.lambdaUnitsLabel.Location = New System.Drawing.Point(21, 79)
        Me.lambdaUnitsLabel.Name = "lambdaUnitsLabel"
        Me.lambdaUnitsLabel.Size = New System.Drawing.Size(31, 13)
        Me.lambdaUnitsLabel.TabIndex = 7
        Me.lambdaUnitsLabel.Text = "Units"
        '
        'lambdaValueLabel
        '
        Me.lambdaValueLabel.AutoSize = True
        Me.lambdaValueLabel.Location = New System.Drawing.Point(21, 106)
        Me.lambdaValueLabel.Name = "lambdaValueLabel"
        Me.lambdaValueLabel.Size = New System.Drawing.Size(33, 13)
        Me.lambdaValueLabel.TabIndex = 6
        Me.lambdaValueLabel.Text = "value"
        '
        'lambdaCheck
        '
        Me.lambdaCheck.AutoSize = True
        Me.lambdaCheck.Location = New System.Drawing.Point(24, 40)
        Me.lambdaCheck.Name = "lambdaCheck"
        Me.lambdaCheck.Size = New System.Drawing.Size(59, 17)
        Me.lambdaCheck.TabIndex = 0
        Me.lambdaCheck.Text = "Enable"
        Me.lambdaCheck.UseVisualStyleBackColor = True
        '
        'controllerFrame
        '
        Me.controllerFrame.BorderColor = System.Drawing.Color.Black
        Me.controllerFrame.Controls.Add(Me.controllerLabel)
        Me.controllerFrame.Controls.Add(Me.controllerCombo)
        Me.controllerFrame.Location = New System.Drawing.Point(327, 133)
        Me.controllerFrame.Name = "controllerFrame"
        Me.controllerFrame.Size = New System.Drawing.Size(374, 284)
        Me.controllerFrame.TabIndex = 3
        Me.controllerFrame.TabStop = False
        Me.controllerFrame.Text = "Controller "
        '
        'controllerLabel
        '
        Me.controllerLabel.AutoSize = True
        Me.controllerLabel.Location = New System.Drawing.Point(7, 36)
        Me.controllerLabel.Name = "controllerLabel"
        Me.controllerLabel.Size = New System.Drawing.Size(31, 13)
        Me.controllerLabel.TabIndex = 1
        Me.controllerLabel.Text = "Type"
        '
        'controllerCombo
        '
        Me.controllerCombo.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.controllerCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.controllerCombo.FormattingEnabled = True
        Me.controllerCombo.Location = New System.Drawing.Point(59, 29)
        Me.controllerCombo.MyFormatFlag = System.Windows.Forms.TextFormatFlags.[Default]
        Me.controllerCombo.Name = "controllerCombo"
        Me.controllerCombo.Size = New System.Drawing.Size(121, 21)
        Me.controllerCombo.TabIndex = 0
        '
        'rpmFrame
        '
        Me.rpmFrame.BorderColor = System.Drawing.Color.Black
        Me.rpmFrame.Controls.Add(Me.rpmValueLabel)
        Me.rpmFrame.Controls.Add(Me.rpmMultCombo)
        Me.rpmFrame.Controls.Add(Me.rpmMultLabel)
        Me.rpmFrame.Controls.Add(Me.rpmCheck)
        Me.rpmFrame.Location = New System.Drawing.Point(327, 12)
        Me.rpmFrame.Name = "rpmFrame"
        Me.rpmFrame.Size = New System.Drawing.Size(118, 58)
        Me.rpmFrame.TabIndex = 2
        Me.rpmFrame.TabStop = False
        Me.rpmFrame.Text = "RPM "
        '
        'rpmValueLabel
        '
        Me.rpmValueLabel.AutoSize = True
        Me.rpmValueLabel.Location = New System.Drawing.Point(38, 86)
        Me.rpmValueLabel.Name = "rpmValueLabel"
        Me.rpmValueLabel.Size = New System.Drawing.Size(40, 13)
        Me.rpmValueLabel.TabIndex = 3
        Me.rpmValueLabel.Text = "RPM 0"
        '
        'rpmMultCombo
        '
        Me.rpmMultCombo.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.rpmMultCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.rpmMultCombo.FormattingEnabled = True
        Me.rpmMultCombo.Location = New System.Drawing.Point(90, 45)
        Me.rpmMultCombo.MyFormatFlag = System.Windows.Forms.TextFormatFlags.[Default]
        Me.rpmMultCombo.Name = "rpmMultCombo"
        Me.rpmMultCombo.Size = New System.Drawing.Size(121, 21)
        Me.rpmMultCombo.TabIndex = 2
        '
        'rpmMultLabel
        '
        Me.rpmMultLabel.AutoSize = True
        Me.rpmMultLabel.Location = New System.Drawing.Point(27, 45)
        Me.rpmMultLabel.Name = "rpmMultLabel"
        Me.rpmMultLabel.Size = New System.Drawing.Size(48, 13)
        Me.rpmMultLabel.TabIndex = 1
        Me.rpmMultLabel.Text = "Multiplier"
        '
        'rpmCheck
        '
        Me.rpmCheck.AutoSize = True
        Me.rpmCheck.Location = New System.Drawing.Point(35, 19)
        Me.rpmCheck.Name = "rpmCheck"
        Me.rpmCheck.Size = New System.Drawing.Size(59, 17)
        Me.rpmCheck.TabIndex = 0
        Me.rpmCheck.Text = "Enable"
        Me.rpmCheck.UseVisualStyleBackColor = True
        '
        'mapFrame
        '
        Me.mapFrame.BorderColor = System.Drawing.Color.Black
        Me.mapFrame.Controls.Add(Me.mapUnitsCombo)
        Me.mapFrame.Controls.Add(Me.mapUnitsLabel)
        Me.mapFrame.Controls.Add(Me.mapCombo)
        Me.mapFrame.Controls.Add(Me.mapValueLabel)
        Me.mapFrame.Controls.Add(Me.mapCheck)
        Me.mapFrame.Location = New System.Drawing.Point(25, 133)
        Me.mapFrame.Name = "mapFrame"
        Me.mapFrame.Size = New System.Drawing.Size(234, 159)
        Me.mapFrame.TabIndex = 1
        Me.mapFrame.TabStop = False
        Me.mapFrame.Text = "Pressure "
        '
        'mapUnitsCombo
        '
        Me.mapUnitsCombo.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.mapUnitsCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.mapUnitsCombo.FormattingEnabled = True
        Me.mapUnitsCombo.Location = New System.Drawing.Point(84, 79)
        Me.mapUnitsCombo.MyFormatFlag = System.Windows.Forms.TextFormatFlags.[Default]
        Me.mapUnitsCombo.Name = "mapUnitsCombo"
        Me.mapUnitsCombo.Size = New System.Drawing.Size(121, 21)
        Me.mapUnitsCombo.TabIndex = 10
        '
        'mapUnitsLabel
        '
        Me.mapUnitsLabel.AutoSize = True
        Me.mapUnitsLabel.Location = New System.Drawing.Point(16, 106)
        Me.mapUnitsLabel.Name = "mapUnitsLabel"
        Me.mapUnitsLabel.Size = New System.Drawing.Size(31, 13)
        Me.mapUnitsLabel.TabIndex = 9
        Me.mapUnitsLabel.Text = "Units"
        '
        'mapCombo
        '
        Me.mapCombo.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.mapCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.mapCombo.FormattingEnabled = True
        Me.mapCombo.Location = New System.Drawing.Point(74, 29)
        Me.mapCombo.MyFormatFlag = System.Windows.Forms.TextFormatFlags.[Default]
        Me.mapCombo.Name = "mapCombo"
        Me.mapCombo.Size = New System.Drawing.Size(121, 21)
        Me.mapCombo.TabIndex = 8
        '
        'mapValueLabel
        '
        Me.mapValueLabel.AutoSize = True
        Me.mapValueLabel.Location = New System.Drawing.Point(16, 71)
        Me.mapValueLabel.Name = "mapValueLabel"
        Me.mapValueLabel.Size = New System.Drawing.Size(39, 13)
        Me.mapValueLabel.TabIndex = 7
        Me.mapValueLabel.Text = "Label1"
        '
        'mapCheck
        '
        Me.mapCheck.AutoSize = True
        Me.mapCheck.Location = New System.Drawing.Point(17, 20)
        Me.mapCheck.Name = "mapCheck"
        Me.mapCheck.Size = New System.Drawing.Size(59, 17)
        Me.mapCheck.TabIndex = 0
        Me.mapCheck.Text = "Enable"
        Me.mapCheck.UseVisualStyleBackColor = True
        '
        'tpsFrame
        '
        Me.tpsFrame.BorderColor = System.Drawing.Color.Black
        Me.tpsFrame.Controls.Add(Me.tpsValueLabel)
        Me.tpsFrame.Controls.Add(Me.tpsCheck)
        Me.tpsFrame.Location = New System.Drawing.Point(12, 6)
        Me.tpsFrame.Name = "tpsFrame"
        Me.tpsFrame.Size = New System.Drawing.Size(105, 64)
        Me.tpsFrame.TabIndex = 0
        Me.tpsFrame.TabStop = False
        Me.tpsFrame.Text = "TPS "
        '
        'tpsValueLabel
        '
        Me.tpsValueLabel.AutoSize = True
        Me.tpsValueLabel.Location = New System.Drawing.Point(24, 44)
        Me.tpsValueLabel.Name = "tpsValueLabel"
        Me.tpsValueLabel.Size = New System.Drawing.Size(39, 13)
        Me.tpsValueLabel.TabIndex = 5
        Me.tpsValueLabel.Text = "Label1"
        '
        'tpsCheck
        '
        Me.tpsCheck.AutoSize = True
        Me.tpsCheck.Location = New System.Drawing.Point(27, 12)
        Me.tpsCheck.Name = "tpsCheck"
        Me.tpsCheck.Size = New System.Drawing.Size(59, 17)
        Me.tpsCheck.TabIndex = 4
        Me.tpsCheck.Text = "Enable"
        Me.tpsCheck.UseVisualStyleBackColor = True
        '
        'frmConfig
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(1179, 578)
        Me.Controls.Add(Me.PictureBox1)
        Me.Controls.Add(Me.speedFrame)
        Me.Controls.Add(Me.lambdaFrame)
        Me.Controls.Add(Me.controllerFrame)
        Me.Controls.Add(Me.rpmFrame)
        Me.Controls.Add(Me.mapFrame)
        Me.Controls.Add(Me.tpsFrame)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmConfig"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "frmConfig"
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.speedFrame.ResumeLayout(False)
        Me.speedFrame.PerformLayout()
        Me.lambdaFrame.ResumeLayout(False)
        Me.lambdaFrame.PerformLayout()
        Me.controllerFrame.ResumeLayout(False)
        Me.controllerFrame.PerformLayout()
        Me.rpmFrame.ResumeLayout(False)
        Me.rpmFrame.PerformLayout()
        Me.mapFrame.ResumeLayout(False)
        Me.mapFrame.PerformLayout()
        Me.tpsFrame.ResumeLayout(False)
        Me.tpsFrame.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents tpsFrame As telletra.MyFrameBox
    Friend WithEvents tpsCheck As System.Windows.Forms.CheckBox
    Friend WithEvents tpsValueLabel As System.Windows.Forms.Label
    Friend WithEvents mapFrame As telletra.MyFrameBox
    Friend WithEvents mapCheck As System.Windows.Forms.CheckBox
    Friend WithEvents mapValueLabel As System.Windows.Forms.Label
    Friend WithEvents rpmFrame As telletra.MyFrameBox
    Friend WithEvents rpmValueLabel As System.Windows.Forms.Label
    Friend WithEvents rpmMultCombo As telletra.MyComboBox
    Friend WithEvents rpmMultLabel As System.Windows.Forms.Label
    Friend WithEvents rpmCheck As System.Windows.Forms.CheckBox
    Friend WithEvents controllerFrame As telletra.MyFrameBox
    Friend WithEvents controllerCombo As telletra.MyComboBox
    Friend WithEvents controllerLabel As System.Windows.Forms.Label
    Friend WithEvents lambdaFrame As telletra.MyFrameBox
    Friend WithEvents lambdaCheck As System.Windows.Forms.CheckBox
    Friend WithEvents mapCombo As telletra.MyComboBox
    Friend WithEvents lambdaValueLabel As System.Windows.Forms.Label
    Friend WithEvents mapUnitsCombo As telletra.MyComboBox
    Friend WithEvents mapUnitsLabel As System.Windows.Forms.Label
    Friend WithEvents lambdaUnitsCombo As telletra.MyComboBox
    Friend WithEvents lambdaUnitsLabel As System.Windows.Forms.Label
    Friend WithEvents speedFrame As telletra.MyFrameBox
    Friend WithEvents speedValueLabel As System.Windows.Forms.Label
    Friend WithEvents speedCheck As System.Windows.Forms.CheckBox
    Friend WithEvents SpeedButton As System.Windows.Forms.Button
    Friend WithEvents speedUnitsCombo As telletra.MyComboBox
    Friend WithEvents speedUnitsLabel As System.Windows.Forms.Label
    Friend WithEvents lambdaFuelTypeLabel As System.Windows.Forms.Label
    Friend WithEvents lambdaFuelTypeCombo As telletra.MyComboBox
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
End Class
