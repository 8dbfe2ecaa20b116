''' <summary>
''' Drives the tuning windows as a user would and checks that each edit reaches the controller of
''' the unit folder. Each test builds a unit with DefaultUnit, starts on it, opens a window from the
''' menus, and edits it with Type, Raise or PerformClick. The matching engineData fields are then
''' cleared before the read routine runs, so the asserted values can only have come back from the
''' controller. Answering records any dialog a click opens; an empty list means none appeared.
''' </summary>
Public Class TuningTests

    ''' <summary>
    ''' Boxes are matched on their Tag at any depth of nesting; First throws when no box carries the
    ''' index.
    ''' </summary>
    Private Shared Function Box(ByVal frame As Control, ByVal index As Integer) As MyTextBox
        Return Controls(Of MyTextBox)(frame).First(Function(b) CInt(b.Tag) = index)
    End Function

    <Fact>
    Public Sub AnInputConfigEditReachesTheControllerAndReadsBack()
        Ui.Run(Sub()
                   Start(DefaultUnit(), "Yes", "Ok")
                   Menu("Tuning/Configuration", "Input Config").PerformClick()
                   Dim config As frmConfig = Forms.frmConfig

                   config.rpmCheck.Checked = True
                   Type(Box(config.rpmFrame, 1), "6500")
                   config.speedUnitsCombo.SelectedIndex = DISPLAY_KPH

                   ' Zeroing these first makes readConfig the only way the edited values can
                   ' return.
                   engineData.rpmEnable = 0
                   engineData.rpmMax = 0
                   engineData.speedUnits = 0
                   Assert.Equal(comStatus.ok, readConfig())
                   Assert.Equal(1, engineData.rpmEnable)
                   Assert.Equal(6500, engineData.rpmMax)
                   Assert.Equal(DISPLAY_KPH, engineData.speedUnits)

                   ' A wheel turn on the closed list at its last item changes nothing; a pick from the
                   ' list opened later stands.
                   Raise(config.speedUnitsCombo, "OnMouseWheel", New MouseEventArgs(MouseButtons.None, 0, 0, 0, -120))
                   ' The pick is made between the open and close events, so it is the list opened
                   ' later that sets the value.
                   Raise(config.speedUnitsCombo, "OnDropDown", EventArgs.Empty)
                   config.speedUnitsCombo.SelectedIndex = DISPLAY_MPH
                   Raise(config.speedUnitsCombo, "OnDropDownClosed", EventArgs.Empty)
                   Assert.Equal(comStatus.ok, readConfig())
                   Assert.Equal(DISPLAY_MPH, engineData.speedUnits)
               End Sub)
    End Sub

    <Fact>
    Public Sub AStageEditReachesThatStageOfTheController()
        Ui.Run(Sub()
                   Start(DefaultUnit(), "Yes", "Ok")
                   Menu("Tuning/Configuration", "Stage 2").PerformClick()
                   ' The Stage 2 menu entry maps to stage index 1 in engineData.
                   Dim stage As frmStage = Main.frmStageTwo
                   Assert.True(stage.Visible)
                   ' Opening the window alone leaves the data marked as unchanged.
                   Assert.False(dataChangedFlag)

                   stage.stageEnable.Checked = True
                   stage.firstGearCheck.Checked = False
                   stage.armCombo.SelectedIndex = ARM_TYPE_DISARM
                   Type(Box(stage.rampFrame, 3), "5000")
                   ' After the reset the ramp runs from 1000 up in steps of 200, so point 10 sits
                   ' at 1000 + 200 × 10 = 3000 RPM.
                   stage.ResetButton.PerformClick()
                   ' Hover over point 10, at 50 %, then drag it up a tenth of the plot's height to 60 %.
                   Dim graph As frmStage.Graph2DType = CType(GetType(frmStage).GetField("graphData", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(stage), frmStage.Graph2DType)
                   Dim x As Integer = CInt(graph.xData(10))
                   Dim y As Integer = CInt(graph.yData(10))
                   Raise(stage, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, x, y, 0))
                   Assert.Equal("RPM 3000" & vbCrLf & " Percent 50.0", stage.infoLabel3.Text)
                   Raise(stage, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
                   ' Screen y grows downward, so subtracting a tenth of the height, rounded down
                   ' by integer division, moves the point up.
                   Raise(stage, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, x, y - graph.windowHeight \ 10, 0))
                   Raise(stage, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, x, y - graph.windowHeight \ 10, 0))

                   ' Fresh 21-entry arrays make readStage(1) refill every point from the
                   ' controller.
                   engineData.stage(1) = New stageType With {.percentArray = New Short(20) {}, .rampArray = New Short(20) {}}
                   Assert.Equal(comStatus.ok, readStage(1))
                   With engineData.stage(1)
                       Assert.Equal(1, .enable)
                       Assert.Equal(0, .firstGearEnable)
                       Assert.Equal(ARM_TYPE_DISARM, .armType)
                       Assert.Equal(Enumerable.Range(0, 21).Select(Function(i) CShort(1000 + 200 * i)), .rampArray)
                       ' Percent values are kept in tenths, so the 60.0 % reached by the drag
                       ' reads 600.
                       Assert.Equal(600, .percentArray(10))
                       Assert.Equal(550, .percentArray(11))
                   End With
                   ' Stage index 0 is untouched, so the edit went only to the stage that was
                   ' opened.
                   Assert.Equal(0, engineData.stage(0).enable)
               End Sub)
    End Sub

    <Fact>
    Public Sub TheClosedLoopStageSendsItsSetPoint()
        Ui.Run(Sub()
                   Start(DefaultUnit(), "Yes", "Ok")
                   Menu("Tuning/Configuration", "AFR Correction Closed Loop").PerformClick()
                   Dim stage As frmStage = Main.frmStageThree

                   stage.stageEnable.Checked = True
                   stage.closedLoopCheck.Checked = True
                   ' The set point is stored in hundredths: typing 0.95 comes back as 95.
                   Type(stage.closedLoopText, "0.95")

                   engineData.stage(2).closedLoopSetPoint = 0
                   Assert.Equal(comStatus.ok, readStage(2))
                   Assert.Equal(1, engineData.stage(2).closedLoopEnable)
                   Assert.Equal(95, engineData.stage(2).closedLoopSetPoint)
               End Sub)
    End Sub

    <Fact>
    Public Sub ASingleStageControllerKeepsStageTwoOff()
        Ui.Run(Sub()
                   ' The unit starts with stage 2 on, so reading 0 afterwards shows the controller
                   ' was changed.
                   Start(DefaultUnit(Sub() engineData.stage(1).enable = 1), "Yes", "Ok")
                   Menu("Tuning/Configuration", "Input Config").PerformClick()

                   Forms.frmConfig.controllerCombo.SelectedIndex = CONTROLLER_TYPE_SINGLE

                   ' With a single-stage controller the menu click opens no dialog and no window.
                   Assert.Empty(Answering(Sub() Menu("Tuning/Configuration", "Stage 2").PerformClick()))
                   Assert.False(Main.frmStageTwo.Visible)
                   engineData.stage(1).enable = 1
                   Assert.Equal(comStatus.ok, readStage(1))
                   Assert.Equal(0, engineData.stage(1).enable)
               End Sub)
    End Sub

    <Fact>
    Public Sub TheExtraWindowShowsTheControllersValuesAndSendsAnEditedOne()
        Ui.Run(Sub()
                   Dim values() As Short = {1500, -250, 300, 4000, 12345}
                   ' The clone keeps the expected array apart from the one placed in engineData.
                   Start(DefaultUnit(Sub() engineData.siExtraS = CType(values.Clone(), Short())), "Yes", "Ok")
                   Menu("Help", "Extra").PerformClick()
                   ' Lets queued window messages run before the boxes are read.
                   Application.DoEvents()

                   Assert.Equal(values.Select(Function(value) value.ToString()), Enumerable.Range(0, 5).Select(Function(i) Box(Forms.frmExtra, i).Text))
                   ' Showing the controller's values does not count as a change.
                   Assert.False(dataChangedFlag)
                   Type(Box(Forms.frmExtra, 2), "-345")

                   ' A new zeroed five-entry array forces readExtra to fetch all five values.
                   ReDim engineData.siExtraS(4)
                   Assert.Equal(comStatus.ok, readExtra())
                   Assert.Equal(New Short() {1500, -250, -345, 4000, 12345}, engineData.siExtraS)
               End Sub)
    End Sub

    <Fact>
    Public Sub SpeedCalibrationCountsThePulsesSinceStartAcrossAWrap()
        Ui.Run(Sub()
                   Dim unit As String = DefaultUnit(Sub() engineData.speedEnable = 1)
                   ' Bytes 40 and 41 hold the counter high byte first: 253 × 256 + 232 = 65000.
                   Readings(unit, 40, 253, 41, 232)
                   Start(unit, "Yes", "Ok")
                   Menu("Tuning/Configuration", "Input Config").PerformClick()
                   Assert.True(WaitFor(Function() realTimeData.speedCounter = 65000))
                   Dim count As String = Nothing

                   Answering(Sub() Forms.frmConfig.SpeedButton.PerformClick(),
                             New Action(Of Form)(Sub(window)
                                                     Dim speed As frmSpeed = CType(window, frmSpeed)
                                                     Press(speed, "Start")
                                                     ' The counter moves on to 0 × 256 + 200 = 200, so
                                                     ' the count across the wrap is 65536 − 65000 + 200 =
                                                     ' 736.
                                                     Readings(unit, 40, 0, 41, 200)
                                                     ' The result of WaitFor is not checked here; the
                                                     ' assertion after the window closes checks the
                                                     ' captured text.
                                                     WaitFor(Function() speed.Label2.Text = "Count 736")
                                                     count = speed.Label2.Text
                                                     Press(speed, "Stop")
                                                     speed.Close()
                                                 End Sub))

                   Assert.Equal("Count 736", count)
               End Sub)
    End Sub

End Class
