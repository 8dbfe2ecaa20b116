<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmStage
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
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmStage))
        Me.topPanel = New System.Windows.Forms.Panel()
        Me.undoButton = New System.Windows.Forms.Button()
        Me.stageEnable = New System.Windows.Forms.CheckBox()
        Me.ResetButton = New System.Windows.Forms.Button()
        Me.SmoothButton = New System.Windows.Forms.Button()
        Me.leftPanel = New System.Windows.Forms.Panel()
        Me.leftLabel1 = New System.Windows.Forms.Label()
        Me.leftLabel2 = New System.Windows.Forms.Label()
        Me.rightPanel = New System.Windows.Forms.Panel()
        Me.bottomPanel = New System.Windows.Forms.Panel()
        Me.bottomLabel1 = New System.Windows.Forms.Label()
        Me.bottomLabel2 = New System.Windows.Forms.Label()
        Me.bottomLabel3 = New System.Windows.Forms.Label()
        Me.infoLabel3 = New System.Windows.Forms.Label()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.errorLabel = New System.Windows.Forms.Label()
        Me.closedLoopFrame = New telletra.MyFrameBox()
        Me.closedLoopCheck = New System.Windows.Forms.CheckBox()
        Me.closedLoopInfo = New System.Windows.Forms.Label()
        Me.closedLoopText = New telletra.MyTextBox()
        Me.closedLooplabel = New System.Windows.Forms.Label()
        Me.closedLoopTrackBar = New System.Windows.Forms.TrackBar()
        Me.digitalOutputFrame = New telletra.MyFrameBox()
        Me.digitalOutputText = New telletra.MyTextBox()
        Me.digitalOutputLabel = New System.Windows.Forms.Label()
        Me.rampFrame = New telletra.MyFrameBox()
        Me.freqLabel = New System.Windows.Forms.Label()
        Me.freqCombo = New telletra.MyComboBox()
        Me.rampTypeLabel = New System.Windows.Forms.Label()
        Me.rampTypeCombo = New telletra.MyComboBox()
        Me.firstGearFrame = New telletra.MyFrameBox()
        Me.firstGearResetLabel = New System.Windows.Forms.Label()
        Me.firstGearCombo = New telletra.MyComboBox()
        Me.firstGearCheck = New System.Windows.Forms.CheckBox()
        Me.armFrame = New telletra.MyFrameBox()
        Me.armCombo = New telletra.MyComboBox()
        Me.topPanel.SuspendLayout()
        Me.leftPanel.SuspendLayout()
        Me.bottomPanel.SuspendLayout()
        Me.closedLoopFrame.SuspendLayout()
        CType(Me.closedLoopTrackBar, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.digitalOutputFrame.SuspendLayout()
        Me.rampFrame.SuspendLayout()
        Me.firstGearFrame.SuspendLayout()
        Me.armFrame.SuspendLayout()
        Me.SuspendLayout()
        '
        'topPanel
        '
        Me.topPanel.Controls.Add(Me.errorLabel)
        Me.topPanel.Controls.Add(Me.undoButton)
        Me.topPanel.Controls.Add(Me.closedLoopFrame)
        Me.topPanel.Controls.Add(Me.digitalOutputFrame)
        Me.topPanel.Controls.Add(Me.stageEnable)
        Me.topPanel.Controls.Add(Me.rampFrame)
        Me.topPanel.Controls.Add(Me.firstGearFrame)
        Me.topPanel.Controls.Add(Me.armFrame)
        Me.topPanel.Controls.Add(Me.ResetButton)
        Me.topPanel.Controls.Add(Me.SmoothButton)
        Me.topPanel.Location = New System.Drawing.Point(70, 28)
        Me.topPanel.Name = "topPanel"
        Me.topPanel.Size = New System.Drawing.Size(846, 433)
        Me.topPanel.TabIndex = 0
        '
        'undoButton
        '
        Me.undoButton.Location = New System.Drawing.Point(305, 229)
        Me.undoButton.Name = "undoButton"
        Me.undoButton.Size = New System.Drawing.Size(75, 23)
        Me.undoButton.TabIndex = 25
        Me.undoButton.Text = "undo"
        Me.undoButton.UseVisualStyleBackColor = True
        '
        'stageEnable
        '
        Me.stageEnable.AutoSize = True
        Me.stageEnable.Location = New System.Drawing.Point(332, 277)
        Me.stageEnable.Name = "stageEnable"
        Me.stageEnable.Size = New System.Drawing.Size(59, 17)
        Me.stageEnable.TabIndex = 23
        Me.stageEnable.Text = "Enable"
        Me.stageEnable.UseVisualStyleBackColor = True
        '
        'ResetButton
        '
        Me.ResetButton.AutoSize = True
        Me.ResetButton.Location = New System.Drawing.Point(45, 229)
        Me.ResetButton.Name = "ResetButton"
        Me.ResetButton.Size = New System.Drawing.Size(119, 23)
        Me.ResetButton.TabIndex = 14
        Me.ResetButton.Text = "Reset to Straight Line"
        Me.ResetButton.UseVisualStyleBackColor = True
        '
        'SmoothButton
        '
        Me.SmoothButton.AutoSize = True
        Me.SmoothButton.Location = New System.Drawing.Point(183, 229)
        Me.SmoothButton.Name = "SmoothButton"
        Me.SmoothButton.Size = New System.Drawing.Size(85, 23)
        Me.SmoothButton.TabIndex = 13
        Me.SmoothButton.Text = "Smooth Points"
        Me.SmoothButton.UseVisualStyleBackColor = True
        '
        'leftPanel
        '
        Me.leftPanel.Controls.Add(Me.leftLabel1)
        Me.leftPanel.Controls.Add(Me.leftLabel2)
        Me.leftPanel.Location = New System.Drawing.Point(70, 327)
        Me.leftPanel.Name = "leftPanel"
        Me.leftPanel.Size = New System.Drawing.Size(92, 86)
        Me.leftPanel.TabIndex = 1
        '
        'leftLabel1
        '
        Me.leftLabel1.AutoSize = True
        Me.leftLabel1.Location = New System.Drawing.Point(19, 54)
        Me.leftLabel1.Name = "leftLabel1"
        Me.leftLabel1.Size = New System.Drawing.Size(39, 13)
        Me.leftLabel1.TabIndex = 27
        Me.leftLabel1.Text = "Label1"
        '
        'leftLabel2
        '
        Me.leftLabel2.AutoSize = True
        Me.leftLabel2.Location = New System.Drawing.Point(19, 23)
        Me.leftLabel2.Name = "leftLabel2"
        Me.leftLabel2.Size = New System.Drawing.Size(39, 13)
        Me.leftLabel2.TabIndex = 28
        Me.leftLabel2.Text = "Label1"
        '
        'rightPanel
        '
        Me.rightPanel.Location = New System.Drawing.Point(283, 328)
        Me.rightPanel.Name = "rightPanel"
        Me.rightPanel.Size = New System.Drawing.Size(64, 49)
        Me.rightPanel.TabIndex = 2
        '
        'bottomPanel
        '
        Me.bottomPanel.Controls.Add(Me.bottomLabel1)
        Me.bottomPanel.Controls.Add(Me.bottomLabel2)
        Me.bottomPanel.Controls.Add(Me.bottomLabel3)
        Me.bottomPanel.Location = New System.Drawing.Point(192, 327)
        Me.bottomPanel.Name = "bottomPanel"
        Me.bottomPanel.Size = New System.Drawing.Size(64, 104)
        Me.bottomPanel.TabIndex = 3
        '
        'bottomLabel1
        '
        Me.bottomLabel1.AutoSize = True
        Me.bottomLabel1.Location = New System.Drawing.Point(3, 26)
        Me.bottomLabel1.Name = "bottomLabel1"
        Me.bottomLabel1.Size = New System.Drawing.Size(39, 13)
        Me.bottomLabel1.TabIndex = 0
        Me.bottomLabel1.Text = "Label1"
        '
        'bottomLabel2
        '
        Me.bottomLabel2.AutoSize = True
        Me.bottomLabel2.Location = New System.Drawing.Point(3, 52)
        Me.bottomLabel2.Name = "bottomLabel2"
        Me.bottomLabel2.Size = New System.Drawing.Size(39, 13)
        Me.bottomLabel2.TabIndex = 1
        Me.bottomLabel2.Text = "Label1"
        '
        'bottomLabel3
        '
        Me.bottomLabel3.AutoSize = True
        Me.bottomLabel3.Location = New System.Drawing.Point(17, 80)
        Me.bottomLabel3.Name = "bottomLabel3"
        Me.bottomLabel3.Size = New System.Drawing.Size(39, 13)
        Me.bottomLabel3.TabIndex = 2
        Me.bottomLabel3.Text = "Label1"
        '
        'infoLabel3
        '
        Me.infoLabel3.AutoSize = True
        Me.infoLabel3.Location = New System.Drawing.Point(12, 155)
        Me.infoLabel3.Name = "infoLabel3"
        Me.infoLabel3.Size = New System.Drawing.Size(39, 13)
        Me.infoLabel3.TabIndex = 26
        Me.infoLabel3.Text = "Label1"
        '
        'Timer1
        '
        '
        'errorLabel
        '
        Me.errorLabel.AutoSize = True
        Me.errorLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.errorLabel.ForeColor = System.Drawing.Color.Red
        Me.errorLabel.Location = New System.Drawing.Point(402, 281)
        Me.errorLabel.Name = "errorLabel"
        Me.errorLabel.Size = New System.Drawing.Size(39, 13)
        Me.errorLabel.TabIndex = 26
        Me.errorLabel.Text = "Label1"
        '
        'closedLoopFrame
        '
        Me.closedLoopFrame.BorderColor = System.Drawing.Color.Black
        Me.closedLoopFrame.Controls.Add(Me.closedLoopCheck)
        Me.closedLoopFrame.Controls.Add(Me.closedLoopInfo)
        Me.closedLoopFrame.Controls.Add(Me.closedLoopText)
        Me.closedLoopFrame.Controls.Add(Me.closedLooplabel)
        Me.closedLoopFrame.Controls.Add(Me.closedLoopTrackBar)
        Me.closedLoopFrame.Location = New System.Drawing.Point(513, 244)
        Me.closedLoopFrame.Name = "closedLoopFrame"
        Me.closedLoopFrame.Size = New System.Drawing.Size(200, 148)
        Me.closedLoopFrame.TabIndex = 24
        Me.closedLoopFrame.TabStop = False
        Me.closedLoopFrame.Text = "Closed Loop Control  "
        '
        'closedLoopCheck
        '
        Me.closedLoopCheck.AutoSize = True
        Me.closedLoopCheck.Location = New System.Drawing.Point(29, 20)
        Me.closedLoopCheck.Name = "closedLoopCheck"
        Me.closedLoopCheck.Size = New System.Drawing.Size(59, 17)
        Me.closedLoopCheck.TabIndex = 4
        Me.closedLoopCheck.Text = "Enable"
        Me.closedLoopCheck.UseVisualStyleBackColor = True
        '
        'closedLoopInfo
        '
        Me.closedLoopInfo.AutoSize = True
        Me.closedLoopInfo.Location = New System.Drawing.Point(42, 129)
        Me.closedLoopInfo.Name = "closedLoopInfo"
        Me.closedLoopInfo.Size = New System.Drawing.Size(39, 13)
        Me.closedLoopInfo.TabIndex = 3
        Me.closedLoopInfo.Text = "Label1"
        '
        'closedLoopText
        '
        Me.closedLoopText.Location = New System.Drawing.Point(67, 37)
        Me.closedLoopText.myFormat = "F1"
        Me.closedLoopText.myMaxValue = 100!
        Me.closedLoopText.myMinValue = 0!
        Me.closedLoopText.myValue = 0!
        Me.closedLoopText.Name = "closedLoopText"
        Me.closedLoopText.Size = New System.Drawing.Size(100, 20)
        Me.closedLoopText.TabIndex = 2
        '
        'closedLooplabel
        '
        Me.closedLooplabel.AutoSize = True
        Me.closedLooplabel.Location = New System.Drawing.Point(11, 40)
        Me.closedLooplabel.Name = "closedLooplabel"
        Me.closedLooplabel.Size = New System.Drawing.Size(39, 13)
        Me.closedLooplabel.TabIndex = 1
        Me.closedLooplabel.Text = "Label1"
        '
        'closedLoopTrackBar
        '
        Me.closedLoopTrackBar.Location = New System.Drawing.Point(29, 81)
        Me.closedLoopTrackBar.Name = "closedLoopTrackBar"
        Me.closedLoopTrackBar.Size = New System.Drawing.Size(104, 45)
        Me.closedLoopTrackBar.TabIndex = 0
        Me.closedLoopTrackBar.TickStyle = System.Windows.Forms.TickStyle.Both
        '
        'digitalOutputFrame
        '
        Me.digitalOutputFrame.BorderColor = System.Drawing.Color.Black
        Me.digitalOutputFrame.Controls.Add(Me.digitalOutputText)
        Me.digitalOutputFrame.Controls.Add(Me.digitalOutputLabel)
        Me.digitalOutputFrame.Location = New System.Drawing.Point(51, 107)
        Me.digitalOutputFrame.Name = "digitalOutputFrame"
        Me.digitalOutputFrame.Size = New System.Drawing.Size(148, 81)
        Me.digitalOutputFrame.TabIndex = 22
        Me.digitalOutputFrame.TabStop = False
        Me.digitalOutputFrame.Text = "Retard Stage "
        '
        'digitalOutputText
        '
        Me.digitalOutputText.Location = New System.Drawing.Point(23, 50)
        Me.digitalOutputText.myFormat = "F1"
        Me.digitalOutputText.myMaxValue = 100!
        Me.digitalOutputText.myMinValue = 0!
        Me.digitalOutputText.myValue = 0!
        Me.digitalOutputText.Name = "digitalOutputText"
        Me.digitalOutputText.Size = New System.Drawing.Size(100, 20)
        Me.digitalOutputText.TabIndex = 1
        '
        'digitalOutputLabel
        '
        Me.digitalOutputLabel.AutoSize = True
        Me.digitalOutputLabel.Location = New System.Drawing.Point(20, 20)
        Me.digitalOutputLabel.Name = "digitalOutputLabel"
        Me.digitalOutputLabel.Size = New System.Drawing.Size(39, 13)
        Me.digitalOutputLabel.TabIndex = 0
        Me.digitalOutputLabel.Text = "Label1"
        '
        'rampFrame
        '
        Me.rampFrame.BorderColor = System.Drawing.Color.Black
        Me.rampFrame.Controls.Add(Me.freqLabel)
        Me.rampFrame.Controls.Add(Me.freqCombo)
        Me.rampFrame.Controls.Add(Me.rampTypeLabel)
        Me.rampFrame.Controls.Add(Me.rampTypeCombo)
        Me.rampFrame.Location = New System.Drawing.Point(513, 41)
        Me.rampFrame.Name = "rampFrame"
        Me.rampFrame.Size = New System.Drawing.Size(230, 165)
        Me.rampFrame.TabIndex = 21
        Me.rampFrame.TabStop = False
        Me.rampFrame.Text = "Ramp Setup "
        '
        'freqLabel
        '
        Me.freqLabel.AutoSize = True
        Me.freqLabel.Location = New System.Drawing.Point(6, 37)
        Me.freqLabel.Name = "freqLabel"
        Me.freqLabel.Size = New System.Drawing.Size(126, 13)
        Me.freqLabel.TabIndex = 24
        Me.freqLabel.Text = "Solenoid Frequency (Hz) "
        '
        'freqCombo
        '
        Me.freqCombo.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.freqCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.freqCombo.FormattingEnabled = True
        Me.freqCombo.Location = New System.Drawing.Point(29, 115)
        Me.freqCombo.MyFormatFlag = System.Windows.Forms.TextFormatFlags.[Default]
        Me.freqCombo.Name = "freqCombo"
        Me.freqCombo.Size = New System.Drawing.Size(121, 21)
        Me.freqCombo.TabIndex = 23
        '
        'rampTypeLabel
        '
        Me.rampTypeLabel.AutoSize = True
        Me.rampTypeLabel.Location = New System.Drawing.Point(6, 77)
        Me.rampTypeLabel.Name = "rampTypeLabel"
        Me.rampTypeLabel.Size = New System.Drawing.Size(62, 13)
        Me.rampTypeLabel.TabIndex = 22
        Me.rampTypeLabel.Text = "Ramp Type"
        '
        'rampTypeCombo
        '
        Me.rampTypeCombo.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.rampTypeCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.rampTypeCombo.FormattingEnabled = True
        Me.rampTypeCombo.Location = New System.Drawing.Point(74, 53)
        Me.rampTypeCombo.MyFormatFlag = System.Windows.Forms.TextFormatFlags.[Default]
        Me.rampTypeCombo.Name = "rampTypeCombo"
        Me.rampTypeCombo.Size = New System.Drawing.Size(121, 21)
        Me.rampTypeCombo.TabIndex = 21
        '
        'firstGearFrame
        '
        Me.firstGearFrame.BorderColor = System.Drawing.Color.Black
        Me.firstGearFrame.Controls.Add(Me.firstGearResetLabel)
        Me.firstGearFrame.Controls.Add(Me.firstGearCombo)
        Me.firstGearFrame.Controls.Add(Me.firstGearCheck)
        Me.firstGearFrame.Location = New System.Drawing.Point(292, 17)
        Me.firstGearFrame.Name = "firstGearFrame"
        Me.firstGearFrame.Size = New System.Drawing.Size(182, 114)
        Me.firstGearFrame.TabIndex = 20
        Me.firstGearFrame.TabStop = False
        Me.firstGearFrame.Text = "First Gear RPM Lockout  "
        '
        'firstGearResetLabel
        '
        Me.firstGearResetLabel.AutoSize = True
        Me.firstGearResetLabel.Location = New System.Drawing.Point(24, 80)
        Me.firstGearResetLabel.Name = "firstGearResetLabel"
        Me.firstGearResetLabel.Size = New System.Drawing.Size(35, 13)
        Me.firstGearResetLabel.TabIndex = 2
        Me.firstGearResetLabel.Text = "Reset"
        '
        'firstGearCombo
        '
        Me.firstGearCombo.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.firstGearCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.firstGearCombo.FormattingEnabled = True
        Me.firstGearCombo.Location = New System.Drawing.Point(28, 52)
        Me.firstGearCombo.MyFormatFlag = System.Windows.Forms.TextFormatFlags.[Default]
        Me.firstGearCombo.Name = "firstGearCombo"
        Me.firstGearCombo.Size = New System.Drawing.Size(121, 21)
        Me.firstGearCombo.TabIndex = 1
        '
        'firstGearCheck
        '
        Me.firstGearCheck.AutoSize = True
        Me.firstGearCheck.Location = New System.Drawing.Point(24, 24)
        Me.firstGearCheck.Name = "firstGearCheck"
        Me.firstGearCheck.Size = New System.Drawing.Size(59, 17)
        Me.firstGearCheck.TabIndex = 0
        Me.firstGearCheck.Text = "Enable"
        Me.firstGearCheck.UseVisualStyleBackColor = True
        '
        'armFrame
        '
        Me.armFrame.BorderColor = System.Drawing.Color.Black
        Me.armFrame.Controls.Add(Me.armCombo)
        Me.armFrame.Location = New System.Drawing.Point(168, 27)
        Me.armFrame.Name = "armFrame"
        Me.armFrame.Size = New System.Drawing.Size(83, 50)
        Me.armFrame.TabIndex = 19
        Me.armFrame.TabStop = False
        Me.armFrame.Text = "Arm Switch Will "
        '
        'armCombo
        '
        Me.armCombo.DrawMode = System.Windows.Forms.DrawMode.OwnerDrawFixed
        Me.armCombo.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.armCombo.FormattingEnabled = True
        Me.armCombo.Location = New System.Drawing.Point(24, 29)
        Me.armCombo.MyFormatFlag = System.Windows.Forms.TextFormatFlags.[Default]
        Me.armCombo.Name = "armCombo"
        Me.armCombo.Size = New System.Drawing.Size(121, 21)
        Me.armCombo.TabIndex = 19
        '
        'frmStage
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(998, 527)
        Me.Controls.Add(Me.infoLabel3)
        Me.Controls.Add(Me.bottomPanel)
        Me.Controls.Add(Me.rightPanel)
        Me.Controls.Add(Me.leftPanel)
        Me.Controls.Add(Me.topPanel)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "frmStage"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "frmStage"
        Me.topPanel.ResumeLayout(False)
        Me.topPanel.PerformLayout()
        Me.leftPanel.ResumeLayout(False)
        Me.leftPanel.PerformLayout()
        Me.bottomPanel.ResumeLayout(False)
        Me.bottomPanel.PerformLayout()
        Me.closedLoopFrame.ResumeLayout(False)
        Me.closedLoopFrame.PerformLayout()
        CType(Me.closedLoopTrackBar, System.ComponentModel.ISupportInitialize).EndInit()
        Me.digitalOutputFrame.ResumeLayout(False)
        Me.digitalOutputFrame.PerformLayout()
        Me.rampFrame.ResumeLayout(False)
        Me.rampFrame.PerformLayout()
        Me.firstGearFrame.ResumeLayout(False)
        Me.firstGearFrame.PerformLayout()
        Me.armFrame.ResumeLayout(False)
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents topPanel As System.Windows.Forms.Panel
    Friend WithEvents leftPanel As System.Windows.Forms.Panel
    Friend WithEvents rightPanel As System.Windows.Forms.Panel
    Friend WithEvents bottomPanel As System.Windows.Forms.Panel
    Friend WithEvents bottomLabel1 As System.Windows.Forms.Label
    Friend WithEvents bottomLabel3 As System.Windows.Forms.Label
    Friend WithEvents bottomLabel2 As System.Windows.Forms.Label
    Friend WithEvents ResetButton As System.Windows.Forms.Button
    Friend WithEvents SmoothButton As System.Windows.Forms.Button
    Friend WithEvents armFrame As MyFrameBox
    Friend WithEvents armCombo As MyComboBox
    Friend WithEvents firstGearFrame As MyFrameBox
    Friend WithEvents firstGearCheck As System.Windows.Forms.CheckBox
    Friend WithEvents rampFrame As MyFrameBox
    Friend WithEvents freqLabel As System.Windows.Forms.Label
    Friend WithEvents freqCombo As MyComboBox
    Friend WithEvents rampTypeLabel As System.Windows.Forms.Label
    Friend WithEvents rampTypeCombo As MyComboBox
    Friend WithEvents digitalOutputFrame As MyFrameBox
    Friend WithEvents digitalOutputText As MyTextBox
    Friend WithEvents digitalOutputLabel As System.Windows.Forms.Label
    Friend WithEvents stageEnable As System.Windows.Forms.CheckBox
    Friend WithEvents closedLoopFrame As MyFrameBox
    Friend WithEvents infoLabel3 As System.Windows.Forms.Label
    Friend WithEvents closedLoopTrackBar As System.Windows.Forms.TrackBar
    Friend WithEvents closedLooplabel As System.Windows.Forms.Label
    Friend WithEvents closedLoopText As MyTextBox
    Friend WithEvents closedLoopInfo As System.Windows.Forms.Label
    Friend WithEvents closedLoopCheck As System.Windows.Forms.CheckBox
    Friend WithEvents leftLabel1 As System.Windows.Forms.Label
    Friend WithEvents leftLabel2 As System.Windows.Forms.Label
    Friend WithEvents undoButton As System.Windows.Forms.Button
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents firstGearResetLabel As System.Windows.Forms.Label
    Friend WithEvents firstGearCombo As MyComboBox
    Friend WithEvents errorLabel As System.Windows.Forms.Label
End Class
