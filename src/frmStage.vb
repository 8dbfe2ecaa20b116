' Edits one solenoid stage held in frmGlobal.engineData.stage(myIndex): a curve of solenoid
' percent against a ramp quantity (pressure, RPM, speed, time, TPS or EGT), plus enable, arm,
' first-gear, digital-output and, for the AFR stage, closed-loop settings. Every edit follows one
' path: change the stage field, call com.writeStage, then loadData, which copies the stage into
' local arrays, refreshes the controls, rebuilds the plot scaling through initGraphData and
' ScalePlot, and reapplies the enables. Paint draws from pixel positions cached in graphData, and
' the mouse handlers invert that mapping so points can be dragged. setupFlag blocks layout,
' painting and write-backs until Load has built the runtime controls.
Imports System.Drawing.Drawing2D


Public Class frmStage

    ' window ID
    Private windowNumber As Integer

    ' custom plot 2D data structure
    Public Structure Graph2DType

        ' custom structure to store the data and appearance parameters
        ' for a 2-dimensional plot within the frmPlot window

        ' define everything for a 2D plot line
        Public xGridNum As Integer
        ''' <summary>
        ''' Each Raw array holds values in stored engine units, and the array without the suffix
        ''' holds the matching client-area pixel positions. ScalePlot fills the point and grid
        ''' pixels, and DrawGraph fills the cursor pixels.
        ''' </summary>
        Public xGridRaw As Single()
        Public xGrid As Single()
        Public yGridNum As Integer
        Public yGridRaw As Single()
        Public yGrid As Single()
        ''' <summary>
        ''' Cursor index 0 is the bottom end of the vertical cursor line and index 1 is its top end,
        ''' where the red marker triangle is drawn.
        ''' </summary>
        Public xCursorRaw As Single()
        Public yCursorRaw As Single()
        Public xCursor As Single()
        Public yCursor As Single()

        ''' <summary>
        ''' xRaw/yRaw are ramp values and percent values in engine units. xData/yData are their
        ''' pixel positions. The four limits feed both the forward mapping in ScalePlot and the
        ''' inverse mapping in frmStage_MouseMove.
        ''' </summary>
        Public xRaw As Single()
        Public yRaw As Single()
        Public xData As Single()
        Public yData As Single()
        Public xMin As Single
        Public xMax As Single
        Public yMin As Single
        Public yMax As Single

        ''' <summary>
        ''' The plot rectangle in client pixels, recomputed by ScalePlot from the panel layout
        ''' whenever the form is scaled or resized.
        ''' </summary>
        Public windowLeft As Integer
        Public windowTop As Integer
        Public windowHeight As Integer
        Public windowWidth As Integer
    End Structure

    ' create an instance of Graph2DType
    Dim graphData As Graph2DType

    ' define pens used to draw items in plot
    Dim plotLinePen As New Pen(Color.Yellow, 1.0F)
    Dim plotBorderPen As New Pen(Color.White, 0.1F)
    Dim plotGridPen As New Pen(Color.White, 0.1F)
    Dim plotCursorPen As New Pen(Color.Red, 0.1F)

    ' define brushes used to fill objects
    Dim plotFillBrush1 As New System.Drawing.SolidBrush(Color.Yellow)
    ''' <summary>
    ''' Brush 2 fills the area under the curve. Brush 1 fills the vertex circles drawn on top of it.
    ''' </summary>
    Dim plotFillBrush2 As New System.Drawing.SolidBrush(Color.Aquamarine)

    ' ECU interface
    Dim nMax As Integer

    ' constants
    Dim myData(50) As Single
    ''' <summary>
    ''' These arrays have room for 51 entries. loadData fills entries 0 to UBound(percentArray), and
    ''' initGraphData reads entries 0 to 20.
    ''' </summary>
    Dim myXdata(50) As Single
    ''' <summary>
    ''' Values 0 and 1 are the two ordinary stages and 2 is the AFR correction stage. Every handler
    ''' uses this value to index frmGlobal.engineData.stage.
    ''' </summary>
    Dim myIndex As Integer                                                  ' stage array index
    ''' <summary>
    ''' Starts True and stays True until frmStage_Load has created the runtime controls. While True,
    ''' moveForm, painting and every write-back handler do nothing.
    ''' </summary>
    Dim setupFlag As Boolean = True
    ''' <summary>
    ''' movePointFlag/movePointIndex describe a drag that is in progress. hoverFlag/hoverPointIndex
    ''' describe the vertex under the pointer when no drag is active. updateInfoLabel reads
    ''' whichever pair applies.
    ''' </summary>
    Dim movePointFlag As Boolean
    Dim movePointIndex As Integer
    Dim hoverFlag As Boolean
    Dim hoverPointIndex As Integer

    ' percent shift
    Dim rampTimelabel As Label
    ''' <summary>
    ''' Both controls are built in setupForm. setupEnables shows them only when the ramp type is
    ''' RAMP_TYPE_TIME.
    ''' </summary>
    Dim rampTimeCombo As MyComboBox

    ''' <summary>
    ''' Index 0 is the shift RPM and index 1 is the drop RPM. The index is also stored in each box's
    ''' Tag for the shared LostFocus handler.
    ''' </summary>
    Dim firstGearText(1) As MyTextBox
    Dim firstGearLabel(1) As Label
    ''' <summary>
    ''' rampText 0 and 1 are the start and final percent. rampText 2 and 3 are the start and final
    ''' ramp value. rampLabel 0–3 are their captions, 4–5 show "%", and 6–7 show rampUnits.
    ''' </summary>
    Dim rampText(3) As MyTextBox
    Dim rampLabel(7) As Label
    ''' <summary>
    ''' setupLables sets these from the ramp type. loadData then applies them to rampText 2 and 3,
    ''' and the plot and info label use them too.
    ''' </summary>
    Dim rampUnits As String
    Dim rampFormat As String
    Dim rampName As String
    Dim rampMax As Single
    Dim rampMin As Single

    ' undo the changes 
    Dim undoCounter As Short
    ''' <summary>
    ''' undoArray(point, slot) holds 21 points in each of 11 slots. undoFlag marks which slots hold
    ''' a snapshot, and undoCounter is the next slot to write. Together they form a ring that wraps
    ''' from slot 10 back to slot 0.
    ''' </summary>
    Dim undoArray(20, 10) As Short
    Dim undoFlag(10) As Boolean
    ''' <summary>
    ''' Set on each drag move and cleared in frmStage_MouseUp, so a whole drag ends in a single
    ''' com.writeStage call.
    ''' </summary>
    Dim newDataFlag As Boolean
    ''' <summary>
    ''' True only for stage index 2. checkForOtherStages uses it to decide which other stages
    ''' conflict with this one.
    ''' </summary>
    Dim afrFlag As Boolean

    Dim okToUseThisStageFlag As Boolean

    ''' <summary>
    ''' The cursor value and y limits seen on the previous updateGraph call. A redraw is requested
    ''' only when one of them differs.
    ''' </summary>
    Dim xCursorOld(1) As Single
    Dim yCursorOld(1) As Single


    ''' <summary>
    ''' typeFlag selects the stage (0, 1 or 2), and with it the saved-window slot, the caption and
    ''' afrFlag. The form is fixed-size and double-buffered so the custom plot repaints without
    ''' flicker.
    ''' </summary>
    Public Sub New(ByVal typeFlag As Byte)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

        ' clear error label
        errorLabel.Text = ""

        ' stage number
        myIndex = typeFlag

        ' update label text
        Select Case myIndex
            Case 0
                windowNumber = frmStageOneWindowNumber
                Me.Text = "Stage 1: Setup"
                afrFlag = False
            Case 1
                windowNumber = frmStageTwoWindowNumber
                Me.Text = "Stage 2: Setup"
                afrFlag = False
            Case 2
                windowNumber = frmStageThreeWindowNumber
                Me.Text = "Stage AFR Correction (Closed Loop): Setup"
                afrFlag = True
            Case Else
                Me.Text = "unknown Stage"
        End Select

        ' modify window properties
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.DoubleBuffered = True
        Me.FormBorderStyle = Windows.Forms.FormBorderStyle.FixedSingle

        ' size the arrays to accommodate the data and grid lines
        Dim dataLength As Byte = 20
        ' Every plot array gets upper bound 20 (21 entries). initGraphData and ScalePlot loop to
        ' UBound(xRaw), so the plot always shows exactly 21 points.
        ReDim Me.graphData.xData(dataLength), Me.graphData.yData(dataLength)
        ReDim Me.graphData.xRaw(dataLength), Me.graphData.yRaw(dataLength)
        ReDim Me.graphData.xGrid(dataLength), Me.graphData.xGridRaw(dataLength)
        ReDim Me.graphData.yGrid(dataLength), Me.graphData.yGridRaw(dataLength)
        ReDim Me.graphData.xCursor(1), Me.graphData.xCursorRaw(1)
        ReDim Me.graphData.yCursor(1), Me.graphData.yCursorRaw(1)
        ' DrawGraph draws nothing until initGraphData has scaled the points.
        Me.graphData.xData(0) = Single.NaN

        ' This runs after InitializeComponent because undoClear disables undoButton.
        undoClear()

    End Sub

    ''' <summary>
    ''' Records in frmGlobal.windowWithFocus which stage window is active. Deactivate hands focus
    ''' back to the main window number.
    ''' </summary>
    Private Sub frmStage_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Select Case myIndex
            Case 0
                frmGlobal.windowWithFocus = frmStageOneWindowNumber
            Case 1
                frmGlobal.windowWithFocus = frmStageTwoWindowNumber
            Case 2
                frmGlobal.windowWithFocus = frmStageThreeWindowNumber
        End Select

    End Sub

    Private Sub frmStage_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Deactivate
        frmGlobal.windowWithFocus = frmMainWindowNumber

    End Sub

    ''' <summary>
    ''' A user close marks the window as closed in saveWindow, and the window state is saved on
    ''' every close. When overrideDisposeFlag is set, the close is cancelled and the form only
    ''' hides, so the same instance keeps its controls and can be shown again by setupWindow.
    ''' </summary>
    Private Sub frmStage_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        ' Hides form, rather than trying to dispose of it
        If e.CloseReason = CloseReason.UserClosing Then
            frmGlobal.saveWindow(windowNumber).open = False
        End If
        frmGlobal.saveWindow(windowNumber).windowState = Me.WindowState

        If frmGlobal.overrideDisposeFlag Then
            e.Cancel = True
            Me.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Shows the window at its saved position and state, then fills it with data. The first time
    ''' Visible becomes True, Load runs setupForm and clears setupFlag, so the runtime controls
    ''' exist before loadData and moveForm use them.
    ''' </summary>
    Public Sub setupWindow()

        frmGlobal.saveWindow(windowNumber).open = True

        ' setup window position
        If Me.WindowState = FormWindowState.Normal Then

            ' set window to normal using previous stored position and size
            Me.Top = frmGlobal.saveWindow(windowNumber).top
            Me.Left = frmGlobal.saveWindow(windowNumber).left

            ' Stages 1 and 2 use a 590×535 client area. The AFR stage gets 800 pixels of width to
            ' fit the extra closed-loop frame that moveForm places beside the ramp frame.
            Select Case windowNumber
                Case frmStageOneWindowNumber
                    Me.ClientSize = New Point(590, 535)
                Case frmStageTwoWindowNumber
                    Me.ClientSize = New Point(590, 535)
                Case frmStageThreeWindowNumber
                    Me.ClientSize = New System.Drawing.Point(800, 535)
            End Select
        End If

        ' set state minimize, maximize, normal based on original position
        Me.WindowState = frmGlobal.saveWindow(windowNumber).windowState

        ' show the windows
        Me.Visible = True
        loadData()
        moveForm()

    End Sub

    ''' <summary>
    ''' Fills the combos and creates the controls that are not built by the designer. Items are
    ''' added in the order of the frmGlobal arrays, so each SelectedIndex equals the stored type
    ''' code that loadData assigns and the handlers write back.
    ''' </summary>
    Private Sub setupForm()

        armFrame.Text = "Input #2 will"
        freqCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        freqCombo.Items.Clear()
        For i = 0 To UBound(frmGlobal.freqTypeArray)
            freqCombo.Items.Add(frmGlobal.freqTypeArray(i))
        Next
        freqCombo.Width = 175

        rampTypeCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        rampTypeCombo.Items.Clear()
        For i = 0 To UBound(frmGlobal.rampTypeArray)
            rampTypeCombo.Items.Add(frmGlobal.rampTypeArray(i))
        Next
        rampTypeCombo.Width = freqCombo.Width

        armCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        armCombo.Items.Clear()
        armCombo.Width = 170
        For i = 0 To UBound(frmGlobal.armTypeArray)
            armCombo.Items.Add(frmGlobal.armTypeArray(i))
        Next

        For i = 0 To UBound(firstGearLabel)
            firstGearLabel(i) = New Label
            firstGearFrame.Controls.Add(firstGearLabel(i))
            With firstGearLabel(i)
                .AutoSize = True
            End With
        Next i

        ' Both first-gear boxes share firstGearTextLostFocus. The Tag set here is how the handler
        ' tells which box lost focus.
        For i = 0 To UBound(firstGearText)
            firstGearText(i) = New MyTextBox
            firstGearFrame.Controls.Add(firstGearText(i))
            With firstGearText(i)
                .Tag = i
                .Width = 100
                .TextAlign = HorizontalAlignment.Center
            End With
            AddHandler firstGearText(i).LostFocus, AddressOf firstGearTextLostFocus
        Next i
        firstGearLabel(0).Text = "Shift RPM"
        firstGearLabel(1).Text = "Drop RPM"

        For i = 0 To UBound(rampLabel)
            rampLabel(i) = New Label
            rampFrame.Controls.Add(rampLabel(i))
            With rampLabel(i)
                .AutoSize = True
            End With
        Next i

        ' The four ramp boxes share rampTextLostFocus and are told apart by Tag in the same way.
        For i = 0 To UBound(rampText)
            rampText(i) = New MyTextBox
            rampFrame.Controls.Add(rampText(i))
            With rampText(i)
                .Tag = i
                .Width = 60
                .TextAlign = HorizontalAlignment.Center
            End With
            AddHandler rampText(i).LostFocus, AddressOf rampTextLostFocus
        Next i
        rampLabel(0).Text = "Start Percent"
        rampLabel(1).Text = "Final Percent"
        rampLabel(4).Text = "%"
        rampLabel(5).Text = "%"

        ' The percent boxes get fixed 0–100 limits here. The limits for boxes 2 and 3 depend on
        ' the ramp type, so loadData sets them after setupLables.
        With rampText(0)
            .myFormat = "F1"
            .myMaxValue = 100
            .myMinValue = 0

        End With
        With rampText(1)
            .myFormat = "F1"
            .myMaxValue = 100
            .myMinValue = 0
        End With

        ' first gear reset stuff
        With firstGearText(0)
            .myFormat = "F0"
            .myMaxValue = 20000
            .myMinValue = 0
        End With
        With firstGearText(1)
            .myFormat = "F0"
            .myMaxValue = 20000
            .myMinValue = 0
        End With
        firstGearCombo.Items.Clear()
        firstGearCombo.Width = 140
        firstGearCombo.MyFormatFlag = TextFormatFlags.HorizontalCenter
        For i = 0 To UBound(frmGlobal.firstGearResetTypeArray)
            firstGearCombo.Items.Add(frmGlobal.firstGearResetTypeArray(i))
        Next

        ' digital output
        digitalOutputLabel.Text = "Solenoid percent for the" & vbCrLf & "ignition retard signal to turn on."

        With Me.digitalOutputText
            .TextAlign = HorizontalAlignment.Center
            .myFormat = "F1"
            .myMaxValue = 100
            .myMinValue = 0
        End With

        ' closed loop stuff 
        If myIndex = 2 Then

            ' update the label with the units based on the units selected
            If frmGlobal.engineData.lambdaUnits = DISPLAY_LAMBDA Then
                closedLooplabel.Text = "Lambda Setpoint"
            Else
                closedLooplabel.Text = "AFR Setpoint"
            End If

            ' setup trackbar
            closedLoopTrackBar.Minimum = 0
            ' The trackbar value 0–9 is stored directly as closedLoopGain and shown to the user as
            ' sensitivity 1–10.
            closedLoopTrackBar.Maximum = 9
            closedLoopTrackBar.Value = 1
            closedLoopTrackBar.SmallChange = 1
            closedLoopTrackBar.LargeChange = 1

            With closedLoopText
                .Width = 60
                .TextAlign = HorizontalAlignment.Center
                .myFormat = "F2"
                .myMaxValue = 30
                .myMinValue = 0
            End With

        Else
            ' Besides hiding the frame, a zero width keeps it from taking room in the layout of
            ' the two ordinary stages.
            closedLoopFrame.Visible = False
            closedLoopFrame.Width = 0
        End If

        ' percent shift
        rampTimelabel = New Label
        rampFrame.Controls.Add(rampTimelabel)
        With rampTimelabel
            .AutoSize = True
            .Text = "if TPS is smaller than" & vbCrLf & "Arm Percentage" & vbCrLf & " then Time"
        End With

        rampTimeCombo = New MyComboBox
        rampFrame.Controls.Add(rampTimeCombo)
        With rampTimeCombo
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Items.Clear()
            .Width = 100
            For i = 0 To UBound(frmGlobal.rampTimeArray)
                .Items.Add(frmGlobal.rampTimeArray(i))
            Next
            ' The initial selection is made before the handler is attached, so it cannot trigger a
            ' write. loadData later assigns the stored rampTimeType.
            .SelectedIndex = 0
            AddHandler .SelectedIndexChanged, AddressOf rampTimeComboSelectedIndexChanged

        End With

    End Sub

    ''' <summary>
    ''' Tab order runs from the enable box through frequency, ramp type and the four ramp boxes,
    ''' then first gear (20–23), digital output (40), the arm combo (180) and the buttons (300–320).
    ''' </summary>
    Private Sub setupTabStops()

        stageEnable.TabIndex = 1
        freqCombo.TabIndex = 2
        rampTypeCombo.TabIndex = 3
        rampText(0).TabIndex = 4
        rampText(1).TabIndex = 5
        rampText(2).TabIndex = 6
        rampText(3).TabIndex = 7
        armCombo.TabIndex = 180
        firstGearCheck.TabIndex = 20
        firstGearText(0).TabIndex = 21
        firstGearText(1).TabIndex = 22
        firstGearCombo.TabIndex = 23
        digitalOutputText.TabIndex = 40
        ResetButton.TabIndex = 300
        SmoothButton.TabIndex = 310
        undoButton.TabIndex = 320

    End Sub

    ''' <summary>
    ''' Stage AFR Correction and stages 1/2 exclude each other. The AFR stage may be used only while
    ''' both others are disabled, and stages 1 or 2 only while the AFR stage is disabled. On a
    ''' conflict it warns the user and clears okToUseThisStageFlag for setupEnables.
    ''' </summary>
    Public Sub checkForOtherStages()

        okToUseThisStageFlag = True
        If afrFlag Then
            If frmGlobal.engineData.stage(0).enable > 0 Or frmGlobal.engineData.stage(1).enable > 0 Then
                okToUseThisStageFlag = False
                frmMain.myMsgBox("Stage 1 and 2 must be disabled to use this stage!", myMsgBoxType.Critical)
            End If
        Else
            If frmGlobal.engineData.stage(2).enable > 0 Then
                okToUseThisStageFlag = False
                frmMain.myMsgBox("Stage AFR Correction must be disabled to use this stage!", myMsgBoxType.Critical)
            End If
        End If

    End Sub

    ''' <summary>
    ''' Pushes the stored stage into every control and the plot. It is called after nearly every
    ''' edit, so it must not itself write to the stage.
    ''' </summary>
    Sub loadData()

        ' load all the data arrays
        nMax = UBound(frmGlobal.engineData.stage(myIndex).percentArray)
        ' Copies nMax+1 points, where nMax is UBound(percentArray). rampArray must be at least as
        ' long, and nMax must stay at or below 50 to fit myData.
        For i = 0 To nMax
            myData(i) = frmGlobal.engineData.stage(myIndex).percentArray(i)
            myXdata(i) = frmGlobal.engineData.stage(myIndex).rampArray(i)
        Next i

        ' set solenoid enable checkbox
        If frmGlobal.engineData.stage(myIndex).enable > 0 Then
            stageEnable.Checked = True
        Else
            stageEnable.Checked = False
        End If

        ' set combo boxes
        armCombo.SelectedIndex = frmGlobal.engineData.stage(myIndex).armType
        freqCombo.SelectedIndex = frmGlobal.engineData.stage(myIndex).solenoidFreqType
        rampTypeCombo.SelectedIndex = frmGlobal.engineData.stage(myIndex).rampType
        rampTimeCombo.SelectedIndex = frmGlobal.engineData.stage(myIndex).rampTimeType

        ' setup labels and limits
        setupLables()

        ' update percent shift values
        With rampText(2)
            ' setupLables has just set the format and limits for the current ramp type, so boxes 2
            ' and 3 are updated only after that call.
            .myFormat = rampFormat
            .myMaxValue = rampMax
            .myMinValue = rampMin
        End With
        With rampText(3)
            .myFormat = rampFormat
            .myMaxValue = rampMax
            .myMinValue = rampMin
        End With

        ' update first gear lockout status
        If frmGlobal.engineData.stage(myIndex).firstGearEnable > 0 Then
            firstGearCheck.Checked = True
        Else
            firstGearCheck.Checked = False
        End If

        ' first gear numerical settings
        firstGearText(0).myValue = frmGlobal.engineData.stage(myIndex).firstGearRpm
        firstGearText(1).myValue = frmGlobal.engineData.stage(myIndex).firstGearRpmDrop
        firstGearCombo.SelectedIndex = frmGlobal.engineData.stage(myIndex).firstGearResetType

        ' clean up text boxes
        For i = 0 To UBound(firstGearText)
            ' The text is reformatted from myValue so each box shows the stored value in its own
            ' format.
            firstGearText(i).Text = Format(firstGearText(i).myValue, firstGearText(i).myFormat)
        Next i

        ' ramp text boxes for start and end of ramp array
        rampText(0).myValue = ecuUnitsToPercent(frmGlobal.engineData.stage(myIndex).percentStart)
        rampText(1).myValue = ecuUnitsToPercent(frmGlobal.engineData.stage(myIndex).percentEnd)
        rampText(2).myValue = ecuUnitsToRamp(frmGlobal.engineData.stage(myIndex).rampStart)
        rampText(3).myValue = ecuUnitsToRamp(frmGlobal.engineData.stage(myIndex).rampEnd)
        For i = 0 To UBound(rampText)
            rampText(i).Text = Format(rampText(i).myValue, rampText(i).myFormat)
        Next i

        ' closed loop stuff
        If frmGlobal.engineData.stage(myIndex).closedLoopEnable > 0 Then
            closedLoopCheck.Checked = True
        Else
            closedLoopCheck.Checked = False
        End If
        ' The False argument here matches the one closedLoopText_LostFocus passes to
        ' lambdaToEcuUnits, so a value read and written back converts consistently.
        closedLoopText.myValue = ecuUnitsToLambda(frmGlobal.engineData.stage(myIndex).closedLoopSetPoint, False)
        closedLoopText.Text = Format(closedLoopText.myValue, closedLoopText.myFormat)
        closedLoopTrackBar.Value = frmGlobal.engineData.stage(myIndex).closedLoopGain
        closedLoopInfo.Text = "Closed Loop Sensitivity " & (closedLoopTrackBar.Value + 1)


        ' digital output
        digitalOutputText.myValue = ecuUnitsToPercent(frmGlobal.engineData.stage(myIndex).digitalOutputPercent)
        digitalOutputText.Text = Format(digitalOutputText.myValue, digitalOutputText.myFormat)
        ' initGraphData rebuilds the plot from the freshly copied myData/myXdata. setupEnables
        ' runs last and may switch the stage off if another stage conflicts.
        initGraphData()
        setupEnables()

        ' update main screen?
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' For each ramp type, sets the axis name, units text, number format, input limits and the
    ''' start/final captions. Pressure and speed units follow the unit settings in engineData. An
    ''' unknown ramp type falls back to "Unknown" with limits 0–100.
    ''' </summary>
    Private Sub setupLables()

        Dim s As String

        ' default values
        Select Case frmGlobal.engineData.stage(myIndex).rampType
            Case RAMP_TYPE_MAP

                ' update units string - only available to metric!

                Select Case frmGlobal.engineData.mapUnits
                    Case MAP_UNITS_KPA
                        rampUnits = "kPa"
                        rampFormat = "F1"
                    Case MAP_UNITS_PSI
                        rampUnits = "psi"
                        rampFormat = "F2"
                    Case Else
                        s = "unknown"
                End Select

                ' override if pressure is barometric
                If frmGlobal.engineData.mapType = MAP_TYPE_USER_HIGH_PRESSURE Then
                    ' A high pressure sensor shows whole numbers whatever the pressure units.
                    rampFormat = "F0"
                End If
                ' Pressure allows ±3000 because a pressure ramp may start or end below zero,
                ' unlike the other ramp types.
                rampName = "Pressure "
                rampMax = 3000
                rampMin = -3000
                rampLabel(2).Text = "Start Pressure"
                rampLabel(3).Text = "Final Pressure"

            Case RAMP_TYPE_RPM
                rampUnits = "RPM"
                rampFormat = "F0"
                rampName = "RPM"
                rampMax = 20000
                rampMin = 0
                rampLabel(2).Text = "Start RPM"
                rampLabel(3).Text = "Final RPM"

            Case RAMP_TYPE_SPEED
                ' update units string

                Select Case frmGlobal.engineData.speedUnits
                    Case DISPLAY_MPH
                        rampUnits = "MPH"
                    Case DISPLAY_KPH
                        rampUnits = "KPH"
                    Case Else
                        s = "unknown"
                End Select

                rampFormat = "F1"
                rampName = "Speed "
                rampMax = 300
                rampMin = 0
                rampLabel(2).Text = "Start Speed"
                rampLabel(3).Text = "Final Speed"

            Case RAMP_TYPE_TIME
                rampFormat = "F2"
                rampUnits = "(sec)"
                rampName = "Time "
                rampMax = 100
                rampMin = 0
                rampLabel(2).Text = "Start Time"
                rampLabel(3).Text = "Final Time"

            Case RAMP_TYPE_TPS
                rampFormat = "F1"
                rampUnits = "(%)"
                rampName = "TPS "
                rampMax = 100
                ' A TPS ramp is limited to 50–100 %, matching the 50–100 default that setDefaults
                ' writes for this type.
                rampMin = 50
                rampLabel(2).Text = "Start TPS"
                rampLabel(3).Text = "Final TPS"

            Case RAMP_TYPE_TEMP
                rampFormat = "F0"
                ' EGT units are read from the live EGT reading, so the captions follow that
                ' reading's unit string.
                rampUnits = frmGlobal.realTimeData.egt.unitStr
                rampName = "EGT "
                rampMax = 2500
                rampMin = 50
                rampLabel(2).Text = "Start EGT"
                rampLabel(3).Text = "Final EGT"

            Case Else
                rampFormat = "F0"
                rampUnits = ""
                rampName = "Unknown"
                rampMax = 100
                rampMin = 0
                rampLabel(2).Text = "unknown"
                rampLabel(3).Text = "unknown"

        End Select

        ' The units labels beside boxes 2 and 3 are the only captions that change with the ramp
        ' type outside the Select.
        rampLabel(6).Text = rampUnits
        rampLabel(7).Text = rampUnits
        Me.Refresh()

    End Sub

    ''' <summary>
    ''' Lays out every control with fixed offsets relative to its neighbours. ScalePlot calls it on
    ''' each rescale, so the layout also follows resizes.
    ''' </summary>
    Private Sub moveForm()

        ' this subroutine moves all the controls so they look nice
        Dim p As Point
        Dim ySeparation, yShift, ramp_offset As Single
        ySeparation = 30
        ramp_offset = 20

        ' Before setupForm runs, the rampText, rampLabel and firstGear arrays are still Nothing.
        ' Returning here prevents null references during load.
        If setupFlag Then Exit Sub

        ' row0 - current position
        stageEnable.Location = New Point(20, 10)
        errorLabel.Location = New Point(stageEnable.Right + 10, 10)

        ' row 1 - ramp setup
        rampFrame.Location = New Point(stageEnable.Left, stageEnable.Bottom + 10)
        rampFrame.Size = New Point(freqCombo.Right + 10, 200)
        ' yShift centres a combo or text box vertically against its taller or shorter label. For
        ' example, a 20-px label and a 21-px combo give −0.5.
        yShift = (freqLabel.Height - freqCombo.Height) / 2
        freqLabel.Location = New Point(10, ramp_offset)
        freqCombo.Location = New Point(freqLabel.Right + 10, ramp_offset + yShift)

        rampTypeLabel.Location = New Point(freqLabel.Left, ramp_offset + ySeparation)
        rampTypeCombo.Location = New Point(freqCombo.Left, ramp_offset + ySeparation + yShift)

        ' ramp setup
        For i = 0 To 3
            ' Rows are stacked one text-box height plus 10 px apart. With 20-px boxes and
            ' rampTypeCombo.Bottom at 75, the labels sit at y 85, 115, 145 and 175.
            rampLabel(i).Location = New Point(10, rampTypeCombo.Bottom + 10 + i * (rampText(i).Height + 10))
            rampText(i).Location = New Point(100, rampLabel(i).Top + yShift)
        Next i
        For i = 4 To 7
            ' Labels 4–7 sit 10 px to the right of text boxes 0–3 on the same rows: "%" for the
            ' percent rows and the ramp units for the ramp rows.
            rampLabel(i).Location = New Point(rampText(i - 4).Right + 10, rampLabel(i - 4).Top)
        Next i

        ' percent shift setup
        p = New Point(rampFrame.Width - rampTimelabel.Width - 4, 100)
        rampTimelabel.Location = p

        p = New Point(rampTimelabel.Left, rampTimelabel.Bottom + 10)
        rampTimeCombo.Location = p

        ' row 3 - reset, smooth and undo buttons
        p = New Point(stageEnable.Left, rampFrame.Bottom + 15)
        ResetButton.Location = p
        p = New Point(ResetButton.Right + 10, ResetButton.Top)
        SmoothButton.Location = p
        p = New Point(SmoothButton.Right + 10, ResetButton.Top)
        undoButton.Location = p

        ' row 1 - closed loop and arm switch
        If myIndex = 2 Then

            ' closed loop control
            closedLoopFrame.Location = New Point(rampFrame.Right + 10, 10)
            closedLoopFrame.Size = New Point(200, 200)

            ' arm switch is to the right
            armFrame.Location = New Point(closedLoopFrame.Right + 10, 10)

            ' closed loop control
            closedLoopCheck.Location = New Point(10, 20)
            yShift = (closedLooplabel.Height - closedLoopText.Height) / 2
            closedLooplabel.Location = New Point(10, closedLoopCheck.Bottom + 10)
            closedLoopText.Location = New Point(closedLooplabel.Right + 10, closedLooplabel.Top + yShift)
            closedLoopTrackBar.Location = New Point(10, closedLoopText.Bottom + 10)
            closedLoopTrackBar.Width = closedLoopFrame.Width - 20
            closedLoopInfo.Location = New Point(10, closedLoopTrackBar.Bottom + 10)
        Else
            armFrame.Location = New Point(rampFrame.Right + 10, 10)
        End If

        ' arm switch
        armFrame.Size = New Point(200, 50)
        armCombo.Location = New Point(10, 20)

        ' first gear checkbox is below arm switch
        yShift = (firstGearCheck.Height - firstGearText(0).Height) / 2
        ' The first-gear frame hangs below the arm frame and shares its left edge and width.
        firstGearFrame.Location = New Point(armFrame.Left, armFrame.Bottom + 10)
        firstGearCheck.Location = New Point(10, 20)
        For i = 0 To UBound(firstGearLabel)
            firstGearLabel(i).Location = New Point(10, firstGearCheck.Bottom + 10 + (i * (firstGearText(i).Height + 10)))
            ' The text boxes are right-aligned 10 px inside the frame, so the labels on the left
            ' may grow without overlapping them.
            firstGearText(i).Location = New Point(firstGearFrame.Width - firstGearText(i).Width - 10, firstGearLabel(i).Top + yShift)
        Next i
        firstGearResetLabel.Location = New Point(10, firstGearText(1).Bottom + 10)
        firstGearCombo.Location = New Point(firstGearFrame.Width - firstGearCombo.Width - 10, firstGearResetLabel.Top + yShift)
        ' The frame height is set last, once the reset combo's bottom is known, so the frame fits
        ' its contents with a 10-px margin.
        firstGearFrame.Size = New Point(armFrame.Width, firstGearCombo.Bottom + 10)

        ' digital output
        digitalOutputFrame.Location = New Point(firstGearFrame.Left, firstGearFrame.Bottom + 10)
        digitalOutputLabel.Location = New Point(10, 15)
        digitalOutputText.Width = 50
        digitalOutputFrame.Width = armFrame.Width
        ' Centres the digital-output box horizontally: for a 200-px frame and a 50-px box, x = 100
        ' − 25 = 75.
        digitalOutputText.Location = New Point(digitalOutputFrame.Width / 2 - digitalOutputText.Width / 2, digitalOutputLabel.Bottom + 10)
        digitalOutputFrame.Height = digitalOutputText.Bottom + 10

    End Sub

    ''' <summary>
    ''' Only a Normal window's bounds are saved, so minimized or maximized bounds never replace the
    ''' restore position that setupWindow uses.
    ''' </summary>
    Sub SaveFormPosition()

        ' save form size and screen position

        If Me.WindowState = FormWindowState.Normal Then
            frmGlobal.saveWindow(windowNumber).top = Me.Top
            frmGlobal.saveWindow(windowNumber).left = Me.Left
            frmGlobal.saveWindow(windowNumber).width = Me.Width
            frmGlobal.saveWindow(windowNumber).height = Me.Height
        End If
    End Sub

    ''' <summary>
    ''' The order matters. setupFlag must stay True while setupForm creates the controls and sets
    ''' tab stops, so no handler writes half-built data. Clearing it last enables layout, painting
    ''' and write-back.
    ''' </summary>
    Private Sub frmStage_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        setupFlag = True
        setupForm()

        setupTabStops()
        setupFlag = False
    End Sub

    ''' <summary>
    ''' Starts a drag when the press lands within 10 px (in both x and y) of a vertex and takes an
    ''' undo snapshot first. If vertices overlap, the last matching index is the one dragged. A
    ''' disabled stage ignores mouse input.
    ''' </summary>
    Private Sub frmStage_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown

        ' clear the flag to move a point
        movePointFlag = False

        If frmGlobal.engineData.stage(myIndex).enable = 0 Then Exit Sub

        ' compare pointer position with all the vertices
        For i = 0 To UBound(graphData.xData)

            ' check if pointer is close to any point
            If Math.Abs(e.X - graphData.xData(i)) < 10 And Math.Abs(e.Y - graphData.yData(i)) < 10 Then
                movePointFlag = True
                movePointIndex = i
                undoSave()

            End If
        Next i

        ' update the graph
        Me.Refresh()

    End Sub

    Private Sub frmStage_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseMove

        Dim yValue As Single

        If frmGlobal.engineData.stage(myIndex).enable = 0 Then Exit Sub

        ' While dragging, the pointer's y is turned back into engine units by inverting
        ' ScalePlot's mapping. With windowTop 310 and windowHeight 180, a pointer at y 400 lies
        ' (490 − 400)/180 = half way, giving yMin + 0.5·(yMax − yMin).
        If movePointFlag Then

            ' update latest graph point
            graphData.yData(movePointIndex) = e.Y

            ' compute percent value from y screen coordinates
            yValue = (graphData.windowTop + graphData.windowHeight - e.Y) * (graphData.yMax - graphData.yMin) / graphData.windowHeight + graphData.yMin

            ' check if yValue is valid
            If yValue > 1000 Then yValue = 1000
            ' The dragged value is clamped to 0–1000 engine units before it is stored.
            If yValue < 0 Then yValue = 0
            frmGlobal.engineData.stage(myIndex).percentArray(movePointIndex) = yValue
            newDataFlag = True
            ' Dragging the first or last point also updates percentStart/percentEnd, keeping
            ' rampText 0 and 1 consistent with the curve ends.
            If movePointIndex = UBound(frmGlobal.engineData.stage(myIndex).percentArray) Then
                frmGlobal.engineData.stage(myIndex).percentEnd = yValue
            End If

            If movePointIndex = 0 Then
                frmGlobal.engineData.stage(myIndex).percentStart = yValue
            End If

            ' loadData reruns the scaling, so the point's pixel position is recomputed from the
            ' stored value on every move. com.writeStage waits for MouseUp.
            loadData()
        Else

            ' Hover search with the same 10-px test as MouseDown. When several vertices match, the
            ' last one wins.
            hoverFlag = False

            ' compare pointer position with all the vertices
            For i = 0 To UBound(graphData.xData)

                ' check if pointer is close to any point
                If Math.Abs(e.X - graphData.xData(i)) < 10 And Math.Abs(e.Y - graphData.yData(i)) < 10 Then
                    hoverFlag = True
                    hoverPointIndex = i
                End If
            Next i

        End If

        ' update info label
        updateInfoLabel(hoverFlag)

    End Sub

    ''' <summary>
    ''' Sends the stage once per completed drag, and only if a move actually changed data. A plain
    ''' click writes nothing.
    ''' </summary>
    Private Sub frmStage_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseUp

        If newDataFlag Then
            newDataFlag = False
            com.writeStage(myIndex)
        End If

        ' clear the flag to move a point
        movePointFlag = False
        Me.Refresh()

    End Sub

    ''' <summary>
    ''' Nothing is drawn until setup finishes, because DrawGraph relies on the layout and scaling
    ''' that follow Load.
    ''' </summary>
    Private Sub frmStage_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles Me.Paint
        If setupFlag = False Then DrawGraph(e.Graphics)
    End Sub

    ''' <summary>
    ''' Pixel positions depend on the client size, so they are recomputed before the repaint.
    ''' </summary>
    Private Sub frmStage_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' need to do this in case window is resized larger in the x direction
        If setupFlag = False Then
            ScalePlot()
            Me.Refresh()
        End If
    End Sub

    ''' <summary>
    ''' Saves the new bounds once the user finishes resizing, rather than on every intermediate
    ''' Resize.
    ''' </summary>
    Private Sub frmStage_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.ResizeEnd
        ' redraw the plot
        SaveFormPosition()
        Me.Refresh()

    End Sub

    ''' <summary>
    ''' Each call rebuilds the error text from the current sensor enables, one line per problem. It
    ''' repaints only when the live solenoid value or the y limits changed since the previous call.
    ''' </summary>
    Sub updateGraph()


        ' this subroutine sounds like it updates the data on the graph
        ' however, it is mostly used to update texts and information
        ' outside the graph

        ' monitor engine data and display on screen
        Dim s As String = ""
        Dim updateGraphNeededFlag As Boolean

        ' stage ramp display error text
        Select Case frmGlobal.engineData.stage(myIndex).rampType
            Case RAMP_TYPE_MAP
                If frmGlobal.engineData.mapEnable = 0 Then
                    s = "Pressure must be defined for this stage to work!"
                End If
            Case RAMP_TYPE_RPM
                If frmGlobal.engineData.rpmEnable = 0 Then
                    s = "RPM must be defined for this stage to work!"
                End If
            Case RAMP_TYPE_SPEED
                If frmGlobal.engineData.speedEnable = 0 Then
                    s = "Speed must be defined for this stage to work!"
                End If
            ' A time ramp also depends on TPS, so it reports the same TPS message as the TPS ramp.
            Case RAMP_TYPE_TIME
                If frmGlobal.engineData.tpsEnable = 0 Then
                    s = "TPS must be defined for this stage to work!"
                End If
            Case RAMP_TYPE_TPS
                If frmGlobal.engineData.tpsEnable = 0 Then
                    s = "TPS must be defined for this stage to work!"
                End If
            Case RAMP_TYPE_TEMP
                ' The EGT ramp needs both lambdaEnable and useEgtSensorFlag set. Either one being
                ' zero shows the message.
                If frmGlobal.engineData.lambdaEnable = 0 Or frmGlobal.engineData.useEgtSensorFlag = 0 Then
                    s = "EGT must be defined for this stage to work!"
                End If
        End Select

        ' stage first gear lockout error text
        If frmGlobal.engineData.stage(myIndex).firstGearEnable > 0 Then
            If frmGlobal.engineData.rpmEnable = 0 Then
                ' Messages are joined with line breaks, so several problems can appear together in
                ' errorLabel.
                If s <> "" Then s = s & vbCrLf
                s = s & "RPM must be defined for First Gear Lockout to work!"
            End If
        End If

        ' stage one closed loop error text
        If frmGlobal.engineData.stage(myIndex).closedLoopEnable > 0 Then
            If frmGlobal.engineData.lambdaEnable = 0 Then
                If s <> "" Then s = s & vbCrLf
                s = s & "Lambda must be defined for Closed Loop to work!"
            End If
        End If

        ' update error label
        If s <> "" Then
            errorLabel.Visible = True
            errorLabel.Text = s
        Else
            errorLabel.Visible = False
            errorLabel.Text = ""
        End If

        ' check if the stage one curser moved
        updateGraphNeededFlag = False
        ' Comparing against the previous values stops a redraw on every call when nothing visible
        ' has moved.
        If (frmGlobal.realTimeData.solenoidValue(myIndex) <> xCursorOld(0)) Or _
           (graphData.yMin <> yCursorOld(0)) Or _
           (graphData.yMax <> yCursorOld(1)) Then
            updateGraphNeededFlag = True
        End If


        xCursorOld(0) = frmGlobal.realTimeData.solenoidValue(myIndex)
        yCursorOld(0) = graphData.yMin
        yCursorOld(1) = graphData.yMax
        If updateGraphNeededFlag Then
            Me.Refresh()
        End If

    End Sub

    ''' <summary>
    ''' Paints the whole plot: the filled area under the curve, the curve, the grid, the border, the
    ''' vertices, the info label and the live cursor. It works only from the pixel coordinates
    ''' ScalePlot cached.
    ''' </summary>
    Private Sub DrawGraph(ByVal e As Graphics)

        ' this subroutine draws the entire plot with the data being specified in the
        ' data structure Plot2DWindowType with the user defined format in FormatType

        If Single.IsNaN(graphData.xData(0)) Then

        Else

            Me.SuspendLayout()

            If setupFlag = False Then

                ' Vertex circles have radius 7, so each is 14 px across, centred on the point.
                Dim myLineThickness As Integer = 7

                ' local variables for loop that draws the graph
                Dim i, N As Integer

                ' number of data points to plot
                N = UBound(Me.graphData.xData)

                ' draw 2D Graph using available pens and brushes
                e.Clear(Color.Black)

                ' draw the plot background
                Dim gp As New GraphicsPath()
                ' The path follows the curve from the first point to the last, drops to yGrid(0)
                ' (the 0 % line at the bottom of the window) and runs back to the first x.
                ' FillPath closes the shape, shading everything under the curve.
                For i = 0 To N - 1
                    gp.AddLine(graphData.xData(i), Me.graphData.yData(i), Me.graphData.xData(i + 1), Me.graphData.yData(i + 1))
                Next i
                gp.AddLine(graphData.xData(N), Me.graphData.yData(N), Me.graphData.xData(N), Me.graphData.yGrid(0))
                gp.AddLine(graphData.xData(N), Me.graphData.yGrid(0), Me.graphData.xData(0), Me.graphData.yGrid(0))
                e.FillPath(plotFillBrush2, gp)
                gp.Dispose()

                ' draw the lines connecting the vertices
                For i = 0 To N - 1
                    e.DrawLine(plotLinePen, graphData.xData(i), Me.graphData.yData(i), Me.graphData.xData(i + 1), Me.graphData.yData(i + 1))
                    ' A vertical grid line is drawn at every point except the last. When xRaw(20)
                    ' equals xMax, the last point lies on the border's right edge, which the
                    ' border already draws.
                    e.DrawLine(plotGridPen, graphData.xData(i), Me.graphData.windowTop, Me.graphData.xData(i), Me.graphData.windowTop + Me.graphData.windowHeight)
                Next i

                ' draw border around the plot window
                e.DrawRectangle(plotBorderPen, Me.graphData.windowLeft, Me.graphData.windowTop, Me.graphData.windowWidth, Me.graphData.windowHeight)

                ' draw the grids
                For i = 0 To Me.graphData.yGridNum
                    ' Horizontal lines are drawn at yGridNum + 1 levels (11 for 10 divisions),
                    ' spanning from the first point's x to the last point's x.
                    e.DrawLine(plotGridPen, graphData.xData(0), Me.graphData.yGrid(i), Me.graphData.xData(UBound(Me.graphData.xData)), Me.graphData.yGrid(i))
                Next i

                ' draw the vertices
                For i = 0 To N
                    e.FillEllipse(plotFillBrush1, Me.graphData.xData(i) - myLineThickness, Me.graphData.yData(i) - myLineThickness, 2 * myLineThickness, 2 * myLineThickness)
                    e.DrawEllipse(Pens.Black, Me.graphData.xData(i) - myLineThickness, Me.graphData.yData(i) - myLineThickness, 2 * myLineThickness, 2 * myLineThickness)
                Next i

                ' The dragged vertex is redrawn in red over its yellow circle, and the info label
                ' is forced visible for the whole drag.
                If movePointFlag Then
                    e.FillEllipse(Brushes.Red, Me.graphData.xData(movePointIndex) - myLineThickness, Me.graphData.yData(movePointIndex) - myLineThickness, 2 * myLineThickness, 2 * myLineThickness)
                    updateInfoLabel(True)
                Else
                    updateInfoLabel(hoverFlag)

                End If

                ' draw cursor

                ' setup vertical cursor position
                Me.graphData.xCursorRaw(0) = frmGlobal.realTimeData.solenoidValue(Me.myIndex)
                ' Both cursor ends take the live solenoidValue as x, mapped with the same x scale
                ' as the ramp points. The ends span yMin to yMax, giving a full-height vertical
                ' line.
                Me.graphData.yCursorRaw(0) = Me.graphData.yMin
                Me.graphData.yCursorRaw(1) = Me.graphData.yMax

                ' setup horizontal cursor position
                Me.graphData.xCursorRaw(1) = frmGlobal.realTimeData.solenoidValue(Me.myIndex)

                ' convert the cursor data to pixel coordinates
                For i = 0 To 1
                    ' compute x pixel co-ordinate
                    Me.graphData.xCursor(i) = Me.graphData.windowLeft + (Me.graphData.xCursorRaw(i) - Me.graphData.xMin) * Me.graphData.windowWidth / (Me.graphData.xMax - Me.graphData.xMin)

                    ' compute the y pixel co-ordinate
                    Me.graphData.yCursor(i) = Me.graphData.windowTop + Me.graphData.windowHeight - Me.graphData.windowHeight * (Me.graphData.yCursorRaw(i) - Me.graphData.yMin) / (Me.graphData.yMax - Me.graphData.yMin)
                Next i

                ' create triangle for the cursor
                Dim myBrush As New System.Drawing.SolidBrush(Color.Red)
                ' The triangle's tip sits at the top end of the cursor, with its base 8 px higher
                ' and 8 px wide, so it points down onto the plot.
                Dim point0 As New Point(graphData.xCursor(1), graphData.yCursor(1))
                Dim point1 As New Point(graphData.xCursor(1) - 4, graphData.yCursor(1) - 8)
                Dim point2 As New Point(graphData.xCursor(1) + 4, graphData.yCursor(1) - 8)
                Dim myPointArray(2) As Point
                myPointArray(0) = point0
                myPointArray(1) = point1
                myPointArray(2) = point2

                ' The cursor is drawn only for an enabled stage, which matches the mouse handlers
                ' ignoring input when the stage is disabled.
                If frmGlobal.engineData.stage(myIndex).enable > 0 Then
                    e.FillPolygon(myBrush, myPointArray)
                    e.DrawLine(plotCursorPen, Me.graphData.xCursor(0), Me.graphData.yCursor(0), Me.graphData.xCursor(1), Me.graphData.yCursor(1))
                End If
                myBrush.Dispose()
            End If

            Me.ResumeLayout()

        End If

    End Sub

    ''' <summary>
    ''' Shows the ramp value and solenoid percent of the dragged vertex or, when no drag is active,
    ''' of the hovered vertex. flag only controls visibility, so text and position are updated even
    ''' when the label is hidden.
    ''' </summary>
    Private Sub updateInfoLabel(ByVal flag As Boolean)

        ' info label data is shown when user moves over a point - this subroutine updates the 
        ' label text and position

        Dim p As Point
        Dim num As Integer

        If movePointFlag Then
            num = movePointIndex
        Else
            num = hoverPointIndex
        End If

        infoLabel3.Visible = flag

        ' update text
        With frmGlobal.engineData
            ' Both values are converted from engine units. The ramp value uses the current ramp
            ' type's converter and format, and the percent always uses one decimal.
            Dim s As String = rampName & " " & ecuUnitsToRamp(.stage(myIndex).rampArray(num)).ToString(rampFormat) & vbCrLf
            s = s & " Percent " & frmGlobal.ecuUnitsToPercent(.stage(myIndex).percentArray(num)).ToString("F1")
            infoLabel3.Text = s
        End With

        ' update position of label so it points to the cursor
        p = New Point(Me.graphData.xData(num) - infoLabel3.Width / 2, Me.graphData.yData(num) - 15 - infoLabel3.Height)
        ' Centres the label above the vertex with a 15-px gap. For a 40-px label at a point with y
        ' 400, the label's top is 400 − 15 − 40 = 345.
        infoLabel3.Location = p

    End Sub

    ''' <summary>
    ''' Copies the 21 local points into graphData, fixes the axis limits and grid levels in engine
    ''' units, then calls ScalePlot to turn them into pixels.
    ''' </summary>
    Private Sub initGraphData()

        ' this subroutine initializes the graph data, grid and window sizes
        ' it is called by the startup procedure when the window is first opened or reinitialized

        ' init raw data values, buffer the data into the dataStenciledPlot to vertex points
        For i = 0 To UBound(Me.graphData.xRaw)
            Me.graphData.xRaw(i) = myXdata(i)
            Me.graphData.yRaw(i) = myData(i)
        Next i

        ' init plot windows and grid sizes - x limits of the grid are based on the raw data
        Me.graphData.xMin = Me.graphData.xRaw(0)
        ' The x axis spans the first to the last ramp value, so the curve always fills the
        ' window's width. This relies on rampArray ascending, which computeRamp guarantees for
        ' arrays it builds.
        Me.graphData.xMax = Me.graphData.xRaw(UBound(Me.graphData.xRaw))

        ' Y limits of the grid are fixed 0% to 100% percent reference
        Me.graphData.yMin = percentToEcuUnits(0)
        ' The y axis is always 0–100 % in engine units, whatever the data, which lets
        ' leftLabel1/leftLabel2 use fixed text.
        Me.graphData.yMax = percentToEcuUnits(100)

        ' determine the number of grid lines and the grid spacing
        Me.graphData.yGridNum = 10
        ' Splits the y range into ten equal steps: grid i sits at yMin + (yMax − yMin)·i/10, so i
        ' = 5 is the 50 % line.
        For i = 0 To Me.graphData.yGridNum
            Me.graphData.yGridRaw(i) = Me.graphData.yMin + (Me.graphData.yMax - Me.graphData.yMin) / Me.graphData.yGridNum * i
        Next i

        ' scale the graph
        ScalePlot()

    End Sub

    ''' <summary>
    ''' Lays out the four panels that frame the plot, updates the axis labels, calls moveForm, then
    ''' derives the plot rectangle and converts every point and grid level to pixels. It must run
    ''' again whenever the client size or the data changes.
    ''' </summary>
    Private Sub ScalePlot()

        ' this subroutine scales the plot when then plot is initialized, resized
        ' or when the data in the plot is changed
        ' the following rescaling needs to be done since the data size and 
        ' graph window can change

        ' initialize top, left, bottom and right panels
        ' top panel is located along the top of the window
        topPanel.Location = New Point(0, 0)
        ' The 300-px top panel holds the settings frames that moveForm places. The plot itself
        ' starts below it.
        topPanel.Size = New Point(Me.ClientSize.Width, 300)
        Dim ySplit As Single

        ' left panel is for y tick labels
        ySplit = 200
        leftPanel.Location = New Point(0, topPanel.Bottom)
        ' The left panel is 50 px wide and 200 px tall. Its height sets the plot height, and its
        ' right edge sets the plot's left margin.
        leftPanel.Size = New Point(50, ySplit)

        ' right panel is for x tick labels
        rightPanel.Location = New Point(Me.ClientSize.Width - 30, topPanel.Bottom)
        rightPanel.Size = New Point(30, ySplit)

        ' bottom panel is for y and x label names and x value at extreme left and 
        ' right edges of the graph
        ySplit = Me.ClientSize.Height - leftPanel.Bottom
        ' The bottom panel takes the rest of the client height but never less than 50 px, so the x
        ' labels stay visible in a short window.
        If ySplit < 50 Then ySplit = 50
        bottomPanel.Location = New Point(0, leftPanel.Bottom)
        bottomPanel.Size = New Point(Me.ClientSize.Width, ySplit)

        ' update the labels on the bottom - length is elongated based on chart width
        ' should update if window is moved/resized
        bottomLabel1.Text = rampName & " " & rampUnits
        ' Centres the x-axis title between the left and right panels. The end labels show the ramp
        ' start and end values in the current ramp format.
        Dim newX As Single = leftPanel.Right + (rightPanel.Left - leftPanel.Right) / 2 - bottomLabel1.Width / 2
        bottomLabel1.Location = New Point(newX, 10)
        newX = ecuUnitsToRamp(frmGlobal.engineData.stage(myIndex).rampStart)
        bottomLabel2.Text = newX.ToString(rampFormat)
        newX = ecuUnitsToRamp(frmGlobal.engineData.stage(myIndex).rampEnd)
        bottomLabel3.Text = newX.ToString(rampFormat)
        bottomLabel2.Location = New Point(leftPanel.Right, 10)
        bottomLabel3.Location = New Point(rightPanel.Left - bottomLabel3.Width, 10)

        ' set text for the minimum and maximum values
        leftLabel1.Text = "100.0"
        ' The y labels are fixed because the y axis is always 0–100 %.
        leftLabel2.Text = "0.0"
        leftLabel1.Location = New Point(leftPanel.Right - leftLabel1.Width, 5)
        leftLabel2.Location = New Point(leftPanel.Right - leftLabel2.Width, leftPanel.Height - leftLabel2.Height - 5)

        ' compute the window borders
        moveForm()
        ' The plot rectangle sits 10 px inside the panels. For a 590-px client width: top = 300 +
        ' 10 = 310, left = 50 + 10 = 60, height = 200 − 20 = 180, width = (590 − 30) − 50 − 20 =
        ' 490.
        Me.graphData.windowTop = topPanel.Bottom + 10
        Me.graphData.windowLeft = leftPanel.Right + 10
        Me.graphData.windowHeight = leftPanel.Height - 20
        Me.graphData.windowWidth = rightPanel.Left - leftPanel.Right - 20

        ' update the x, y points on the graph
        For i = 0 To UBound(Me.graphData.xRaw)
            ' Maps a ramp value linearly into the plot width. With evenly spaced ramp values and a
            ' 490-px width, point i lands at x = 60 + 24.5·i. xMax must differ from xMin for the
            ' division to give a position.
            Me.graphData.xData(i) = Me.graphData.windowLeft + (Me.graphData.xRaw(i) - Me.graphData.xMin) * Me.graphData.windowWidth / (Me.graphData.xMax - Me.graphData.xMin)
            ' Screen y grows downward, so yMin maps to the bottom edge (310 + 180 = 490) and yMax
            ' to the top edge (310).
            Me.graphData.yData(i) = Me.graphData.windowTop + Me.graphData.windowHeight - Me.graphData.windowHeight * (Me.graphData.yRaw(i) - Me.graphData.yMin) / (Me.graphData.yMax - Me.graphData.yMin)
        Next i

        ' update the grid values
        For i = 0 To Me.graphData.yGridNum
            ' compute y pixel co-ordinates
            Me.graphData.yGrid(i) = Me.graphData.windowTop + Me.graphData.windowHeight - Me.graphData.windowHeight * (Me.graphData.yGridRaw(i) - Me.graphData.yMin) / (Me.graphData.yMax - Me.graphData.yMin)
        Next i
    End Sub

    ''' <summary>
    ''' Draws the y-axis title rotated to read bottom to top.
    ''' </summary>
    Private Sub leftPanel_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles leftPanel.Paint

        ' rotate the text about the center of the vertical axes - with the
        ' text label to appear outside of the graph

        Dim s As String = "Solenoid Percent (%)"

        ' measure the length and width of the string
        Dim sizef As SizeF
        sizef = e.Graphics.MeasureString(s, Me.Font)

        ' compute the rotation for the left panel which contains the ylabel
        Dim N1 As Single = leftPanel.Right - sizef.Height - 20
        ' N1 places the rotated text 20 px plus one text height in from the panel's right edge,
        ' clamped at 0. For example, a 13-px-high font in the 50-px panel gives N1 = 17.
        If N1 < 0 Then N1 = 0
        ' After a −90° rotation the string extends upward from its origin, so starting half its
        ' width below the panel's centre centres it vertically.
        Dim N2 As Single = leftPanel.Height / 2 + sizef.Width / 2
        e.Graphics.TranslateTransform(N1, N2)
        e.Graphics.RotateTransform(-90)
        e.Graphics.DrawString(s, Me.Font, Brushes.Black, 0, 0)
        ' The rotation and translation are undone in reverse order so the panel's Graphics is left
        ' unchanged.
        e.Graphics.RotateTransform(90)
        e.Graphics.TranslateTransform(-N1, -N2)
    End Sub

    ''' <summary>
    ''' Writes the enable only when it really changed, then lets setupEnables check for conflicts
    ''' with other stages.
    ''' </summary>
    Private Sub stageEnable_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles stageEnable.CheckedChanged

        If setupFlag = True Then Exit Sub

        Dim myByte As Byte

        If stageEnable.Checked Then myByte = 1 Else myByte = 0

        If frmGlobal.engineData.stage(myIndex).enable <> myByte Then

            frmGlobal.engineData.stage(myIndex).enable = myByte
            com.writeStage(myIndex)
            ' setupEnables may immediately switch the stage back off if another stage conflicts.
            ' That path writes the corrected value itself.
            setupEnables()

        End If
    End Sub

    ''' <summary>
    ''' Enables or greys out the editing frames and buttons to match the stage enable, first
    ''' rejecting an enable that checkForOtherStages forbids. It refreshes frmData when that form is
    ''' visible, and shows the ramp-time controls only for a time ramp.
    ''' </summary>
    Public Sub setupEnables()

        ' setup enables based on Master Solenoid Enable
        Dim flag As Boolean

        If frmGlobal.engineData.stage(myIndex).enable = 0 Then
            flag = False
        Else
            flag = True
        End If

        If flag Then

            checkForOtherStages()
            If Not okToUseThisStageFlag Then

                ' The stored enable is cleared before Checked is changed. The CheckedChanged event
                ' that follows then finds the value unchanged and does not write a second time.
                frmGlobal.engineData.stage(myIndex).enable = 0
                stageEnable.Checked = False
                com.writeStage(myIndex)
                flag = False
            End If
        End If

        rampFrame.Enabled = flag
        armFrame.Enabled = flag
        firstGearFrame.Enabled = flag
        digitalOutputFrame.Enabled = flag
        SmoothButton.Enabled = flag
        ResetButton.Enabled = flag
        closedLoopFrame.Enabled = flag

        ' update the stage on the other form if it's open
        If frmData.Visible Then
            ' frmData shows stage information too, so it is rebuilt whenever the enable state may
            ' have changed.
            frmData.setupForm()
            frmData.updateDigital()
        End If

        If frmGlobal.engineData.stage(myIndex).rampType = RAMP_TYPE_TIME Then

            ' show ramp time combo box

            rampTimeCombo.Visible = True
            rampTimelabel.Visible = True
        Else

            rampTimeCombo.Visible = False
            rampTimelabel.Visible = False
        End If

    End Sub

    ''' <summary>
    ''' Rebuilds rampArray as evenly spaced steps from rampStart, using a whole-number step of at
    ''' least 1 in engine units, then moves rampEnd onto the last computed value. The array
    ''' therefore always ascends, and the final value can differ from the one entered.
    ''' </summary>
    Private Sub computeRamp()

        ' this subroutine computes the straight line data that goes from data start
        ' to data final

        Dim z As Short
        Dim N As Integer
        Dim R As Single

        N = UBound(frmGlobal.engineData.stage(myIndex).rampArray)

        ' The exact step is the span divided by N = UBound(rampArray). For 1000 to 5000 with N =
        ' 20, R = 200.
        R = (frmGlobal.engineData.stage(myIndex).rampEnd - frmGlobal.engineData.stage(myIndex).rampStart) / N

        ' Converting to Short rounds the step. Any span smaller than N, or a negative span, gives
        ' a step of 1, so 1000 to 1010 with N = 20 becomes 1000 to 1020.
        z = R
        If z < 1 Then z = 1

        For i = 0 To N
            R = z * i
            frmGlobal.engineData.stage(myIndex).rampArray(i) = frmGlobal.engineData.stage(myIndex).rampStart + R
        Next i

        ' update final ramp value
        frmGlobal.engineData.stage(myIndex).rampEnd = frmGlobal.engineData.stage(myIndex).rampArray(UBound(frmGlobal.engineData.stage(myIndex).rampArray))
    End Sub

    ''' <summary>
    ''' Replaces the curve with a straight line from percentStart to percentEnd, takes an undo
    ''' snapshot first, then redraws and writes.
    ''' </summary>
    Private Sub ResetButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ResetButton.Click

        ' set solenoid array to linear ramp based on start and end percentages
        Dim y As Single                                                                     ' offset value 
        Dim N As Integer

        ' find slope between start and end and scale data based on ramp length
        N = UBound(frmGlobal.engineData.stage(myIndex).percentArray)

        ' set undo for reset
        undoSave()

        For i = 0 To N
            ' Point i is start + (end − start)·i/N. For start 0, end 1000 and N = 20, each point
            ' is 50 units above the one before.
            y = (frmGlobal.engineData.stage(myIndex).percentEnd - frmGlobal.engineData.stage(myIndex).percentStart) / N * i
            frmGlobal.engineData.stage(myIndex).percentArray(i) = frmGlobal.engineData.stage(myIndex).percentStart + y
        Next i

        ' update graph
        loadData()

        ' write data to ECU    
        com.writeStage(myIndex)
    End Sub

    ''' <summary>
    ''' Shared handler for the four ramp boxes, told apart by Tag. A change reloads the form and
    ''' writes, and nothing happens when the converted value equals the stored one. Boxes 0 and 1
    ''' move the curve's end points, and boxes 2 and 3 rescale the x axis.
    ''' </summary>
    Private Sub rampTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim ans As Boolean
        Dim myTextIndex As Integer = CInt(CType(sender, MyTextBox).Tag)
        Dim myValue As Single = CType(sender, MyTextBox).myValue
        Dim newValue As Short

        If setupFlag = False Then
            ans = False
            Select Case myTextIndex
                Case 0
                    newValue = percentToEcuUnits(myValue)
                    If frmGlobal.engineData.stage(myIndex).percentStart <> newValue Then
                        frmGlobal.engineData.stage(myIndex).percentStart = newValue
                        ' The start percent is also the first curve point, so both change
                        ' together. Box 1 likewise moves the last point.
                        frmGlobal.engineData.stage(myIndex).percentArray(0) = newValue
                        ans = True
                    End If
                Case 1
                    newValue = percentToEcuUnits(myValue)
                    If frmGlobal.engineData.stage(myIndex).percentEnd <> newValue Then
                        frmGlobal.engineData.stage(myIndex).percentEnd = newValue
                        frmGlobal.engineData.stage(myIndex).percentArray(UBound(frmGlobal.engineData.stage(myIndex).percentArray)) = newValue
                        ans = True
                    End If
                Case 2
                    newValue = rampToEcuUnits(myValue)
                    If frmGlobal.engineData.stage(myIndex).rampStart <> newValue Then
                        frmGlobal.engineData.stage(myIndex).rampStart = newValue
                        ' A new start or end value changes every x position, so the whole
                        ' rampArray is rebuilt.
                        computeRamp()
                        ans = True
                    End If
                Case 3
                    newValue = rampToEcuUnits(myValue)
                    If frmGlobal.engineData.stage(myIndex).rampEnd <> newValue Then
                        frmGlobal.engineData.stage(myIndex).rampEnd = newValue
                        computeRamp()
                        ans = True
                    End If

            End Select

            If ans Then
                loadData()
                com.writeStage(myIndex)
            End If

        End If
    End Sub

    ''' <summary>
    ''' Converts a displayed ramp value into engine units using the converter for the stage's
    ''' current ramp type. RPM passes through unchanged, and an unknown type gives 0. ecuUnitsToRamp
    ''' below is its inverse, so the two must stay paired case by case.
    ''' </summary>
    Private Function rampToEcuUnits(ByVal data As Single) As Short
        Select Case frmGlobal.engineData.stage(myIndex).rampType
            Case RAMP_TYPE_MAP
                rampToEcuUnits = pressureToEcuUnits(data, _
                                frmGlobal.engineData.mapType, _
                                frmGlobal.engineData.mapUnits)
            Case RAMP_TYPE_RPM
                rampToEcuUnits = data
            Case RAMP_TYPE_SPEED
                rampToEcuUnits = speedToEcuUnits(data)
            Case RAMP_TYPE_TIME
                rampToEcuUnits = timeToEcuUnits(data)
            Case RAMP_TYPE_TPS
                rampToEcuUnits = percentToEcuUnits(data)
            Case RAMP_TYPE_TEMP
                rampToEcuUnits = temperatureToEcuUnits(data)
            Case Else
                rampToEcuUnits = 0
        End Select
    End Function

    ''' <summary>
    ''' Inverse of rampToEcuUnits, with the same dispatch on ramp type. The plot labels, the info
    ''' label and the ramp boxes all display values through it.
    ''' </summary>
    Private Function ecuUnitsToRamp(ByVal data As Short) As Single
        Select Case frmGlobal.engineData.stage(myIndex).rampType
            Case RAMP_TYPE_MAP
                ecuUnitsToRamp = ecuUnitsToPressure(data, _
                                frmGlobal.engineData.mapType, _
                                frmGlobal.engineData.mapUnits)
            Case RAMP_TYPE_RPM
                ecuUnitsToRamp = data
            Case RAMP_TYPE_SPEED
                ecuUnitsToRamp = ecuUnitsToSpeed(data)
            Case RAMP_TYPE_TIME
                ecuUnitsToRamp = ecuUnitsToTime(data)
            Case RAMP_TYPE_TPS
                ecuUnitsToRamp = ecuUnitsToPercent(data)
            Case RAMP_TYPE_TEMP
                ecuUnitsToRamp = ecuUnitsToTemperature(data)
            Case Else
                ecuUnitsToRamp = 0
        End Select
    End Function

    ''' <summary>
    ''' Smooths the interior points with weights 1-3-1 over 5, then writes. An undo snapshot is
    ''' taken first, and the button is disabled for a second so repeated clicks cannot stack
    ''' smoothing passes.
    ''' </summary>
    Private Sub SmoothButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SmoothButton.Click

        Dim i As Integer
        Dim N As Integer = UBound(frmGlobal.engineData.stage(myIndex).percentArray)
        Dim data() As Short
        ReDim data(N)
        SmoothButton.Enabled = False

        ' save original data
        undoSave()

        ' Works from a copy so every new value is computed from the original neighbours, not from
        ' points already smoothed in this pass.
        For i = 0 To N
            data(i) = frmGlobal.engineData.stage(myIndex).percentArray(i)
        Next i

        For i = 1 To N - 1
            ' Only points 1 to N−1 change, so both ends stay fixed. For neighbours 100, 200 and
            ' 400, the middle becomes (100 + 600 + 400)/5 = 220.
            frmGlobal.engineData.stage(myIndex).percentArray(i) = (data(i - 1) + 3 * data(i) + data(i + 1)) / 5
        Next i

        ' update graph
        loadData()

        ' update ecu
        com.writeStage(myIndex)

        ' set timer which would disable the smooth button so 
        ' the user wouldn't smooth a set of data a bunch of times
        Timer1.Interval = 1000
        ' Timer1_Tick re-enables the button after 1000 ms and stops the timer, so it fires once.
        Timer1.Enabled = True

    End Sub

    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick

        Timer1.Enabled = False
        SmoothButton.Enabled = True
    End Sub


    ''' <summary>
    ''' The combo index is the frequency type code, written only when it differs.
    ''' </summary>
    Private Sub freqCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles freqCombo.SelectedIndexChanged

        If setupFlag = False Then
            If frmGlobal.engineData.stage(myIndex).solenoidFreqType <> freqCombo.SelectedIndex Then
                frmGlobal.engineData.stage(myIndex).solenoidFreqType = freqCombo.SelectedIndex
                com.writeStage(myIndex)

            End If
        End If
    End Sub

    Private Sub rampTypeCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rampTypeCombo.SelectedIndexChanged
        If setupFlag = False Then
            If frmGlobal.engineData.stage(myIndex).rampType <> rampTypeCombo.SelectedIndex Then
                frmGlobal.engineData.stage(myIndex).rampType = rampTypeCombo.SelectedIndex

                ' A new ramp type makes the old start and end values meaningless, so setDefaults
                ' replaces them and rebuilds the ramp before loadData refreshes labels, limits and
                ' the plot.
                setDefaults()
                loadData()
                com.writeStage(myIndex)

            End If
        End If
    End Sub

    Private Sub firstGearCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles firstGearCombo.SelectedIndexChanged
        If setupFlag = False Then
            If frmGlobal.engineData.stage(myIndex).firstGearResetType <> firstGearCombo.SelectedIndex Then
                frmGlobal.engineData.stage(myIndex).firstGearResetType = firstGearCombo.SelectedIndex
                com.writeStage(myIndex)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Stores the chosen ramp-time behaviour as its combo index and writes it only when it changed.
    ''' </summary>
    Private Sub rampTimeComboSelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs)

        'if this is tps then you need a time ramp

        'if tps <= arm point then

        'If TPS <x% for y seconds then return to x%


        If setupFlag = False Then
            If frmGlobal.engineData.stage(myIndex).rampTimeType <> rampTimeCombo.SelectedIndex Then
                frmGlobal.engineData.stage(myIndex).rampTimeType = rampTimeCombo.SelectedIndex
                com.writeStage(myIndex)

            End If
        End If
    End Sub

    ''' <summary>
    ''' Writes a default start and end for the current ramp type, converted into engine units, and
    ''' rebuilds rampArray. A time ramp also resets rampTimeType. An unknown type gets 0 to 10.
    ''' </summary>
    Private Sub setDefaults()

        ' default values
        System.Diagnostics.Debug.Print("setDefaults")
        Select Case frmGlobal.engineData.stage(myIndex).rampType
            Case RAMP_TYPE_MAP
                frmGlobal.engineData.stage(myIndex).rampStart = pressureToEcuUnits(10, _
                                                                             frmGlobal.engineData.mapType, _
                                                                             frmGlobal.engineData.mapUnits)
                frmGlobal.engineData.stage(myIndex).rampEnd = pressureToEcuUnits(20, _
                                                                           frmGlobal.engineData.mapType, _
                                                                           frmGlobal.engineData.mapUnits)

            Case RAMP_TYPE_RPM
                frmGlobal.engineData.stage(myIndex).rampStart = 1000
                frmGlobal.engineData.stage(myIndex).rampEnd = 5000

            Case RAMP_TYPE_SPEED
                frmGlobal.engineData.stage(myIndex).rampStart = speedToEcuUnits(10)
                frmGlobal.engineData.stage(myIndex).rampEnd = speedToEcuUnits(100)

            Case RAMP_TYPE_TIME
                ' reset time
                frmGlobal.engineData.stage(myIndex).rampStart = timeToEcuUnits(0)
                frmGlobal.engineData.stage(myIndex).rampEnd = timeToEcuUnits(10)
                frmGlobal.engineData.stage(myIndex).rampTimeType = frmGlobal.RAMP_TIME_RESET

            Case RAMP_TYPE_TPS
                ' reset ramp scale
                frmGlobal.engineData.stage(myIndex).rampStart = percentToEcuUnits(50)
                frmGlobal.engineData.stage(myIndex).rampEnd = percentToEcuUnits(100)
            Case RAMP_TYPE_TEMP
                frmGlobal.engineData.stage(myIndex).rampStart = temperatureToEcuUnits(500)
                frmGlobal.engineData.stage(myIndex).rampEnd = temperatureToEcuUnits(1500)
            Case Else
                ' reset ramp scale
                frmGlobal.engineData.stage(myIndex).rampStart = 0
                frmGlobal.engineData.stage(myIndex).rampEnd = 10
        End Select
        ' computeRamp may move rampEnd onto a whole step. The undo history is then cleared, so no
        ' snapshot taken before the change of ramp type can be restored.
        computeRamp()

        ' clear the undo commands
        undoClear()

    End Sub

    ''' <summary>
    ''' Writes the first-gear lockout enable when it changes and refreshes frmData if it is visible.
    ''' </summary>
    Private Sub firstGearCheck_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles firstGearCheck.CheckedChanged
        If setupFlag = False Then

            Dim myByte As Byte
            If firstGearCheck.Checked Then myByte = 1 Else myByte = 0

            If myByte <> frmGlobal.engineData.stage(myIndex).firstGearEnable Then

                frmGlobal.engineData.stage(myIndex).firstGearEnable = myByte
                com.writeStage(myIndex)
                If frmData.Visible Then frmData.setupForm()
            End If
        End If
    End Sub

    Private Sub firstGearTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim myTextIndex As Integer = CInt(CType(sender, MyTextBox).Tag)
        If setupFlag = False Then

            Dim ans As Boolean
            ' The box value is converted to Short before it is compared, so the comparison and the
            ' stored value use the same whole number.
            Dim newValue As Short = firstGearText(myTextIndex).myValue

            ans = False
            Select Case myTextIndex
                Case 0
                    If frmGlobal.engineData.stage(myIndex).firstGearRpm <> newValue Then
                        frmGlobal.engineData.stage(myIndex).firstGearRpm = newValue
                        ans = True
                    End If
                Case 1
                    If frmGlobal.engineData.stage(myIndex).firstGearRpmDrop <> newValue Then
                        frmGlobal.engineData.stage(myIndex).firstGearRpmDrop = newValue
                        ans = True
                    End If
            End Select

            If ans Then
                loadData()
                com.writeStage(myIndex)
            End If

        End If
    End Sub


    ''' <summary>
    ''' The arm type is stored as the combo index in a Byte. The stage is written only on a change,
    ''' and frmData is refreshed if it is visible.
    ''' </summary>
    Private Sub armCombo_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles armCombo.SelectedIndexChanged

        If setupFlag = False Then
            Dim myValue As Byte
            myValue = armCombo.SelectedIndex
            If frmGlobal.engineData.stage(myIndex).armType <> myValue Then
                frmGlobal.engineData.stage(myIndex).armType = myValue
                com.writeStage(myIndex)
                If frmData.Visible Then frmData.setupForm()

            End If
        End If
    End Sub

    Private Sub undoButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles undoButton.Click

        undo()

    End Sub

    ''' <summary>
    ''' Empties the undo ring and disables the Undo button until the next snapshot.
    ''' </summary>
    Private Sub undoClear()

        Dim i As Integer

        undoCounter = 0
        For i = 0 To UBound(undoFlag)
            undoFlag(i) = False
        Next
        undoButton.Enabled = False

    End Sub

    ''' <summary>
    ''' Copies the current curve into slot undoCounter, marks the slot as filled, then advances the
    ''' counter. After the 11th snapshot the counter wraps to slot 0 and overwrites the oldest one.
    ''' The percent array's upper bound must not exceed 20, the last row of undoArray.
    ''' </summary>
    Private Sub undoSave()

        Dim i As Integer

        undoButton.Enabled = True
        undoFlag(undoCounter) = True
        For i = 0 To UBound(frmGlobal.engineData.stage(myIndex).percentArray)
            undoArray(i, undoCounter) = frmGlobal.engineData.stage(myIndex).percentArray(i)
        Next i

        ' set index for next undo
        undoCounter = undoCounter + 1
        If undoCounter > UBound(undoFlag) Then undoCounter = 0
    End Sub

    Private Sub undo()

        Dim i As Integer

        ' Steps back one slot, wrapping from 0 to 10. After three snapshots the counter is 3, so
        ' Undo restores slot 2, the most recent one.
        If undoCounter = 0 Then
            undoCounter = UBound(undoFlag)
        Else
            undoCounter = undoCounter - 1
        End If

        ' Each snapshot is restored at most once, because its flag is cleared here. If the slot is
        ' empty, the curve is left as it is.
        If undoFlag(undoCounter) = True Then
            undoFlag(undoCounter) = False

            For i = 0 To UBound(frmGlobal.engineData.stage(myIndex).percentArray)
                frmGlobal.engineData.stage(myIndex).percentArray(i) = undoArray(i, undoCounter)
            Next i
        End If
        ' The end percents are re-derived from the curve ends, so the percent boxes agree with the
        ' restored data. The stage is reloaded and written even when nothing was restored.
        frmGlobal.engineData.stage(myIndex).percentStart = frmGlobal.engineData.stage(myIndex).percentArray(0)
        frmGlobal.engineData.stage(myIndex).percentEnd = frmGlobal.engineData.stage(myIndex).percentArray(UBound(frmGlobal.engineData.stage(myIndex).percentArray))
        loadData()
        com.writeStage(myIndex)
        Me.Refresh()
    End Sub

    ''' <summary>
    ''' Writes the closed-loop enable when it changes, then reruns setupEnables so the frames follow
    ''' the current enable state.
    ''' </summary>
    Private Sub closedLoopCheck_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles closedLoopCheck.CheckedChanged

        If setupFlag = False Then
            Dim myByte As Byte
            If closedLoopCheck.Checked Then myByte = 1 Else myByte = 0
            If myByte <> frmGlobal.engineData.stage(myIndex).closedLoopEnable Then
                frmGlobal.engineData.stage(myIndex).closedLoopEnable = myByte
                com.writeStage(myIndex)
                setupEnables()
            End If
        End If

    End Sub

    ''' <summary>
    ''' Converts the setpoint from the displayed unit into engine units before comparing, and writes
    ''' only when the value changed.
    ''' </summary>
    Private Sub closedLoopText_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles closedLoopText.LostFocus

        If setupFlag = False Then

            ' read value in lambda or afr units based on units selected

            ' convert to ecu units
            Dim newValue As Short = lambdaToEcuUnits(closedLoopText.myValue, False)

            If frmGlobal.engineData.stage(myIndex).closedLoopSetPoint <> newValue Then
                frmGlobal.engineData.stage(myIndex).closedLoopSetPoint = newValue
                com.writeStage(myIndex)
            End If

        End If
    End Sub

    ''' <summary>
    ''' The digital-output threshold is entered in percent and stored in engine units, and it is
    ''' written only when it changed.
    ''' </summary>
    Private Sub digitalOutputText_LostFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles digitalOutputText.LostFocus
        If setupFlag = False Then

            ' convert to ecu units
            Dim newValue As Short
            newValue = percentToEcuUnits(digitalOutputText.myValue)

            If frmGlobal.engineData.stage(myIndex).digitalOutputPercent <> newValue Then
                frmGlobal.engineData.stage(myIndex).digitalOutputPercent = newValue
                com.writeStage(myIndex)

            End If
        End If
    End Sub

    ''' <summary>
    ''' The sensitivity text is updated even during setup. The value is written only when it differs
    ''' from the stored closedLoopGain.
    ''' </summary>
    Private Sub closedLoopTrackBar_Scroll(ByVal sender As Object, ByVal e As System.EventArgs) Handles closedLoopTrackBar.Scroll
        closedLoopInfo.Text = "Closed Loop Sensitivity " & (closedLoopTrackBar.Value + 1)

        If setupFlag = False Then
            If frmGlobal.engineData.stage(myIndex).closedLoopGain <> closedLoopTrackBar.Value Then
                frmGlobal.engineData.stage(myIndex).closedLoopGain = closedLoopTrackBar.Value
                com.writeStage(myIndex)
            End If
        End If
    End Sub
End Class
