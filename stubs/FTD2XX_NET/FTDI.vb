' Stand-in for FTDI's managed driver wrapper (FTD2XX_NET.FTDI): it lists one device, the simulated
' controller of Controller.vb, and carries the bytes between the program and it. Only the members
' that telletra calls are here.
Namespace FTD2XX_NET
    Public Class FTDI

        Public Enum FT_STATUS
            FT_OK = 0
            FT_DEVICE_NOT_OPENED = 3
        End Enum

        Public Enum FT_FLOW_CONTROL As UShort
            FT_FLOW_NONE = 0
        End Enum

        Public Enum FT_DATA_BITS As Byte
            FT_BITS_8 = 8
        End Enum

        Public Enum FT_STOP_BITS As Byte
            FT_STOP_BITS_1 = 0
        End Enum

        Public Enum FT_PARITY As Byte
            FT_PARITY_NONE = 0
        End Enum

        Public Enum FT_PURGE As UInteger
            FT_PURGE_RX = 1
            FT_PURGE_TX = 2
        End Enum

        Public Class FT_DEVICE_INFO_NODE
            Public Description As String
            Public LocId As UInteger
        End Class

        Private Const DEVICE_DESCRIPTION As String = "Maximizer 4"
        Private Const DEVICE_LOCATION As UInteger = &H21

        Private unit As Controller

        Public ReadOnly Property IsOpen As Boolean
            Get
                Return unit IsNot Nothing
            End Get
        End Property

        Public Function Close() As FT_STATUS
            unit = Nothing
            Return FT_STATUS.FT_OK
        End Function

        ' The controller is plugged in while its unit folder exists.
        Public Function GetNumberOfDevices(ByRef count As UInteger) As FT_STATUS
            count = If(Directory.Exists(Controller.UnitFolder()), 1UI, 0UI)
            Return FT_STATUS.FT_OK
        End Function

        Public Function GetDeviceList(ByVal list() As FT_DEVICE_INFO_NODE) As FT_STATUS
            If list.Length > 0 Then list(0) = New FT_DEVICE_INFO_NODE With {.Description = DEVICE_DESCRIPTION, .LocId = DEVICE_LOCATION}
            Return FT_STATUS.FT_OK
        End Function

        Public Function OpenByLocation(ByVal location As UInteger) As FT_STATUS
            If location <> DEVICE_LOCATION Or Not Directory.Exists(Controller.UnitFolder()) Then Return FT_STATUS.FT_DEVICE_NOT_OPENED
            unit = Controller.Attach()
            Return FT_STATUS.FT_OK
        End Function

        ''' <summary>
        ''' The settings calls ignore their arguments and only report whether a unit is attached,
        ''' where the real driver applies each setting to the device.
        ''' </summary>
        Public Function SetLatency(ByVal milliseconds As Byte) As FT_STATUS
            Return Status()
        End Function

        Public Function SetTimeouts(ByVal readTimeout As UInteger, ByVal writeTimeout As UInteger) As FT_STATUS
            Return Status()
        End Function

        Public Function SetFlowControl(ByVal flowControl As FT_FLOW_CONTROL, ByVal xon As Byte, ByVal xoff As Byte) As FT_STATUS
            Return Status()
        End Function

        Public Function SetBaudRate(ByVal baudRate As UInteger) As FT_STATUS
            Return Status()
        End Function

        Public Function SetDataCharacteristics(ByVal dataBits As FT_DATA_BITS, ByVal stopBits As FT_STOP_BITS, ByVal parity As FT_PARITY) As FT_STATUS
            Return Status()
        End Function

        Public Function Purge(ByVal mask As FT_PURGE) As FT_STATUS
            If unit Is Nothing Then Return FT_STATUS.FT_DEVICE_NOT_OPENED
            ' The transmit bit does nothing here, unlike the real driver, which also empties the
            ' device's transmit buffer.
            If (mask And FT_PURGE.FT_PURGE_RX) <> 0 Then unit.Reply.Clear()
            Return FT_STATUS.FT_OK
        End Function

        Public Function Write(ByVal data() As Byte, ByVal length As UInteger, ByRef written As UInteger) As FT_STATUS
            written = 0
            If unit Is Nothing Then Return FT_STATUS.FT_DEVICE_NOT_OPENED
            unit.Receive(data, CInt(length))
            written = length
            Return FT_STATUS.FT_OK
        End Function

        Public Function Read(ByVal data() As Byte, ByVal length As UInteger, ByRef count As UInteger) As FT_STATUS
            count = 0
            If unit Is Nothing Then Return FT_STATUS.FT_DEVICE_NOT_OPENED
            ' Returns at once with what is queued, possibly fewer than length bytes, while the
            ' real driver's Read waits for them up to the read timeout.
            Do While count < length And unit.Reply.Count > 0
                data(CInt(count)) = unit.Reply.Dequeue()
                count += 1UI
            Loop
            Return FT_STATUS.FT_OK
        End Function

        Public Function GetRxBytesAvailable(ByRef count As UInteger) As FT_STATUS
            count = 0
            If unit Is Nothing Then Return FT_STATUS.FT_DEVICE_NOT_OPENED
            count = CUInt(unit.Reply.Count)
            Return FT_STATUS.FT_OK
        End Function

        Private Function Status() As FT_STATUS
            If unit Is Nothing Then Return FT_STATUS.FT_DEVICE_NOT_OPENED
            Return FT_STATUS.FT_OK
        End Function
    End Class
End Namespace
