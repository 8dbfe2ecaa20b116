''' <summary>
''' Shows and edits the sensor input settings held in the shared engineData record: controller type,
''' RPM, MAP pressure, throttle position, vehicle speed, and one frame that carries either a
''' lambda/AFR or an EGT input. The constructor builds the boxes, labels and combo items in
''' setupForm, which ends by calling loadData to turn the stored ECU units into display values.
''' setupWindow later restores the saved placement, lays everything out in moveForm and reloads.
''' Each edit handler converts the entry back to ECU units, stores it only when it differs, then
''' calls loadData and com.writeConfig. While setupFlag is True, the check, combo and text handlers,
''' moveForm and the frmMain notice in updateUnits do nothing, and setupEnables with updateUnits
''' keeps enabled, visible and unit-label state in step with engineData.
''' </summary>
Public Class frmConfig

    ''' <summary>
    ''' Index of this form's entry in the shared saveWindow array, taken from frmConfigWindowNumber
    ''' in the constructor and used for every saved position, size, state and open flag.
    ''' </summary>
    Private windowNumber As Integer
    ''' <summary>
    ''' True only while the constructor runs, so the values that setupForm and loadData push into
    ''' the controls raise no writes to the controller.
    ''' </summary>
    Private setupFlag As Boolean
    ''' <summary>
    ''' Five MAP boxes: 0 and 1 are the calibration pressures, 2 and 3 the disable limits, 4 the
    ''' ignore time. Each box's Tag equals its index and picks the field in mapTextLostFocus.
    ''' </summary>
    Private mapText(4) As MyTextBox
    ''' <summary>
    ''' Twice the box count: 0 to 4 caption the rows and 5 to 9 are unit labels placed right of box
    ''' i-5, a pairing that moveForm and updateUnits depend on.
    ''' </summary>
    Private mapLabel(9) As Label
    ''' <summary>
    ''' Throttle boxes: closed voltage, open voltage, arm percentage, ignore time, in Tag order.
    ''' </summary>
    Private tpsText(3) As MyTextBox
    ''' <summary>
    ''' Labels 0 to 3 caption the throttle rows; 4 to 7 are their unit labels (volts, volts, %,
    ''' sec).
    ''' </summary>
    Private tpsLabel(7) As Label
    ''' <summary>
    ''' RPM boxes: lower limit, upper limit, ignore time; labels 3 to 5 of rpmLabel are their units.
    ''' </summary>
    Private rpmText(2) As MyTextBox
    Private rpmLabel(5) As Label
    ''' <summary>
    ''' Lambda boxes: value at 5 volts, value at 0 volts, lower limit, upper limit, ignore time.
    ''' </summary>
    Private lambdaText(4) As MyTextBox
    Private lambdaLabel(9) As Label
    ''' <summary>
    ''' Radio 0 selects the lambda/AFR input and radio 1 the EGT input, mirroring useEgtSensorFlag 0
    ''' and nonzero; both are shown only when useEgtFlag is True.
    ''' </summary>
    Private myRadioButton(1) As RadioButton
    ''' <summary>
    ''' Speed boxes: pulses per mile, lower limit, upper limit, ignore time; speedLabel 4 to 7 are
    ''' their unit labels.
    ''' </summary>
    Private speedText(3) As MyTextBox
    Private speedLabel(7) As Label
    ''' <summary>
    ''' Layout sizes used when the controls are created and by moveForm; every frame is frameWidth
    ''' wide.
    ''' </summary>
    Private textBoxWidth = 60
    Private frameWidth = 280
    Private comboWidth = 150
    ''' <summary>
    ''' Text column: 280 - 60 - 10 = 210. moveForm places boxes at textLeft - textLeftOffset, which
    ''' is 160, leaving room for the unit label after each box.
    ''' </summary>
    Private textLeft = frameWidth - textBoxWidth - 10
    Private textLeftOffset = 50
    ''' <summary>
    ''' Combo column: 280 - 150 - 10 = 120, so a comboWidth combo ends 10 short of the frame's right
    ''' edge.
    ''' </summary>
    Private comboLeft = frameWidth - comboWidth - 10
    ''' <summary>
    ''' The temperature controls are created in code, not by the designer, and share lambdaFrame
    ''' with the lambda rows.
    ''' </summary>
    Private tempUnitLabel As Label
    Private tempUnitCombo As MyComboBox
    ''' <summary>
    ''' Captions 0 to 4 and unit labels 5 to 9 for the five temperature boxes, the same pairing as
    ''' the other groups.
    ''' </summary>
    Private tempLabel(9) As Label
    Private tempText(4) As MyTextBox
    ''' <summary>
    ''' Codes held in engineData.lambdaFuelType, which pickLambdaFuelTypeFactor sets to the item's
    ''' position in lambdaFuelTypeArrayMaster; fixLambda maps each code to its scaling factor.
    ''' </summary>
    Const LAMBDA_FUEL_TYPE_GASOLINE As Integer = 0
    Const LAMBDA_FUEL_TYPE_LPG As Integer = 1
    Const LAMBDA_FUEL_TYPE_METHANOL As Integer = 2
    Const LAMBDA_FUEL_TYPE_CNG As Integer = 3
    Const LAMBDA_FUEL_TYPE_E100 As Integer = 4
    Const LAMBDA_FUEL_TYPE_E90 As Integer = 5
    Const LAMBDA_FUEL_TYPE_E85 As Integer = 6
    Const LAMBDA_FUEL_TYPE_E70 As Integer = 7

    Public Sub New()
        ' Set before InitializeComponent, so any change event raised while the controls are built
        ' and filled returns at once.
        setupFlag = True
        ' This call is required by the Windows Form Designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        Me.Text = "Input Config"
        windowNumber = frmConfigWindowNumber

        Me.MaximizeBox = False
        Me.MinimizeBox = False
        ' Manual start position lets setupWindow place the form from the saved top and left.
        Me.StartPosition = FormStartPosition.Manual

        setupForm()
        ' Cleared only after setupForm's final loadData has copied engineData into the controls;
        ' from here on, control changes count as user edits.
        setupFlag = False

    End Sub
    ''' <summary>
    ''' Copies engineData into every control, converting ECU units to display values, formats each
    ''' box with its myFormat, then refreshes enables and unit labels. Runs after every accepted
    ''' edit and from setupWindow. After setup, the combo and check assignments below can raise
    ''' change events; the check, units and RPM multiplier handlers then compare with engineData,
    ''' find the same value and write nothing.
    ''' </summary>
    Public Sub loadData()
        Dim i As Integer
        ' The multiplier and fuel type combos are matched by item text from the master arrays, not
        ' by index, because their item lists come from other arrays.
        pickRpmMultIndex()
        pickLambdaFuelTypeIndex()

        ' These codes are used directly as indexes, so each must be a valid position in its
        ' combo's item list.
        lambdaUnitsCombo.SelectedIndex = engineData.lambdaUnits
        mapUnitsCombo.SelectedIndex = engineData.mapUnits
        mapCombo.SelectedIndex = engineData.mapType
        speedUnitsCombo.SelectedIndex = engineData.speedUnits
        controllerCombo.SelectedIndex = engineData.controllerType

        ' Stored values are ECU units and the boxes hold display units; myValue is the number that
        ' the LostFocus handlers later convert back.
        tpsText(0).myValue = ecuUnitsToVolts(engineData.tpsClosedVoltage)
        tpsText(1).myValue = ecuUnitsToVolts(engineData.tpsOpenVoltage)
        tpsText(2).myValue = ecuUnitsToPercent(engineData.tpsArmPercent)
        tpsText(3).myValue = ecuUnitsToTime(engineData.tpsTimeOut)

        rpmText(0).myValue = engineData.rpmMin
        rpmText(1).myValue = engineData.rpmMax
        rpmText(2).myValue = ecuUnitsToTime(engineData.rpmTimeOut)

        ' MAP values are converted with both the sensor type and the units, so the same stored
        ' number shows differently after either combo changes.
        mapText(0).myValue = ecuUnitsToPressure(engineData.mapCalLow, engineData.mapType, engineData.mapUnits)
        mapText(1).myValue = ecuUnitsToPressure(engineData.mapCalHigh, engineData.mapType, engineData.mapUnits)
        mapText(2).myValue = ecuUnitsToPressure(engineData.mapRangeLow, engineData.mapType, engineData.mapUnits)
        mapText(3).myValue = ecuUnitsToPressure(engineData.mapRangeHigh, engineData.mapType, engineData.mapUnits)
        mapText(4).myValue = ecuUnitsToTime(engineData.mapTimeOut)

        speedText(0).myValue = engineData.speedPulsesPerMile
        speedText(1).myValue = ecuUnitsToSpeed(engineData.speedMin)
        speedText(2).myValue = ecuUnitsToSpeed(engineData.speedMax)
        speedText(3).myValue = ecuUnitsToTime(engineData.speedTimeOut)

        ' The False argument matches the one lambdaTextLostFocus passes, so display and store use
        ' the same conversion.
        lambdaText(0).myValue = ecuUnitsToLambda(engineData.lambdaCal_5V, False)
        lambdaText(1).myValue = ecuUnitsToLambda(engineData.lambdaCal_0V, False)
        lambdaText(2).myValue = ecuUnitsToLambda(engineData.lambdaRangeLow, False)
        lambdaText(3).myValue = ecuUnitsToLambda(engineData.lambdaRangeHigh, False)
        lambdaText(4).myValue = ecuUnitsToTime(engineData.lambdaTimeOut)

        For i = 0 To UBound(tpsText)
            tpsText(i).Text = Format(tpsText(i).myValue, tpsText(i).myFormat)
        Next
        For i = 0 To UBound(rpmText)
            rpmText(i).Text = Format(rpmText(i).myValue, rpmText(i).myFormat)
        Next

        ' Format and limits of MAP rows 0 to 3 depend on the current type and units, so they are
        ' reset before those boxes are formatted below.
        setupMapRanges()
        For i = 0 To UBound(mapText)
            mapText(i).Text = Format(mapText(i).myValue, mapText(i).myFormat)
        Next
        For i = 0 To UBound(speedText)
            speedText(i).Text = Format(speedText(i).myValue, speedText(i).myFormat)
        Next
        For i = 0 To UBound(lambdaText)
            lambdaText(i).Text = Format(lambdaText(i).myValue, lambdaText(i).myFormat)
        Next

        ' After setup, a change here raises CheckedChanged; the handler finds the same 0/1 already
        ' stored, so only setupEnables runs.
        If engineData.rpmEnable > 0 Then
            rpmCheck.Checked = True
        Else
            rpmCheck.Checked = False
        End If
        If engineData.tpsEnable > 0 Then
            tpsCheck.Checked = True
        Else
            tpsCheck.Checked = False
        End If
        If engineData.mapEnable > 0 Then
            mapCheck.Checked = True
        Else
            mapCheck.Checked = False
        End If
        If engineData.speedEnable > 0 Then
            speedCheck.Checked = True
        Else
            speedCheck.Checked = False
        End If
        If engineData.lambdaEnable > 0 Then
            lambdaCheck.Checked = True
        Else
            lambdaCheck.Checked = False
        End If

        ' useEgtSensorFlag 0 selects the lambda radio; any other value selects EGT.
        If engineData.useEgtSensorFlag = 0 Then
            myRadioButton(0).Checked = True
            myRadioButton(1).Checked = False
        Else
            myRadioButton(0).Checked = False
            myRadioButton(1).Checked = True
        End If
        ' Index 0 is degrees F and 1 degrees C, matching the items added in setupForm and the
        ' labels picked in updateUnits.
        tempUnitCombo.SelectedIndex = engineData.egtUnits

        tempText(0).myValue = ecuUnitsToTemperature(engineData.egtCal_5V)
        tempText(1).myValue = ecuUnitsToTemperature(engineData.egtCal_0V)
        tempText(2).myValue = ecuUnitsToTemperature(engineData.egtRangeLow)
        tempText(3).myValue = ecuUnitsToTemperature(engineData.egtRangeHigh)
        tempText(4).myValue = ecuUnitsToTime(engineData.egtTimeOut)

        For i = 0 To UBound(tempText)
            tempText(i).Text = Format(tempText(i).myValue, tempText(i).myFormat)
        Next

        ' updateUnits runs after setupEnables, so its enable settings for MAP rows 0 and 1 and
        ' unit labels 5 and 6 are the ones left when loadData returns.
        setupEnables()
        updateUnits()
    End Sub
    ''' <summary>
    ''' Calls updateUnitStrings first, then copies realTimeData's unit strings and the temperature
    ''' unit into the unit labels, and re-applies mapEnable to the MAP calibration rows.
    ''' </summary>
    Public Sub updateUnits()
        Dim enableFlag As Boolean

        updateUnitStrings()

        ' Labels 5 to 8 sit beside MAP rows 0 to 3, all pressures; label 9 keeps sec for the
        ' ignore time.
        mapLabel(5).Text = realTimeData.map.unitStr
        mapLabel(6).Text = realTimeData.map.unitStr
        mapLabel(7).Text = realTimeData.map.unitStr
        mapLabel(8).Text = realTimeData.map.unitStr
        If engineData.mapEnable > 0 Then
            enableFlag = True
        Else
            enableFlag = False
        End If
        ' Only rows 0 and 1 and their unit labels follow mapEnable here; setupEnables also turns
        ' them off for the GM sensor types.
        mapText(0).Enabled = enableFlag
        mapLabel(0).Enabled = enableFlag
        mapText(1).Enabled = enableFlag
        mapLabel(1).Enabled = enableFlag
        mapLabel(5).Enabled = enableFlag
        mapLabel(6).Enabled = enableFlag

        ' Speed labels 5 and 6 belong to the limit rows; label 4, beside pulses per mile, was set
        ' empty in setupForm.
        speedLabel(5).Text = realTimeData.speed.unitStr
        speedLabel(6).Text = realTimeData.speed.unitStr
        ' Lambda labels 7 and 8 belong to the range rows; 5 and 6, beside the calibration rows,
        ' keep the fixed text lambda.
        lambdaLabel(7).Text = realTimeData.lambda.unitStr
        lambdaLabel(8).Text = realTimeData.lambda.unitStr
        ' egtUnits 0 shows Fahrenheit and any other value Celsius, following tempUnitCombo's item
        ' order.
        If engineData.egtUnits = 0 Then
            tempLabel(5).Text = myDegChar & "F"
            tempLabel(6).Text = myDegChar & "F"
            tempLabel(7).Text = myDegChar & "F"
            tempLabel(8).Text = myDegChar & "F"
        Else
            tempLabel(5).Text = myDegChar & "C"
            tempLabel(6).Text = myDegChar & "C"
            tempLabel(7).Text = myDegChar & "C"
            tempLabel(8).Text = myDegChar & "C"
        End If
        tempLabel(9).Text = "Sec"

        ' frmMain is told only after construction, because the constructor reaches this method
        ' through setupForm and loadData.
        If setupFlag = False Then
            frmMain.updateStageUnits()
        End If
    End Sub
    ''' <summary>
    ''' Rewrites the live readout line at the foot of each enabled sensor frame from realTimeData
    ''' and hides it for disabled sensors; it only reads data and changes no setting.
    ''' </summary>
    Public Sub updateRealTime()
        If engineData.rpmEnable > 0 Then
            ' The RPM line has no unit string appended, unlike the other readouts.
            rpmValueLabel.Text = "Current RPM " & Format(realTimeData.rpm.cal, realTimeData.rpm.formatStr)
            rpmValueLabel.Visible = True
        Else
            rpmValueLabel.Visible = False
        End If
        If engineData.speedEnable > 0 Then
            speedValueLabel.Visible = True
            speedValueLabel.Text = "Current speed " & Format(realTimeData.speed.cal, realTimeData.speed.formatStr) & " " & realTimeData.speed.unitStr
        Else
            speedValueLabel.Visible = False
        End If
        If engineData.mapEnable > 0 Then
            mapValueLabel.Visible = True
            ' The pressure, throttle and lambda lines also show the raw sensor voltage with format
            ' F2, so 2.049 volts reads 2.05.
            mapValueLabel.Text = "Current Pressure " & Format(realTimeData.map.cal, realTimeData.map.formatStr) & " " & realTimeData.map.unitStr _
                & "  ( " & Format(realTimeData.map.volts, "F2") & " Volts )"
        Else
            mapValueLabel.Visible = False
        End If
        If engineData.tpsEnable > 0 Then
            tpsValueLabel.Visible = True
            tpsValueLabel.Text = "Current TPS " & Format(realTimeData.tps.cal, realTimeData.tps.formatStr) & " " & realTimeData.tps.unitStr _
                 & "  ( " & Format(realTimeData.tps.volts, "F2") & " Volts )"
        Else
            tpsValueLabel.Visible = False
        End If
        If engineData.lambdaEnable > 0 Then
            lambdaValueLabel.Visible = True
            ' The lambda frame carries either sensor, so with useEgtSensorFlag set its readout
            ' reports the EGT values instead.
            If engineData.useEgtSensorFlag > 0 Then
                lambdaValueLabel.Text = "Current EGT " & Format(realTimeData.egt.cal, realTimeData.egt.formatStr) & " " & realTimeData.egt.unitStr _
                       & "  ( " & Format(realTimeData.egt.volts, "F2") & " Volts )"
            Else
                lambdaValueLabel.Text = "Current lambda " & Format(realTimeData.lambda.cal, realTimeData.lambda.formatStr) & " " & realTimeData.lambda.unitStr _
                    & "  ( " & Format(realTimeData.lambda.volts, "F2") & " Volts )"
            End If


        Else

            lambdaValueLabel.Visible = False
        End If

    End Sub
    ''' <summary>
    ''' Creates the label, box and radio arrays inside their frames, attaches the handlers, and sets
    ''' each box's format and min/max. It fills the combos from the global item arrays, sets the
    ''' fixed captions, and finally loads engineData. Positions are left to moveForm.
    ''' </summary>
    Private Sub setupForm()
        Dim i As Integer

        'tps stuff

        For i = 0 To UBound(tpsLabel)
            tpsLabel(i) = New Label
            tpsFrame.Controls.Add(tpsLabel(i))
            With tpsLabel(i)
                .AutoSize = True
            End With
        Next
        For i = 0 To UBound(tpsText)
            tpsText(i) = New MyTextBox
            tpsFrame.Controls.Add(tpsText(i))
            With tpsText(i)
                ' Tag holds the row index that tpsTextLostFocus reads to choose which field to
                ' update; every group of boxes uses its Tag the same way.
                .Tag = i
                .Width = textBoxWidth
                .TextAlign = HorizontalAlignment.Center
                ' Handled on LostFocus, so conversion and the controller write happen once, when
                ' the user leaves the box, not on each keystroke.
                AddHandler tpsText(i).LostFocus, AddressOf tpsTextLostFocus

            End With
        Next
        ' Throttle limits: voltages 0 to 5 with two decimals, arm percentage 50 to 100 with one,
        ' ignore time 0 to 2 with two.
        With tpsText(0)
            .myFormat = "F2"
            .myMaxValue = 5
            .myMinValue = 0
        End With
        With tpsText(1)
            .myFormat = "F2"
            .myMaxValue = 5
            .myMinValue = 0
        End With
        With tpsText(2)
            .myFormat = "F1"
            .myMaxValue = 100
            .myMinValue = 50
        End With
        With tpsText(3)
            .myFormat = "F2"
            .myMaxValue = 2
            .myMinValue = 0
        End With
        'map stuff
        For i = 0 To UBound(mapLabel)
            mapLabel(i) = New Label
            mapFrame.Controls.Add(mapLabel(i))
            With mapLabel(i)
                .AutoSize = True
            End With
        Next
        For i = 0 To UBound(mapText)
            mapText(i) = New MyTextBox
            mapFrame.Controls.Add(mapText(i))
            With mapText(i)
                .Tag = i
                .Width = textBoxWidth
                .TextAlign = HorizontalAlignment.Center
                AddHandler mapText(i).LostFocus, AddressOf mapTextLostFocus
            End With
        Next
        ' MAP rows 0 to 3 take their format and limits from the current type and units; only row
        ' 4, the ignore time, is fixed here.
        setupMapRanges()
        With mapText(4)
            .myFormat = "F2"
            .myMaxValue = 2
            .myMinValue = 0
        End With

        With mapUnitsCombo
            .Items.Clear()
            .MyFormatFlag = TextFormatFlags.HorizontalCenter

            ' Items come straight from shared arrays, so a combo index equals the stored code, as
            ' loadData and the units handler assume.
            For i = 0 To UBound(mapUnitsTypeArray)
                .Items.Add(mapUnitsTypeArray(i))
            Next
            .Width = comboWidth
            AddHandler .SelectedIndexChanged, AddressOf mapUnitsComboSelectedIndexChanged
        End With
        With mapCombo
            .Items.Clear()
            .MyFormatFlag = TextFormatFlags.HorizontalCenter

            For i = 0 To UBound(mapSensorArray)
                .Items.Add(mapSensorArray(i))
            Next
            ' The sensor combo spans the frame less 20 (260 with frameWidth 280) because moveForm
            ' gives it a row of its own.
            .Width = frameWidth - 20
            AddHandler .SelectedIndexChanged, AddressOf mapComboSelectedIndexChanged
        End With

        For i = 0 To UBound(rpmLabel)
            rpmLabel(i) = New Label
            rpmFrame.Controls.Add(rpmLabel(i))
            With rpmLabel(i)
                .AutoSize = True
            End With
        Next
        For i = 0 To UBound(rpmText)
            rpmText(i) = New MyTextBox
            rpmFrame.Controls.Add(rpmText(i))
            With rpmText(i)
                .Tag = i
                .Width = textBoxWidth
                .TextAlign = HorizontalAlignment.Center
                AddHandler rpmText(i).LostFocus, AddressOf rpmTextLostFocus

            End With
        Next
        ' RPM limits of 0 to 25000 lie within the Short range that rpmTextLostFocus converts to
        ' with CShort.
        With rpmText(0)
            .myFormat = "F0"
            .myMaxValue = 25000
            .myMinValue = 0
        End With
        With rpmText(1)
            .myFormat = "F0"
            .myMaxValue = 25000
            .myMinValue = 0
        End With
        With rpmText(2)
            .myFormat = "F2"
            .myMaxValue = 2
            .myMinValue = 0
        End With

        With rpmMultCombo
            .Items.Clear()
            .MyFormatFlag = TextFormatFlags.HorizontalCenter

            ' The visible list is rpmMultArray, while stored indexes refer to rpmMultArrayMaster;
            ' pickRpmMultFactor and pickRpmMultIndex match the two by text.
            For i = 0 To UBound(rpmMultArray)
                .Items.Add(rpmMultArray(i))
            Next
            .Width = comboWidth
            AddHandler .SelectedIndexChanged, AddressOf rpmMultComboSelectedIndexChanged
        End With

        For i = 0 To UBound(speedLabel)
            speedLabel(i) = New Label
            speedFrame.Controls.Add(speedLabel(i))
            With speedLabel(i)
                .AutoSize = True
            End With
        Next
        For i = 0 To UBound(speedText)
            speedText(i) = New MyTextBox
            speedFrame.Controls.Add(speedText(i))
            With speedText(i)
                .Tag = i
                .Width = textBoxWidth
                .TextAlign = HorizontalAlignment.Center
                AddHandler speedText(i).LostFocus, AddressOf speedTextLostFocus
            End With
        Next
        ' Pulses per mile are whole numbers from 0 to 10000 and are stored as a Short without unit
        ' conversion.
        With speedText(0)
            .myFormat = "F0"
            .myMinValue = 0
            .myMaxValue = 10000
        End With
        With speedText(1)
            .myFormat = "F0"
            .myMaxValue = 300
            .myMinValue = 0
        End With
        With speedText(2)
            .myFormat = "F0"
            .myMaxValue = 300
            .myMinValue = 0
        End With
        With speedText(3)
            .myFormat = "F2"
            .myMaxValue = 2
            .myMinValue = 0
        End With

        With speedUnitsCombo
            .Items.Clear()
            .MyFormatFlag = TextFormatFlags.HorizontalCenter

            For i = 0 To UBound(speedUnitsTypeArray)
                .Items.Add(speedUnitsTypeArray(i))
            Next
            .Width = comboWidth
            AddHandler .SelectedIndexChanged, AddressOf speedUnitsComboSelectedIndexChanged
        End With

        'can controller
        With controllerCombo
            .Items.Clear()
            .MyFormatFlag = TextFormatFlags.HorizontalCenter

            For i = 0 To UBound(controllerTypeArray)
                .Items.Add(controllerTypeArray(i))
            Next
            .Width = comboWidth
            AddHandler .SelectedIndexChanged, AddressOf controllerComboSelectedIndexChanged
        End With

        For i = 0 To UBound(lambdaLabel)
            lambdaLabel(i) = New Label
            lambdaFrame.Controls.Add(lambdaLabel(i))
            With lambdaLabel(i)
                .AutoSize = True
            End With
        Next
        For i = 0 To UBound(lambdaText)
            lambdaText(i) = New MyTextBox
            lambdaFrame.Controls.Add(lambdaText(i))
            With lambdaText(i)
                .Tag = i
                .Width = textBoxWidth
                .TextAlign = HorizontalAlignment.Center
                AddHandler lambdaText(i).LostFocus, AddressOf lambdaTextLostFocus
            End With
        Next

        ' Both radios sit in lambdaFrame, so WinForms treats them as one group and checking one
        ' clears the other.
        For i = 0 To UBound(myRadioButton)
            myRadioButton(i) = New RadioButton
            lambdaFrame.Controls.Add(myRadioButton(i))
            With myRadioButton(i)
                .Tag = i
                .Width = 100
                AddHandler myRadioButton(i).Click, AddressOf myRadioButtonClick
            End With
        Next

        myRadioButton(0).Text = "Lambda/AFR"
        myRadioButton(1).Text = "EGT"
        ' Hidden unless useEgtFlag is True; moveForm then starts the units row directly under the
        ' check box.
        myRadioButton(0).Visible = useEgtFlag
        myRadioButton(1).Visible = useEgtFlag


        With lambdaText(0)
            .myFormat = "F2"
            .myMaxValue = 3
            .myMinValue = 0
        End With
        With lambdaText(1)
            .myFormat = "F2"
            .myMaxValue = 3
            .myMinValue = 0
        End With
        ' Range rows accept 0 to 30, ten times the calibration rows' limit of 3; fixLambda
        ' rescales the stored range values when the display units change.
        With lambdaText(2)
            .myFormat = "F2"
            .myMaxValue = 30
            .myMinValue = 0
        End With
        With lambdaText(3)
            .myFormat = "F2"
            .myMaxValue = 30
            .myMinValue = 0
        End With
        With lambdaText(4)
            .myFormat = "F2"
            .myMaxValue = 2
            .myMinValue = 0
        End With

        With lambdaUnitsCombo
            .Items.Clear()
            .MyFormatFlag = TextFormatFlags.HorizontalCenter

            For i = 0 To UBound(lambdaDisapayArray)
                .Items.Add(lambdaDisapayArray(i))
            Next
            .Width = comboWidth
            AddHandler .SelectedIndexChanged, AddressOf lambdaUnitsComboSelectedIndexChanged
        End With

        With lambdaFuelTypeCombo
            .Items.Clear()
            .MyFormatFlag = TextFormatFlags.HorizontalCenter

            ' Like the multiplier combo, the visible list is lambdaFuelTypeArray, while stored
            ' codes index lambdaFuelTypeArrayMaster.
            For i = 0 To UBound(lambdaFuelTypeArray)
                .Items.Add(lambdaFuelTypeArray(i))
            Next
            .Width = comboWidth
            AddHandler .SelectedIndexChanged, AddressOf lambdaFuelTypeComboSelectedIndexChanged

        End With

        lambdaLabel(0).Text = "Lambda at 5 volts"
        lambdaLabel(1).Text = "Lambda at 0 volts"
        lambdaLabel(2).Text = "N2O is disabled below"
        lambdaLabel(3).Text = "N2O is disabled above"
        lambdaLabel(4).Text = "Out of range ignore time"
        lambdaLabel(5).Text = "lambda"
        lambdaLabel(6).Text = "lambda"
        lambdaLabel(9).Text = "sec"
        lambdaUnitsLabel.Text = "Display Units"

        If useEgtFlag = True Then
            Me.lambdaFrame.Text = "Lambda/AFR or EGT Sensor   "
        Else
            Me.lambdaFrame.Text = "Lambda/AFR   "
        End If

        ' The temperature controls are added to lambdaFrame over the lambda rows; setupEnables
        ' shows one set or the other.
        For i = 0 To UBound(tempText)
            tempText(i) = New MyTextBox
            lambdaFrame.Controls.Add(tempText(i))
            With tempText(i)
                .Tag = i
                .Width = textBoxWidth
                .TextAlign = HorizontalAlignment.Center
                AddHandler tempText(i).LostFocus, AddressOf tempTextLostFocus

            End With
        Next
        tempUnitLabel = New Label
        lambdaFrame.Controls.Add(tempUnitLabel)
        With tempUnitLabel
            .AutoSize = True
        End With
        For i = 0 To UBound(tempLabel)
            tempLabel(i) = New Label
            lambdaFrame.Controls.Add(tempLabel(i))
            With tempLabel(i)
                .AutoSize = True
            End With
        Next

        ' Item order, degrees F then degrees C, defines egtUnits 0 and 1.
        tempUnitCombo = New MyComboBox
        lambdaFrame.Controls.Add(tempUnitCombo)
        With tempUnitCombo
            .Width = 50
            .MyFormatFlag = TextFormatFlags.HorizontalCenter
            .Items.Clear()
            .Items.Add(myDegChar & "F")
            .Items.Add(myDegChar & "C")
            AddHandler .SelectedIndexChanged, AddressOf tempUnitComboSelectedIndexChanged
        End With
        ' Temperatures accept whole numbers from -30000 to 30000; the ignore time keeps the same 0
        ' to 2 range as the other groups.
        With tempText(0)
            .myFormat = "F0"
            .myMinValue = -30000
            .myMaxValue = 30000
        End With
        With tempText(1)
            .myFormat = "F0"
            .myMinValue = -30000
            .myMaxValue = 30000
        End With
        With tempText(2)
            .myFormat = "F0"
            .myMinValue = -30000
            .myMaxValue = 30000
        End With
        With tempText(3)
            .myFormat = "F0"
            .myMinValue = -30000
            .myMaxValue = 30000
        End With
        With tempText(4)
            .myFormat = "F2"
            .myMinValue = 0
            .myMaxValue = 2
        End With
        tempUnitLabel.Text = "Display Unit"
        tempLabel(0).Text = "Temp at 5V"
        tempLabel(1).Text = "Temp at 0V"
        tempLabel(2).Text = "N2O is disabled below"
        tempLabel(3).Text = "N2O is disabled above"
        tempLabel(4).Text = "Out of range ignore time"

        speedLabel(0).Text = "Pulses per mile"
        speedLabel(1).Text = "N2O is disabled below"
        speedLabel(2).Text = "N2O is disabled above"
        speedLabel(3).Text = "Out of range ignore time"
        ' Label 4 beside pulses per mile stays empty since that value has no unit.
        speedLabel(4).Text = ""
        speedLabel(7).Text = "sec"
        speedUnitsLabel.Text = "Display Units"

        rpmLabel(0).Text = "N2O is disabled below"
        rpmLabel(1).Text = "N2O is disabled above"
        rpmLabel(2).Text = "Out of range ignore time"
        rpmLabel(3).Text = "RPM"
        rpmLabel(4).Text = "RPM"
        rpmLabel(5).Text = "sec"


        mapLabel(0).Text = "Pressure at 0.5 volts"
        mapLabel(1).Text = "Pressure at 4.5 volts"
        mapLabel(2).Text = "N20 is disabled below"
        mapLabel(3).Text = "N20 is disabled above"
        mapLabel(4).Text = "Out of range ignore time"
        mapLabel(9).Text = "sec"
        mapUnitsLabel.Text = "Display Units"

        tpsLabel(0).Text = "Closed throttle voltage"
        tpsLabel(1).Text = "Open throttle voltage"
        tpsLabel(2).Text = "Arm percentage"
        tpsLabel(3).Text = "Out of range ignore time"
        tpsLabel(4).Text = "volts"
        tpsLabel(5).Text = "volts"
        tpsLabel(6).Text = "%"
        tpsLabel(7).Text = "sec"

        ' Readout lines start empty until updateRealTime fills them.
        tpsValueLabel.Text = ""
        rpmValueLabel.Text = ""
        mapValueLabel.Text = ""
        speedValueLabel.Text = ""
        lambdaValueLabel.Text = ""

        ' Runs while setupFlag is still True, so filling the controls triggers no writes.
        loadData()
    End Sub


    ''' <summary>
    ''' Sets the format and min/max for MAP rows 0 to 3 from engineData.mapType and mapUnits and
    ''' reformats their text from the current myValue.
    ''' </summary>
    Private Sub setupMapRanges()
        Dim i As Integer
        Dim newFormat As String
        Dim newMax As Single
        Dim newMin As Single

        ' User high-pressure sensors show whole numbers in either unit: within plus or minus 30000
        ' in kPa, plus or minus 4361 otherwise.
        If engineData.mapType = MAP_TYPE_USER_HIGH_PRESSURE Then
            newFormat = "F0"
            If engineData.mapUnits = MAP_UNITS_KPA Then

                newMax = 30000
                newMin = -30000
            Else
                newMax = 4361
                newMin = -4361
            End If
        Else
            ' Other sensors: kPa with one decimal within plus or minus 2068, otherwise two
            ' decimals within plus or minus 300.
            If engineData.mapUnits = MAP_UNITS_KPA Then
                newFormat = "F1"
                newMax = 2068
                newMin = -2068
            Else
                newFormat = "F2"
                newMax = 300
                newMin = -300
            End If
        End If

        For i = 0 To 3
            With mapText(i)
                .myFormat = newFormat
                .myMaxValue = newMax
                .myMinValue = newMin
                ' Text is rebuilt from whatever myValue holds, which is why loadData calls this
                ' after assigning the newly converted pressures.
                .Text = .myValue.ToString(.myFormat)
            End With
        Next
    End Sub
    ''' <summary>
    ''' Places all frames and controls from the current control heights. Controller, RPM and MAP
    ''' frames stack in the left column, TPS and speed in the middle, lambda/EGT on the right, and
    ''' each frame ends 10 below its last control.
    ''' </summary>
    Private Sub moveForm()
        Dim topOff As Single
        Dim i As Integer
        Dim z As Integer

        ' Skipped during construction; setupWindow calls it once the form is visible.
        If setupFlag = True Then

            Exit Sub
        End If

        ' topOff centres a control on its label's row: with a 13-high label and a 21-high combo,
        ' (13 - 21) / 2 = -4 lifts the combo so both share a middle line.
        topOff = (rpmMultLabel.Height - rpmMultCombo.Height) / 2
        controllerFrame.Location = New Point(10, 10)
        controllerLabel.Location = New Point(10, 20)

        controllerCombo.Location = New Point(CInt(comboLeft), CInt(controllerLabel.Top + topOff))

        ' Frame height comes from the bottom of its last control plus a 10 margin.
        controllerFrame.Size = New Point(frameWidth, controllerCombo.Bottom + 10)


        topOff = (rpmMultLabel.Height - rpmMultCombo.Height) / 2

        rpmFrame.Location = New Point(10, controllerFrame.Bottom + 10)
        rpmCheck.Location = New Point(10, 20)

        rpmMultLabel.Location = New Point(10, rpmCheck.Bottom + 10)

        rpmMultCombo.Location = New Point(CInt(comboLeft), CInt(rpmMultLabel.Top + topOff))

        topOff = (rpmLabel(0).Height - rpmText(0).Height) / 2
        For i = 0 To 2
            ' Each row starts one box height plus 10 below the previous one; with 20-high boxes
            ' the rows start 10, 40 and 70 below the multiplier combo's bottom.
            rpmLabel(i).Location = New Point(10, rpmMultCombo.Bottom + 10 + (i * (rpmText(i).Height + 10)))
            rpmText(i).Location = New Point(CInt(textLeft - textLeftOffset), CInt(rpmLabel(i).Top + topOff))
        Next
        ' Unit labels sit 5 to the right of the box in the same row.
        rpmLabel(3).Location = New Point(rpmText(0).Right + 5, rpmLabel(0).Top)
        rpmLabel(4).Location = New Point(rpmText(1).Right + 5, rpmLabel(1).Top)
        rpmLabel(5).Location = New Point(rpmText(2).Right + 5, rpmLabel(2).Top)
        rpmValueLabel.Location = New Point(10, rpmText(UBound(rpmText)).Bottom + 10)
        rpmFrame.Size = New Point(frameWidth, rpmValueLabel.Bottom + 10)

        mapFrame.Location = New Point(10, rpmFrame.Bottom + 10)
        mapCheck.Location = New Point(10, 20)
        mapCombo.Location = New Point(10, mapCheck.Bottom + 10)
        mapUnitsLabel.Location = New Point(10, mapCombo.Bottom + 10)
        mapUnitsCombo.Location = New Point(CInt(comboLeft), CInt(mapUnitsLabel.Top + topOff))

        topOff = (mapLabel(0).Height - mapText(0).Height) / 2
        For i = 0 To 4
            mapLabel(i).Location = New Point(10, mapUnitsCombo.Bottom + 10 + (i * (mapText(i).Height + 10)))
            mapText(i).Location = New Point(CInt(textLeft - textLeftOffset), CInt(mapLabel(i).Top + topOff))
        Next
        ' Unit label i lines up with caption i-5 and box i-5.
        For i = 5 To 9
            mapLabel(i).Location = New Point(mapText(i - 5).Right + 5, mapLabel(i - 5).Top)
        Next

        mapValueLabel.Location = New Point(10, mapText(UBound(mapText)).Bottom + 10)
        mapFrame.Size = New Point(frameWidth, mapValueLabel.Bottom + 10)


        topOff = (tpsLabel(0).Height - tpsText(0).Height) / 2

        ' The TPS frame starts the middle column, level with the controller frame's top.
        tpsFrame.Location = New Point(controllerFrame.Right + 10, controllerFrame.Top)
        tpsCheck.Location = New Point(10, 20)

        For i = 0 To 3
            tpsLabel(i).Location = New Point(10, tpsCheck.Bottom + 10 + (i * (tpsText(i).Height + 10)))
            tpsText(i).Location = New Point(CInt(textLeft - textLeftOffset), CInt(tpsLabel(i).Top + topOff))
        Next
        For i = 4 To 7
            tpsLabel(i).Location = New Point(tpsText(i - 4).Right + 5, tpsLabel(i - 4).Top)
        Next
        tpsValueLabel.Location = New Point(10, tpsText(UBound(tpsText)).Bottom + 10)
        tpsFrame.Size = New Point(frameWidth, tpsValueLabel.Bottom + 10)


        topOff = (lambdaUnitsLabel.Height - lambdaUnitsCombo.Height) / 2
        lambdaFrame.Location = New Point(tpsFrame.Right + 10, tpsFrame.Top)
        lambdaCheck.Location = New Point(10, 20)

        myRadioButton(0).Location = New Point(10, lambdaCheck.Bottom + 5)
        myRadioButton(1).Location = New Point(110, lambdaCheck.Bottom + 5)
        ' When the radios are hidden, the units row moves up under the check box.
        If useEgtFlag = True Then
            lambdaUnitsLabel.Location = New Point(10, myRadioButton(0).Bottom + 10)
        Else
            lambdaUnitsLabel.Location = New Point(10, lambdaCheck.Bottom + 10)
        End If

        ' The lambda combos follow their label's right edge rather than comboLeft.
        lambdaUnitsCombo.Location = New Point(lambdaUnitsLabel.Right + 10, _
            CInt(lambdaUnitsLabel.Top + topOff))
        lambdaFuelTypeLabel.Location = New Point(10, lambdaUnitsCombo.Bottom + 10)
        lambdaFuelTypeCombo.Location = New Point(lambdaUnitsCombo.Left, _
            CInt(lambdaFuelTypeLabel.Top + topOff))

        topOff = (lambdaLabel(0).Height - lambdaText(0).Height) / 2
        For i = 0 To 4
            lambdaLabel(i).Location = New Point(10, lambdaFuelTypeCombo.Bottom + 10 + (i * (lambdaText(i).Height + 10)))
            lambdaText(i).Location = New Point(CInt(textLeft - textLeftOffset), CInt(lambdaLabel(i).Top + topOff))
        Next
        For i = 5 To 9
            lambdaLabel(i).Location = New Point(lambdaText(i - 5).Right + 5, lambdaLabel(i - 5).Top)
        Next

        lambdaValueLabel.Location = New Point(10, lambdaText(UBound(lambdaText)).Bottom + 10)
        lambdaFrame.Size = New Point(frameWidth, lambdaValueLabel.Bottom + 10)

        ' The temperature unit combo sits under the radios in the text column, and each
        ' temperature caption row is 20 below the previous one.
        tempUnitLabel.Location = New Point(10, myRadioButton(0).Bottom + 10)
        tempUnitCombo.Location = New Point(CInt(textLeft - textLeftOffset), CInt(tempUnitLabel.Top + topOff))
        tempLabel(0).Location = New Point(10, tempUnitLabel.Bottom + 20)
        ' tempLabel 5 to 9 get an initial x of 110 here; the later loop moves each one to the
        ' right of its box.
        tempLabel(5).Location = New Point(110, tempUnitLabel.Bottom + 20)
        For i = 1 To 4
            tempLabel(i).Location = New Point(10, tempLabel(i - 1).Bottom + 20)
            tempLabel(i + 5).Location = New Point(110, tempLabel(i - 1).Bottom + 20)

        Next
        ' Temperature boxes are centred with the topOff computed for the lambda rows.
        For z = 0 To UBound(tempText)
            tempText(z).Location = New Point(CInt(textLeft - textLeftOffset), CInt(tempLabel(z).Top + topOff))
        Next
        For z = 5 To 9
            tempLabel(z).Location = New Point(tempText(z - 5).Right + 5, tempLabel(z - 5).Top)
        Next
        ' The speed frame goes below TPS in the middle column and also holds SpeedButton, so its
        ' height ends below the button.
        speedFrame.Location = New Point(tpsFrame.Left, tpsFrame.Bottom + 10)

        speedCheck.Location = New Point(10, 20)

        topOff = (speedUnitsLabel.Height - speedUnitsCombo.Height) / 2


        speedUnitsLabel.Location = New Point(10, speedCheck.Bottom + 10)
        speedUnitsCombo.Location = New Point(CInt(comboLeft), CInt(speedUnitsLabel.Top + topOff))

        For i = 0 To 3
            speedLabel(i).Location = New Point(10, speedUnitsCombo.Bottom + 10 + (i * (speedText(i).Height + 10)))
            speedText(i).Location = New Point(CInt(textLeft - textLeftOffset), CInt(speedLabel(i).Top + topOff))
        Next
        For i = 4 To 7
            speedLabel(i).Location = New Point(speedText(i - 4).Right + 5, speedLabel(i - 4).Top)
        Next
        speedValueLabel.Location = New Point(10, speedText(UBound(speedText)).Bottom + 10)
        SpeedButton.Location = New Point(10, speedValueLabel.Bottom + 10)
        speedFrame.Size = New Point(frameWidth, SpeedButton.Bottom + 10)

        ' PictureBox1 sits right of the speed frame and below the lambda frame.
        PictureBox1.Location = New Point(speedFrame.Right + 10, lambdaFrame.Bottom + 10)

    End Sub

    ''' <summary>
    ''' Records this window as active in the shared windowWithFocus; Deactivate hands the value back
    ''' to the main window's number.
    ''' </summary>
    Private Sub frmConfig_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated
        windowWithFocus = frmConfigWindowNumber


    End Sub

    Private Sub frmConfig_Deactivate(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Deactivate
        windowWithFocus = frmMainWindowNumber
    End Sub

    Private Sub frmConfig_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        ' Only a close by the user clears saveWindow's open flag; any other close reason leaves
        ' the window marked open.
        If e.CloseReason = CloseReason.UserClosing Then
            saveWindow(windowNumber).open = False
        End If

        ' The state is saved on every close, while SaveFormPosition keeps position and size only
        ' in the Normal state.
        saveWindow(windowNumber).windowState = Me.WindowState
        ' With overrideDisposeFlag set, the close is cancelled and the form is hidden instead, so
        ' this instance and its controls remain for setupWindow to show again.
        If overrideDisposeFlag = True Then
            e.Cancel = True
            Me.Visible = False
        End If


    End Sub
    ''' <summary>
    ''' Marks the window open and applies the saved bounds while the state is Normal, then the saved
    ''' state. It shows the form, then runs layout and a reload; moveForm runs here because
    ''' setupFlag blocks it during construction.
    ''' </summary>
    Public Sub setupWindow()
        saveWindow(windowNumber).open = True
        If Me.WindowState = FormWindowState.Normal Then
            Me.Top = saveWindow(windowNumber).top
            Me.Left = saveWindow(windowNumber).left
            Me.Width = saveWindow(windowNumber).width
            Me.Height = saveWindow(windowNumber).height
        End If
        Me.WindowState = saveWindow(windowNumber).windowState
        Me.Visible = True
        moveForm()
        loadData()
    End Sub
    ''' <summary>
    ''' Called from ResizeEnd; setupWindow reads these saveWindow fields back.
    ''' </summary>
    Public Sub SaveFormPosition()
        'Only save the location/size if the state of the window is normal.  This for for when the user either maximizes or minimizes the window
        'and then the appllication closes (programatically) whihc will trigger the FormClosing procedure and save those properites which we do not want.
        If Me.WindowState = FormWindowState.Normal Then

            saveWindow(windowNumber).top = Top
            saveWindow(windowNumber).left = Left
            saveWindow(windowNumber).width = Width
            saveWindow(windowNumber).height = Height

        End If
    End Sub

    ''' <summary>
    ''' ResizeEnd also fires after a move, so both new position and size are saved.
    ''' </summary>
    Private Sub frmConfig_ResizeEnd(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.ResizeEnd
        SaveFormPosition()
        Me.Refresh()


    End Sub

    ''' <summary>
    ''' Stores 1 or 0 in tpsEnable and writes to the controller only if that changed, but always
    ''' refreshes the enabled state. The other four check handlers follow the same pattern.
    ''' </summary>
    Private Sub tpsCheck_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles tpsCheck.CheckedChanged
        Dim newValue As Byte
        If setupFlag = True Then
            Exit Sub
        End If

        If tpsCheck.Checked = True Then
            newValue = 1
        Else
            newValue = 0
        End If
        If newValue <> engineData.tpsEnable Then
            engineData.tpsEnable = newValue
            com.writeConfig()
        End If
        setupEnables()


    End Sub

    ''' <summary>
    ''' Same pattern for rpmEnable; the RPM multiplier combo is enabled with it in setupEnables.
    ''' </summary>
    Private Sub rpmCheck_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles rpmCheck.CheckedChanged
        Dim newValue As Byte
        If setupFlag = True Then
            Exit Sub
        End If

        If rpmCheck.Checked = True Then
            newValue = 1
        Else
            newValue = 0
        End If
        If newValue <> engineData.rpmEnable Then
            engineData.rpmEnable = newValue
            com.writeConfig()
        End If
        setupEnables()

    End Sub

    ''' <summary>
    ''' Same pattern for speedEnable; SpeedButton follows it in setupEnables.
    ''' </summary>
    Private Sub speedCheck_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles speedCheck.CheckedChanged
        Dim newValue As Byte
        If setupFlag = True Then
            Exit Sub
        End If

        If speedCheck.Checked = True Then
            newValue = 1
        Else
            newValue = 0
        End If
        If newValue <> engineData.speedEnable Then
            engineData.speedEnable = newValue
            com.writeConfig()
        End If
        setupEnables()

    End Sub

    ''' <summary>
    ''' Same pattern for lambdaEnable, which governs whichever of the lambda or temperature rows is
    ''' shown.
    ''' </summary>
    Private Sub lambdaCheck_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lambdaCheck.CheckedChanged
        Dim newValue As Byte
        If setupFlag = True Then
            Exit Sub
        End If

        If lambdaCheck.Checked = True Then
            newValue = 1
        Else
            newValue = 0
        End If
        If newValue <> engineData.lambdaEnable Then
            engineData.lambdaEnable = newValue
            com.writeConfig()
        End If
        setupEnables()

    End Sub

    ''' <summary>
    ''' Same pattern for mapEnable; setupEnables still turns off the calibration rows for GM sensor
    ''' types.
    ''' </summary>
    Private Sub mapCheck_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles mapCheck.CheckedChanged
        Dim newValue As Byte
        If setupFlag = True Then
            Exit Sub
        End If

        If mapCheck.Checked = True Then
            newValue = 1
        Else
            newValue = 0
        End If
        If newValue <> engineData.mapEnable Then
            engineData.mapEnable = newValue
            com.writeConfig()
        End If
        setupEnables()

    End Sub
    ''' <summary>
    ''' Applies each sensor's enable flag to all of its controls and disables the MAP calibration
    ''' rows for the GM sensor types. It shows either the lambda or the temperature rows in the
    ''' shared frame according to useEgtSensorFlag, and rebuilds frmData when that form is shown.
    ''' </summary>
    Private Sub setupEnables()
        Dim i As Integer
        Dim enableFlag As Boolean
        Dim lambdaVisibleFlag As Boolean
        Dim egtVisibleFlag As Boolean

        If engineData.tpsEnable > 0 Then
            enableFlag = True
        Else
            enableFlag = False
        End If
        For i = 0 To UBound(tpsText)
            tpsText(i).Enabled = enableFlag
        Next
        For i = 0 To UBound(tpsLabel)
            tpsLabel(i).Enabled = enableFlag
        Next
        tpsValueLabel.Enabled = enableFlag

        If engineData.rpmEnable > 0 Then
            enableFlag = True
        Else
            enableFlag = False
        End If
        For i = 0 To UBound(rpmLabel)
            rpmLabel(i).Enabled = enableFlag
        Next
        For i = 0 To UBound(rpmText)
            rpmText(i).Enabled = enableFlag
        Next
        rpmMultCombo.Enabled = enableFlag
        rpmMultLabel.Enabled = enableFlag
        rpmValueLabel.Enabled = enableFlag

        If engineData.mapEnable > 0 Then
            enableFlag = True
        Else
            enableFlag = False
        End If
        For i = 0 To UBound(mapLabel)
            mapLabel(i).Enabled = enableFlag
        Next
        For i = 0 To UBound(mapText)
            mapText(i).Enabled = enableFlag
        Next
        mapValueLabel.Enabled = enableFlag
        mapUnitsCombo.Enabled = enableFlag
        mapUnitsLabel.Enabled = enableFlag
        mapCombo.Enabled = enableFlag

        ' For these types, rows 0 and 1 are disabled even when MAP is enabled.
        If engineData.mapType = MAP_TYPE_GM_1 Or engineData.mapType = MAP_TYPE_GM_2 Or engineData.mapType = MAP_TYPE_GM_3 Then
            mapLabel(0).Enabled = False
            mapLabel(1).Enabled = False
            mapText(0).Enabled = False
            mapText(1).Enabled = False
            mapLabel(5).Enabled = False
            mapLabel(6).Enabled = False
        End If

        If engineData.lambdaEnable > 0 Then
            enableFlag = True
        Else
            enableFlag = False
        End If

        lambdaValueLabel.Enabled = enableFlag
        ' Only the group in use gets the enable flag; the hidden group's Enabled values are left
        ' as they were.
        If engineData.useEgtSensorFlag = 0 Then
            lambdaVisibleFlag = True
            egtVisibleFlag = False
            For i = 0 To UBound(lambdaLabel)
                lambdaLabel(i).Enabled = enableFlag
            Next

            For i = 0 To UBound(lambdaText)
                lambdaText(i).Enabled = enableFlag
            Next

            lambdaUnitsCombo.Enabled = enableFlag
            lambdaUnitsLabel.Enabled = enableFlag
            lambdaFuelTypeCombo.Enabled = enableFlag
            lambdaFuelTypeLabel.Enabled = enableFlag
        Else
            lambdaVisibleFlag = False
            egtVisibleFlag = True
            For i = 0 To UBound(tempLabel)
                tempLabel(i).Enabled = enableFlag
            Next

            For i = 0 To UBound(tempText)
                tempText(i).Enabled = enableFlag
            Next
            tempUnitCombo.Enabled = enableFlag
            tempUnitLabel.Enabled = enableFlag
        End If

        ' Visibility is set for both groups on each call, so switching the radio swaps them
        ' completely.
        lambdaUnitsCombo.Visible = lambdaVisibleFlag
        lambdaUnitsLabel.Visible = lambdaVisibleFlag
        lambdaFuelTypeCombo.Visible = lambdaVisibleFlag
        lambdaFuelTypeLabel.Visible = lambdaVisibleFlag

        For i = 0 To UBound(lambdaLabel)
            lambdaLabel(i).Visible = lambdaVisibleFlag

        Next
        For i = 0 To UBound(lambdaText)
            lambdaText(i).Visible = lambdaVisibleFlag
        Next
        tempUnitLabel.Visible = egtVisibleFlag
        tempUnitCombo.Visible = egtVisibleFlag
        For i = 0 To UBound(tempLabel)
            tempLabel(i).Visible = egtVisibleFlag
        Next
        For i = 0 To UBound(tempText)
            tempText(i).Visible = egtVisibleFlag
        Next
        ' This runs after the visibility settings above, so it overrides egtVisibleFlag for these
        ' two controls.
        If useEgtFlag = False Then
            'no egt sensors
            tempUnitCombo.Visible = False
            tempUnitLabel.Visible = False
        End If

        If engineData.speedEnable > 0 Then
            enableFlag = True
        Else
            enableFlag = False
        End If
        For i = 0 To UBound(speedLabel)
            speedLabel(i).Enabled = enableFlag
        Next
        For i = 0 To UBound(speedText)
            speedText(i).Enabled = enableFlag
        Next
        SpeedButton.Enabled = enableFlag
        speedUnitsCombo.Enabled = enableFlag
        speedUnitsLabel.Enabled = enableFlag
        speedValueLabel.Enabled = enableFlag
        ' frmData is rebuilt only while it is shown; a hidden frmData is left unchanged.
        If frmData.Visible = True Then
            frmData.setupForm()
        End If
    End Sub

    ''' <summary>
    ''' Radio 0 sets useEgtSensorFlag 0 and radio 1 sets 1, and the config is written to the
    ''' controller like any other setting.
    ''' </summary>
    Private Sub myRadioButtonClick(ByVal sender As Object, ByVal e As System.EventArgs)
        If myRadioButton(0).Checked = True Then
            engineData.useEgtSensorFlag = 0
        End If
        If myRadioButton(1).Checked = True Then
            engineData.useEgtSensorFlag = 1
        End If
        com.writeConfig()
        ' setupEnables then swaps the lambda and temperature rows to match the choice.
        setupEnables()
    End Sub


    ''' <summary>
    ''' Opens frmSpeed modally with this form as owner; the call returns only when that dialog
    ''' closes.
    ''' </summary>
    Private Sub SpeedButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SpeedButton.Click
        frmSpeed.ShowDialog(Me)
    End Sub

    ''' <summary>
    ''' Converts the edited speed row back to ECU units and updates the engineData field chosen by
    ''' the box's Tag only if it differs. It then reloads the boxes and writes the config.
    ''' </summary>
    Private Sub speedTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim t As Integer
        Dim myValue As Single
        Dim newValue As Short
        Dim changeFlag As Boolean
        myValue = CType(sender, MyTextBox).myValue
        ' Tag is the row index set in setupForm.
        t = CInt(CType(sender, MyTextBox).Tag)

        If setupFlag = True Then
            Exit Sub
        End If

        changeFlag = False
        Select Case t
            Case 0
                ' CShort rounds halves to even and throws OverflowException outside -32768 to
                ' 32767; for example, 4000.5 becomes 4000 and 4001.5 becomes 4002.
                newValue = CShort(myValue)
                If newValue <> engineData.speedPulsesPerMile Then
                    engineData.speedPulsesPerMile = newValue
                    changeFlag = True
                End If

            Case 1
                newValue = speedToEcuUnits(myValue)
                If newValue <> engineData.speedMin Then
                    engineData.speedMin = newValue
                    changeFlag = True
                End If
            Case 2
                newValue = speedToEcuUnits(myValue)
                If newValue <> engineData.speedMax Then
                    engineData.speedMax = newValue
                    changeFlag = True
                End If
            Case 3
                newValue = timeToEcuUnits(myValue)
                If newValue <> engineData.speedTimeOut Then
                    engineData.speedTimeOut = newValue
                    changeFlag = True
                End If
        End Select
        ' loadData runs before the write so the boxes show the value as stored after rounding and
        ' conversion.
        If changeFlag = True Then
            loadData()
            com.writeConfig()
        End If

    End Sub
    Private Sub rpmTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim t As Integer
        Dim myValue As Single
        Dim newValue As Short
        Dim changeFlag As Boolean
        myValue = CType(sender, MyTextBox).myValue
        t = CInt(CType(sender, MyTextBox).Tag)

        If setupFlag = True Then
            Exit Sub
        End If

        changeFlag = False
        Select Case t
            Case 0
                ' RPM is stored as entered, rounded: 6500.4 becomes 6500, and if rpmMin already
                ' holds 6500 nothing is written.
                newValue = CShort(myValue)
                If newValue <> engineData.rpmMin Then
                    engineData.rpmMin = newValue
                    changeFlag = True
                End If

            Case 1
                newValue = CShort(myValue)
                If newValue <> engineData.rpmMax Then
                    engineData.rpmMax = newValue
                    changeFlag = True
                End If
            Case 2
                newValue = timeToEcuUnits(myValue)
                If newValue <> engineData.rpmTimeOut Then
                    engineData.rpmTimeOut = newValue
                    changeFlag = True
                End If
        End Select
        If changeFlag = True Then
            loadData()
            com.writeConfig()
        End If
    End Sub
    ''' <summary>
    ''' Same flow as the speed handler for the four throttle rows.
    ''' </summary>
    Private Sub tpsTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim t As Integer
        Dim myValue As Single
        Dim newValue As Short
        Dim changeFlag As Boolean
        myValue = CType(sender, MyTextBox).myValue
        t = CType(sender, MyTextBox).Tag

        If setupFlag = True Then
            Exit Sub
        End If

        changeFlag = False
        Select Case t
            ' Rows 0 and 1 share voltsToEcuUnits and differ only in the target field.
            Case 0 To 1
                newValue = voltsToEcuUnits(myValue)
                If t = 0 Then
                    If newValue <> engineData.tpsClosedVoltage Then
                        engineData.tpsClosedVoltage = newValue
                        changeFlag = True
                    End If

                Else
                    If newValue <> engineData.tpsOpenVoltage Then
                        engineData.tpsOpenVoltage = newValue
                        changeFlag = True
                    End If
                End If

            Case 2
                newValue = percentToEcuUnits(myValue)
                If newValue <> engineData.tpsArmPercent Then
                    engineData.tpsArmPercent = newValue
                    changeFlag = True
                End If

            Case 3
                newValue = timeToEcuUnits(myValue)
                If newValue <> engineData.tpsTimeOut Then
                    engineData.tpsTimeOut = newValue
                    changeFlag = True
                End If
        End Select
        If changeFlag = True Then
            loadData()
            com.writeConfig()
        End If
    End Sub
    ''' <summary>
    ''' Same flow for the five MAP rows.
    ''' </summary>
    Private Sub mapTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim t As Integer
        Dim myValue As Single
        Dim newValue As Short
        Dim changeFlag As Boolean
        myValue = CType(sender, MyTextBox).myValue
        t = CType(sender, MyTextBox).Tag

        If setupFlag = True Then
            Exit Sub
        End If

        changeFlag = False
        Select Case t
            Case 0
                ' Conversion uses the current type and units, the same pair loadData used to
                ' display the value.
                newValue = pressureToEcuUnits(myValue, engineData.mapType, engineData.mapUnits)
                If newValue <> engineData.mapCalLow Then
                    engineData.mapCalLow = newValue
                    changeFlag = True
                End If
            Case 1
                newValue = pressureToEcuUnits(myValue, engineData.mapType, engineData.mapUnits)
                If newValue <> engineData.mapCalHigh Then
                    engineData.mapCalHigh = newValue
                    changeFlag = True
                End If
            Case 2
                newValue = pressureToEcuUnits(myValue, engineData.mapType, engineData.mapUnits)
                If newValue <> engineData.mapRangeLow Then
                    engineData.mapRangeLow = newValue
                    changeFlag = True
                End If
            Case 3
                newValue = pressureToEcuUnits(myValue, engineData.mapType, engineData.mapUnits)
                If newValue <> engineData.mapRangeHigh Then
                    engineData.mapRangeHigh = newValue
                    changeFlag = True
                End If

            Case 4
                newValue = timeToEcuUnits(myValue)
                If newValue <> engineData.mapTimeOut Then
                    engineData.mapTimeOut = newValue
                    changeFlag = True
                End If
        End Select
        If changeFlag = True Then
            loadData()
            com.writeConfig()
        End If
    End Sub
    ''' <summary>
    ''' Same flow for the lambda rows; the False argument matches loadData's display conversion.
    ''' </summary>
    Private Sub lambdaTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim t As Integer
        Dim myValue As Single
        Dim newValue As Short
        Dim changeFlag As Boolean
        myValue = CType(sender, MyTextBox).myValue
        t = CType(sender, MyTextBox).Tag

        If setupFlag = True Then
            Exit Sub
        End If

        changeFlag = False
        Select Case t
            Case 0
                newValue = lambdaToEcuUnits(myValue, False)
                If newValue <> engineData.lambdaCal_5V Then
                    engineData.lambdaCal_5V = newValue
                    changeFlag = True
                End If
            Case 1
                newValue = lambdaToEcuUnits(myValue, False)
                If newValue <> engineData.lambdaCal_0V Then
                    engineData.lambdaCal_0V = newValue
                    changeFlag = True
                End If
            Case 2
                newValue = lambdaToEcuUnits(myValue, False)
                If newValue <> engineData.lambdaRangeLow Then
                    engineData.lambdaRangeLow = newValue
                    changeFlag = True
                End If
            Case 3
                newValue = lambdaToEcuUnits(myValue, False)
                If newValue <> engineData.lambdaRangeHigh Then
                    engineData.lambdaRangeHigh = newValue
                    changeFlag = True
                End If
            Case 4
                newValue = timeToEcuUnits(myValue)
                If newValue <> engineData.lambdaTimeOut Then
                    engineData.lambdaTimeOut = newValue
                    changeFlag = True
                End If
        End Select
        If changeFlag = True Then
            loadData()
            com.writeConfig()
        End If
    End Sub

    ''' <summary>
    ''' Same flow for the temperature rows, which share lambdaFrame with the lambda rows.
    ''' </summary>
    Private Sub tempTextLostFocus(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim t As Integer
        Dim myValue As Single
        Dim newValue As Short
        Dim changeFlag As Boolean
        myValue = CType(sender, MyTextBox).myValue
        t = CType(sender, MyTextBox).Tag

        If setupFlag = True Then
            Exit Sub
        End If

        changeFlag = False
        Select Case t
            Case 0
                newValue = temperatureToEcuUnits(myValue)
                If newValue <> engineData.egtCal_5V Then
                    engineData.egtCal_5V = newValue
                    changeFlag = True
                End If
            Case 1
                newValue = temperatureToEcuUnits(myValue)
                If newValue <> engineData.egtCal_0V Then
                    engineData.egtCal_0V = newValue
                    changeFlag = True
                End If
            Case 2
                newValue = temperatureToEcuUnits(myValue)
                If newValue <> engineData.egtRangeLow Then
                    engineData.egtRangeLow = newValue
                    changeFlag = True
                End If
            Case 3
                newValue = temperatureToEcuUnits(myValue)
                If newValue <> engineData.egtRangeHigh Then
                    engineData.egtRangeHigh = newValue
                    changeFlag = True
                End If
            Case 4
                newValue = timeToEcuUnits(myValue)
                If newValue <> engineData.egtTimeOut Then
                    engineData.egtTimeOut = newValue
                    changeFlag = True
                End If
        End Select
        If changeFlag = True Then
            loadData()
            com.writeConfig()
        End If


    End Sub
    ''' <summary>
    ''' Stores the new speed units code and, only when it changed, writes the config and refreshes
    ''' the unit labels.
    ''' </summary>
    Private Sub speedUnitsComboSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim unitsCode As Byte


        If setupFlag = True Then
            Exit Sub
        End If

        unitsCode = CByte(speedUnitsCombo.SelectedIndex)

        If engineData.speedUnits <> unitsCode Then

            engineData.speedUnits = unitsCode
            com.writeConfig()
            updateUnits()
        End If
    End Sub

    ''' <summary>
    ''' Writes only when pickRpmMultFactor reports that the stored multiplier changed.
    ''' </summary>
    Private Sub rpmMultComboSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If setupFlag = True Then
            Exit Sub
        End If
        If pickRpmMultFactor() = True Then
            com.writeConfig()
        End If

    End Sub
    ''' <summary>
    ''' pickLambdaFuelTypeFactor returns True for any matched item, so each selection change is
    ''' written.
    ''' </summary>
    Private Sub lambdaFuelTypeComboSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        If setupFlag = True Then
            Exit Sub
        End If
        If pickLambdaFuelTypeFactor() = True Then
            com.writeConfig()
        End If

    End Sub
    ''' <summary>
    ''' Rescales the stored lambda range limits after a display units change, using the factor for
    ''' the current fuel type: DISPLAY_LAMBDA divides, and any other units multiply. With gasoline,
    ''' a stored 147 becomes CShort(147 / 14.7) = 10, and switching back gives 10 * 14.7 = 147. The
    ''' calibration points lambdaCal_5V and lambdaCal_0V are left unchanged.
    ''' </summary>
    Private Sub fixLambda()
        Dim myFactor As Single

        Select Case engineData.lambdaFuelType

            Case LAMBDA_FUEL_TYPE_GASOLINE
                myFactor = 14.7

            Case LAMBDA_FUEL_TYPE_LPG
                myFactor = 15.5

            Case LAMBDA_FUEL_TYPE_METHANOL
                myFactor = 6.47

            Case LAMBDA_FUEL_TYPE_CNG
                myFactor = 17

            Case LAMBDA_FUEL_TYPE_E100
                myFactor = 9

            Case LAMBDA_FUEL_TYPE_E90
                myFactor = 9.5

            Case LAMBDA_FUEL_TYPE_E85
                myFactor = 9.8

            Case LAMBDA_FUEL_TYPE_E70
                myFactor = 10.7
            ' Unknown fuel codes fall back to the gasoline factor.
            Case Else
                myFactor = 14.7
        End Select
        If engineData.lambdaUnits = DISPLAY_LAMBDA Then

            ' CShort rounds to a whole number, so small values drift: 15 / 14.7 = 1.02 stores as
            ' 1, and converting back gives 14.7, stored as 15.
            engineData.lambdaRangeHigh = CShort(engineData.lambdaRangeHigh / myFactor)
            engineData.lambdaRangeLow = CShort(engineData.lambdaRangeLow / myFactor)
        Else
            engineData.lambdaRangeHigh = CShort(engineData.lambdaRangeHigh * myFactor)
            engineData.lambdaRangeLow = CShort(engineData.lambdaRangeLow * myFactor)
        End If

    End Sub

    Private Sub lambdaUnitsComboSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim unitsCode As Byte


        If setupFlag = True Then
            Exit Sub
        End If


        unitsCode = CByte(lambdaUnitsCombo.SelectedIndex)

        If engineData.lambdaUnits <> unitsCode Then

            engineData.lambdaUnits = unitsCode
            ' fixLambda needs the new lambdaUnits, since it chooses divide or multiply from it,
            ' and must come before writeConfig and loadData so the controller and the boxes get
            ' the rescaled limits.
            fixLambda()
            com.writeConfig()
            loadData()
            updateUnits()
        End If


    End Sub
    Private Sub controllerComboSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim typeCode As Byte

        If setupFlag = True Then
            Exit Sub
        End If


        typeCode = CByte(controllerCombo.SelectedIndex)

        If engineData.controllerType <> typeCode Then

            engineData.controllerType = typeCode
            com.writeConfig()
            ' frmMain.setupControllerType runs after the new type is stored in engineData and
            ' written.
            frmMain.setupControllerType()
        End If

    End Sub
    ''' <summary>
    ''' Rescales the stored MAP range limits, and for the user sensor types the calibration points
    ''' too, after a units change. The factor depends on the new units and on whether the type is
    ''' the user high-pressure one. Each pair is near reciprocal (1.4503825 x 0.68947333 and
    ''' 0.14503825 x 6.8947334 are both about 1.0000), so switching and back returns roughly the
    ''' original. Example: for a non high-pressure type, switching to PSI turns 1000 into 1450, and
    ''' switching back gives 999.7, stored as 1000.
    ''' </summary>
    Private Sub correctMap()
        Dim myFactor As Single

        ' engineData.mapUnits already holds the new units here, so this branch means switching to
        ' PSI.
        If engineData.mapUnits = MAP_UNITS_PSI Then
            If engineData.mapType = MAP_TYPE_USER_HIGH_PRESSURE Then
                myFactor = 0.14503825
            Else
                myFactor = 1.4503825
            End If
        Else
            If engineData.mapType = MAP_TYPE_USER_HIGH_PRESSURE Then
                myFactor = 6.8947334
            Else
                myFactor = 0.68947333
            End If
        End If
        engineData.mapRangeHigh = CShort(engineData.mapRangeHigh * myFactor)
        engineData.mapRangeLow = CShort(engineData.mapRangeLow * myFactor)

        If engineData.mapType = MAP_TYPE_USER Or engineData.mapType = MAP_TYPE_USER_HIGH_PRESSURE Then
            engineData.mapCalHigh = CShort(engineData.mapCalHigh * myFactor)
            engineData.mapCalLow = CShort(engineData.mapCalLow * myFactor)
        End If
    End Sub
    Private Sub mapUnitsComboSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim unitsCode As Byte

        If setupFlag = True Then
            Exit Sub
        End If


        unitsCode = CByte(mapUnitsCombo.SelectedIndex)

        If engineData.mapUnits <> unitsCode Then

            engineData.mapUnits = unitsCode
            ' pickMapCalValues sees the new units before correctMap scales, and setupMapRanges
            ' sets limits before loadData fills the boxes. setupEnables comes last so the GM-type
            ' disabling of rows 0 and 1 overrides what updateUnits set.
            pickMapCalValues(engineData.mapType, engineData.mapUnits)
            correctMap()
            com.writeConfig()
            setupMapRanges()
            loadData()
            updateUnits()
            setupEnables()
        End If

    End Sub
    Private Sub mapComboSelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs)
        Dim typeCode As Byte

        If setupFlag = True Then
            Exit Sub
        End If


        typeCode = CByte(mapCombo.SelectedIndex)

        If engineData.mapType <> typeCode Then

            engineData.mapType = typeCode
            ' Same sequence as the units handler without correctMap, so the stored range limits
            ' keep their numbers when only the sensor type changes.
            pickMapCalValues(engineData.mapType, engineData.mapUnits)
            com.writeConfig()
            setupMapRanges()
            loadData()
            updateUnits()
            setupEnables()
        End If


    End Sub

    ''' <summary>
    ''' Finds the selected combo text in rpmMultArrayMaster and stores its master index in
    ''' engineData.rpmMult. Returns True only when that index differs from the stored one; with no
    ''' match it shows an error box and returns False. The loop does not stop at the first match, so
    ''' with duplicate texts the last one wins.
    ''' </summary>
    Private Function pickRpmMultFactor() As Boolean
        Dim i As Integer
        Dim myMatchIndex As Integer
        Dim retValue As Boolean
        Dim myText As String

        retValue = False
        myText = CStr(rpmMultCombo.SelectedItem)

        myMatchIndex = -1
        For i = 0 To UBound(rpmMultArrayMaster)
            If rpmMultArrayMaster(i) = myText Then
                myMatchIndex = i
            End If
        Next
        If myMatchIndex > -1 Then
            If engineData.rpmMult <> myMatchIndex Then
                engineData.rpmMult = CShort(myMatchIndex)
                retValue = True
            End If

        Else
            MsgBox("error")
        End If

        Return retValue
    End Function
    ''' <summary>
    ''' Selects by the master text for the stored index, so engineData.rpmMult must lie within
    ''' rpmMultArrayMaster's bounds.
    ''' </summary>
    Private Sub pickRpmMultIndex()
        rpmMultCombo.SelectedItem = rpmMultArrayMaster(engineData.rpmMult)
    End Sub
    ''' <summary>
    ''' Same lookup against lambdaFuelTypeArrayMaster, but it stores the index and returns True on
    ''' any match, even when the fuel type is unchanged.
    ''' </summary>
    Private Function pickLambdaFuelTypeFactor() As Boolean
        Dim i As Integer
        Dim myMatchIndex As Integer
        Dim retValue As Boolean
        Dim myText As String


        retValue = False
        myText = CStr(lambdaFuelTypeCombo.SelectedItem)

        myMatchIndex = -1
        For i = 0 To UBound(lambdaFuelTypeArrayMaster)
            If lambdaFuelTypeArrayMaster(i) = myText Then
                myMatchIndex = i
            End If
        Next
        If myMatchIndex > -1 Then
            engineData.lambdaFuelType = CByte(myMatchIndex)
            retValue = True

        Else
            MsgBox("error")
        End If

        Return retValue
    End Function
    ''' <summary>
    ''' Selects by master text, so engineData.lambdaFuelType must lie within
    ''' lambdaFuelTypeArrayMaster's bounds.
    ''' </summary>
    Private Sub pickLambdaFuelTypeIndex()
        lambdaFuelTypeCombo.SelectedItem = lambdaFuelTypeArrayMaster(engineData.lambdaFuelType)
    End Sub
    Private Sub tempUnitComboSelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs)
        Dim unitsCode As Byte

        If setupFlag = True Then
            Exit Sub
        End If


        unitsCode = CByte(tempUnitCombo.SelectedIndex)

        If engineData.egtUnits <> unitsCode Then

            engineData.egtUnits = unitsCode
            com.writeConfig()
            ' loadData redisplays the temperature boxes from the stored ECU values, and
            ' updateUnits switches the unit labels between degrees F and C.
            loadData()
            updateUnits()
        End If

    End Sub

End Class
