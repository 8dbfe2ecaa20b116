''' <summary>
''' Shared data shapes for the program: a link status code, per-stage settings grouped inside engine
''' settings, live readings where each sensor or solenoid channel keeps its values, labels and flags
''' in one realTimeDataSubType, and a window's saved geometry. Every array field is declared without
''' a size, so it stays Nothing in a new structure until code allocates it with ReDim. Arrays are
''' reference types, so copying a structure copies only the array reference, and the two copies then
''' share the same elements.
''' </summary>
Public Enum comStatus
    ok = 1
    timeout = 2
    wrongSync = 3
    offline = 4
End Enum

''' <summary>
''' Holds one stage's settings. Flags and type selectors are stored as Byte, not Boolean, and no
''' range is enforced here.
''' </summary>
Public Structure stageType
    Public enable As Byte
    Public armType As Byte
    Public solenoidFreqType As Byte
    Public digitalOutputPercent As Short
    Public firstGearEnable As Byte
    Public firstGearRpm As Short
    Public firstGearRpmDrop As Short
    Public firstGearResetType As Byte
    Public timeResetType As Byte
    ''' <summary>
    ''' This array and rampArray are both unsized, so either one must be allocated before it is
    ''' indexed or a NullReferenceException follows.
    ''' </summary>
    Public percentArray() As Short
    Public percentStart As Short
    Public percentEnd As Short
    Public rampType As Byte
    Public rampArray() As Short
    Public rampStart As Short
    Public rampEnd As Short
    Public rampTimeType As Byte
    Public closedLoopEnable As Byte
    Public closedLoopGain As Byte
    Public closedLoopSetPoint As Short
End Structure

Public Structure engineDataType
    Public controllerType As Byte
    ''' <summary>
    ''' Each element is a full stageType, so allocating this array still leaves each stage's own
    ''' arrays as Nothing.
    ''' </summary>
    Public stage() As stageType
    Public rpmEnable As Byte
    Public rpmMin As Short
    Public rpmMax As Short
    Public rpmTimeOut As Short
    Public rpmMult As Short
    Public speedEnable As Byte
    Public speedUnits As Byte
    Public speedPulsesPerMile As Short
    Public speedMin As Short
    Public speedMax As Short
    Public speedTimeOut As Short
    Public tpsEnable As Byte
    Public tpsOpenVoltage As Short
    Public tpsClosedVoltage As Short
    Public tpsTimeOut As Short
    Public tpsArmPercent As Short
    Public mapEnable As Byte
    Public mapType As Byte
    Public mapUnits As Byte
    Public mapCalLow As Short
    Public mapCalHigh As Short
    Public mapRangeLow As Short
    Public mapRangeHigh As Short
    Public mapTimeOut As Short
    Public lambdaEnable As Byte
    Public lambdaUnits As Byte
    Public lambdaFuelType As Byte
    Public lambdaCal_5V As Short
    Public lambdaCal_0V As Short
    Public lambdaRangeLow As Short
    Public lambdaRangeHigh As Short
    Public lambdaTimeOut As Short
    Public lambdaStochRatio As Short
    Public useEgtSensorFlag As Byte
    Public egtUnits As Byte
    Public egtCal_5V As Short
    Public egtCal_0V As Short
    Public egtRangeLow As Short
    Public egtRangeHigh As Short
    Public egtTimeOut As Short
    Public siExtraS() As Short
End Structure

''' <summary>
''' Holds a reading as raw, volts and calibration values, along with display strings and status
''' flags. validFlag is a Byte, while the other flags are Boolean.
''' </summary>
Public Structure realTimeDataSubType
    Public enable As Boolean
    Public name As String
    Public cal As Single
    Public raw As Single
    Public volts As Single
    Public formatStr As String
    Public unitStr As String
    Public onString As String
    Public offString As String
    Public highlight As Boolean
    Public validFlag As Byte
    Public skipFlag As Boolean
    Public errorFlag As Boolean
    Public firstTransitionFlag As Boolean
End Structure

Public Structure realTimeDataType
    ''' <summary>
    ''' Holds the per-solenoid arrays. None of them is sized here, so each one needs its own ReDim.
    ''' </summary>
    Public solenoidPercent() As realTimeDataSubType
    Public solenoidStatus() As Byte
    Public solenoidArm() As realTimeDataSubType
    Public solenoidGear() As realTimeDataSubType
    Public solenoidDigitalOut() As Byte
    Public solenoidOverCurrentCounter() As Byte
    Public solenoidTime() As Single
    Public solenoidValue() As Single
    Public tps As realTimeDataSubType
    Public map As realTimeDataSubType
    Public lambda As realTimeDataSubType
    Public rpm As realTimeDataSubType
    Public speed As realTimeDataSubType
    Public egt As realTimeDataSubType
    Public batteryVoltage As realTimeDataSubType
    Public systemTemperature As realTimeDataSubType
    Public systemLockOut As Byte
    Public speedCounter As UShort
    Public dataAcqEvent As Byte
End Structure

''' <summary>
''' Stores a window's position, size, open flag and state, all as Integer except open.
''' </summary>
Public Structure windowType
    Public top As Integer
    Public left As Integer
    Public width As Integer
    Public height As Integer
    Public open As Boolean
    Public windowState As Integer
End Structure
