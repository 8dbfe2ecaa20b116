Imports System.IO

Module frmGlobal

    'Define different versions
    Public Const versionMajor As Integer = 1
    Public Const versionMinor As Integer = 10
    Public Const versionBuild As Integer = 0
    Public Const PED_FILE_VERSION_MAJOR As Integer = 1
    Public Const PED_FILE_VERSION_MINOR As Integer = 1

    Public superUserFlag As Boolean         'variable to set and use for super user
    Public usbDriverLoadedFlag As Boolean   'saves of usb driver has been loaded yet

    Public useEgtFlag = False

    Public comPortStr As String             'com port to open variable

    'data changed flag
    Public dataChangedFlag As Boolean       'if the data has been changed on the screen (ram)

    'misc global variables
    Public versionString As String = CStr(versionMajor) & "." & padZeros(versionMinor, 2) & "." & padZeros(versionBuild, 2)    'used for current version of software, & name of used firmware fiile
    ''' <summary>
    ''' The file name includes versionString, so each version reads and writes its own config file,
    ''' for example nxMonitor.1.10.00.cfg.
    ''' </summary>
    Public CFG_FILE_NAME = "nxMonitor." & versionString & ".cfg"         'define the name of the configuration file
    Public msgBoxTitle = "Maximizer 4"
    Public buildDate(2) As Byte
    Public firmwareUpdateFileName As String

    Public startUpDirectory As String
    Public iniDirectory As String

    Public myDegChar = Chr(&HB0)

    'define the windows (for window with focus
    Public Const NUMBER_OF_WINDOWS = 7
    Public Const frmMainWindowNumber = 0        'main window
    Public Const frmStageOneWindowNumber = 1    '1st stage window
    Public Const frmStageTwoWindowNumber = 2    '2nd stage window
    Public Const frmStageThreeWindowNumber = 3  '3rd stage window
    Public Const frmConfigWindowNumber = 4      'config window
    Public Const frmDataWindowNumber = 5        'data acquision
    Public Const frmExtraWindowNumber = 6       'EXTRAS window

    Public Const TEMPERATURE_TYPE_C = 1
    ''' <summary>
    ''' In VB the bound is the highest index, so this array holds 8 entries, 0 to 7, one more than
    ''' the window numbers. resetWindowPositions fills all 8.
    ''' </summary>
    Public saveWindow(NUMBER_OF_WINDOWS) As windowType                'array of the window types

    Public windowWithFocus As Integer                       '0 - main window         'what window has the focus
    '1 - 1st stage window
    '2 - 2nd stage window
    '3 - 3rd stage window
    '4 - config window
    '5 - data acq window
    '6 - extras window

    Public overrideDisposeFlag As Boolean                   'flag if we want to skip the 'do you want to close screen question'?
    '- needed by main window so it can close without
    'question, but other windows will still have to
    'ask

    'ECU online flags
    Public ecuOnline As Boolean             'is the ecu on-line?
    Public ecuInBootModeFlag As Boolean     'ecu is in boot mode (loader mode)
    Public ecuFoundFlag As Boolean          'has a total of 3 command tests resulted in ecu not found

    Public delayTimerCount As UInt16        'number of 4ms timers to count

    ''' <summary>
    ''' The list position is the MAP_TYPE_ value, so this order must match the constants below.
    ''' </summary>
    Public mapSensorArray() As String = {"User Defined <300 psi", _
                                          "User Defined >300 psi", _
                                          "1 Atm - GM Sensor 16137039", _
                                          "2 Atm - GM Sensor 16009886", _
                                          "3 Atm - GM Sensor 16040749"}

    Public Const MAP_TYPE_USER = 0                                            'user defined (uses selected psi)
    Public Const MAP_TYPE_USER_HIGH_PRESSURE = 1                              'user defined (uses selected psi + larger cals)
    Public Const MAP_TYPE_GM_1 = 2                                            'gm 1 atm sensor
    Public Const MAP_TYPE_GM_2 = 3                                            'gm 2 atm sensor
    Public Const MAP_TYPE_GM_3 = 4                                            'gm 3 atm sensor

    ''' <summary>
    ''' The list position is the CONTROLLER_TYPE_ value.
    ''' </summary>
    Public controllerTypeArray() As String = {"2-Stage 60 Amp", _
                                               "1-Stage 120 Amp", _
                                               "1-Stage Closed Loop"}

    Public Const CONTROLLER_TYPE_DUAL = 0
    Public Const CONTROLLER_TYPE_SINGLE = 1
    Public Const CONTROLLER_TYPE_CLOSED_LOOP = 2

    ''' <summary>
    ''' The list position is the RAMP_TYPE_ value. RAMP_TYPE_TEMP has no entry here.
    ''' </summary>
    Public rampTypeArray() As String = {"RPM Based", _
                                         "Time Based", _
                                         "Throttle Position Based", _
                                         "Pressure Based", _
                                         "Speed Based"}

    Public Const RAMP_TYPE_RPM = 0
    Public Const RAMP_TYPE_TIME = 1
    Public Const RAMP_TYPE_TPS = 2
    Public Const RAMP_TYPE_MAP = 3
    Public Const RAMP_TYPE_SPEED = 4
    Public Const RAMP_TYPE_TEMP = 5

    Public armTypeArray() As String = {"Do Nothing to this Stage", _
                                        "Arm this Stage", _
                                         "Disarm this Stage"}

    Public Const ARM_TYPE_NOTHING = 0
    Public Const ARM_TYPE_ARM = 1
    Public Const ARM_TYPE_DISARM = 2

    Public rampTimeArray() As String = {"Holds", _
                                        "Resets"}

    Public RAMP_TIME_HOLD = 0
    Public RAMP_TIME_RESET = 1

    Public mapUnitsTypeArray() As String = {"psi", _
                                            "kPa"}

    Public Const MAP_UNITS_PSI = 0
    Public Const MAP_UNITS_KPA = 1

    Public firstGearResetTypeArray() As String = {"only at power on", _
                                                  "after 10 sec TPS disable"}
    Public Const FIRST_GEAR_RESET_POWER_ON = 0
    Public Const FIRST_GEAR_RESET_TPS = 1

    Public speedUnitsTypeArray() As String = {"MPH", "KPH"}

    Public Const DISPLAY_MPH = 0
    Public Const DISPLAY_KPH = 1

    ''' <summary>
    ''' Each index matches an RPM_MULT_ constant below, with index 16 being x1. Reordering the list
    ''' changes what stored settings mean.
    ''' </summary>
    Public rpmMultArray() As String = {"/12", "/11", "/10", "/9", "/8", "/7", "/6", "/5.5", "/5", "/4.5", "/4", "/3.5", "/3", "/2.5", "/2", "/1.5", _
                             "x1", "x2", "x3", "x4", "x5", "x6", "x7", "x8", "x9", "x10", "x11", "x12"}
    Public rpmMultArrayMaster() As String = {"/12", "/11", "/10", "/9", "/8", "/7", "/6", "/5.5", "/5", "/4.5", "/4", "/3.5", "/3", "/2.5", "/2", "/1.5", _
                             "x1", "x2", "x3", "x4", "x5", "x6", "x7", "x8", "x9", "x10", "x11", "x12"}
    Public Const RPM_MULT_D_12 = 0
    Public Const RPM_MULT_D_11 = 1
    Public Const RPM_MULT_D_10 = 2
    Public Const RPM_MULT_D_9 = 3
    Public Const RPM_MULT_D_8 = 4
    Public Const RPM_MULT_D_7 = 5
    Public Const RPM_MULT_D_6 = 6
    Public Const RPM_MULT_D_5_5 = 7
    Public Const RPM_MULT_D_5 = 8
    Public Const RPM_MULT_D_4_5 = 9
    Public Const RPM_MULT_D_4 = 10
    Public Const RPM_MULT_D_3_5 = 11
    Public Const RPM_MULT_D_3 = 12
    Public Const RPM_MULT_D_2_5 = 13
    Public Const RPM_MULT_D_2 = 14
    Public Const RPM_MULT_D_1_5 = 15
    Public Const RPM_MULT_1 = 16
    Public Const RPM_MULT_2 = 17
    Public Const RPM_MULT_3 = 18
    Public Const RPM_MULT_4 = 19
    Public Const RPM_MULT_5 = 20
    Public Const RPM_MULT_6 = 21
    Public Const RPM_MULT_7 = 22
    Public Const RPM_MULT_8 = 23
    Public Const RPM_MULT_9 = 24
    Public Const RPM_MULT_10 = 25
    Public Const RPM_MULT_11 = 26
    Public Const RPM_MULT_12 = 27

    'states of data acquisition
    Public Const DATA_ACQ_EVENT_NOT_AVALIBLE = 0
    Public Const DATA_ACQ_EVENT_READ_DIRECTORY = 1
    Public Const DATA_ACQ_EVENT_WRITE_DIRECTORY = 2
    Public Const DATA_ACQ_EVENT_RUNNING = 3
    Public Const DATA_ACQ_EVENT_WAIT_FOR_FORMAT = 4
    Public Const DATA_ACQ_EVENT_FORMAT = 5
    Public Const DATA_ACQ_EVENT_WAIT_FOR_START = 8
    Public Const DATA_ACQ_EVENT_WRITE_STOP_1 = 9
    Public Const DATA_ACQ_EVENT_WRITE_STOP_2 = 10
    Public Const DATA_ACQ_EVENT_NONE = 11

    Public freqTypeArray() = {"10", "11", "12", "13", "14", "15", "16", "17", "18", "19", "20", "21", "22", "23", "24", "25", "26", "27", "28", "29", "30"}

    ''' <summary>
    ''' These are single-bit masks, so they can be combined and tested separately.
    ''' </summary>
    Public Const DIGITAL_OUTPUT_BIT = 1
    Public Const ARM_BIT = 2
    Public Const FIRST_GEAR_BIT = 4
    Public Const OVER_CURRENT_BIT = 8

    Public lambdaDisapayArray() As String = {"Lambda", "Air Fuel Ratio"}

    Public Const DISPLAY_LAMBDA = 0
    Public Const DISPLAY_AFR = 1

    Public lambdaFuelTypeArrayMaster() As String = {"Gasoline - 14.7", _
                                            "LPG - 15.5", _
                                            "Methanol - 6.47", _
                                            "CNG - 17.0", _
                                            "E100 9.0", _
                                            "E90 9.5", _
                                            "E85 - 9.8", _
                                            "E70 - 10.7"}

    Public lambdaFuelTypeArray() As String = {"Gasoline - 14.7", _
                                            "LPG - 15.5", _
                                            "Methanol - 6.47", _
                                            "CNG - 17.0", _
                                            "E100 9.0", _
                                            "E90 9.5", _
                                            "E85 - 9.8", _
                                            "E70 - 10.7"}

    'declare engine data variable
    Public engineData As engineDataType                                    'saves the engine parameters

    Public realTimeData As realTimeDataType                                'saves the real time engine data

    'Colors
    Public foreColorLabel As Color
    Public backColorLabel As Color
    Public foreColorData As Color
    Public backColorData As Color
    Public foreColorError As Color
    Public backColorError As Color

    Public animationLoopCounter As Byte

    Public DIAGNOSTIC_COMMAND_EXIT_DIAG_MODE = 0
    Public DIAGNOSTIC_COMMAND_SET_STATES = 1

    'data acquisition
    Public dataAcqDirectory(255) As Byte
    Public dataAcqPage(255) As Byte
    Public timer3Count As Integer
    Public dataAcquisitionTime As Single
    Public dataAcquisitionTcnt As Single
    Public dataAcquisitionTcntOld As Single
    Public waitForBytesFlag As Boolean

    Public Sub initData()                                               'initalize the engine data file
        Dim i As Integer
        Dim j As Integer

        startUpDirectory = My.Application.Info.DirectoryPath

        iniDirectory = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData)

        If iniDirectory <> "" Then
            iniDirectory = iniDirectory & "\Fabrikam Controls" & "\"
            If My.Computer.FileSystem.DirectoryExists(iniDirectory) Then
            Else
                ' CreateDirectory also creates any missing parent folders.
                Directory.CreateDirectory(iniDirectory)
            End If

        Else
            ' DirectoryPath has no trailing backslash, unlike the AppData path built above. Code
            ' that appends a file name gets a different path form in each branch.
            iniDirectory = startUpDirectory
        End If



        firmwareUpdateFileName = ""

        ecuOnline = False

        ' Bound 2 gives three stages, 0 to 2. Each stage gets 21 ramp points, indices 0 to 20.
        ReDim engineData.stage(2)
        For i = 0 To UBound(engineData.stage)
            ReDim engineData.stage(i).percentArray(20)
            ReDim engineData.stage(i).rampArray(20)

            With engineData.stage(i)
                .enable = False                                         'the solenoid is not enabled
                .solenoidFreqType = 5                                   'set the default to 20 hz
                .rampType = RAMP_TYPE_RPM                               'not used yet, set the ramp type to rpm
                .firstGearEnable = 1                                    'set the first gear default to on
                .firstGearRpm = 4000                                    'set the default first gear rpm
                .firstGearRpmDrop = 500                                 'set the rpm drop
                .firstGearResetType = FIRST_GEAR_RESET_POWER_ON         'set the first gear reset type to power on
                .timeResetType = 0                                      'time reset type
                .digitalOutputPercent = 10                               'set the output percent to 10

                .armType = ARM_TYPE_ARM                                'do default = arm this stage

                For j = 0 To UBound(.percentArray)
                    ' The points are 0 to 100 percent in steps of 5, stored as 0 to 1000. The ramp
                    ' values are 1000 to 6000 in steps of 250.
                    .percentArray(j) = percentToEcuUnits(j * 5)
                    .rampArray(j) = 1000 + j * 250                       'set the ramp values
                Next

                .percentStart = .percentArray(0)
                .percentEnd = .percentArray(UBound(.percentArray))
                .rampStart = .rampArray(0)
                ' rampArray and percentArray have the same bound, so the last percent index is
                ' also the last ramp index.
                .rampEnd = .rampArray(UBound(.percentArray))
            End With

        Next



        engineData.controllerType = CONTROLLER_TYPE_DUAL            'default to 60 amp dual-solenoid controller

        engineData.tpsEnable = False                                'set the tps as the default type
        ' 1 V and 4 V are stored as 100 and 400.
        engineData.tpsOpenVoltage = voltsToEcuUnits(1)
        engineData.tpsClosedVoltage = voltsToEcuUnits(4)
        engineData.tpsArmPercent = percentToEcuUnits(80)
        ' 0.2 s is stored as 20, in hundredths of a second.
        engineData.tpsTimeOut = timeToEcuUnits(0.2)

        engineData.rpmEnable = False
        engineData.rpmMax = 10000
        engineData.rpmMin = 1000
        engineData.rpmTimeOut = timeToEcuUnits(0.2)

        engineData.lambdaEnable = False
        engineData.lambdaUnits = DISPLAY_LAMBDA
        engineData.lambdaFuelType = 0
        ' Lambda is stored in hundredths, so 1.36 is 136 and 0.68 is 68.
        engineData.lambdaCal_5V = lambdaToEcuUnits(1.36, False)
        engineData.lambdaCal_0V = lambdaToEcuUnits(0.68, False)
        engineData.lambdaRangeHigh = lambdaToEcuUnits(1.25, False)
        engineData.lambdaRangeLow = lambdaToEcuUnits(0.75, False)
        engineData.lambdaTimeOut = timeToEcuUnits(0.2)


        'EGT settings
        initTemp()

        engineData.speedEnable = False
        engineData.speedUnits = DISPLAY_MPH
        ' Speed is stored in tenths, so 100 is 1000.
        engineData.speedMax = speedToEcuUnits(100)
        engineData.speedMin = speedToEcuUnits(10)
        engineData.speedPulsesPerMile = 8000
        engineData.speedTimeOut = timeToEcuUnits(0.2)

        engineData.mapEnable = False
        engineData.mapType = MAP_TYPE_GM_1
        engineData.mapUnits = MAP_UNITS_PSI
        engineData.mapRangeHigh = pressureToEcuUnits(20, engineData.mapType, engineData.mapUnits)
        engineData.mapRangeLow = pressureToEcuUnits(5, engineData.mapType, engineData.mapUnits)
        engineData.mapCalHigh = pressureToEcuUnits(13, engineData.mapType, engineData.mapUnits)
        engineData.mapCalLow = pressureToEcuUnits(4, engineData.mapType, engineData.mapUnits)
        engineData.mapTimeOut = timeToEcuUnits(0.2)
        ' This must run after mapType and mapUnits are set. For the preset GM sensors it
        ' overwrites the mapCalHigh and mapCalLow values set above; with GM 1 atm and psi they
        ' become 1382 and 286.
        pickMapCalValues(engineData.mapType, engineData.mapUnits)        'pick the calibration values

        ReDim engineData.siExtraS(4)
        engineData.siExtraS(0) = 10000
        engineData.siExtraS(1) = 10001
        engineData.siExtraS(2) = 10002
        engineData.siExtraS(3) = 10003
        engineData.siExtraS(4) = 10004



        'initalize the real time data
        ReDim realTimeData.solenoidPercent(2)
        ReDim realTimeData.solenoidStatus(2)
        ReDim realTimeData.solenoidArm(2)
        ReDim realTimeData.solenoidGear(2)
        ReDim realTimeData.solenoidDigitalOut(2)
        ReDim realTimeData.solenoidOverCurrentCounter(2)
        ReDim realTimeData.solenoidTime(2)
        ReDim realTimeData.solenoidValue(2)

        With realTimeData.solenoidPercent(0)
            .name = "Stage #1: Percent N2O"
            .cal = 0
            .formatStr = "F1"
            .unitStr = "%"
            .enable = True
            .onString = ""
            .offString = ""
        End With

        With realTimeData.solenoidArm(0)
            .name = "Stage #1: Input #2"
            .enable = True
            .onString = "Armed"
            .offString = "Not Armed"
        End With

        With realTimeData.solenoidGear(0)
            .name = "Stage #1: Gear Lockout"
            .enable = True
            .onString = "Armed"
            .offString = "Not Armed"
        End With

        With realTimeData.solenoidPercent(1)
            .name = "Stage #2: Percent N2O"
            .cal = 0
            .formatStr = "F1"
            .unitStr = "%"
            .enable = True
            .onString = ""
            .offString = ""
        End With

        With realTimeData.solenoidArm(1)
            .name = "Stage #2: Input #2"
            .enable = True
            .onString = "Armed"
            .offString = "Not Armed"
        End With

        With realTimeData.solenoidGear(1)
            .name = "Stage #2: Gear Lockout"
            .enable = True
            .onString = "Armed"
            .offString = "Not Armed"
        End With

        With realTimeData.solenoidPercent(2)
            .name = "Stage #3: Percent N2O  (Fuel)"
            .cal = 0
            .formatStr = "F1"
            .unitStr = "%"
            .enable = True
            .onString = ""
            .offString = ""
        End With

        With realTimeData.solenoidArm(2)
            .name = "Stage #3: Input #2"
            .enable = True
            .onString = "Armed"
            .offString = "Not Armed"
        End With

        With realTimeData.solenoidGear(2)
            .name = "Stage #3: Gear Lockout"
            .enable = True
            .onString = "Armed"
            .offString = "Not Armed"
        End With

        With realTimeData.rpm
            .name = "RPM"
            .enable = True
            .cal = 0
            .formatStr = "F0"
            .unitStr = ""
            .onString = ""
            .offString = ""
        End With

        With realTimeData.tps
            .name = "TPS"
            .enable = True
            .cal = 0
            .formatStr = "F1"
            .unitStr = "%"
            .onString = ""
            .offString = ""
        End With

        With realTimeData.map
            .name = "Pressure"
            .enable = True
            .cal = 14.7
            .formatStr = "F1"
            .unitStr = "psi"
            .onString = ""
            .offString = ""
        End With

        With realTimeData.lambda
            .name = "Lambda"
            .enable = True
            .cal = 1
            .formatStr = "F2"
            .onString = ""
            .offString = ""
        End With

        With realTimeData.egt
            .name = "EGT"
            .enable = True
            .cal = 1
            .formatStr = "F0"
            .onString = ""
            .offString = ""

            ' Chr maps &HB0 through the current ANSI code page.
            .unitStr = myDegChar & "F"

        End With


        With realTimeData.speed
            .name = "Speed"
            .enable = True
            .cal = 0
            .formatStr = "F1"
            .unitStr = "MPH"
            .onString = ""
            .offString = ""
        End With

        'colors
        foreColorLabel = Color.Yellow
        backColorLabel = Color.DodgerBlue
        foreColorData = Color.White
        backColorData = Color.Blue

        foreColorError = Color.Black
        backColorError = Color.Yellow

    End Sub

    Public Sub initTemp()

        engineData.useEgtSensorFlag = False         'set the default to the 5v type sensor

        ' The defaults are in Fahrenheit, so the units are set before they are converted.
        engineData.egtUnits = 0
        engineData.egtCal_5V = temperatureToEcuUnits(2218)
        engineData.egtCal_0V = temperatureToEcuUnits(32)
        engineData.egtRangeHigh = temperatureToEcuUnits(2100)
        engineData.egtRangeLow = temperatureToEcuUnits(100)
        engineData.egtTimeOut = timeToEcuUnits(0.2)
    End Sub

    Public Sub updateUnitStrings()            'used to convert from one units to another
        Select Case engineData.speedUnits
            Case DISPLAY_MPH
                realTimeData.speed.unitStr = "MPH"
            Case DISPLAY_KPH
                realTimeData.speed.unitStr = "KPH"
        End Select

        Select Case engineData.mapUnits
            Case MAP_UNITS_KPA
                realTimeData.map.unitStr = "kPa"
                realTimeData.map.formatStr = "F1"

            Case MAP_UNITS_PSI
                realTimeData.map.unitStr = "psi"
                ' psi is stored in hundredths and kPa in tenths (see pressureToEcuUnits), so the
                ' number of decimals shown follows that.
                realTimeData.map.formatStr = "F2"

        End Select

        If engineData.mapType = MAP_TYPE_USER_HIGH_PRESSURE Then
            ' High pressure sensors store whole units, so this overrides the psi or kPa format
            ' chosen above and must stay after that Select.
            realTimeData.map.formatStr = "F0"

        End If

        Select Case engineData.lambdaUnits
            Case DISPLAY_LAMBDA
                realTimeData.lambda.unitStr = "lambda"
            Case DISPLAY_AFR
                realTimeData.lambda.unitStr = "AFR"
        End Select

        ' Any egtUnits value other than TEMPERATURE_TYPE_C displays as Fahrenheit.
        If engineData.egtUnits = TEMPERATURE_TYPE_C Then
            realTimeData.egt.unitStr = myDegChar & "C"

        Else
            realTimeData.egt.unitStr = myDegChar & "F"
        End If

    End Sub

    ''' <summary>
    ''' Input is clamped to 0 to 100 and stored in tenths. CShort rounds halves to even, so 12.35
    ''' gives 124 and 12.25 gives 122.
    ''' </summary>
    Public Function percentToEcuUnits(ByVal data As Single) As Short       'convert a number from percent to ecu units
        If data < 0 Then data = 0
        If data > 100 Then data = 100
        Return CShort(data * 10)
    End Function

    ''' <summary>
    ''' None of the reverse conversions clamp. They only divide by the scale used on the way in.
    ''' </summary>
    Public Function ecuUnitsToPercent(ByVal data As Short) As Single       'convert a vaule from hecu units to persent
        Return data / 10
    End Function

    ''' <summary>
    ''' This is stored in hundredths of a second. The 300 s clamp keeps the result at or below
    ''' 30000, within the Short range.
    ''' </summary>
    Public Function timeToEcuUnits(ByVal data As Single) As Short          'convert a time in seconds to ECU units
        If data < 0 Then data = 0
        If data > 300 Then data = 300
        Return CShort(data * 100)
    End Function

    Public Function ecuUnitsToTime(ByVal data As Short) As Single          'convert a values from ecu units to seconds
        Return data / 100
    End Function

    ''' <summary>
    ''' This is stored in tenths. The 300 clamp gives at most 3000. MPH and KPH are stored the same
    ''' way.
    ''' </summary>
    Public Function speedToEcuUnits(ByVal data As Single) As Short         'convert a speed in MPH or KPH to ecu units
        If data < 0 Then data = 0
        If data > 300 Then data = 300
        Return CShort(data * 10)
    End Function

    Public Function ecuUnitsToSpeed(ByVal data As Short) As Single         'convert a vaule from ecu units to speed in MPH or kph
        Return data / 10
    End Function

    ''' <summary>
    ''' This is stored in hundredths of a volt, so 15 V is the cap and gives 1500.
    ''' </summary>
    Public Function voltsToEcuUnits(ByVal data As Single) As Short         'converts a number in volts to what the ecu units need
        If data < 0 Then data = 0
        If data > 15 Then data = 15
        Return CShort(data * 100)
    End Function

    Public Function ecuUnitsToVolts(ByVal data As Short) As Single         'convert a value from the ecu to volts
        Return data / 100
    End Function
    Public Function ecuUnitsToLambda(ByVal lambda As Short, Optional ByVal scaleFlag As Boolean = False) As Single        'converts a number in the ecu (and the database) and convert it to a floating point number (used to display the number on a screen). --- with a lambda value, any change to the ECU unit format will need to be propogated to the GUI and any changes to the GUI need to be sent to the ecu
        Return lambda / 100
    End Function

    ''' <summary>
    ''' This is clamped to 0 to 30 and stored in hundredths, so an AFR of 14.7 gives 1470. scaleFlag
    ''' is not used.
    ''' </summary>
    Public Function lambdaToEcuUnits(ByVal lambda As Single, Optional ByVal scaleFlag As Boolean = False) As Short          'converts a number from a textbox on the screen and save it to the lambda format. ---Note: with a lambda value, any change to the gui format needs to be sent to the ECU, and any changes to the ecu unit format of lambda need to be changed on the GUI variables
        If lambda > 30 Then lambda = 30
        If lambda < 0 Then lambda = 0
        Return CShort(lambda * 100)
    End Function

    ''' <summary>
    ''' This is clamped to 0 to 300 and stored in hundredths, giving at most 30000.
    ''' </summary>
    Public Function ratioToEcuUnits(ByVal data As Single) As Short        'convert a ratio of on time to period which has 0% = 0, 100% = 10000 to ecu units
        If data < 0 Then data = 0
        If data > 300 Then data = 300
        Return CShort(data * 100)
    End Function
    Public Function ecuUnitsToRatio(ByVal data As Short) As Single        'convert ecu units to to persantage on time
        Return data / 100
    End Function

    Public Sub resetWindowPositions()                   'set the windows to a default sane position
        Dim i As Integer

        'main window
        saveWindow(frmMainWindowNumber).top = 10
        saveWindow(frmMainWindowNumber).left = 10
        saveWindow(frmMainWindowNumber).width = 1000
        saveWindow(frmMainWindowNumber).height = 850

        'reset the other windows
        For i = 1 To NUMBER_OF_WINDOWS
            saveWindow(i).top = 10 + i * 10
            saveWindow(i).left = 10 + i * 10
            saveWindow(i).width = 300
            saveWindow(i).height = 300
        Next

        saveWindow(frmDataWindowNumber).left = 0
        saveWindow(frmDataWindowNumber).top = 0
        saveWindow(frmDataWindowNumber).width = 950
        saveWindow(frmDataWindowNumber).height = 140

        saveWindow(frmConfigWindowNumber).left = 0
        saveWindow(frmConfigWindowNumber).top = 145
        saveWindow(frmConfigWindowNumber).width = 900
        saveWindow(frmConfigWindowNumber).height = 580

        'stage 1, 2, 3 windows in one spot
        saveWindow(frmStageOneWindowNumber).top = 145   'y placment
        saveWindow(frmStageOneWindowNumber).left = 50

        saveWindow(frmStageTwoWindowNumber).top = 145   'y placment
        saveWindow(frmStageTwoWindowNumber).left = 100

        saveWindow(frmStageThreeWindowNumber).top = 145   'y placment
        saveWindow(frmStageThreeWindowNumber).left = 150

        'extras window
        saveWindow(frmExtraWindowNumber).width = 200
        saveWindow(frmExtraWindowNumber).height = 200
    End Sub

    Public Sub resetConfig()                            'reset the config information
        ' The config file holds these two after the window records.
        startUpDirectory = My.Application.Info.DirectoryPath
        firmwareUpdateFileName = ""
    End Sub

    ''' <summary>
    ''' num is a Byte, so a value above 255 cannot be passed. A string already at or past length is
    ''' returned unchanged and never cut. For example, 5 with length 2 gives "05".
    ''' </summary>
    Public Function padZeros(ByVal num As Byte, ByVal length As Integer) As String          'pad the string with zeros
        Dim i As Integer
        Dim temp As String = Format(num, "F0")
        For i = Len(temp) + 1 To length
            temp = "0" & temp
        Next
        Return temp
    End Function

    ''' <summary>
    ''' A Single holds every value from 0 to 65535 exactly. For example, &amp;HFF and &amp;HFE give
    ''' 65534, which becomes -2.
    ''' </summary>
    Public Function SignedIntConversion(ByVal highByte As Byte, ByVal lowByte As Byte) As Short         'combine the low and high bytes into a short data type (-32768 to 32767)
        Dim temp As Single
        temp = highByte * 256 + lowByte
        If temp > 32767 Then
            Return CShort(temp - 65536)
        Else
            Return CShort(temp)
        End If
    End Function

    Public Function unSignedIntConversion(ByVal highByte As Byte, ByVal lowByte As Byte) As UInt16     'convert two bytes to a  data unsigned integer (0 to 65535)
        ' The arithmetic is done as Integer, so the largest result, 65535, fits UInt16 without
        ' overflow.
        Return highByte * 256 + lowByte
    End Function

    ''' <summary>
    ''' Negative values are first mapped to their 16-bit two's complement, so -1 becomes 65535 and
    ''' both byte functions return &amp;HFF.
    ''' </summary>
    Public Function LowbyteSI(ByVal data As Short) As Byte      'return the low byte of a signed integer
        Dim newData As UInt16
        If data < 0 Then
            newData = data + 65536
        Else
            newData = CUShort(data)
        End If
        Return LowByteUI(newData)
    End Function

    Public Function HighByteSI(ByVal data As Short) As Byte     'find the high byte of a signed integer
        Dim newData As UInt16
        If data < 0 Then
            newData = data + 65536
        Else
            newData = CUShort(data)
        End If
        Return HighByteUI(newData)
    End Function

    Public Function LowByteUI(ByVal data As UInt16) As Byte     'return the low byte of an unsigned integer
        Return CByte(data Mod 256)
    End Function

    Public Function HighByteUI(ByVal data As UInt16) As Byte       'return the high byte of an unisigned integer
        Return CByte(data \ 256)
    End Function

    ''' <summary>
    ''' This always returns two characters for a byte, for example 10 gives "0A".
    ''' </summary>
    Public Function hex1(ByVal x As Byte) As String            'convert a number to a hex string (adds leading zeros)
        If x < 16 Then
            Return "0" & Hex(x)
        Else
            Return Hex(x)
        End If
    End Function

    ''' <summary>
    ''' FileInfo.Exists is False for a folder of that name. An empty or malformed path throws from
    ''' the constructor rather than returning False.
    ''' </summary>
    Public Function FileExists(ByVal FileFullPath As String) As Boolean     'test if the file exists
        Return New FileInfo(FileFullPath).Exists
    End Function

    ''' <summary>
    ''' High pressure sensors store whole units and ignore unitType. kPa is stored in tenths and psi
    ''' in hundredths. Each clamp keeps the result within plus or minus 30000, which fits a Short.
    ''' For example, 14.7 psi gives 1470.
    ''' </summary>
    Public Function pressureToEcuUnits(ByVal pressure As Single, ByVal sensorType As Byte, _
                                       ByVal unitType As Byte) As Short         'convert unit defined map to ecu units
        If sensorType = MAP_TYPE_USER_HIGH_PRESSURE Then
            If pressure > 30000 Then pressure = 30000
            If pressure < -30000 Then pressure = -30000
            Return pressure
        Else
            If unitType = MAP_UNITS_KPA Then
                If pressure > 3000 Then pressure = 3000
                If pressure < -3000 Then pressure = -3000
                Return pressure * 10

            Else
                If pressure > 300 Then pressure = 300
                If pressure < -300 Then pressure = -300
                Return pressure * 100

            End If
        End If
    End Function

    Public Function ecuUnitsToPressure(ByVal pressure As Short, ByVal sensorType As Byte, _
                                       ByVal unitType As Byte) As Single        'convert ecu units to pressure for map
        ' This must use the same sensorType and unitType that were used when the value was stored,
        ' or the scale is off by 10 or 100.
        If sensorType = MAP_TYPE_USER_HIGH_PRESSURE Then
            Return pressure

        Else
            If unitType = MAP_UNITS_KPA Then
                Return pressure / 10

            Else
                Return pressure / 100

            End If
        End If
    End Function

    ''' <summary>
    ''' 101.325 kPa equals 14.696 psi, so 100 kPa gives about 14.50 psi.
    ''' </summary>
    Public Function kpa2psi(ByVal kpa As Single) As Single      'convert kpa to psi
        Return kpa * 14.696 / 101.325
    End Function

    Public Function psi2kpa(ByVal psi As Single) As Single      'convert psi to kpa
        Return psi * 101.325 / 14.696
    End Function

    Public Sub pickMapCalValues(ByVal sensorType As Byte, ByVal sensorUnits As Byte)        'pick the proper cal values
        Dim cal0 As Short
        Dim cal5 As Short

        ' Any units value other than MAP_UNITS_PSI takes the kPa table.
        If sensorUnits = MAP_UNITS_PSI Then
            Select Case sensorType
                Case MAP_TYPE_USER                  'user defined type use the settings from above

                Case MAP_TYPE_USER_HIGH_PRESSURE

                Case MAP_TYPE_GM_1
                    cal0 = 286                          'set the default (16137039) (1 atm sensor)
                    cal5 = 1382

                Case MAP_TYPE_GM_2
                    cal0 = 406                          'set the default (16009886) (2 atm sensor)
                    cal5 = 2726

                Case MAP_TYPE_GM_3
                    cal0 = 472                          'set the default (16040749) (3 atm sensor)
                    cal5 = 4120

                Case Else
                    MsgBox("unknown Map Type")

            End Select
        Else
            Select Case sensorType
                Case MAP_TYPE_USER                  'user defined type use the settings from above

                Case MAP_TYPE_USER_HIGH_PRESSURE

                ' The kPa pairs match the psi pairs above through psi2kpa at tenths of a kPa. For
                ' example, 286 is 2.86 psi, which gives 197 (19.7 kPa), and 1382 is 13.82 psi,
                ' which gives 953.
                Case MAP_TYPE_GM_1
                    cal0 = 197                          'set the default (16137039) (1 atm sensor)
                    cal5 = 953

                Case MAP_TYPE_GM_2
                    cal0 = 280                          'set the default (16009886) (2 atm sensor)
                    cal5 = 1880

                Case MAP_TYPE_GM_3
                    cal0 = 325                          'set the default (16040749) (3 atm sensor)
                    cal5 = 2841

                Case Else
                    MsgBox("unknown Map Type")

            End Select
        End If


        ' An unknown sensor type passes this test with cal0 and cal5 still 0, so both calibration
        ' values are stored as 0 after the message box. The user types keep whatever calibration
        ' is already in engineData.
        If sensorType <> MAP_TYPE_USER And sensorType <> MAP_TYPE_USER_HIGH_PRESSURE Then       'only pick the value if it's a preset value
            engineData.mapCalLow = cal0
            engineData.mapCalHigh = cal5
        End If
    End Sub

    ''' <summary>
    ''' The value is always stored in tenths of a degree Fahrenheit, whatever the display units.
    ''' Celsius input uses a 32 offset, so 100 C gives 212 F and is stored as 2120. The clamp of
    ''' plus or minus 3200 F keeps the result within plus or minus 32000.
    ''' </summary>
    Public Function temperatureToEcuUnits(ByVal temp As Single) As Short        'converts a temperature to ecu units from screen units
        Dim tempF As Single                                 'needs to be converted to F

        ' This reads the current engineData.egtUnits, so the same number converts differently once
        ' the units change.
        If engineData.egtUnits = TEMPERATURE_TYPE_C Then
            tempF = temp * 9 / 5 + 32
        Else
            tempF = temp
        End If

        If tempF > 3200 Then tempF = 3200                   'limit to 3200
        If tempF < -3200 Then tempF = -3200

        Return CShort(tempF * 10)                          'shift over

    End Function

    ''' <summary>
    ''' This reverses temperatureToEcuUnits with the same 32 offset, so a Celsius value comes back
    ''' as it went in, apart from rounding to tenths.
    ''' </summary>
    Public Function ecuUnitsToTemperature(ByVal tempF As Short) As Single       'convert the integer to a float
        Dim temp As Single = tempF / 10                     'shift over

        If engineData.egtUnits = TEMPERATURE_TYPE_C Then
            temp = ((temp - 32) * 5 / 9)
        End If

        Return temp


    End Function

End Module
