''' <summary>
''' Pins down the conversions between display values and the controller's 16-bit units, the byte
''' helpers, and a few rules checked through the running program. Those rules are the readings sync
''' check, the reset of an unknown ramp type, the data window's columns and MyTextBox's limits. The
''' conversion tests call module functions directly, outside Ui.Run, but share engineData with the
''' rest, and the temperature test leaves egtUnits as initTemp sets it.
''' </summary>
Public Class RuleTests

    <Fact>
    Public Sub EcuUnitConversionsClampAndRoundHalvesToEven()
        Assert.Equal(1000, percentToEcuUnits(150))
        Assert.Equal(0, percentToEcuUnits(-5))
        ' In tenths of a percent, 12.35 gives 123.5, rounded to the even 124, and 12.25 gives
        ' 122.5, rounded down to 122.
        Assert.Equal(124, percentToEcuUnits(12.35))
        Assert.Equal(122, percentToEcuUnits(12.25))
        ' Each input lies past its range and gives that conversion's limit; counted in hundredths
        ' of a second, as ecuUnitsToTime(20) = 0.2 shows, 400 s would be 40000, held at 30000.
        Assert.Equal(30000, timeToEcuUnits(400))
        Assert.Equal(3000, speedToEcuUnits(301))
        Assert.Equal(1500, voltsToEcuUnits(20))
        Assert.Equal(3000, lambdaToEcuUnits(40))
        Assert.Equal(0, ratioToEcuUnits(-1))
        Assert.Equal(12.5F, ecuUnitsToPercent(125))
        Assert.Equal(0.2F, ecuUnitsToTime(20))
    End Sub

    <Fact>
    Public Sub PressureFollowsTheSensorAndItsUnits()
        Assert.Equal(1470, pressureToEcuUnits(14.7, MAP_TYPE_GM_1, MAP_UNITS_PSI))
        Assert.Equal(1000, pressureToEcuUnits(100, MAP_TYPE_GM_1, MAP_UNITS_KPA))
        ' GM_1 counts psi in hundredths and kPa in tenths, the user high-pressure sensor whole
        ' kPa; results past ±30000 are held there, as with 400 psi and -4000 kPa.
        Assert.Equal(500, pressureToEcuUnits(500, MAP_TYPE_USER_HIGH_PRESSURE, MAP_UNITS_KPA))
        Assert.Equal(30000, pressureToEcuUnits(400, MAP_TYPE_GM_2, MAP_UNITS_PSI))
        Assert.Equal(-30000, pressureToEcuUnits(-4000, MAP_TYPE_USER, MAP_UNITS_KPA))
        Assert.Equal(14.7F, ecuUnitsToPressure(1470, MAP_TYPE_GM_1, MAP_UNITS_PSI))
        Assert.Equal(100.0F, ecuUnitsToPressure(1000, MAP_TYPE_GM_1, MAP_UNITS_KPA))
        Assert.Equal(14.696, kpa2psi(101.325), 3)
        pickMapCalValues(MAP_TYPE_GM_2, MAP_UNITS_KPA)
        Assert.Equal({280S, 1880S}, {engineData.mapCalLow, engineData.mapCalHigh})
    End Sub

    <Fact>
    Public Sub TemperatureIsKeptInTenthsOfFahrenheit()
        engineData.egtUnits = TEMPERATURE_TYPE_C
        ' 100 °C is 212 °F, kept as 2120 tenths.
        Assert.Equal(2120, temperatureToEcuUnits(100))
        Assert.Equal(100.0, ecuUnitsToTemperature(2120), 3)
        ' The EGT defaults are Fahrenheit whatever the units before.
        initTemp()
        Assert.Equal({22180S, 320S}, {engineData.egtCal_5V, engineData.egtCal_0V})
        Assert.Equal(0, engineData.egtUnits)
        ' In Fahrenheit the input is only scaled by ten, 500 to 5000, and 4000 or -4000 would pass
        ' ±32000, so they are held there.
        Assert.Equal(5000, temperatureToEcuUnits(500))
        Assert.Equal(32000, temperatureToEcuUnits(4000))
        Assert.Equal(-32000, temperatureToEcuUnits(-4000))
    End Sub

    <Fact>
    Public Sub ByteHelpersSplitAndJoinSixteenBitValues()
        Assert.Equal(-2, SignedIntConversion(&HFF, &HFE))
        Assert.Equal(500, SignedIntConversion(1, 244))
        Assert.Equal(65535, unSignedIntConversion(&HFF, &HFF))
        Assert.Equal(New Byte() {&HFF, &HFF}, {HighByteSI(-1), LowbyteSI(-1)})
        ' -300 as 16 bits is 65536 - 300 = 65236, which is &HFED4.
        Assert.Equal(New Byte() {&HFE, &HD4}, {HighByteSI(-300), LowbyteSI(-300)})
        Assert.Equal(New Byte() {&H12, &H34}, {HighByteUI(&H1234), LowByteUI(&H1234)})
        Assert.Equal("0A", hex1(10))
        Assert.Equal("05", padZeros(5, 2))
        ' padZeros only pads: 123 keeps its three digits with a width of 2.
        Assert.Equal("123", padZeros(123, 2))
    End Sub

    <Fact>
    Public Sub AReadingsFrameWithoutItsTailIsRefusedAndTheConnectionDropped()
        Ui.Run(Sub()
                   Dim unit As String = DefaultUnit()
                   Start(unit, "Yes", "Ok")
                   ' Byte 63 set to 0 takes the final "P" off the frame's tail.
                   Readings(unit, 2, 11, 3, 184, 63, 0)

                   Assert.Equal({"Invalid Sync:", "Controller connection lost!"}, Answering(Sub() WaitFor(Function() Not ecuOnline), "Ok", "Ok"))
                   Assert.Equal("Offline", Status()(0).Text.Trim())
               End Sub)
    End Sub

    <Fact>
    Public Sub AnUnknownRampTypeIsResetAndWrittenBack()
        Ui.Run(Sub()
                   Start(DefaultUnit(Sub() engineData.stage(0).rampType = 9), "Yes", "Ok")

                   Assert.Equal(RAMP_TYPE_RPM, engineData.stage(0).rampType)
                   engineData.stage(0).rampType = 9
                   Assert.Equal(comStatus.ok, readStage(0))
                   ' Stage 0 read again from the unit gives RPM, not the 9 it was made with, so
                   ' the reset value was written back to the controller.
                   Assert.Equal(RAMP_TYPE_RPM, engineData.stage(0).rampType)
               End Sub)
    End Sub

    <Fact>
    Public Sub TheDataWindowHasTwoColumnsForEveryThreeShownValues()
        Ui.Run(Sub()
                   Start(Path.Combine(NewFolder(), "unplugged"), "Yes", "Ok")
                   Menu("Display", "Data Window").PerformClick()
                   Dim grid As DataGridView = Controls(Of DataGridView)(Forms.frmData).First()
                   Assert.Equal(0, grid.ColumnCount)
                   Assert.False(grid.Visible)

                   engineData.stage(0).enable = 1
                   engineData.rpmEnable = 1
                   engineData.tpsEnable = 1
                   engineData.mapEnable = 1
                   engineData.speedEnable = 1
                   Forms.frmData.setupForm()

                   Assert.Equal(6, grid.ColumnCount)
                   Assert.True(grid.Visible)

                   ' All three stages, as a file or a controller may hold them, and four sensors.
                   engineData.stage(1).enable = 1
                   engineData.stage(2).enable = 1
                   Forms.frmData.setupForm()
                   Assert.Equal(10, grid.ColumnCount)
               End Sub)
    End Sub

    <Fact>
    Public Sub ANumberBoxKeepsItsValueWithinItsLimits()
        Ui.Run(Sub()
                   Dim box As New MyTextBox With {.myMinValue = 5, .myMaxValue = 100}

                   Type(box, "250")
                   Assert.Equal(100, box.myValue)
                   Assert.Equal("100.0", box.Text)
                   Type(box, "abc")
                   ' Text that isn't a number gives the minimum, 5, not the 100 the box held
                   ' before.
                   Assert.Equal(5, box.myValue)
               End Sub)
    End Sub

End Class
