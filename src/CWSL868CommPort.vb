''' <summary>
''' Drives a radio modem over a serial port using a binary API frame format: every frame is the
''' start byte &amp;H7E, a two-byte big-endian payload length, the payload and one checksum byte.
''' The DataReceived handler splits incoming bytes the same way and hands each frame to
''' ReceiveAPI_Response. Configuration commands are built into frames, appended to a locked queue
''' and written one at a time; each local command response updates the cached device settings and
''' triggers the next queued write. The blocking WSL868_* methods reset the shared stCurrentPacket
''' counters, start a request, then pump the message loop in WaitResponse until enough responses are
''' counted or a timer tick marks the timeout. Received radio data, transmit status, modem resets,
''' raw RSSI blocks and frames matching the MBUS identifier pairs all reach callers through the
''' single WSL868Event.
''' </summary>
Public Class CWSL868CommPort

    ''' <summary>
    ''' Replaced by the logger passed to the constructor. The receive handler and the open and close
    ''' paths report exceptions through it, while the private TraceException below writes to the
    ''' caller's message list instead.
    ''' </summary>
    Public m_CTraceLog As New SEUTILS.CLogManager
    Public Enum e_SUPPORTED_DEVICES
        WSL868
        WSL868_SU
        GENERIC
    End Enum
    Public Const WSL868_DEVICE_STRING As String = "WSL868"
    Public Const WSL868_SU_SE_DEVICE_STRING As String = "WSL868-SU (TorlaTra)"
    ''' <summary>
    ''' GENERIC and any value outside the enum both return an empty string, so a caller cannot tell
    ''' the two apart from the result.
    ''' </summary>
    Public Shared Function GetModelNameFromDevice(ByVal SupportedDevice As e_SUPPORTED_DEVICES) As String
        Select Case SupportedDevice
            Case e_SUPPORTED_DEVICES.WSL868
                Return WSL868_DEVICE_STRING

            Case e_SUPPORTED_DEVICES.WSL868_SU
                Return WSL868_SU_SE_DEVICE_STRING

            Case e_SUPPORTED_DEVICES.GENERIC
                Return ""
            Case Else
                Return ""
        End Select
    End Function
    ''' <summary>
    ''' Created in the constructor but opened only by OpenPort; WithEvents binds DataReceived and
    ''' ErrorReceived to the handlers below. SerialPort raises DataReceived on a secondary thread,
    ''' so WSL868Event handlers raised from the receive path run on that thread, not the caller's.
    ''' </summary>
    Public WithEvents serialPort As System.IO.Ports.SerialPort

    ''' <summary>
    ''' The only notification channel. action gives the kind of event, command the AT command in
    ''' flight (NoCommand for unsolicited frames), rxPkt the received data and rcvStatus the
    ''' detailed outcome. Handlers run synchronously on the raising thread, and inside the queue
    ''' lock when raised from commMessageQueue_SendMessage.
    ''' </summary>
    Public Event WSL868Event(ByVal action As e_WSL868_EVENTS, ByVal command As e_WS868_COMMANDS, ByRef rxPkt As t_RxPacket, ByRef rcvStatus As e_WSL868_ACTION_STATUS)
    Public Const DEFAULT_BAUDRATE As Integer = 9600

    Public Const DEFAULT_IO_PARITY As IO.Ports.Parity = IO.Ports.Parity.None

    Public Const DEFAULT_DATABIT As Integer = 8

    Public Const DEFAULT_PORT_BITS As IO.Ports.StopBits = IO.Ports.StopBits.One

    Public Const DEFAULT_HANDSHAKE As IO.Ports.Handshake = IO.Ports.Handshake.None

    Public Const BROADCAST_NODEID As UInt16 = &HFFFF
    ''' <summary>
    ''' Fixed wait used by the key-counter, super-user password and RSSI-logger wrappers, which take
    ''' no Timeout argument of their own.
    ''' </summary>
    Public Const COMMAND_TIMEOUT_MSEC As Integer = 4000
    Public Const WAIT_WOR_ACK_TIMEOUT_MSEC As Integer = 1000
    Public Const DEFAULT_PREAMBLE_DURATION As Integer = 5500
    Public Const QUICK_TC_DELAY_BETWEEN_DEVICES As Integer = 100
    Public Const DEFAULT_POWER_LEVEL As Integer = 8
    Private m_WSL868_FrameMode As e_WSL868_FRAME_MODE = e_WSL868_FRAME_MODE.NORMAL
    Public Enum e_WSL868_FRAME_MODE
        NORMAL = 0
        WOR_FRAME = 10
    End Enum

    Public Property FrameMode() As e_WSL868_FRAME_MODE
        Get
            Return m_WSL868_FrameMode
        End Get
        Set(ByVal value As e_WSL868_FRAME_MODE)
            m_WSL868_FrameMode = value
        End Set
    End Property

    Private Const m_MODULENAME As String = "WSL868 Communication Interface"
    Private Const WSL868_PACKET_RX_START As Byte = 0
    Private Const WSL868_PACKET_RX_LENGTH_1 As Byte = 1
    Private Const WSL868_PACKET_RX_LENGTH_2 As Byte = 2
    Private Const WSL868_PACKET_RX_PAYLOAD As Byte = 3
    Private Const WSL868_PACKET_RX_CRC As Byte = 4
    ''' <summary>
    ''' Written first by SendAPICommand and expected first by the receive handler, which discards
    ''' all pending input when a read begins on any other byte.
    ''' </summary>
    Private Const WSL868_PACKET_STARTBYTE As Byte = &H7E
    Private Const WSL868_PACKET_ESCAPE As Byte = &H7D
    Private Const WSL868_INPUTS As Byte = 15
    Private Const WSL868_MAX_PACKET_SIZE As Byte = 100
    ''' <summary>
    ''' The receive handler and ReceiveAPI_Response compare these pairs with frame bytes 2 and 3:
    ''' the HCA pair in stored order (element 0 against byte 2), the MAD and MAD EVO pairs with
    ''' their two bytes swapped (element 0 against byte 3).
    ''' </summary>
    Public Shared WSL868_MBUS_BMT_IDENTIFICATOR_BYTE As Byte() = {9, &HB4}
    Public Shared WSL868_MBUS_MAD_IDENTIFICATOR_BYTE As Byte() = {20, &HC5}
    Public Shared WSL868_MBUS_HCA_IDENTIFICATOR_BYTE As Byte() = {&HB2, &H40}
    Public Shared WSL868_MBUS_MAD_EVO_IDENTIFICATOR_BYTE As Byte() = {&H34, &H24}

    Private m_stRxBuffer As String
    Private m_strATOK As String = "OK"
    Private m_strATERROR As String = "ERROR"
    ''' <summary>
    ''' The frame most recently taken from the queue and written. ReceiveAPI_Response matches a
    ''' reply's frame ID against its API.FrameId, and events report its ATCommandName. It is written
    ''' only under the queue lock, in commMessageQueue_SendMessage.
    ''' </summary>
    Private m_CurrentATcommand As t_API_FRAME
    ''' <summary>
    ''' Caller-owned list that TraceLog appends to under its SyncRoot; left Nothing when the
    ''' constructor gets no list, which turns logging off for this instance.
    ''' </summary>
    Private m_MessageLogListCallback As ArrayList
    Private m_ATCommand_MsgList As New ArrayList  'This queue is progressivly written and read every time
    Private m_strCommPortName As String
    ''' <summary>
    ''' busy only while commMessageQueue_SendMessage writes a frame. The receive handler, a
    ''' timed-out WaitResponse and ClearPendingCommands also set it back to Idle.
    ''' </summary>
    Private m_PortStatus As t_PORT_STATUS = t_PORT_STATUS.Idle


    '****************************************
    'Wsl868 Public Variable send by the device
    '****************************************
    Private m_IsSniffer As Byte
    ''' <summary>
    ''' Cached network settings. They are filled from ID, CH and MY responses in
    ''' ParseAPI_ReceiveResponse, or set directly by SetPanIdAndChannel_RequestStart and the
    ''' matching properties, which do not contact the device.
    ''' </summary>
    Private m_NA As Byte = 0
    Private m_MY As UInt16 = 0
    Private m_CH As Byte = 0
    ''' <summary>
    ''' Holds the data of the last PX response, read as a little-endian number.
    ''' </summary>
    Private m_DeviceStatus As Byte
    Private m_MySerialNumber As String
    ''' <summary>
    ''' These seven version bytes are filled in order from the first seven data bytes of a VR
    ''' response and keep their old values when the reply carries no data.
    ''' </summary>
    Private m_FwMajor As Byte
    Private m_FwMinor As Byte
    Private m_FwReview As Byte
    Private m_BoardVersion As Byte
    Private m_ProtVerMaj As Byte
    Private m_ProVertMinor As Byte
    Private m_ProVertRevision As Byte
    ''' <summary>
    ''' Eleven entries until the first KC response, whose decoded array replaces this one entirely,
    ''' with as many counters as the reply carried.
    ''' </summary>
    Private m_KeyCounterList(10) As UInt16
    Private m_NetworkIdentifier As String
    Private m_NodeDiscoveryTime As Byte = 0
    Private m_NumOfNodes As Integer = 0
    Private m_NodeList() As st_Node
    Private m_DeviceConfiguration As t_CoordinatorEnable
    Private m_ModemStatus As t_API_ModemStatus
    Private m_DestinationAddress As UInt16
    ''' <summary>
    ''' Last frame ID handed out. BuildUpAPI_ATCommand and SendDataPacket both draw from it, so AT
    ''' commands and data packets share one sequence. Starting from 0, the first frame gets ID 1,
    ''' and after 255 the next ID is 2, so the value never overflows the Byte.
    ''' </summary>
    Private m_CurrentFrameID As Byte
    Private m_NodeDiscoveryWaitingNodesInfo As Boolean = False
    Private m_IsChangeToNewMode As Boolean = False
    ''' <summary>
    ''' Status byte of the last local command response; each blocking wrapper returns False when it
    ''' is above zero. It is not cleared when a new request starts, so a wait that ends without a
    ''' fresh reply reads the previous status.
    ''' </summary>
    Private m_CommandResponse As Byte
    ''' <summary>
    ''' Set from the first data byte of an RU response: True only when that byte is 1.
    ''' </summary>
    Private m_boRadioEnabled As Boolean = False
    ''' <summary>
    ''' Chooses how the receive handler reads bytes: AT_Commands parses framed API packets,
    ''' RSSI_Logger takes raw blocks. WSL868_RssiLogger switches to RSSI_Logger on success, and
    ''' every frame written by commMessageQueue_SendMessage switches back.
    ''' </summary>
    Private m_Mode As e_Mode = e_Mode.AT_Commands

    ''' <summary>
    ''' Handshake state between the blocking wrappers and the receive path. The wrappers reset
    ''' Request and the counters, CheckFlagStatus counts responses, the timer tick sets
    ''' TimeoutIsExpired and a frame-ID mismatch sets StopWaiting. It is one structure field shared
    ''' by both threads without a lock.
    ''' </summary>
    Private stCurrentPacket As t_CSPROD_RX_INTERFACE
    ''' <summary>
    ''' A Tick-based timer whose events arrive through the message loop. This is why every wait loop
    ''' below calls Application.DoEvents: without pumping, the expiry flag would not be set.
    ''' </summary>
    Public WithEvents stPacketTimer As New Timer

    ''' <summary>
    ''' Cached from CS, RF, PL and PA responses; each keeps only the first data byte of its reply,
    ''' while m_WakeUp below takes the whole reply as a little-endian number.
    ''' </summary>
    Private m_CCACriteria As Byte
    Private m_RadioConfig As Byte
    Private m_PacketLength As Byte
    Private m_PowerLevel As Byte
    Private m_WakeUp As UInt16
    Public Structure ApiFrameData
        Public cmdID As Byte
        Public cmdData As Byte()
    End Structure

    ''' <summary>
    ''' Trims, then parses as hexadecimal when the second character is x or X, otherwise as decimal:
    ''' "0x1F" drops its first two characters and gives 31, "42" gives 42. Only the second character
    ''' is tested, and strings of two characters or fewer are always decimal. Any parse failure sets
    ''' u64value to 0 and returns False.
    ''' </summary>
    Public Function ConvertString2Uint64(ByVal strU64value As String, ByRef u64value As UInt64) As Boolean
        Try
            strU64value = Trim(strU64value)
            If strU64value.Length > 2 Then 'minimum O1
                If strU64value(1) = "x" Or strU64value(1) = "X" Then
                    strU64value = strU64value.Remove(0, 2)
                    u64value = Convert.ToUInt64(strU64value, 16)
                Else
                    u64value = Convert.ToUInt64(strU64value, 10)
                End If
            Else
                u64value = Convert.ToUInt64(strU64value, 10)
            End If
            Return True
        Catch ex As Exception
            u64value = 0
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Reverses BitConverter's output, which follows host byte order, so on a little-endian host
    ''' the array is most significant byte first: &amp;H0102030405060708 becomes 01 02 03 04 05 06
    ''' 07 08. The ByRef array is always replaced with a new eight-byte one.
    ''' </summary>
    Public Function ConvertULongToByteArray(ByVal u64addr As UInt64, ByRef au8ArrayByte() As Byte) As Boolean
        Dim i As Integer
        au8ArrayByte = New Byte(7) {}
        Dim lowEndianAddress64() As Byte = BitConverter.GetBytes(u64addr)
        For i = 0 To lowEndianAddress64.GetUpperBound(0)
            au8ArrayByte(i) = lowEndianAddress64(lowEndianAddress64.GetUpperBound(0) - i)
        Next

    End Function

    ''' <summary>
    ''' Only prepares the SerialPort object and its name; the port stays closed until OpenPort sets
    ''' the line parameters and opens it. serialPort is created before the TraceLog call because
    ''' TraceLog reads serialPort.PortName.
    ''' </summary>
    Public Sub New(ByVal CommPortNumber As String, _
                   ByRef ArrayList_Callback As ArrayList, _
                   ByRef TraceLogger As SEUTILS.CLogManager)

        m_strCommPortName = CommPortNumber
        serialPort = New System.IO.Ports.SerialPort
        serialPort.PortName = m_strCommPortName
        If ArrayList_Callback IsNot Nothing Then
            m_MessageLogListCallback = ArrayList_Callback
            TraceLog(SEUTILS.CLogManager.e_MESSAGE_LEVEL.INFO, SEUTILS.CLogManager.e_MESSAGE_TYPE.USER_MESSAGE, "WSL868 Comm Port has been Reserved")
        End If
        ' The Nothing check above applies only to the message list; TraceLogger is stored as
        ' passed, replacing the instance created with the field.
        m_CTraceLog = TraceLogger
    End Sub

    ''' <summary>
    ''' Runs for each DataReceived event and keeps reading until BytesToRead reaches zero, so
    ''' several frames arriving together are handled in one call. ReadByte blocks until a byte
    ''' arrives or ReadTimeout passes; a timeout throws into the Catch, which drops the frame being
    ''' read and ends this call.
    ''' </summary>
    Public Sub commMessageQueue_onDataReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs) Handles serialPort.DataReceived

        Dim RxPacket As t_RxPacket
        Dim i, endByteNumber As Integer
        Dim rxBuffer() As Byte
        Try
            'background rssi mode
            If (m_Mode = e_Mode.RSSI_Logger) Then
                'RSSI mode receive data
                RxPacket.buffer = New Byte(17 - 1) {}
                ' The 17-byte allocation above only sets the cap: at most 17 pending bytes are
                ' taken per event, and any remainder stays in the input buffer. No framing or
                ' checksum applies in this mode.
                Dim count As Integer = serialPort.BytesToRead
                If count > RxPacket.buffer.Length Then
                    count = RxPacket.buffer.Length
                End If

                RxPacket.buffer = New Byte(count - 1) {}
                serialPort.Read(RxPacket.buffer, 0, count)

                TraceLog_ByteArray(RxPacket.buffer, RxPacket.buffer.Length, SEUTILS.CLogManager.e_MESSAGE_TYPE.RX)
                Application.DoEvents()
                ' The raw bytes go out as RCV_RSSI with NoCommand; only buffer is filled in the
                ' packet, Mode stays at its default.
                RaiseEvent WSL868Event(e_WSL868_EVENTS.RCV_RSSI, CWSL868CommPort.e_WS868_COMMANDS.NoCommand, RxPacket, e_WSL868_ACTION_STATUS.RCV_RSSI)
            Else
                Do
                    rxBuffer = New Byte(7 - 1) {}
                    ' In modem mode this first byte must be the start byte; in MBUS mode it is the
                    ' frame length.
                    rxBuffer(0) = CByte(serialPort.ReadByte) ' WSL868_PACKET_STARTBYTE = &H7E 126
                    ' With READING_MBUS set, frames carry no start byte: byte 0 is a length that
                    ' excludes itself, so a length byte of 44 gives a 45-byte frame, indices 0 to
                    ' 44, kept in endByteNumber.
                    If READING_MBUS Then
                        'Read MBUS meters
                        'MAD MBUS data 0x14 0xC5
                        'HCA MBUS meters data 0xB2 0x40
                        'MAD EVO MBUS data 0x34 0x24

                        endByteNumber = CInt(rxBuffer(0)) + 1 'first byte is the length

                        ' Bytes 1 to 3 are read into the seven-byte buffer before the identifier
                        ' test, which needs bytes 2 and 3.
                        rxBuffer(1) = CByte(serialPort.ReadByte)
                        rxBuffer(2) = CByte(serialPort.ReadByte)
                        rxBuffer(3) = CByte(serialPort.ReadByte)

                        ' Only frames carrying one of three identifier pairs are kept.
                        ' ReceiveAPI_Response repeats the same tests to decide that the API
                        ' identifier sits in byte 1 for these frames.
                        If (WSL868_MBUS_HCA_IDENTIFICATOR_BYTE(0) = rxBuffer(2) AndAlso WSL868_MBUS_HCA_IDENTIFICATOR_BYTE(1) = rxBuffer(3)) OrElse
                           (WSL868_MBUS_MAD_IDENTIFICATOR_BYTE(0) = rxBuffer(3) AndAlso WSL868_MBUS_MAD_IDENTIFICATOR_BYTE(1) = rxBuffer(2)) OrElse
                           (WSL868_MBUS_MAD_EVO_IDENTIFICATOR_BYTE(0) = rxBuffer(3) AndAlso WSL868_MBUS_MAD_EVO_IDENTIFICATOR_BYTE(1) = rxBuffer(2)) Then

                            ' Resizes to exactly endByteNumber bytes while keeping the four
                            ' already read, then reads the rest of the frame.
                            ReDim Preserve rxBuffer(endByteNumber - 1)
                            For i = 4 To endByteNumber - 1
                                rxBuffer(i) = CByte(serialPort.ReadByte)
                            Next i

                            m_PortStatus = t_PORT_STATUS.Idle
                            ' IsMBUSPacket True makes ReceiveAPI_Response skip the checksum and
                            ' start-byte tests; these frames are not hex-logged on this path.
                            ReceiveAPI_Response(rxBuffer, endByteNumber, True)
                            Application.DoEvents()

                        Else

                            ' An unrecognised frame discards everything pending, so reading
                            ' restarts with the next byte to arrive; any complete frame already
                            ' queued behind it is dropped as well.
                            serialPort.DiscardInBuffer()

                        End If

                    Else

                        'Read Wsl modem
                        If (WSL868_PACKET_STARTBYTE = rxBuffer(0)) Then

                            rxBuffer(1) = CByte(serialPort.ReadByte)
                            rxBuffer(2) = CByte(serialPort.ReadByte)
                            ' The length is big-endian and counts only the payload: bytes 00 04
                            ' give 4, and the buffer is resized to upper bound 3 + 4 = 7, holding
                            ' start byte, two length bytes, four payload bytes and the checksum.
                            endByteNumber = CInt(rxBuffer(1)) * 256 + rxBuffer(2)
                            ReDim Preserve rxBuffer(3 + endByteNumber)

                            'read the payload and the checksum
                            For i = 0 To endByteNumber
                                ' Runs length + 1 times, reading the payload and then the checksum
                                ' byte.
                                rxBuffer(3 + i) = CByte(serialPort.ReadByte)
                            Next i

                            ' i becomes the index of the checksum byte, so i + 1 is the frame size
                            ' logged and i is what ReceiveAPI_Response gets as TotalNumOfByte.
                            i = 3 + endByteNumber
                            TraceLog_ByteArray(rxBuffer, i + 1, SEUTILS.CLogManager.e_MESSAGE_TYPE.RX)

                            ' Cleared before the frame is processed because processing may write
                            ' the next queued command, and commMessageQueue_SendMessage refuses to
                            ' write while busy.
                            m_PortStatus = t_PORT_STATUS.Idle

                            ReceiveAPI_Response(rxBuffer, i)
                            Application.DoEvents()

                        Else
                            ' A stray first byte discards all pending input rather than scanning
                            ' forward for the next start byte.
                            serialPort.DiscardInBuffer()

                        End If

                    End If

                Loop Until serialPort.BytesToRead <= 0

            End If
        Catch ex As Exception
            ' Any failure, a ReadByte timeout included, is logged without a message box and the
            ' rest of this event's data is abandoned.
            m_CTraceLog.TraceException(ex, False)
        End Try
    End Sub
    '*************************************************************************
    'IntToByteArray
    'converts an Integer into a byte array
    '*************************************************************************
    Public Function Int2Bytes(ByVal data As Integer) As Byte()
        ' Four bytes in host order; on a little-endian host 1000 gives E8 03 00 00.
        Return BitConverter.GetBytes(data)
    End Function
    '*************************************************************************
    'GetATcmdCodeFromATstring
    'given the AT command string received from serial port, it gives back the related command code
    '*************************************************************************
    Private Function GetATcmdCodeFromATstring(ByVal ATcommandString As String) As e_WS868_COMMANDS
        ' Maps the two ASCII letters taken from a response frame back to the command enum. An
        ' unknown pair gives NoCommand, which ParseAPI_ReceiveResponse still counts as a response
        ' before sending the next queued frame.
        Select Case ATcommandString

            Case "SN"
                Return e_WS868_COMMANDS.AT_SN_SerialNumber

            Case "SF"
                Return e_WS868_COMMANDS.AT_SF_Sniffer

            Case "CH"
                Return e_WS868_COMMANDS.AT_CH_Channel

            Case "ID"
                Return e_WS868_COMMANDS.AT_ID_PanId

            Case "MY"
                Return e_WS868_COMMANDS.AT_MY_SourceAddress

            Case "VR"
                Return e_WS868_COMMANDS.AT_VR_FirmwareVersion

            Case "RF"
                Return e_WS868_COMMANDS.AT_RF_RadioConfig

            Case "PA"
                Return e_WS868_COMMANDS.AT_PA_PowerLevel

            Case "WT"
                Return e_WS868_COMMANDS.AT_WT_WakeupTime

            Case "PL"

                Return e_WS868_COMMANDS.AT_PL_PacketLength

            Case "CS"
                Return e_WS868_COMMANDS.AT_CS_CCACriteria

            Case "WR"
                Return e_WS868_COMMANDS.AT_WR_WriteCommand

            Case "FR"
                Return e_WS868_COMMANDS.AT_FR_ResetDevice

            Case "KC"
                Return e_WS868_COMMANDS.AT_KC_KeyCounter

            Case "WU"
                Return e_WS868_COMMANDS.AT_WU_WriteSuperUserPassword

            Case "RU"
                Return e_WS868_COMMANDS.AT_RU_CheckSuperUserPassword
            Case "RS"
                Return e_WS868_COMMANDS.AT_RS_RssiLogger
            Case "PX"
                Return e_WS868_COMMANDS.AT_PX_ActivateFrequencyGenerator
            Case Else
                Return e_WS868_COMMANDS.NoCommand
        End Select

    End Function
    '*************************************************************************
    'GetATcmdCode
    'given the AT command code, it gives back the string
    '*************************************************************************
    Private Function GetATcmdCode(ByVal atcmd As e_WS868_COMMANDS) As String
        ' Inverse of GetATcmdCodeFromATstring. NoCommand and unknown values give "ERROR";
        ' BuildUpAPI_ATCommand uses only the first two characters of the result, so such a frame
        ' would carry the letters E and R.
        Select Case atcmd

            Case e_WS868_COMMANDS.NoCommand
                Return "ERROR"

            Case e_WS868_COMMANDS.AT_SN_SerialNumber
                Return "SN"

            Case e_WS868_COMMANDS.AT_SF_Sniffer
                Return "SF"

            Case e_WS868_COMMANDS.AT_CH_Channel
                Return "CH"

            Case e_WS868_COMMANDS.AT_ID_PanId
                Return "ID"

            Case e_WS868_COMMANDS.AT_MY_SourceAddress
                Return "MY"

            Case e_WS868_COMMANDS.AT_VR_FirmwareVersion
                Return "VR"

            Case e_WS868_COMMANDS.AT_PL_PacketLength
                Return "PL"

            Case e_WS868_COMMANDS.AT_PA_PowerLevel
                Return "PA"

            Case e_WS868_COMMANDS.AT_WT_WakeupTime
                Return "WT"

            Case e_WS868_COMMANDS.AT_RF_RadioConfig
                Return "RF"

            Case e_WS868_COMMANDS.AT_CS_CCACriteria
                Return "CS"

            Case e_WS868_COMMANDS.AT_FR_ResetDevice
                Return "FR"

            Case e_WS868_COMMANDS.AT_WR_WriteCommand
                Return "WR"

            Case e_WS868_COMMANDS.AT_KC_KeyCounter
                Return "KC"

            Case e_WS868_COMMANDS.AT_WU_WriteSuperUserPassword
                Return "WU"

            Case e_WS868_COMMANDS.AT_RU_CheckSuperUserPassword
                Return "RU"

            Case e_WS868_COMMANDS.AT_RS_RssiLogger
                Return "RS"

            Case e_WS868_COMMANDS.AT_PX_ActivateFrequencyGenerator
                Return "PX"

            Case Else
                Return "ERROR"

        End Select

    End Function

    Public Sub TraceLog(ByVal msgLevel As SEUTILS.CLogManager.e_MESSAGE_LEVEL, ByVal msgType As SEUTILS.CLogManager.e_MESSAGE_TYPE, ByVal msg As String)
        ' Nothing is logged unless the global low-level flag is set and a list was passed to the
        ' constructor.
        If SEUTILS.CLogManager.g_LowLevelEnableLog AndAlso m_MessageLogListCallback IsNot Nothing Then
            ' Each entry records the port name, text, level, type and current time with fixed
            ' black-on-grey colours. The lock is the list's own SyncRoot, so a reader that drains
            ' the list can exclude these writes by locking the same object.
            Dim logMsg As New SEUTILS.CLogManager.t_MESSAGE
            With logMsg
                SyncLock m_MessageLogListCallback.SyncRoot
                    .strComPort = serialPort.PortName
                    .strMessage = msg
                    .eLevel = msgLevel
                    .eType = msgType
                    .daTimestamp = Now
                    .eForeColor = Color.Black
                    .eBackColor = Color.LightGray
                    m_MessageLogListCallback.Add(logMsg)
                End SyncLock
            End With

        End If

    End Sub
    ''' <summary>
    ''' Formats the message, module, failing method and stack trace and sends them through TraceLog
    ''' at ERR level; like every TraceLog message it is dropped when logging is off.
    ''' </summary>
    Private Sub TraceException(ByVal moduleName As String, ByVal ex As Exception)
        Dim tracemsg As String

        tracemsg = "Exception: " & ex.Message & " Module: " & moduleName & ". Method: " & ex.TargetSite.Name & "Stack Trace: " & ex.StackTrace
        TraceLog(SEUTILS.CLogManager.e_MESSAGE_LEVEL.ERR, SEUTILS.CLogManager.e_MESSAGE_TYPE.EXCEPTION_ENCOUNTERED, tracemsg)

    End Sub
    ''' <summary>
    ''' Only logs the kind of serial error; the queue, port status and waiting callers are not
    ''' affected.
    ''' </summary>
    Public Sub onErrorReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialErrorReceivedEventArgs) Handles serialPort.ErrorReceived
        Dim tracemsg As String

        tracemsg = "Exception (Serial Error): " & e.EventType.ToString
        TraceLog(SEUTILS.CLogManager.e_MESSAGE_LEVEL.ERR, SEUTILS.CLogManager.e_MESSAGE_TYPE.EXCEPTION_ENCOUNTERED, tracemsg)

    End Sub
    ''' <summary>
    ''' Strips a single trailing carriage return; a string ending in CR LF ends in LF and is
    ''' returned unchanged.
    ''' </summary>
    Private Function removeCR(ByVal inputStr As String) As String
        Try
            If inputStr.EndsWith(vbCr) Then
                inputStr = inputStr.Remove(inputStr.Length - 1, 1)
            End If
            Return inputStr
        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return inputStr
        End Try
    End Function

    Public ReadOnly Property MySerialNumber() As String
        Get
            Return m_MySerialNumber
        End Get
    End Property

    ''' <summary>
    ''' Lets callers read or force the flag that commMessageQueue_SendMessage tests. Setting it to
    ''' busy makes each send attempt report PORT_IS_BUSY and keep its frame queued until the flag
    ''' returns to Idle.
    ''' </summary>
    Public Property MyPortStatus() As t_PORT_STATUS
        Get
            Return m_PortStatus
        End Get
        Set(ByVal value As t_PORT_STATUS)
            m_PortStatus = value
        End Set
    End Property

    ''' <summary>
    ''' This property and the ones below change only the cached copies; nothing reaches the device
    ''' until a Set...RequestStart or WSL868_Set... call writes them.
    ''' </summary>
    Public Property PanId() As Byte
        Get
            Return m_NA
        End Get
        Set(ByVal value As Byte)
            m_NA = value
        End Set
    End Property

    Public Property MySourceAddress() As UInt16
        Get
            Return m_MY
        End Get
        Set(ByVal value As UInt16)
            m_MY = value
        End Set
    End Property

    Public Property Channel() As Byte
        Get
            Return m_CH
        End Get
        Set(ByVal value As Byte)
            m_CH = value
        End Set
    End Property

    Public Property IsSniffer() As Byte
        Get
            Return m_IsSniffer
        End Get
        Set(ByVal value As Byte)
            m_IsSniffer = value
        End Set
    End Property

    Public Property NetworkIdentifier() As String
        Get
            Return m_NetworkIdentifier
        End Get
        Set(ByVal value As String)
            m_NetworkIdentifier = value
        End Set
    End Property


    Public Property NodeDiscoveryTime() As Byte
        Get
            Return m_NodeDiscoveryTime
        End Get
        Set(ByVal value As Byte)
            m_NodeDiscoveryTime = value
        End Set
    End Property


    Public ReadOnly Property GetNodeList() As st_Node()
        Get
            Return m_NodeList
        End Get
    End Property

    Public Enum t_CoordinatorEnable
        Set_EndDevice
        Set_Coordinator
    End Enum

    Public Property DeviceConfiguration() As t_CoordinatorEnable
        Get
            Return m_DeviceConfiguration
        End Get
        Set(ByVal value As t_CoordinatorEnable)
            m_DeviceConfiguration = value
        End Set
    End Property

    ''' <summary>
    ''' Values of byte 4 of a STATUS frame. ReceiveAPI_Response raises a reset event for these two
    ''' and stores any other byte value without raising anything.
    ''' </summary>
    Public Enum t_API_ModemStatus As Byte
        Hardware_Reset = &H0S
        Watchdog_Timer_Reset = &H1S
    End Enum

    Public Property ModemStatus() As t_API_ModemStatus
        Get
            Return m_ModemStatus
        End Get
        Set(ByVal value As t_API_ModemStatus)
            m_ModemStatus = value
        End Set
    End Property

    Public Property DestinationAddress() As UInt16
        Get
            Return m_DestinationAddress
        End Get
        Set(ByVal value As UInt16)
            m_DestinationAddress = value
        End Set
    End Property

    ''' <summary>
    ''' Appends at the tail under the queue lock; commMessageQueue_SendMessage takes from index 0,
    ''' so frames go out in the order queued.
    ''' </summary>
    Private Function commMessageQueue_PutNewMsg(ByVal newATcommand As t_API_FRAME) As Boolean
        SyncLock m_ATCommand_MsgList.SyncRoot
            m_ATCommand_MsgList.Add(newATcommand)
        End SyncLock
    End Function

    ''' <summary>
    ''' Writes at most one queued frame per call and returns True only when it wrote one. Each
    ''' request method calls it once, and the receive path calls it again after every local command
    ''' response, so a multi-command request drains one frame per reply.
    ''' </summary>
    Private Function commMessageQueue_SendMessage() As Boolean
        Dim RxPacket As New t_RxPacket
        Try
            ' The DataReceived thread sends the next command after each response while the caller's
            ' thread queues and sends its own, so the queue, m_CurrentATcommand and m_PortStatus
            ' are used under the queue's lock.
            SyncLock m_ATCommand_MsgList.SyncRoot
                If m_ATCommand_MsgList.Count = 0 Then
                    Return False
                End If

                ' A frame that cannot go out stays at the head of the queue, and the event names
                ' the command in flight, not the one waiting. SyncLock is re-entrant on one
                ' thread, so a handler run by DoEvents during a write can reach this test while
                ' busy is set.
                If m_PortStatus = t_PORT_STATUS.busy Or serialPort.BreakState = True Then

                    'send back a response error
                    RaiseEvent WSL868Event(e_WSL868_EVENTS.RESPONSE_TIMEOUT, m_CurrentATcommand.ATCommandName, RxPacket, e_WSL868_ACTION_STATUS.PORT_IS_BUSY)
                    TraceLog(SEUTILS.CLogManager.e_MESSAGE_LEVEL.DEBUG_MID, SEUTILS.CLogManager.e_MESSAGE_TYPE.USER_MESSAGE, " Command Posponed. Port is still busy by command: " & [Enum].GetName(m_CurrentATcommand.ATCommandName.GetType(), m_CurrentATcommand.ATCommandName))

                    Return False
                End If

                ' busy covers only the write itself, which pumps the message loop between bytes;
                ' it is cleared right after, without waiting for the reply.
                m_PortStatus = t_PORT_STATUS.busy
                ' Queue entries are structures, so CType unboxes a copy of the head entry.
                m_CurrentATcommand = CType(m_ATCommand_MsgList(0), t_API_FRAME)
                m_ATCommand_MsgList.RemoveAt(0)
                Application.DoEvents()
                ' Any write returns the receive handler to framed parsing, which ends RSSI
                ' logging.
                m_Mode = CWSL868CommPort.e_Mode.AT_Commands
                ' Only the first API_NumOfByte bytes of API_msg are framed and written.
                SendAPICommand(m_CurrentATcommand.API.API_msg, m_CurrentATcommand.API.API_NumOfByte, False)
                Application.DoEvents()
                m_PortStatus = t_PORT_STATUS.Idle
                Return True
            End SyncLock

        Catch ex As Exception
            TraceException(m_MODULENAME, ex)

            Return False

        End Try

    End Function

    ''' <summary>
    ''' Formats the first totbyte bytes as two-digit hex separated by spaces with a prefix per
    ''' message type, then logs at INFO: {&amp;H7E, &amp;H00} as RX gives "RX: 7E 00 ".
    ''' </summary>
    Private Sub TraceLog_ByteArray(ByVal buff() As Byte, ByVal totbyte As Integer, ByVal msgType As SEUTILS.CLogManager.e_MESSAGE_TYPE)
        Dim dataByte As String = ""
        Dim i As Integer
        For i = 0 To totbyte - 1
            dataByte = dataByte & buff(i).ToString("X2") & " "
        Next
        If msgType = SEUTILS.CLogManager.e_MESSAGE_TYPE.RX Then
            dataByte = "RX: " & dataByte
        ElseIf msgType = SEUTILS.CLogManager.e_MESSAGE_TYPE.TX Then
            dataByte = "TX: " & dataByte
        ElseIf msgType = SEUTILS.CLogManager.e_MESSAGE_TYPE.USER_MESSAGE Then
            dataByte = "USER: " & dataByte
        ElseIf msgType = SEUTILS.CLogManager.e_MESSAGE_TYPE.MBUS_BYTEARRAY Then
            dataByte = "MBUS: " & dataByte
        Else
            dataByte = "???: " & dataByte
        End If
        LogDebugUser(msgType, dataByte)
    End Sub
    ''' <summary>
    ''' Logs a string twice: as text, then with its length and each character's code in hex. A
    ''' character above &amp;HFF does not fit RECbyte, throws, and is reported through
    ''' TraceException instead.
    ''' </summary>
    Private Sub LogDataReceived(ByVal stRxBuffer As String)
        Dim chrRead As Char
        Dim RECbyte As Byte
        Dim dataByte As String = ""
        Try
            Dim i As Integer
            For i = 0 To stRxBuffer.Length - 1
                chrRead = stRxBuffer.Chars(i)
                RECbyte = AscW(chrRead)
                dataByte = dataByte & RECbyte.ToString("X2") & " "
            Next
            LogDebugRX(stRxBuffer)
            LogDebugRX("Len " & stRxBuffer.Length.ToString & " (hex) " & dataByte)
        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
        End Try
    End Sub

    ''' <summary>
    ''' Busy-waits on the wall clock while pumping the message loop, so events and timer ticks keep
    ''' running; unlike WaitWithThreadMillisec, a change of the system clock moves its end.
    ''' </summary>
    Private Sub Pause_msec(ByVal millisec As Integer)
        Dim dTimeToPause As DateTime = Now.AddMilliseconds(millisec)
        Do
            Application.DoEvents()
        Loop While Now <= dTimeToPause
    End Sub

    Private Function LogDebugUser(ByVal msgType As SEUTILS.CLogManager.e_MESSAGE_TYPE, ByVal st As String) As Boolean
        TraceLog(SEUTILS.CLogManager.e_MESSAGE_LEVEL.INFO, msgType, st)

    End Function

    ''' <summary>
    ''' Adds the port name and an RX tag; SendAPICommand also uses it for its oversize error.
    ''' </summary>
    Private Function LogDebugRX(ByVal st As String) As Boolean
        TraceLog(SEUTILS.CLogManager.e_MESSAGE_LEVEL.INFO, SEUTILS.CLogManager.e_MESSAGE_TYPE.RX, (serialPort.PortName & " RX: " & st))
        Return True
    End Function

    Private Function LogDebugTX(ByVal st As String) As Boolean
        TraceLog(SEUTILS.CLogManager.e_MESSAGE_LEVEL.INFO, SEUTILS.CLogManager.e_MESSAGE_TYPE.TX, serialPort.PortName & " TX: " & st)
        Return True
    End Function

    '**********************************************************************************************
    'Open Port
    '**********************************************************************************************
    Public Function OpenPort(ByVal PortName As String, ByVal Baudrate As Integer, ByVal Parity As IO.Ports.Parity, ByVal DataBits As Integer, ByVal StopBits As IO.Ports.StopBits, ByVal Handshake As IO.Ports.Handshake, ByVal CommReadTimeout As Integer, Optional ByVal boShowMessage As Boolean = True) As Boolean

        ' The port is closed before reconfiguring because SerialPort does not allow PortName to
        ' change while open. Any exception outside the two inner handlers makes the method return
        ' False without logging.
        Try
            If Not (IsNothing(serialPort)) Then
                If serialPort.IsOpen Then
                    serialPort.Close()
                End If
            End If
            'try to close the serial port completely for quick start/stop cycles
            Try
                serialPort.Close()
            Catch UA As UnauthorizedAccessException
                m_CTraceLog.TraceException(UA, False)
            Catch ex As Exception
                m_CTraceLog.TraceException(ex, False)
            End Try

            With serialPort
                .PortName = PortName
                .BaudRate = Baudrate
                .Parity = Parity
                .DataBits = DataBits
                .StopBits = StopBits
                .Handshake = Handshake
                ' DataReceived is raised as soon as one byte is pending.
                ' Mono throws NotImplementedException on this setter; 1 is already its default there.
                If Not MonoSerial.IsMono Then .ReceivedBytesThreshold = 1
                ' Bounds each ReadByte of a frame, so a stray start byte or a frame cut short cannot
                ' hold the receive handler. 0, what callers pass when no timeout was entered, keeps
                ' the port's default of waiting for ever: as 0 ms it would cut every frame whose
                ' bytes are still on the line.
                If CommReadTimeout > 0 Then .ReadTimeout = CommReadTimeout
                ' Bounds every Write call; rs232SendPacket writes one byte per call, so the limit
                ' applies to each byte.
                .WriteTimeout = 1500
            End With


            Try
                ' Only UnauthorizedAccessException from Open is logged, with boShowMessage passed
                ' on; other Open failures reach the outer Catch and return False silently.
                serialPort.Open()
                MonoSerial.WatchDataReceived(serialPort)
            Catch UA As UnauthorizedAccessException
                m_CTraceLog.TraceException(UA, boShowMessage)
                Return False
            End Try
            TraceLog(SEUTILS.CLogManager.e_MESSAGE_LEVEL.INFO, SEUTILS.CLogManager.e_MESSAGE_TYPE.USER_MESSAGE, serialPort.PortName & " connected.")

            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function


    '**********************************************************************************************
    'Close Port
    '**********************************************************************************************
    Public Function ClosePort(Optional ByVal boShowMessage As Boolean = True) As Boolean
        Try
            Try
                If (serialPort.IsOpen()) Then
                    serialPort.Write("0")

                    serialPort.DiscardInBuffer()
                    Application.DoEvents()
                    serialPort.Close()
                End If
            Catch UA As UnauthorizedAccessException
                m_CTraceLog.TraceException(UA, boShowMessage)
                Return False
            Catch ex As Exception
                Return False
            End Try

            TraceLog(SEUTILS.CLogManager.e_MESSAGE_LEVEL.INFO, SEUTILS.CLogManager.e_MESSAGE_TYPE.USER_MESSAGE, serialPort.PortName & " disconnected.")
            Return True
        Catch ex As Exception
            Return False

        End Try

    End Function
    ''' <summary>
    ''' Every *_RequestStart method follows this shape: build the frame, queue it, try to write the
    ''' head of the queue and return how many responses a waiter should count, or 0 after an
    ''' exception. If the port is busy the frame simply waits in the queue for the next send call.
    ''' </summary>
    Public Function DeviceVerbose_RequestStart() As Integer
        Dim ATcommand As CWSL868CommPort.t_API_FRAME
        Dim rval As Integer = 0
        Try


            ATcommand = BuildUpATCommand(e_WS868_COMMANDS.AT_VR_FirmwareVersion)
            commMessageQueue_PutNewMsg(ATcommand)
            rval += 1

            commMessageQueue_SendMessage()
            Return rval

        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return 0

        End Try
    End Function

    ''' <summary>
    ''' An empty Parameter1 builds a read frame with the command letters alone; anything else builds
    ''' a write with the trimmed parameter encoded as strFormat. ATCommandString is a readable AT
    ''' text kept beside the frame; only API is written to the port.
    ''' </summary>
    Private Function BuildUpATCommand(ByVal ATCommandMode As e_WS868_COMMANDS, _
                                      ByVal Parameter1 As String, _
                                      Optional ByVal strFormat As t_NUMERIC_TYPES = t_NUMERIC_TYPES.IS_STRING) As t_API_FRAME

        Dim rval As New t_API_FRAME

        If Parameter1 = "" Then
            rval.ATCommandString = "AT" & GetATcmdCode(ATCommandMode) & vbCrLf
            rval.TypeOfAction = t_UserAction.COMMAND_READ
            BuildUpAPI_ATCommand(ATCommandMode, rval.API, "", t_NUMERIC_TYPES.IS_STRING)
        Else

            rval.ATCommandString = "AT" & GetATcmdCode(ATCommandMode) & " " & Parameter1 & vbCrLf
            rval.TypeOfAction = t_UserAction.COMMAND_WRITE
            BuildUpAPI_ATCommand(ATCommandMode, rval.API, Trim(Parameter1), strFormat)
        End If
        rval.NumberOfByteToRx = 1
        rval.ATCommandName = ATCommandMode
        rval.CheckExpectedResponse = False
        rval.ATResponseExpected = ""
        rval.WaitMillisecBeforeNextCommand = 0

        Return rval
    End Function

    ''' <summary>
    ''' Encodings for a write parameter in BuildUpAPI_ATCommand: the string is parsed to this width
    ''' and placed after the command letters.
    ''' </summary>
    Private Enum t_NUMERIC_TYPES
        IS_STRING
        IS_UINT64
        IS_UINT16
        IS_BYTE
        IS_UINT32
        IS_UINT16_ARRAY
    End Enum
    ''' <summary>
    ''' With no list this builds a read frame, which is the overload every Get...RequestStart uses.
    ''' With a list, values are joined as "1;2;3;", trailing separator included; IS_UINT16_ARRAY
    ''' encoding skips the empty final piece.
    ''' </summary>
    Private Function BuildUpATCommand(ByVal ATCommandMode As e_WS868_COMMANDS, Optional ByVal u16ValueList() As UInt16 = Nothing, Optional ByVal strFormat As t_NUMERIC_TYPES = t_NUMERIC_TYPES.IS_STRING) As t_API_FRAME

        Dim rval As New t_API_FRAME

        If IsNothing(u16ValueList) Then
            rval.ATCommandString = "AT" & GetATcmdCode(ATCommandMode) & vbCrLf
            rval.TypeOfAction = t_UserAction.COMMAND_READ
            BuildUpAPI_ATCommand(ATCommandMode, rval.API, "", t_NUMERIC_TYPES.IS_STRING)
        Else
            Dim u16values As String = ""
            Dim i As Integer
            For i = 0 To u16ValueList.Length - 1
                u16values = u16values & u16ValueList(i).ToString & ";"
            Next
            rval.ATCommandString = "AT" & GetATcmdCode(ATCommandMode) & " " & u16values & vbCrLf
            rval.TypeOfAction = t_UserAction.COMMAND_WRITE
            BuildUpAPI_ATCommand(ATCommandMode, rval.API, u16values, strFormat)
        End If
        rval.NumberOfByteToRx = 1
        rval.ATCommandName = ATCommandMode
        rval.CheckExpectedResponse = False
        rval.ATResponseExpected = ""
        rval.WaitMillisecBeforeNextCommand = 0

        Return rval
    End Function


    Public Function GetCCACriteria_RequestStart() As Integer

        Dim ATcommand As CWSL868CommPort.t_API_FRAME
        Dim rval As Integer = 0

        Try
            ATcommand = BuildUpATCommand(e_WS868_COMMANDS.AT_CS_CCACriteria)
            commMessageQueue_PutNewMsg(ATcommand)
            rval += 1

            commMessageQueue_SendMessage()
            Return rval

        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return 0

        End Try

    End Function

    Public Function GetPacketLength_RequestStart() As Integer

        Dim ATcommand As CWSL868CommPort.t_API_FRAME
        Dim rval As Integer = 0

        Try
            ATcommand = BuildUpATCommand(e_WS868_COMMANDS.AT_PL_PacketLength)
            commMessageQueue_PutNewMsg(ATcommand)
            rval += 1

            commMessageQueue_SendMessage()
            Return rval

        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return 0

        End Try

    End Function

    ''' <summary>
    ''' IS_BYTE sends one parameter byte: a length of 200 goes out as &amp;HC8.
    ''' </summary>
    Public Function SetPacketLength_RequestStart(ByVal PacketLength As Byte) As Integer
        Dim ATcommand As CWSL868CommPort.t_API_FRAME
        Dim rval As Integer = 0

        Try
            ATcommand = BuildUpATCommand(e_WS868_COMMANDS.AT_PL_PacketLength, PacketLength.ToString, t_NUMERIC_TYPES.IS_BYTE)
            commMessageQueue_PutNewMsg(ATcommand)
            rval += 1


            commMessageQueue_SendMessage()
            Return rval

        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return 0

        End Try

    End Function

    Public Function GetPowerLevel_RequestStart() As Integer

        Dim ATcommand As CWSL868CommPort.t_API_FRAME
        Dim rval As Integer = 0

        Try
            ATcommand = BuildUpATCommand(e_WS868_COMMANDS.AT_PA_PowerLevel)
            commMessageQueue_PutNewMsg(ATcommand)
            rval += 1

            commMessageQueue_SendMessage()
            Return rval

        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return 0

        End Try

    End Function

    Private Function SetPowerLevel_RequestStart(ByVal PowerLevel As Byte) As Integer
        Dim ATcommand As CWSL868CommPort.t_API_FRAME
        Dim rval As Integer = 0

        Try
            ATcommand = BuildUpATCommand(e_WS868_COMMANDS.AT_PA_PowerLevel, PowerLevel.ToString, t_NUMERIC_TYPES.IS_BYTE)
            commMessageQueue_PutNewMsg(ATcommand)
            rval += 1


            commMessageQueue_SendMessage()
            Return rval

        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return 0

        End Try

    End Function


    Public Function GetWakeUpFromWor_RequestStart() As Integer

        Dim ATcommand As CWSL868CommPort.t_API_FRAME
        Dim rval As Integer = 0

        Try
            ATcommand = BuildUpATCommand(e_WS868_COMMANDS.AT_WT_WakeupTime)
            commMessageQueue_PutNewMsg(ATcommand)
            rval += 1

            commMessageQueue_SendMessage()
            Return rval

        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return 0

        End Try

    End Function

    ''' <summary>
    ''' IS_UINT16 sends two bytes low first: 1000 goes out as E8 03.
    ''' </summary>
    Public Function SetWakeUpFromWor_RequestStart(ByVal wakeupMsec As UInt16) As Integer
        Dim ATcommand As CWSL868CommPort.t_API_FRAME
        Dim rval As Integer = 0

        Try
            ATcommand = BuildUpATCommand(e_WS868_COMMANDS.AT_WT_WakeupTime, wakeupMsec.ToString, t_NUMERIC_TYPES.IS_UINT16)
            commMessageQueue_PutNewMsg(ATcommand)
            rval += 1


            commMessageQueue_SendMessage()
            Return rval

        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return 0

        End Try

    End Function

    Public Function GetRadioConfig_RequestStart() As Integer

        Dim ATcommand As CWSL868CommPort.t_API_FRAME
        Dim rval As Integer = 0

        Try
            ATcommand = BuildUpATCommand(e_WS868_COMMANDS.AT_RF_RadioConfig)
            commMessageQueue_PutNewMsg(ATcommand)
            rval += 1

            commMessageQueue_SendMessage()
            Return rval

        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return 0

        End Try

    End Function
    Public Function SetCCACriteria_RequestStart(ByVal CCACriteria As Byte) As Integer
        Dim ATcommand As CWSL868CommPort.t_API_FRAME
        Dim rval As Integer = 0

        Try
            ATcommand = BuildUpATCommand(e_WS868_COMMANDS.AT_CS_CCACriteria, CCACriteria.ToString, t_NUMERIC_TYPES.IS_BYTE)
            commMessageQueue_PutNewMsg(ATcommand)
            rval += 1


            commMessageQueue_SendMessage()
            Return rval

        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return 0

        End Try

    End Function

    Public Function SetRadioConfig_RequestStart(ByVal RadioConfig As Byte) As Integer
        Dim ATcommand As CWSL868CommPort.t_API_FRAME
        Dim rval As Integer = 0

        Try
            ATcommand = BuildUpATCommand(e_WS868_COMMANDS.AT_RF_RadioConfig, RadioConfig.ToString, t_NUMERIC_TYPES.IS_BYTE)
            commMessageQueue_PutNewMsg(ATcommand)
            rval += 1


            commMessageQueue_SendMessage()
            Return rval

        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return 0

        End Try

    End Function
    Public Function GetSerialNumber_RequestStart() As Integer
        Dim ATcommand As CWSL868CommPort.t_API_FRAME

        Try
            ATcommand = BuildUpATCommand(e_WS868_COMMANDS.AT_SN_SerialNumber)
            commMessageQueue_PutNewMsg(ATcommand)
            commMessageQueue_SendMessage()
            Return 1
        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return 0
        End Try

    End Function
    ''' <summary>
    ''' The serial number is sent as one byte per character with no terminator. The frame buffer
    ''' holds 65 bytes, four of them header, so text longer than 61 characters makes the encoding
    ''' fail.
    ''' </summary>
    Public Function SetSerialNumber_RequestStart(ByVal sn As String) As Integer
        Dim ATcommand As CWSL868CommPort.t_API_FRAME

        Try
            ATcommand = BuildUpATCommand(e_WS868_COMMANDS.AT_SN_SerialNumber, sn, t_NUMERIC_TYPES.IS_STRING)
            commMessageQueue_PutNewMsg(ATcommand)
            commMessageQueue_SendMessage()
            Return 1
        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return 0
        End Try
    End Function

    Public Function GetIsSniffer_RequestStart() As Integer

        Dim ATcommand As CWSL868CommPort.t_API_FRAME
        Dim rval As Integer = 0

        Try
            ATcommand = BuildUpATCommand(e_WS868_COMMANDS.AT_SF_Sniffer)
            commMessageQueue_PutNewMsg(ATcommand)
            rval += 1

            commMessageQueue_SendMessage()
            Return rval

        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return 0

        End Try

    End Function


    Public Function SetIsSniffer_RequestStart(ByVal IsSniffer As Byte) As Integer

        Dim ATcommand As CWSL868CommPort.t_API_FRAME

        Try
            ATcommand = BuildUpATCommand(e_WS868_COMMANDS.AT_SF_Sniffer, IsSniffer.ToString, t_NUMERIC_TYPES.IS_BYTE)
            commMessageQueue_PutNewMsg(ATcommand)
            commMessageQueue_SendMessage()
            Return 1

        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return 0

        End Try

    End Function


    ''' <summary>
    ''' Every frame built in this class sets CheckExpectedResponse to False, so for those this
    ''' returns True without comparing. When enabled, the comparison is case-sensitive and
    ''' culture-aware.
    ''' </summary>
    Public Function CheckStandardResponse(ByVal ReceivedString As String) As Boolean
        If m_CurrentATcommand.CheckExpectedResponse = False Then
            Return True
        End If

        If String.Compare(ReceivedString, m_CurrentATcommand.ATResponseExpected) = 0 Then
            LogDebugUser(SEUTILS.CLogManager.e_MESSAGE_TYPE.RX, "check command: " & [Enum].GetName(GetType(e_WS868_COMMANDS), m_CurrentATcommand.ATCommandName) & " OK")
            Return True
        Else
            LogDebugUser(SEUTILS.CLogManager.e_MESSAGE_TYPE.RX, "command: " & [Enum].GetName(GetType(e_WS868_COMMANDS), m_CurrentATcommand.ATCommandName) & " ERROR")
            Return False
        End If

    End Function

    ''' <summary>
    ''' Queues three reads but writes only the first; the ID, CH and MY replies each trigger the
    ''' next write from ParseAPI_ReceiveResponse, and the count of 3 tells a waiter how many replies
    ''' to wait for.
    ''' </summary>
    Public Function GetPanIdAndChannel_RequestStart() As Integer

        Dim ATcommand As CWSL868CommPort.t_API_FRAME
        Dim rval As Integer = 0
        Try

            'get the network address
            ATcommand = BuildUpATCommand(e_WS868_COMMANDS.AT_ID_PanId)
            commMessageQueue_PutNewMsg(ATcommand)
            rval += 1

            'get the channel
            ATcommand = BuildUpATCommand(e_WS868_COMMANDS.AT_CH_Channel)
            commMessageQueue_PutNewMsg(ATcommand)
            rval += 1

            'get MyAddress
            ATcommand = BuildUpATCommand(e_WS868_COMMANDS.AT_MY_SourceAddress)
            commMessageQueue_PutNewMsg(ATcommand)
            rval += 1

            commMessageQueue_SendMessage()

            Return rval

        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return 0

        End Try
    End Function

    ''' <summary>
    ''' The cached values are updated first, so PanId.ToString below reads the na just stored. The
    ''' three writes are queued in ID, CH, MY order, only the first is written now, and 3 is
    ''' returned whenever queuing succeeds.
    ''' </summary>
    Public Function SetPanIdAndChannel_RequestStart(ByVal na As Byte, ByVal ch As Byte, ByVal MyAddr As UInt16) As Integer

        Dim ATcommand As CWSL868CommPort.t_API_FRAME

        Try

            m_MY = MyAddr
            m_NA = na
            m_CH = ch

            ATcommand = BuildUpATCommand(e_WS868_COMMANDS.AT_ID_PanId, PanId.ToString, t_NUMERIC_TYPES.IS_BYTE)
            commMessageQueue_PutNewMsg(ATcommand)

            ATcommand = BuildUpATCommand(e_WS868_COMMANDS.AT_CH_Channel, ch.ToString, t_NUMERIC_TYPES.IS_BYTE)
            commMessageQueue_PutNewMsg(ATcommand)

            ATcommand = BuildUpATCommand(e_WS868_COMMANDS.AT_MY_SourceAddress, MyAddr.ToString, t_NUMERIC_TYPES.IS_UINT16)
            commMessageQueue_PutNewMsg(ATcommand)

            commMessageQueue_SendMessage()
            'set it and then read it back

            Return 3

        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return 0

        End Try

    End Function

    ''' <summary>
    ''' Frames the payload as start byte, big-endian length, payload and a checksum of 255 minus the
    ''' low byte of the payload sum. The VR read with frame ID 1 has payload 08 01 56 52, summing to
    ''' &amp;HB1, so the packet is 7E 00 04 08 01 56 52 4E; the receiver accepts it because payload
    ''' plus checksum sums to &amp;HFF.
    ''' </summary>
    Public Function SendAPICommand(ByVal FrameData As Byte(), ByVal numOfByte As Integer, ByVal UseEscapeChar As Boolean) As Boolean
        Dim i As Integer
        Dim chkSum As Integer
        Try

            Dim MSPnPacket() As Byte = New Byte(numOfByte + 3) {}
            ' A count smaller than the buffer is the normal case: BuildUpAPI_ATCommand passes a
            ' 65-byte buffer with a shorter count.
            If (numOfByte > FrameData.GetLength(0)) Then
                LogDebugRX("Send_API_Command ByteToSend is bigger than the ApiStructBuffer")
                Return False
            End If

            'WSL868_PACKET_STARTBYTE = &H7E 126
            MSPnPacket(0) = WSL868_PACKET_STARTBYTE
            ' High byte first: a 300-byte payload gives 01 2C.
            MSPnPacket(1) = CByte(numOfByte \ 256)
            MSPnPacket(2) = CByte(numOfByte Mod 256)

            chkSum = 0
            For i = 0 To numOfByte - 1
                MSPnPacket(3 + i) = FrameData(i)
                chkSum = chkSum + FrameData(i)
            Next 'i

            ' Reduces the sum modulo 256; the subtraction leaves 0 to 255, so CByte cannot
            ' overflow.
            chkSum = CByte(chkSum - (chkSum \ 256) * 256)
            chkSum = 255 - chkSum
            MSPnPacket(3 + numOfByte) = chkSum

            rs232SendPacket(MSPnPacket)

            Return True

        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return False

        End Try

    End Function

    '*************************************************************************
    'WaitWithThreadMillisec
    'used to slow down the program using the timer and letting all threads to work
    '*************************************************************************
    Private Sub WaitWithThreadMillisec(ByVal intervalMS As Integer)

        ' Stopwatch-based busy wait that pumps the message loop, so event handlers, re-entrant
        ' calls into this class included, can run during it.
        Dim s As New Stopwatch

        s.Start()
        While s.ElapsedMilliseconds < intervalMS
            Application.DoEvents()
        End While
        s.Stop()

    End Sub

    '*************************************************************************
    'rs232SendPacket
    'writes the packet to the serial port byte by byte
    '*************************************************************************
    Public Function rs232SendPacket(ByVal txBuffer() As Byte) As Boolean
        Dim i As Integer
        ' With the 5 ms gap the port writes one byte per call and pauses after each, so an 8-byte
        ' frame takes at least 40 ms; the single whole-buffer Write runs only when the delay is 0.
        Dim delay_msecBetweenBytes_Tx As Integer = 5


        Try

            TraceLog_ByteArray(txBuffer, txBuffer.Length, SEUTILS.CLogManager.e_MESSAGE_TYPE.TX)

            If delay_msecBetweenBytes_Tx = 0 Then
                serialPort.Write(txBuffer, 0, txBuffer.Length)

            Else

                For i = 0 To txBuffer.Length - 1
                    serialPort.Write(txBuffer, i, 1)
                    WaitWithThreadMillisec(delay_msecBetweenBytes_Tx)

                Next

            End If

            Return True

        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return False

        End Try

    End Function
    '*************************************************************************
    'VerifyChecksumReceiveAPIcommand
    'Verify the CheckSum of the command received
    '*************************************************************************
    Private Function VerifyChecksumReceiveAPIcommand(ByVal rxBuffer() As Byte, ByVal numOfByte As Integer) As Boolean

        ' Reads the length from the frame itself and sums bytes 3 through 3 + length, that is the
        ' payload and the trailing checksum. The frame is valid when that sum's low byte is &HFF,
        ' as built by SendAPICommand.
        Dim chkSum As Integer
        Dim j As Integer
        Dim frameLenght As Integer

        Try

            frameLenght = CInt(rxBuffer(1)) * 256 + rxBuffer(2)
            chkSum = 0
            For j = 0 To frameLenght

                chkSum = chkSum + rxBuffer(3 + j)

            Next

            chkSum = CByte(chkSum - (chkSum \ 256) * 256)
            If (chkSum <> &HFF) Then
                Return False
            Else
                Return True
            End If


        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return False

        End Try


    End Function

    '*************************************************************************
    'ReceiveAPI_Response
    'Received an incoming API frame
    '*************************************************************************
    Public Function ReceiveAPI_Response(ByVal rxBuffer() As Byte, ByVal TotalNumOfByte As Integer, Optional ByVal IsMBUSPacket As Boolean = False) As Boolean
        ' Dispatches one received frame by its API identifier. Only LOCAL_CMD_RESP frames move the
        ' command queue on, through ParseAPI_ReceiveResponse or the failed-status branch; transmit
        ' status, modem status, received data and MBUS frames only raise WSL868Event. Modem frames
        ' arrive with TotalNumOfByte set to the index of their checksum byte.
        Dim i, totDataByte As Integer
        Dim APIid As e_WSL868_APID

        Dim rxATresponse As t_API_rxATresponse

        Dim status As Byte
        Dim tXid As Byte

        Dim rxDataPacket As New t_RxPacket
        Dim MBUS_Packet As New t_RxPacket
        If IsMBUSPacket = False Then
            ' Checksum first, then start byte; either failure drops the frame after logging and
            ' raises no event.
            If Not VerifyChecksumReceiveAPIcommand(rxBuffer, TotalNumOfByte) Then
                'the last part was lost -> the reading must be resynchronized
                TraceLog(SEUTILS.CLogManager.e_MESSAGE_LEVEL.ERR, SEUTILS.CLogManager.e_MESSAGE_TYPE.RX, "Checksum Error")

                Return False
            End If

            If WSL868_PACKET_STARTBYTE <> rxBuffer(0) Then
                TraceLog(SEUTILS.CLogManager.e_MESSAGE_LEVEL.ERR, SEUTILS.CLogManager.e_MESSAGE_TYPE.RX, "Api StartByte Error")

                Return False
            End If
        End If

        'MAD MBUS packet -> WSL868_MBUS_MAD_IDENTIFICATOR_BYTE (bytes swapped)
        If WSL868_MBUS_MAD_IDENTIFICATOR_BYTE(0) = rxBuffer(3) AndAlso WSL868_MBUS_MAD_IDENTIFICATOR_BYTE(1) = rxBuffer(2) Then
            ' A frame matching one of the MBUS pairs takes its API identifier from byte 1 and
            ' leaves totDataByte at 0. The same three tests order as in the receive handler: MAD
            ' and MAD EVO swapped, HCA in stored order.
            APIid = CType(rxBuffer(1), e_WSL868_APID)

        Else
            'HCA MBUS packet -> WSL868_MBUS_HCA_IDENTIFICATOR_BYTE
            If WSL868_MBUS_HCA_IDENTIFICATOR_BYTE(0) = rxBuffer(2) AndAlso WSL868_MBUS_HCA_IDENTIFICATOR_BYTE(1) = rxBuffer(3) Then
                APIid = CType(rxBuffer(1), e_WSL868_APID)

            Else
                'MAD EVO MBUS packet -> WSL868_MBUS_MAD_EVO_IDENTIFICATOR_BYTE (bytes swapped)
                If WSL868_MBUS_MAD_EVO_IDENTIFICATOR_BYTE(0) = rxBuffer(3) AndAlso WSL868_MBUS_MAD_EVO_IDENTIFICATOR_BYTE(1) = rxBuffer(2) Then
                    APIid = CType(rxBuffer(1), e_WSL868_APID)

                Else
                    ' Any other frame is a modem frame: totDataByte is its payload length and the
                    ' identifier is the first payload byte, after start byte and length.
                    totDataByte = (CInt(rxBuffer(1)) * 256) + CInt(rxBuffer(2))
                    APIid = CType(rxBuffer(3), e_WSL868_APID)

                End If

            End If

        End If

        Application.DoEvents()

        Select Case APIid
            Case e_WSL868_APID.LOCAL_CMD_RESP
                ' Response layout: byte 3 API identifier, 4 frame ID, 5 and 6 the command letters,
                ' 7 status, data from byte 8 up to the checksum.
                rxATresponse = New t_API_rxATresponse
                rxATresponse.FrameID = rxBuffer(4)
                rxATresponse.ATcmdStr = Chr(rxBuffer(5)) & Chr(rxBuffer(6))
                rxATresponse.RxCmdOpcode = GetATcmdCodeFromATstring(rxATresponse.ATcmdStr)
                rxATresponse.ATcmdStatus = rxBuffer(7)
                m_CommandResponse = rxATresponse.ATcmdStatus
                TraceLog(SEUTILS.CLogManager.e_MESSAGE_LEVEL.INFO, SEUTILS.CLogManager.e_MESSAGE_TYPE.RX, "Received API AT Command: " & rxATresponse.RxCmdOpcode.ToString & " Status: " & (rxATresponse.ATcmdStatus).ToString)
                ' A non-zero status still counts as a response for the waiter, is reported as
                ' ATCMD_RESPONSE_NOT_OK and lets the next queued frame go out; m_CommandResponse
                ' keeps the status so the blocking wrapper returns False. This runs before the
                ' frame-ID test below.
                If rxATresponse.ATcmdStatus > 0 Then 'command response is failed
                    Application.DoEvents()
                    CheckFlagStatus()
                    RaiseEvent WSL868Event(e_WSL868_EVENTS.RESPONSE_ERROR, m_CurrentATcommand.ATCommandName, rxDataPacket, e_WSL868_ACTION_STATUS.ATCMD_RESPONSE_NOT_OK)
                    commMessageQueue_SendMessage()
                    Return False

                End If

                ' The five bytes before the data are identifier, frame ID, two letters and status:
                ' a length of 8 gives three data bytes, copied from rxBuffer(8) to rxBuffer(10).
                ' Without data HexResponse stays Nothing, which every ParseAPI case tests first.
                If totDataByte > 5 Then
                    ReDim rxATresponse.HexResponse(totDataByte - 5 - 1)
                    For i = 0 To totDataByte - 5 - 1
                        rxATresponse.HexResponse(i) = rxBuffer(4 + 4 + i)

                    Next
                End If

                TotalNumOfByte = 4 + totDataByte

                ' A reply whose frame ID differs from the command in flight is not counted and
                ' does not trigger the next write; StopWaiting makes a running WaitResponse return
                ' False at once.
                If m_CurrentATcommand.API.FrameId <> rxATresponse.FrameID Then

                    'COMMAND RECEIVED IS FOR INCOMING DEVICE  ASYNCHRONOUS MESSAGE ->SET FLAGS FOR STOP WAITING
                    stCurrentPacket.StopWaiting = True
                    RaiseEvent WSL868Event(e_WSL868_EVENTS.RESPONSE_ERROR, m_CurrentATcommand.ATCommandName, rxDataPacket, e_WSL868_ACTION_STATUS.ATCMD_RESPONSE_FRAMEID_MISSIMATCH)
                    Return False 'not a direct response

                End If
                ParseAPI_ReceiveResponse(rxATresponse)

            ' Byte 4 is the frame ID of the sent packet and byte 5 the outcome. 1, 2 and 3 map to
            ' the listed failures and every other value, 0 included, to TX_STATUS_OK. The queue is
            ' not advanced here.
            Case e_WSL868_APID.TXSTATUS
                tXid = rxBuffer(4)
                status = rxBuffer(5)
                Application.DoEvents()
                Select Case status
                    Case 1
                        RaiseEvent WSL868Event(e_WSL868_EVENTS.RCV_STATUS, e_WS868_COMMANDS.NoCommand, rxDataPacket, e_WSL868_ACTION_STATUS.TX_STATUS_TIMEOUT)

                    Case 2
                        RaiseEvent WSL868Event(e_WSL868_EVENTS.RCV_STATUS, e_WS868_COMMANDS.NoCommand, rxDataPacket, e_WSL868_ACTION_STATUS.TX_STATU_CCA_TOOHIGH)

                    Case 3
                        RaiseEvent WSL868Event(e_WSL868_EVENTS.RCV_STATUS, e_WS868_COMMANDS.NoCommand, rxDataPacket, e_WSL868_ACTION_STATUS.TX_STATUS_PACKET_TOOBIG)

                    Case Else

                        RaiseEvent WSL868Event(e_WSL868_EVENTS.RCV_STATUS, e_WS868_COMMANDS.NoCommand, rxDataPacket, e_WSL868_ACTION_STATUS.TX_STATUS_OK)

                End Select

            Case e_WSL868_APID.STATUS
                ' Copied into stCurrentPacket as well so WSL868_GetDeviceStatus sees it while
                ' waiting.
                ModemStatus = CType(rxBuffer(4), t_API_ModemStatus)
                stCurrentPacket.ModemStatus = ModemStatus
                Application.DoEvents()

                'here the whole datalogger session procedure should be reset
                If ModemStatus = t_API_ModemStatus.Hardware_Reset Then
                    RaiseEvent WSL868Event(e_WSL868_EVENTS.RCV_STATUS, e_WS868_COMMANDS.NoCommand, rxDataPacket, e_WSL868_ACTION_STATUS.DEVICE_HARDWARE_RESET)

                ElseIf ModemStatus = t_API_ModemStatus.Watchdog_Timer_Reset Then

                    RaiseEvent WSL868Event(e_WSL868_EVENTS.RCV_STATUS, e_WS868_COMMANDS.NoCommand, rxDataPacket, e_WSL868_ACTION_STATUS.DEVICE_WATCHOG_RESET)

                End If

            Case e_WSL868_APID.RX, e_WSL868_APID.RX_RAW

                ' Bytes 4 and 5 are the sender address high byte first, 6 the signal strength
                ' stored negated (80 becomes -80), 7 LQI, 8 options, then the payload. Six header
                ' bytes count toward the length, so a length of 10 gives four payload bytes,
                ' rxBuffer(9) to rxBuffer(12).
                rxDataPacket.Mode = APIid 'comm frames as a RX
                rxDataPacket.u16Addr = Convert.ToUInt16(rxBuffer(4) * 256 + rxBuffer(5))
                rxDataPacket.RSSI = -1 * rxBuffer(6)
                rxDataPacket.LQI = rxBuffer(7)
                rxDataPacket.Options = rxBuffer(8)
                ' With a length of 6 or less there is no payload, yet buffer still gets one zero
                ' byte, so handlers see Length 1 rather than 0; a length of 7 gives one real byte.
                If (totDataByte - 7) < 0 Then
                    rxDataPacket.buffer = New Byte(1 - 1) {}
                Else
                    rxDataPacket.buffer = New Byte(totDataByte - 7) {}
                End If

                For i = 0 To totDataByte - 7
                    rxDataPacket.buffer(i) = rxBuffer(9 + i)
                Next

                RaiseEvent WSL868Event(e_WSL868_EVENTS.RCV_RX, e_WS868_COMMANDS.NoCommand, rxDataPacket, e_WSL868_ACTION_STATUS.RCV_PACKET)


            Case e_WSL868_APID.MBUS_RESP, e_WSL868_APID.MBUS_RESP_2

                MBUS_Packet.Mode = APIid 'comm frames as a RX
                ' The whole receive buffer, length byte included, goes to the handler unparsed;
                ' Mode tells MBUS_RESP from MBUS_RESP_2.
                MBUS_Packet.buffer = rxBuffer

                RaiseEvent WSL868Event(e_WSL868_EVENTS.RCV_MBUS, e_WS868_COMMANDS.NoCommand, MBUS_Packet, e_WSL868_ACTION_STATUS.RCV_MBUS_PACKET)


        End Select
    End Function


    ''' <summary>
    ''' Builds the payload of a local command request: byte 0 LOCAL_CMD_REQ, byte 1 a new frame ID,
    ''' bytes 2 and 3 the command letters, the parameter from byte 4. The ID is assigned when the
    ''' frame is built, not when it is written, so queued frames already hold their IDs. Any
    ''' exception, such as a value too wide for its format, returns False and leaves APIcmd
    ''' unchanged.
    ''' </summary>
    Private Function BuildUpAPI_ATCommand(ByVal ATcommandCode As e_WS868_COMMANDS, ByRef APIcmd As st_APImsg, Optional ByVal strParameter1 As String = "", Optional ByVal strFormat As t_NUMERIC_TYPES = t_NUMERIC_TYPES.IS_STRING) As Boolean
        Dim j As Integer
        Dim numOfByte As Integer = 0
        Dim FrameData(64) As Byte
        Dim APIid As e_WSL868_APID = e_WSL868_APID.LOCAL_CMD_REQ
        Dim strCode As String

        Dim u16Value As UInt16
        Dim u32Value As UInt32
        Dim u64Value As UInt64
        Dim u8Value As Byte
        Dim strParameter1List() As String
        Dim tUint16Bytes(1) As Byte
        Dim hiTblByte As Byte
        Dim loTblByte As Byte
        Dim u32Bytes() As Byte
        Dim u64ByteArray() As Byte

        Try
            ' 254 becomes 255; 255 becomes 1 here and then 2 below.
            If m_CurrentFrameID = 255 Then
                m_CurrentFrameID = 1

            End If
            m_CurrentFrameID += 1
            FrameData(0) = APIid
            FrameData(1) = m_CurrentFrameID

            'AT command string: AtcmdStr[0], AtcmdStr[1]
            strCode = GetATcmdCode(atcmd:=ATcommandCode)
            ' Each letter becomes its ASCII code: "SN" gives &H53 &H4E.
            FrameData(2) = CByte(Asc(New String(strCode.ToCharArray(0, 1))))
            FrameData(3) = CByte(Asc(New String(strCode.ToCharArray(1, 1))))

            numOfByte = 4

            If strParameter1 <> "" Then

                Select Case strFormat

                    Case t_NUMERIC_TYPES.IS_STRING
                        ' One byte per character from Asc with no terminator or length byte; the
                        ' parameter ends where the frame length ends.
                        For j = 0 To strParameter1.Length - 1
                            FrameData(4 + j) = CByte(Asc(New String(strParameter1.ToCharArray(j, 1))))

                            numOfByte += 1

                        Next j

                    Case t_NUMERIC_TYPES.IS_UINT16

                        ' The Hex round trip gives back the same number, stored low byte first:
                        ' "1000" (&H03E8) puts E8 at byte 4 and 03 at byte 5. Values above 65535
                        ' do not fit the UInt16 and make the build fail.
                        u16Value = Convert.ToInt32(Hex(CInt(strParameter1)), 16)
                        FrameData(5) = CByte(u16Value \ 256)
                        numOfByte += 1
                        FrameData(4) = CByte(u16Value Mod 256)
                        numOfByte += 1

                    Case t_NUMERIC_TYPES.IS_UINT32

                        ' Int2Bytes follows host order, which on a little-endian host also puts
                        ' the low byte at byte 4. CInt limits the accepted value to Integer range.
                        u32Value = Convert.ToInt32(removeCR(Hex(CInt(strParameter1))), 16)
                        u32Bytes = Int2Bytes(u32Value)
                        FrameData(7) = u32Bytes(3)
                        FrameData(6) = u32Bytes(2)
                        FrameData(5) = u32Bytes(1)
                        FrameData(4) = u32Bytes(0)
                        numOfByte += 4

                    Case t_NUMERIC_TYPES.IS_UINT64


                        u64Value = 0
                        u64ByteArray = Nothing

                        ' Unlike the other numeric formats this one is most significant byte
                        ' first, because ConvertULongToByteArray reverses BitConverter's order: 1
                        ' becomes 00 00 00 00 00 00 00 01. A parse failure returns before APIcmd
                        ' is touched.
                        If Not ConvertString2Uint64(strParameter1, u64Value) Then
                            Return False
                        End If
                        ConvertULongToByteArray(u64Value, u64ByteArray)
                        FrameData(4) = u64ByteArray(0)
                        FrameData(5) = u64ByteArray(1)
                        FrameData(6) = u64ByteArray(2)
                        FrameData(7) = u64ByteArray(3)
                        FrameData(8) = u64ByteArray(4)
                        FrameData(9) = u64ByteArray(5)
                        FrameData(10) = u64ByteArray(6)
                        FrameData(11) = u64ByteArray(7)
                        numOfByte += 8


                    Case t_NUMERIC_TYPES.IS_BYTE

                        ' "200" gives &HC8; a value above 255 makes CByte throw and the build
                        ' return False.
                        u8Value = CByte(Convert.ToInt16(Hex(CInt(strParameter1)), 16))
                        FrameData(4) = u8Value
                        numOfByte += 1

                    Case t_NUMERIC_TYPES.IS_UINT16_ARRAY
                        ' Each non-empty piece takes two bytes, low then high, at 4 + 2j:
                        ' "1000;2;" gives E8 03 02 00. A piece that fails to convert still adds
                        ' two to the count, leaving those two bytes zero.
                        strParameter1List = Split(strParameter1, ";")
                        If Not IsNothing(strParameter1List) Then
                            For j = 0 To strParameter1List.Length - 1
                                If strParameter1List(j).Length > 0 Then
                                    If SEUTILS.CUtils.ConvertString2Uint16(strParameter1List(j), u16Value) Then
                                        SEUTILS.CUtils.ConvertUint16ToBytes(u16Value, hiTblByte, loTblByte)
                                        FrameData(4 + (2 * j)) = loTblByte
                                        FrameData(4 + (2 * j) + 1) = hiTblByte

                                    End If
                                    numOfByte += 2
                                End If

                            Next j
                        End If
                End Select
            End If

            ' The whole 65-byte buffer is stored; API_NumOfByte limits what SendAPICommand writes.
            APIcmd.API_NumOfByte = numOfByte
            APIcmd.API_msg = FrameData
            APIcmd.FrameId = m_CurrentFrameID
            Return True

        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' API_msg may be longer than the frame; only the first API_NumOfByte bytes are written.
    ''' FrameId repeats payload byte 1 so replies can be matched without reading the buffer.
    ''' </summary>
    Public Structure st_APImsg
        Public API_msg() As Byte
        Public API_NumOfByte As Integer
        Public FrameId As Byte
    End Structure
    ''' <summary>
    ''' One queue entry. Only API reaches the port; ATCommandName names the command in events and in
    ''' ParseAPI's error text, and the other fields are set by the builders.
    ''' </summary>
    Public Structure t_API_FRAME

        Public ATCommandName As e_WS868_COMMANDS
        Public NumberOfByteToRx As Integer
        Public CheckExpectedResponse As Boolean
        Public ATResponseExpected As String
        Public WaitMillisecBeforeNextCommand As Integer
        Public TypeOfAction As t_UserAction
        Public ATCommandString As String
        Public API As st_APImsg
    End Structure
    ''' <summary>
    ''' Builds a radio data frame and queues it like an AT command, so it waits behind any queued
    ''' commands. Layout: byte 0 PacketType, 1 frame ID, 2 and 3 destination address low byte first,
    ''' 4 options, then the data. True means only that the frame was queued; delivery arrives later
    ''' as a TXSTATUS event.
    ''' </summary>
    Public Function SendDataPacket(ByRef PacketType As e_WSL868_APID, _
                                   ByVal DestAddr16bit As UInt16, _
                                   ByVal txBuffer() As Byte, _
                                   Optional ByVal DisableAck As Boolean = False, _
                                   Optional ByVal IsBroadcastPANID As Boolean = False) As Boolean
        Dim i As Integer
        Dim ATcommand As t_API_FRAME

        Dim numOfByte As Integer = 0
        Dim DestAddrInBytes(1) As Byte
        Dim FrameData(96) As Byte
        Dim SendPacketOptions As Byte = &H0S   'DISABLE ACK

        Const APIid As e_WSL868_APID = e_WSL868_APID.TX

        Try

            FrameData(0) = PacketType
            If m_CurrentFrameID = 255 Then
                m_CurrentFrameID = 1

            End If
            m_CurrentFrameID += 1
            FrameData(1) = m_CurrentFrameID
            'sent in little endian

            DestAddrInBytes(0) = CByte(DestAddr16bit \ 256)
            DestAddrInBytes(1) = CByte(DestAddr16bit Mod 256)
            ' &H1234 puts 34 in byte 2 and 12 in byte 3.
            FrameData(2) = DestAddrInBytes(1)
            FrameData(3) = DestAddrInBytes(0)
            SendPacketOptions = 0

            ' Bit 0 disables the acknowledgement and 4 requests a PAN broadcast; both together
            ' give 5.
            If DisableAck Then 'set the ACK bit (bit 0)
                SendPacketOptions += &H1S   'DISABLE ACK; 0=Enable,1=Disable
            End If
            If IsBroadcastPANID Then 'send broadcast on PANID
                SendPacketOptions = CByte(SendPacketOptions + 4)
            End If
            FrameData(4) = SendPacketOptions

            'RF data
            If (5 + txBuffer.Length > FrameData.Length) Then
                ' A txBuffer longer than the 92 bytes FrameData holds after the header is rejected
                ' and logged; nothing is queued.
                TraceLog(SEUTILS.CLogManager.e_MESSAGE_LEVEL.ERR, SEUTILS.CLogManager.e_MESSAGE_TYPE.USER_MESSAGE, "WSL868 TxBuffer exceeed maximun size")
                Return False
            End If

            For i = 0 To txBuffer.GetUpperBound(0)
                FrameData(5 + i) = txBuffer(i)
            Next
            numOfByte = 5 + txBuffer.GetUpperBound(0) + 1

            ' Base64 of the whole 97-byte buffer, trailing zeros included, kept as text beside the
            ' frame; only the API fields are written.
            ATcommand.ATCommandString = Convert.ToBase64String(FrameData)
            ATcommand.API.API_NumOfByte = numOfByte
            ATcommand.API.API_msg = FrameData
            ATcommand.API.FrameId = m_CurrentFrameID
            ATcommand.TypeOfAction = t_UserAction.MESSAGE_SEND
            ATcommand.NumberOfByteToRx = 1
            ATcommand.ATCommandName = e_WS868_COMMANDS.NoCommand
            ATcommand.CheckExpectedResponse = False
            ATcommand.ATResponseExpected = ""
            ATcommand.WaitMillisecBeforeNextCommand = 0
            commMessageQueue_PutNewMsg(ATcommand)
            commMessageQueue_SendMessage()

            Return True

        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return False

        End Try

    End Function
    ''' <summary>
    ''' Element 0 is least significant: {&amp;HE8, &amp;H03} gives 3 * 256 + 232 = 1000. Up to eight
    ''' bytes fit; a longer array overflows CULng, which is logged and yields 0.
    ''' </summary>
    Private Function ConvertLittleEndianessByteArrayToNumber(ByVal DataArray() As Byte) As UInt64
        Dim rValue As UInt64 = 0
        Dim i As Integer
        Dim j As Integer

        Try
            j = DataArray.GetUpperBound(0) - DataArray.GetLowerBound(0)
            For i = DataArray.GetUpperBound(0) To DataArray.GetLowerBound(0) Step -1
                rValue = rValue + (DataArray(i) * CULng(Math.Pow(256, i)))
            Next
            Return rValue

        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return Nothing

        End Try

    End Function

    Private Enum e_Mode

        AT_Commands
        RSSI_Logger
    End Enum

    ''' <summary>
    ''' Counts one response only while Request is still REQUEST_ATCOMMAND_QUEUED. When the count
    ''' reaches ExpectedNumOfRxRequest, Request becomes DONE and later responses are ignored until a
    ''' wrapper resets the state.
    ''' </summary>
    Private Sub CheckFlagStatus()
        If stCurrentPacket.Request = eWSL868_Request.REQUEST_ATCOMMAND_QUEUED Then
            stCurrentPacket.NumOfRxRequest += 1
            If stCurrentPacket.NumOfRxRequest >= stCurrentPacket.ExpectedNumOfRxRequest Then
                stCurrentPacket.Request = eWSL868_Request.REQUEST_ATCOMMAND_DONE
            End If
        End If
    End Sub
    ''' <summary>
    ''' The identifier at byte 3 of a modem frame, or byte 1 of an MBUS frame. BuildUpAPI_ATCommand
    ''' writes LOCAL_CMD_REQ; ReceiveAPI_Response acts on LOCAL_CMD_RESP, TXSTATUS, STATUS, RX,
    ''' RX_RAW and both MBUS values and ignores the rest.
    ''' </summary>
    Public Enum e_WSL868_APID As Byte
        LOCAL_CMD_REQ = &H8S
        LOCAL_CMD_RESP = &H88S
        RAW_TX = &H2S
        APPL_TX_FRAME = &H3S
        APPL_WOR_FRAME = &H4S
        REMOTE_CMD_REQ = &H6S
        REMOTE_CMD_RESP = &H86S
        TX = &H1S
        RX = &H81S
        RX_RAW = &H82S
        TXSTATUS = &H89S
        STATUS = &H8AS
        MBUS_RESP = &H44S '68
        MBUS_RESP_2 = &H46S '70
    End Enum



    ''' <summary>
    ''' Called only for a successful local response whose frame ID matches the command in flight.
    ''' Each case copies data into the cached fields when HexResponse is present, then counts the
    ''' response; after the Select the next queued frame is written. The Case Else path returns
    ''' without that write.
    ''' </summary>
    Private Function ParseAPI_ReceiveResponse(ByVal rxATresponse As t_API_rxATresponse) As Boolean

        Dim callEventType As e_WSL868_EVENTS
        Dim u32PowerLevel As UInt32
        Dim u32WakeUpMsec As UInt32
        Dim u32PacketLength As UInt32
        Dim u32RadioConfig As UInt32
        Dim u32CCACriteria As UInt32
        Dim tKeyCounterList As Integer
        Dim NumOfcntrs As Integer
        Dim i As Integer
        Dim TmpCntrList() As UInt16
        Dim tSnText As String
        Dim tPwdText As String
        Dim boPwdEnabled As String
        Dim DeviceMsg As String
        Dim DeviceSpecificAction As t_RxPacket

        callEventType = e_WSL868_EVENTS.LOCAL_AT_RESP

        Select Case rxATresponse.RxCmdOpcode

            ' Needs at least seven data bytes: byte 0 is the firmware major number and byte 6 the
            ' protocol revision.
            Case e_WS868_COMMANDS.AT_VR_FirmwareVersion
                If IsNothing(rxATresponse.HexResponse) Then
                Else
                    'Convert amorphous byte array to version numbers
                    m_FwMajor = rxATresponse.HexResponse(0)
                    m_FwMinor = rxATresponse.HexResponse(1)
                    m_FwReview = rxATresponse.HexResponse(2)
                    m_BoardVersion = rxATresponse.HexResponse(3)
                    m_ProtVerMaj = rxATresponse.HexResponse(4)
                    m_ProVertMinor = rxATresponse.HexResponse(5)
                    m_ProVertRevision = rxATresponse.HexResponse(6)

                End If
                CheckFlagStatus()

            Case e_WS868_COMMANDS.AT_SN_SerialNumber

                If IsNothing(rxATresponse.HexResponse) Then

                Else
                    tSnText = ""
                    ' The decoded text replaces MySerialNumber; with no data the previous serial
                    ' number stays.
                    SEUTILS.CUtils.ConvertBytesToString(rxATresponse.HexResponse, 0, 7, tSnText)
                    m_MySerialNumber = tSnText

                End If
                CheckFlagStatus()

            Case e_WS868_COMMANDS.AT_WR_WriteCommand

                CheckFlagStatus()

            Case e_WS868_COMMANDS.AT_FR_ResetDevice

                CheckFlagStatus()

            ' The data bytes are read as one little-endian number, so a one-byte reply of &H05
            ' gives channel 5.
            Case e_WS868_COMMANDS.AT_CH_Channel

                If IsNothing(rxATresponse.HexResponse) Then
                Else
                    'Convert amorphous byte array to integer
                    m_CH = CByte(ConvertLittleEndianessByteArrayToNumber(rxATresponse.HexResponse))
                End If
                CheckFlagStatus()

            Case e_WS868_COMMANDS.AT_SF_Sniffer
                If IsNothing(rxATresponse.HexResponse) Then
                Else
                    m_IsSniffer = CByte(ConvertLittleEndianessByteArrayToNumber(rxATresponse.HexResponse))
                End If
                CheckFlagStatus()

            Case e_WS868_COMMANDS.AT_ID_PanId
                If IsNothing(rxATresponse.HexResponse) Then
                Else
                    'Convert amorphous byte array to integer
                    m_NA = CByte(ConvertLittleEndianessByteArrayToNumber(rxATresponse.HexResponse))
                End If
                CheckFlagStatus()

            ' Two data bytes E8 03 would give source address 1000.
            Case e_WS868_COMMANDS.AT_MY_SourceAddress

                If IsNothing(rxATresponse.HexResponse) Then
                Else
                    'Convert amorphous byte array to integer
                    m_MY = CUShort(ConvertLittleEndianessByteArrayToNumber(rxATresponse.HexResponse))
                End If
                CheckFlagStatus()

            Case e_WS868_COMMANDS.AT_PX_ActivateFrequencyGenerator
                If IsNothing(rxATresponse.HexResponse) Then
                Else
                    'Convert amorphous byte array to integer
                    m_DeviceStatus = CByte(ConvertLittleEndianessByteArrayToNumber(rxATresponse.HexResponse))
                End If
                CheckFlagStatus()

            Case e_WS868_COMMANDS.AT_PA_PowerLevel
                If IsNothing(rxATresponse.HexResponse) Then
                Else
                    'Convert amorphous byte array to integer
                    u32PowerLevel = CUInt(ConvertLittleEndianessByteArrayToNumber(rxATresponse.HexResponse))
                    ' Only the first data byte is kept for the power level, whatever the reply
                    ' length.
                    m_PowerLevel = rxATresponse.HexResponse(0)
                End If
                CheckFlagStatus()

            Case e_WS868_COMMANDS.AT_WT_WakeupTime
                If IsNothing(rxATresponse.HexResponse) Then
                Else
                    'Convert amorphous byte array to integer
                    u32WakeUpMsec = CUInt(ConvertLittleEndianessByteArrayToNumber(rxATresponse.HexResponse))
                    m_WakeUp = CUShort(ConvertLittleEndianessByteArrayToNumber(rxATresponse.HexResponse))
                End If
                CheckFlagStatus()

            Case e_WS868_COMMANDS.AT_PL_PacketLength

                If IsNothing(rxATresponse.HexResponse) Then
                Else
                    'Convert amorphous byte array to integer
                    u32PacketLength = CUInt(ConvertLittleEndianessByteArrayToNumber(rxATresponse.HexResponse))
                    m_PacketLength = rxATresponse.HexResponse(0)
                End If
                CheckFlagStatus()

            Case e_WS868_COMMANDS.AT_RF_RadioConfig
                If IsNothing(rxATresponse.HexResponse) Then
                Else
                    'Convert amorphous byte array to integer
                    u32RadioConfig = CUInt(ConvertLittleEndianessByteArrayToNumber(rxATresponse.HexResponse))
                    m_RadioConfig = rxATresponse.HexResponse(0)
                End If
                CheckFlagStatus()

            Case e_WS868_COMMANDS.AT_CS_CCACriteria
                If IsNothing(rxATresponse.HexResponse) Then
                Else
                    'Convert amorphous byte array to integer
                    u32CCACriteria = CUInt(ConvertLittleEndianessByteArrayToNumber(rxATresponse.HexResponse))
                    m_CCACriteria = rxATresponse.HexResponse(0)
                End If
                CheckFlagStatus()

            Case e_WS868_COMMANDS.AT_KC_KeyCounter

                If IsNothing(rxATresponse.HexResponse) Then
                Else
                    'Convert amorphous byte array to integers
                    NumOfcntrs = CInt(rxATresponse.HexResponse.Length / 2) '2 bytes = 1 short
                    ReDim TmpCntrList(NumOfcntrs - 1)
                    For i = 0 To NumOfcntrs - 1
                        ' Bytes are taken in pairs, odd index passed first to
                        ' ConvertBytesToUint16: six data bytes give three counters.
                        TmpCntrList(i) = SEUTILS.CUtils.ConvertBytesToUint16(rxATresponse.HexResponse(2 * i + 1), rxATresponse.HexResponse(2 * i))
                    Next
                    m_KeyCounterList = TmpCntrList
                End If
                CheckFlagStatus()

            Case e_WS868_COMMANDS.AT_WU_WriteSuperUserPassword

                If IsNothing(rxATresponse.HexResponse) Then
                Else
                    tPwdText = ""
                    SEUTILS.CUtils.ConvertBytesToString(rxATresponse.HexResponse, 0, rxATresponse.HexResponse.Length - 1, tPwdText)
                End If
                CheckFlagStatus()

            Case e_WS868_COMMANDS.AT_RU_CheckSuperUserPassword

                If IsNothing(rxATresponse.HexResponse) Then
                Else
                    boPwdEnabled = ""
                    ' Only the value 1 enables; any other first byte, 0 or not, sets
                    ' m_boRadioEnabled to False.
                    If rxATresponse.HexResponse(0) = 1 Then
                        m_boRadioEnabled = True
                    Else
                        m_boRadioEnabled = False
                    End If
                End If
                CheckFlagStatus()

            Case e_WS868_COMMANDS.AT_RS_RssiLogger
                CheckFlagStatus()

            Case e_WS868_COMMANDS.NoCommand
                CheckFlagStatus()

            ' Counts the response and reports ATCMD_RCV_INVALID_CMD with an empty packet, but
            ' skips the trailing write, so queued frames wait for another send call.
            Case Else
                'ERROR
                DeviceMsg = " received string related to the unsupported command: " & [Enum].GetName(GetType(e_WS868_COMMANDS), m_CurrentATcommand.ATCommandName)
                CheckFlagStatus()
                RaiseEvent WSL868Event(e_WSL868_EVENTS.RESPONSE_ERROR, m_CurrentATcommand.ATCommandName, DeviceSpecificAction, e_WSL868_ACTION_STATUS.ATCMD_RCV_INVALID_CMD)
                Return False

        End Select

        ' Reached after every handled case; this is what moves a multi-command request to its next
        ' frame. It runs on the receive thread, so no further input is read until that frame has
        ' been written byte by byte.
        commMessageQueue_SendMessage()

        Return True

    End Function

    Public Function WriteCommand_RequestStart() As Integer
        Dim ATcommand As New t_API_FRAME

        Try
            ' WR and FR take no parameter and are sent as read frames, with the command letters
            ' alone.
            ATcommand = BuildUpATCommand(e_WS868_COMMANDS.AT_WR_WriteCommand)
            commMessageQueue_PutNewMsg(ATcommand)
            commMessageQueue_SendMessage()
            Return 1
        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return 0
        End Try

    End Function
    Public Function ResetDevice_RequestStart() As Integer
        Dim ATcommand As New t_API_FRAME

        Try
            ATcommand = BuildUpATCommand(e_WS868_COMMANDS.AT_FR_ResetDevice)
            commMessageQueue_PutNewMsg(ATcommand)
            commMessageQueue_SendMessage()
            Return 1
        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return 0
        End Try

    End Function

    ''' <summary>
    ''' Fires once per arming: it flags the timeout and disables itself. RxTimer_Enable is the only
    ''' place that arms it.
    ''' </summary>
    Private Sub RxTimer_Enable_TimeExpired(ByVal sender As Object, ByVal e As EventArgs) Handles stPacketTimer.Tick
        stCurrentPacket.TimeoutIsExpired = True
        stPacketTimer.Enabled = False
    End Sub

    ''' <summary>
    ''' Disabling before changing Interval restarts the count from now; the expired flag is cleared
    ''' only after arming. Returns False if the timer rejects the interval, such as a value below 1.
    ''' </summary>
    Private Function RxTimer_Enable(ByVal Interval As Integer) As Boolean
        Try
            stPacketTimer.Enabled = False
            stPacketTimer.Interval = Interval
            stPacketTimer.Enabled = True
            stCurrentPacket.TimeoutIsExpired = False
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

    Public Enum eWSL868_Request

        REQUEST_ATCOMMAND_QUEUED '0
        REQUEST_ATCOMMAND_DONE
        REQUEST_TX_QUEUED
        REQUEST_TX_DONE
        REQUEST_TX_ERROR
        REQUEST_RX_QUEUED
        REQUEST_RX_DONE

    End Enum
    Public Enum t_PORT_STATUS
        Idle
        busy
    End Enum
    ''' <summary>
    ''' ExpectedNumOfRxRequest is how many command responses the current request waits for and
    ''' NumOfRxRequest how many have been counted so far.
    ''' </summary>
    Public Structure t_CSPROD_RX_INTERFACE

        Public ModemStatus As t_API_ModemStatus
        Public Request As eWSL868_Request
        Public Response As eWSL868_Request
        Public NumOfRxRequest As Integer
        Public ExpectedNumOfRxRequest As Integer
        Public stPackage As t_RxPacket
        Public StopWaiting As Boolean
        Public TimeoutIsExpired As Boolean
    End Structure
    ''' <summary>
    ''' Blocks the calling thread, pumping the message loop, until the awaited state appears, the
    ''' timer expires or StopWaiting is set. With boRestartTimeout False the timer keeps any count
    ''' already running, so several waits can share one deadline. A timeout clears every queued
    ''' frame and returns False; StopWaiting returns False without clearing.
    ''' </summary>
    Public Function WaitResponse(ByVal WaitRequestType As eWSL868_Request, _
                                 ByVal TimeoutMillisec As Integer, _
                                Optional ByVal DisableTimeout As Boolean = False, _
                                Optional ByVal boRestartTimeout As Boolean = True) As Boolean

        stCurrentPacket.StopWaiting = False
        If TimeoutMillisec = 0 Then
            DisableTimeout = True
        End If
        ' With the timeout off, the flag is cleared and the timer stopped, so only the awaited
        ' state or StopWaiting ends the wait; TimeoutMillisec 0 takes this path.
        If DisableTimeout Then
            stCurrentPacket.TimeoutIsExpired = False
            stPacketTimer.Enabled = False
        Else

            If boRestartTimeout = True Then
                RxTimer_Enable(TimeoutMillisec)
            End If
        End If

        ' Ends as soon as the count reaches the expected number, so an expected count of 0, which
        ' a request method returns after an exception, ends it at once.
        If WaitRequestType = eWSL868_Request.REQUEST_ATCOMMAND_DONE Then

            'wait for the AT command responses
            While Not (stCurrentPacket.Request = WaitRequestType) And _
                  Not (stCurrentPacket.TimeoutIsExpired) And _
                  Not (stCurrentPacket.NumOfRxRequest >= stCurrentPacket.ExpectedNumOfRxRequest)

                Application.DoEvents()
                If stCurrentPacket.StopWaiting Then
                    'stopWaiting is set when a message arrives with a global command id instead of specific one
                    Return False
                End If
            End While

        ElseIf WaitRequestType = eWSL868_Request.REQUEST_RX_DONE Then

            'wait for an incoming response
            While Not (stCurrentPacket.Response = eWSL868_Request.REQUEST_RX_DONE) And _
                  Not (stCurrentPacket.TimeoutIsExpired)

                Application.DoEvents()
                If stCurrentPacket.StopWaiting Then
                    Return False
                End If
            End While

        ElseIf WaitRequestType = eWSL868_Request.REQUEST_TX_DONE Then

            While Not (stCurrentPacket.Request = eWSL868_Request.REQUEST_TX_DONE) And Not (stCurrentPacket.TimeoutIsExpired)

                Application.DoEvents()
                If stCurrentPacket.StopWaiting Then
                    Return False
                End If
                ' REQUEST_TX_ERROR ends the wait with False and also sets StopWaiting.
                If stCurrentPacket.Request = eWSL868_Request.REQUEST_TX_ERROR Then
                    stCurrentPacket.StopWaiting = True
                    Return False
                End If


            End While
        End If

        ' The expiry test follows this last pump, so a tick that lands just as the final response
        ' arrives still turns the result into a timeout.
        Application.DoEvents()

        If stCurrentPacket.TimeoutIsExpired Then
            'Stop any waiting for a response
            'avoids a loop after a timeout was reached
            SyncLock m_ATCommand_MsgList.SyncRoot
                m_ATCommand_MsgList.Clear()
                m_PortStatus = t_PORT_STATUS.Idle
            End SyncLock
            Return False
        End If
        Return True

    End Function
    ''' <summary>
    ''' Drops every queued frame and frees the port flag. A reply to the frame already in flight is
    ''' still processed when it arrives and then finds the queue empty.
    ''' </summary>
    Public Function ClearPendingCommands() As Boolean
        'Abort command and return
        SyncLock m_ATCommand_MsgList.SyncRoot
            m_ATCommand_MsgList.Clear()
            m_PortStatus = t_PORT_STATUS.Idle
        End SyncLock
        Application.DoEvents()

    End Function
    ''' <summary>
    ''' Writes PAN ID, channel and address one at a time, each with its own wait, then reads all
    ''' three back. With ch = &amp;H63 only the channel write is sent, and the method returns True
    ''' without waiting or reading back.
    ''' </summary>
    Public Function WSL868_SetNetworkInfo(ByVal PanId As Byte, ByVal ch As Byte, ByVal MyAddr As UInt16, ByVal Timeout As Integer) As Boolean
        Dim readCh, readPanId As Byte
        Dim readMyAddr As UInt16
        Try
            If ch <> &H63 Then 'Special cmd set Halt transmission
                If Not WSL868_SetNetworkAddress(PanId, Timeout) Then
                    Return False
                End If
            End If
            If Not WSL868_SetChannel(ch, Timeout) Then
                Return False
            End If
            If ch <> &H63 Then 'Special cmd set Halt transmission
                If Not WSL868_SetMyAddress(MyAddr, Timeout) Then
                    Return False
                End If
            End If
            If ch = &H63 Then
                Return True
            ElseIf WSL868_GetNetworkInfo(readPanId, readCh, readMyAddr, Timeout) Then
                ' All three values read back must match what was written. Worst case is six
                ' sequential waits of Timeout each.
                If MyAddr = readMyAddr And readCh = ch And readPanId = PanId Then
                    Return True
                Else
                    Return False
                End If
            Else
                Return False
            End If

        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return False

        End Try

    End Function

    ''' <summary>
    ''' Pattern of every blocking WSL868_ wrapper: Request and the count are reset before the
    ''' request method runs, because that method already writes the frame and the reply may be
    ''' counted before it returns. The wrapper then waits and returns False on timeout, on
    ''' StopWaiting or on a non-zero status.
    ''' </summary>
    Public Function WSL868_SetNetworkAddress(ByVal u8Na As Byte, ByVal Timeout As Integer) As Boolean
        Try

            'IL NETWORK IDENTIFICATION CONSIGLIA
            'Ovviamente i dispositivi all'interno della stessa rete dovranno avere lo stesso Network ID. In secondo luogo, rappresentano un altro livello di differenziazione oltre al Source Address. La rete casalinga potrebbe avere un Network ID, mentre uno dei vicini potrebbe avere un'altro. In questo caso quel vicino comunicherà sullo stesso canale, ma noi non saremo disturbati dai suoi pacchetti in ingresso.

            stCurrentPacket.Request = eWSL868_Request.REQUEST_ATCOMMAND_QUEUED
            stCurrentPacket.NumOfRxRequest = 0
            stCurrentPacket.ExpectedNumOfRxRequest = SetNetworkAddress_RequestStart(u8Na)

            If WaitResponse(eWSL868_Request.REQUEST_ATCOMMAND_DONE, Timeout) Then
                u8Na = m_NA
                If m_CommandResponse > 0 Then
                    Return False
                Else
                    Return True
                End If

            Else
                Return False
            End If

        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return False

        End Try

    End Function


    Public Function SetNetworkAddress_RequestStart(ByVal u8Na As Byte) As Integer

        Dim ATcommand As t_API_FRAME
        Dim rval As Integer = 0

        Try
            'STEP 1
            ATcommand = BuildUpATCommand(e_WS868_COMMANDS.AT_ID_PanId, u8Na.ToString, t_NUMERIC_TYPES.IS_BYTE)
            commMessageQueue_PutNewMsg(ATcommand)
            rval += 1

            commMessageQueue_SendMessage()

            Return rval

        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return 0

        End Try

    End Function


    Public Function WSL868_SetChannel(ByVal u8Ch As Byte, ByVal Timeout As Integer) As Boolean

        Try

            stCurrentPacket.Request = eWSL868_Request.REQUEST_ATCOMMAND_QUEUED
            stCurrentPacket.NumOfRxRequest = 0
            stCurrentPacket.ExpectedNumOfRxRequest = SetChannel_RequestStart(u8Ch)
            ' The CH frame is still written; only the wait for its reply is skipped.
            If u8Ch = &H63 Then 'special cmd set halt tx - tell to move queued command
                Return True
            ElseIf WaitResponse(eWSL868_Request.REQUEST_ATCOMMAND_DONE, Timeout) Then
                u8Ch = m_CH
                If m_CommandResponse > 0 Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return False
            End If

        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return False

        End Try

    End Function


    Public Function SetChannel_RequestStart(ByVal u8Ch As Byte) As Integer

        Dim ATcommand As t_API_FRAME
        Dim rval As Integer = 0

        Try

            ATcommand = BuildUpATCommand(e_WS868_COMMANDS.AT_CH_Channel, u8Ch.ToString, t_NUMERIC_TYPES.IS_BYTE)
            commMessageQueue_PutNewMsg(ATcommand)
            rval += 1

            commMessageQueue_SendMessage()
            Return rval

        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return 0

        End Try

    End Function

    Public Function WSL868_SetMyAddress(ByVal u16MyAddr As UInt16, ByVal Timeout As Integer) As Boolean

        Try

            stCurrentPacket.Request = eWSL868_Request.REQUEST_ATCOMMAND_QUEUED
            stCurrentPacket.NumOfRxRequest = 0
            stCurrentPacket.ExpectedNumOfRxRequest = SetMyAddr_RequestStart(u16MyAddr)

            If WaitResponse(eWSL868_Request.REQUEST_ATCOMMAND_DONE, Timeout) Then
                u16MyAddr = m_MY
                If m_CommandResponse > 0 Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return False
            End If

        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return False

        End Try

    End Function

    Public Function SetMyAddr_RequestStart(ByVal u16MyAddr As UInt16) As Integer

        Dim ATcommand As t_API_FRAME
        Dim rval As Integer = 0

        Try
            ATcommand = BuildUpATCommand(e_WS868_COMMANDS.AT_MY_SourceAddress, u16MyAddr.ToString, t_NUMERIC_TYPES.IS_UINT16)
            commMessageQueue_PutNewMsg(ATcommand)
            rval += 1

            commMessageQueue_SendMessage()
            Return rval

        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return 0

        End Try

    End Function

    ''' <summary>
    ''' PowerLevel is copied even when the status is non-zero, so it may hold a value from an
    ''' earlier reply.
    ''' </summary>
    Public Function WSL868_GetPowerLevel(ByRef PowerLevel As Byte, ByVal Timeout As Integer) As Boolean

        Try

            stCurrentPacket.Request = eWSL868_Request.REQUEST_ATCOMMAND_QUEUED
            stCurrentPacket.NumOfRxRequest = 0
            stCurrentPacket.ExpectedNumOfRxRequest = GetPowerLevel_RequestStart()

            If WaitResponse(eWSL868_Request.REQUEST_ATCOMMAND_DONE, Timeout) Then
                PowerLevel = m_PowerLevel

                If m_CommandResponse > 0 Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return False
            End If

        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return False

        End Try

    End Function
    Public Function WSL868_SetPowerLevel(ByVal PowerLevel As Byte, ByVal Timeout As Integer) As Boolean

        Try
            stCurrentPacket.Request = eWSL868_Request.REQUEST_ATCOMMAND_QUEUED
            stCurrentPacket.NumOfRxRequest = 0
            stCurrentPacket.ExpectedNumOfRxRequest = SetPowerLevel_RequestStart(PowerLevel)
            If WaitResponse(eWSL868_Request.REQUEST_ATCOMMAND_DONE, Timeout) Then
                PowerLevel = m_PowerLevel
                If m_CommandResponse > 0 Then
                    Return False
                Else
                    Return True
                End If

            Else
                Return False
            End If


        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return False

        End Try

    End Function
    Public Function WSL868_SetWakeupFromWor(ByVal WakeupMsec As UInt16, ByVal Timeout As Integer) As Boolean

        Try

            stCurrentPacket.Request = eWSL868_Request.REQUEST_ATCOMMAND_QUEUED
            stCurrentPacket.NumOfRxRequest = 0
            stCurrentPacket.ExpectedNumOfRxRequest = SetWakeUpFromWor_RequestStart(WakeupMsec)

            If WaitResponse(eWSL868_Request.REQUEST_ATCOMMAND_DONE, Timeout) Then
                WakeupMsec = m_WakeUp
                If m_CommandResponse > 0 Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return False
            End If

        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return False

        End Try

    End Function

    Public Function WSL868_GetWakeupFromWor(ByRef WakeupMsec As UInt16, ByVal Timeout As Integer) As Boolean

        Try

            stCurrentPacket.Request = eWSL868_Request.REQUEST_ATCOMMAND_QUEUED
            stCurrentPacket.NumOfRxRequest = 0
            stCurrentPacket.ExpectedNumOfRxRequest = GetWakeUpFromWor_RequestStart()

            If WaitResponse(eWSL868_Request.REQUEST_ATCOMMAND_DONE, Timeout) Then
                WakeupMsec = m_WakeUp
                If m_CommandResponse > 0 Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return False
            End If

        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return False

        End Try

    End Function
    Public Function WSL868_GetCCACriteria(ByRef CCACriteria As Byte, ByVal Timeout As Integer) As Boolean

        Try

            stCurrentPacket.Request = eWSL868_Request.REQUEST_ATCOMMAND_QUEUED
            stCurrentPacket.NumOfRxRequest = 0
            stCurrentPacket.ExpectedNumOfRxRequest = GetCCACriteria_RequestStart()

            If WaitResponse(eWSL868_Request.REQUEST_ATCOMMAND_DONE, Timeout) Then
                CCACriteria = m_CCACriteria
                If m_CommandResponse > 0 Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return False
            End If

        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return False

        End Try

    End Function

    Public Function WSL868_SetCCACriteria(ByRef CCACriteria As Byte, ByVal Timeout As Integer) As Boolean

        Try

            stCurrentPacket.Request = eWSL868_Request.REQUEST_ATCOMMAND_QUEUED
            stCurrentPacket.NumOfRxRequest = 0
            stCurrentPacket.ExpectedNumOfRxRequest = SetCCACriteria_RequestStart(CCACriteria)

            If WaitResponse(eWSL868_Request.REQUEST_ATCOMMAND_DONE, Timeout) Then
                If m_CommandResponse > 0 Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return False
            End If

        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return False

        End Try

    End Function
    Public Function WSL868_GetRadioConfig(ByRef RFconfig As Byte, ByVal Timeout As Integer) As Boolean

        Try
            stCurrentPacket.Request = eWSL868_Request.REQUEST_ATCOMMAND_QUEUED
            stCurrentPacket.NumOfRxRequest = 0
            stCurrentPacket.ExpectedNumOfRxRequest = GetRadioConfig_RequestStart()

            If WaitResponse(eWSL868_Request.REQUEST_ATCOMMAND_DONE, Timeout) Then
                RFconfig = m_RadioConfig
                If m_CommandResponse > 0 Then
                    Return False
                Else
                    Return True
                End If

            Else
                Return False
            End If

        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return False

        End Try

    End Function
    Public Function WSL868_SetRadioConfig(ByVal RFconfig As Byte, ByVal Timeout As Integer) As Boolean

        Try

            stCurrentPacket.Request = eWSL868_Request.REQUEST_ATCOMMAND_QUEUED
            stCurrentPacket.NumOfRxRequest = 0
            stCurrentPacket.ExpectedNumOfRxRequest = SetRadioConfig_RequestStart(RFconfig)

            If WaitResponse(eWSL868_Request.REQUEST_ATCOMMAND_DONE, Timeout) Then
                RFconfig = m_RadioConfig
                If m_CommandResponse > 0 Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return False
            End If


        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return False

        End Try

    End Function

    Public Function WSL868_GetPacketLength(ByRef PacketLength As Byte, ByVal Timeout As Integer) As Boolean

        Try

            stCurrentPacket.Request = eWSL868_Request.REQUEST_ATCOMMAND_QUEUED
            stCurrentPacket.NumOfRxRequest = 0
            stCurrentPacket.ExpectedNumOfRxRequest = GetPacketLength_RequestStart()

            If WaitResponse(eWSL868_Request.REQUEST_ATCOMMAND_DONE, Timeout) Then
                PacketLength = m_PacketLength
                If m_CommandResponse > 0 Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return False
            End If

        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return False

        End Try

    End Function
    Public Function WSL868_SetPacketLength(ByVal PacketLength As Byte, ByVal Timeout As Integer) As Boolean

        Try

            stCurrentPacket.Request = eWSL868_Request.REQUEST_ATCOMMAND_QUEUED
            stCurrentPacket.NumOfRxRequest = 0
            stCurrentPacket.ExpectedNumOfRxRequest = SetPacketLength_RequestStart(PacketLength)

            If WaitResponse(eWSL868_Request.REQUEST_ATCOMMAND_DONE, Timeout) Then
                PacketLength = m_PacketLength
                If m_CommandResponse > 0 Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return False
            End If

        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return False

        End Try

    End Function
    ''' <summary>
    ''' All seven outputs come from cached fields, which keep earlier values when the VR reply
    ''' carried no data.
    ''' </summary>
    Public Function WSL868_GetDeviceVersion(ByRef FwMajor As Byte, ByRef FwMinor As Byte, ByRef FwReview As Byte, ByRef BoardVersion As Byte, ByRef ProtVerMaj As Byte, ByRef ProVertMinor As Byte, ByRef ProVertRevision As Byte, ByVal Timeout As Integer) As Boolean

        Try

            stCurrentPacket.Request = eWSL868_Request.REQUEST_ATCOMMAND_QUEUED
            stCurrentPacket.NumOfRxRequest = 0
            stCurrentPacket.ExpectedNumOfRxRequest = DeviceVerbose_RequestStart()

            If WaitResponse(eWSL868_Request.REQUEST_ATCOMMAND_DONE, Timeout) Then
                FwMajor = m_FwMajor
                FwMinor = m_FwMinor
                FwReview = m_FwReview
                BoardVersion = m_BoardVersion
                ProtVerMaj = m_ProtVerMaj
                ProVertMinor = m_ProVertMinor
                ProVertRevision = m_ProVertRevision
                If m_CommandResponse > 0 Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return False
            End If

        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return False

        End Try

    End Function

    Public Function WSL868_GetDeviceSerialNumber(ByRef sn As String, ByVal Timeout As Integer) As Boolean
        Try
            stCurrentPacket.Request = eWSL868_Request.REQUEST_ATCOMMAND_QUEUED
            stCurrentPacket.NumOfRxRequest = 0
            stCurrentPacket.ExpectedNumOfRxRequest = GetSerialNumber_RequestStart()

            If WaitResponse(eWSL868_Request.REQUEST_ATCOMMAND_DONE, Timeout) Then
                sn = MySerialNumber
                If m_CommandResponse > 0 Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return False
            End If

        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return False

        End Try

    End Function

    Public Function WSL868_SetDeviceSerialNumber(ByVal sn As String, ByVal Timeout As Integer) As Boolean
        Try
            stCurrentPacket.Request = eWSL868_Request.REQUEST_ATCOMMAND_QUEUED
            stCurrentPacket.NumOfRxRequest = 0
            stCurrentPacket.ExpectedNumOfRxRequest = SetSerialNumber_RequestStart(sn)

            If WaitResponse(eWSL868_Request.REQUEST_ATCOMMAND_DONE, Timeout) Then
                If m_CommandResponse > 0 Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return False
            End If

        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return False

        End Try
    End Function

    Public Function WSL868_SetSnifferStatus(ByVal IsSniffer As Byte, ByVal Timeout As Integer) As Boolean

        Try

            stCurrentPacket.Request = eWSL868_Request.REQUEST_ATCOMMAND_QUEUED
            stCurrentPacket.NumOfRxRequest = 0
            stCurrentPacket.ExpectedNumOfRxRequest = SetIsSniffer_RequestStart(IsSniffer)

            If WaitResponse(eWSL868_Request.REQUEST_ATCOMMAND_DONE, Timeout) Then
                If m_CommandResponse > 0 Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return False
            End If


        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return False

        End Try
    End Function
    Public Function WSL868_GetSnifferStatus(ByRef isSniffer As Byte, ByVal Timeout As Integer) As Boolean

        Try
            stCurrentPacket.Request = eWSL868_Request.REQUEST_ATCOMMAND_QUEUED
            stCurrentPacket.NumOfRxRequest = 0
            stCurrentPacket.ExpectedNumOfRxRequest = GetIsSniffer_RequestStart()

            If WaitResponse(eWSL868_Request.REQUEST_ATCOMMAND_DONE, Timeout) Then
                isSniffer = m_IsSniffer
                If m_CommandResponse > 0 Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return False
            End If


        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return False

        End Try
    End Function
    ''' <summary>
    ''' Three sequential reads, each with the full Timeout; the first failure stops the rest,
    ''' leaving outputs of reads not reached as passed in.
    ''' </summary>
    Public Function WSL868_GetNetworkInfo(ByRef PanId As Byte, ByRef ch As Byte, ByRef MyAddr As UInt16, ByVal Timeout As Integer) As Boolean

        Try
            'IL NETWORK IDENTIFICATION CONSIGLIA
            'Ovviamente i dispositivi all'interno della stessa rete dovranno avere lo stesso Network ID. In secondo luogo, rappresentano un altro livello di differenziazione oltre al Source Address. La rete casalinga potrebbe avere un Network ID, mentre uno dei vicini potrebbe avere un'altro. In questo caso quel vicino comunicherà sullo stesso canale, ma noi non saremo disturbati dai suoi pacchetti in ingresso.
            If Not WSL868_GetNetworkAddress(PanId, Timeout) Then
                Return False
            End If
            If Not WSL868_GetChannel(ch, Timeout) Then
                Return False
            End If
            If Not WSL868_GetMyAddress(MyAddr, Timeout) Then
                Return False
            End If
            PanId = m_NA
            ch = m_CH
            MyAddr = m_MY
            Application.DoEvents()
            Return True

        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return False

        End Try

    End Function

    Public Function WSL868_GetNetworkAddress(ByRef u8NA As Byte, ByVal Timeout As Integer) As Boolean

        Try
            stCurrentPacket.Request = eWSL868_Request.REQUEST_ATCOMMAND_QUEUED
            stCurrentPacket.NumOfRxRequest = 0
            stCurrentPacket.ExpectedNumOfRxRequest = GetNetworkAddress_RequestStart()

            If WaitResponse(eWSL868_Request.REQUEST_ATCOMMAND_DONE, Timeout) Then
                u8NA = m_NA
                If m_CommandResponse > 0 Then
                    Return False
                Else
                    Return True
                End If

            Else
                Return False
            End If

        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return False

        End Try

    End Function


    Public Function GetNetworkAddress_RequestStart() As Integer

        Dim ATcommand As t_API_FRAME
        Dim rval As Integer = 0
        Try

            'get the network address
            ATcommand = BuildUpATCommand(e_WS868_COMMANDS.AT_ID_PanId)
            commMessageQueue_PutNewMsg(ATcommand)
            rval += 1

            commMessageQueue_SendMessage()

            Return rval

        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return 0

        End Try


    End Function


    Public Function WSL868_GetChannel(ByRef u8Ch As Byte, ByVal Timeout As Integer) As Boolean

        Try
            stCurrentPacket.Request = eWSL868_Request.REQUEST_ATCOMMAND_QUEUED
            stCurrentPacket.NumOfRxRequest = 0
            stCurrentPacket.ExpectedNumOfRxRequest = GetChannel_RequestStart()

            If WaitResponse(eWSL868_Request.REQUEST_ATCOMMAND_DONE, Timeout) Then
                u8Ch = m_CH

                If m_CommandResponse > 0 Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return False
            End If

        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return False

        End Try

    End Function


    Public Function GetChannel_RequestStart() As Integer

        Dim ATcommand As t_API_FRAME
        Dim rval As Integer = 0
        Try

            'get the channel
            ATcommand = BuildUpATCommand(e_WS868_COMMANDS.AT_CH_Channel)
            commMessageQueue_PutNewMsg(ATcommand)
            rval += 1


            commMessageQueue_SendMessage()

            Return rval

        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return 0

        End Try

    End Function

    Public Function WSL868_GetMyAddress(ByRef u16MyAddr As UInt16, ByVal Timeout As Integer) As Boolean

        Try

            stCurrentPacket.Request = eWSL868_Request.REQUEST_ATCOMMAND_QUEUED
            stCurrentPacket.NumOfRxRequest = 0
            stCurrentPacket.ExpectedNumOfRxRequest = GetMyAddr_RequestStart()

            If WaitResponse(eWSL868_Request.REQUEST_ATCOMMAND_DONE, Timeout) Then
                u16MyAddr = m_MY
                If m_CommandResponse > 0 Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return False
            End If

        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return False

        End Try

    End Function

    Public Function GetMyAddr_RequestStart() As Integer

        Dim ATcommand As t_API_FRAME
        Dim rval As Integer = 0
        Try

            'get the source address
            ATcommand = BuildUpATCommand(e_WS868_COMMANDS.AT_MY_SourceAddress)
            commMessageQueue_PutNewMsg(ATcommand)
            rval += 1


            commMessageQueue_SendMessage()

            Return rval

        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return 0

        End Try

    End Function

    ''' <summary>
    ''' Waits until a STATUS frame has stored the expected modem status. A matching status from an
    ''' earlier frame satisfies it at once, since the stored value is not cleared first. With
    ''' DisableTimeout the wait has no limit unless a timer from an earlier call is still running.
    ''' </summary>
    Private Function WSL868_GetDeviceStatus(ByVal ExpectedWaitModemStatus As t_API_ModemStatus, ByVal TimeoutMillisec As Integer, Optional ByVal DisableTimeout As Boolean = False) As Boolean
        'while the message is not arrived, wait for it
        If DisableTimeout Then
            stCurrentPacket.TimeoutIsExpired = False
        Else
            RxTimer_Enable(TimeoutMillisec)
        End If

        While ((stCurrentPacket.ModemStatus <> ExpectedWaitModemStatus) And (stCurrentPacket.TimeoutIsExpired = False))
            Application.DoEvents()

        End While
        stPacketTimer.Stop()
        If stCurrentPacket.TimeoutIsExpired Then
            Return False
        Else
            Return True
        End If

    End Function
    Public Function WSL868_WriteFlash(ByVal Timeout As Integer) As Boolean
        Try

            stCurrentPacket.Request = eWSL868_Request.REQUEST_ATCOMMAND_QUEUED
            stCurrentPacket.NumOfRxRequest = 0
            stCurrentPacket.ExpectedNumOfRxRequest = WriteCommand_RequestStart()

            If WaitResponse(eWSL868_Request.REQUEST_ATCOMMAND_DONE, Timeout) Then
                If m_CommandResponse > 0 Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return False
        End Try

    End Function
    Public Function WSL868_ResetDevice(ByVal Timeout As Integer) As Boolean
        Try

            stCurrentPacket.Request = eWSL868_Request.REQUEST_ATCOMMAND_QUEUED
            stCurrentPacket.NumOfRxRequest = 0
            stCurrentPacket.ExpectedNumOfRxRequest = ResetDevice_RequestStart()

            If WaitResponse(eWSL868_Request.REQUEST_ATCOMMAND_DONE, Timeout) Then
                If m_CommandResponse > 0 Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Hands back the cached array itself, not a copy, so the caller and this class share it until
    ''' the next KC reply replaces it.
    ''' </summary>
    Public Function WSL868_GetKeyCounters(ByRef KeyCounterList() As UInt16) As Boolean
        Try
            stCurrentPacket.Request = eWSL868_Request.REQUEST_ATCOMMAND_QUEUED
            stCurrentPacket.NumOfRxRequest = 0
            stCurrentPacket.ExpectedNumOfRxRequest = GetGetKeyCounters_RequestStart()

            If WaitResponse(eWSL868_Request.REQUEST_ATCOMMAND_DONE, COMMAND_TIMEOUT_MSEC) Then
                KeyCounterList = m_KeyCounterList
                If m_CommandResponse > 0 Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' CntrIdx is an Integer here but a Byte in IncrementKeyCounters_RequestStart, so a value
    ''' outside 0 to 255 throws on the call and the method returns False.
    ''' </summary>
    Public Function WSL868_IncrementKeyCounters(ByVal CntrIdx As Integer) As Boolean
        Try
            stCurrentPacket.Request = eWSL868_Request.REQUEST_ATCOMMAND_QUEUED
            stCurrentPacket.NumOfRxRequest = 0
            stCurrentPacket.ExpectedNumOfRxRequest = IncrementKeyCounters_RequestStart(CntrIdx)

            If WaitResponse(eWSL868_Request.REQUEST_ATCOMMAND_DONE, COMMAND_TIMEOUT_MSEC) Then
                If m_CommandResponse > 0 Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return False
            End If

        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return False

        End Try
    End Function

    Public Function GetGetKeyCounters_RequestStart() As Integer
        Dim ATcommand As t_API_FRAME
        Try
            ATcommand = BuildUpATCommand(e_WS868_COMMANDS.AT_KC_KeyCounter)
            commMessageQueue_PutNewMsg(ATcommand)
            commMessageQueue_SendMessage()
            Return 1
        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return 0
        End Try
    End Function

    Public Function IncrementKeyCounters_RequestStart(ByVal CntrIdx As Byte) As Integer
        Dim ATcommand As t_API_FRAME
        Dim u16VList(1) As UInt16

        Try
            ATcommand = BuildUpATCommand(e_WS868_COMMANDS.AT_KC_KeyCounter, CntrIdx.ToString, t_NUMERIC_TYPES.IS_BYTE)
            commMessageQueue_PutNewMsg(ATcommand)
            commMessageQueue_SendMessage()
            Return 1
        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return 0
        End Try

    End Function
    ''' <summary>
    ''' The password travels as one byte per character, encoded like the serial number, and the wait
    ''' uses COMMAND_TIMEOUT_MSEC.
    ''' </summary>
    Public Function WSL868_SetSuperUserPassword(ByVal password As String) As Boolean
        Try
            stCurrentPacket.Request = eWSL868_Request.REQUEST_ATCOMMAND_QUEUED
            stCurrentPacket.NumOfRxRequest = 0
            stCurrentPacket.ExpectedNumOfRxRequest = SetSuperUserPassword_RequestStart(password)

            If WaitResponse(eWSL868_Request.REQUEST_ATCOMMAND_DONE, COMMAND_TIMEOUT_MSEC) Then
                If m_CommandResponse > 0 Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return False
        End Try
    End Function
    Public Function SetSuperUserPassword_RequestStart(ByVal password As String) As Integer

        Dim ATcommand As t_API_FRAME
        Try
            ATcommand = BuildUpATCommand(e_WS868_COMMANDS.AT_WU_WriteSuperUserPassword, password, t_NUMERIC_TYPES.IS_STRING)
            commMessageQueue_PutNewMsg(ATcommand)
            commMessageQueue_SendMessage()
            Return 1
        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return 0
        End Try

    End Function
    ''' <summary>
    ''' boRadioEnabled becomes False after a non-zero status, stays unchanged after a timeout, and
    ''' on success reflects whether the first data byte of the RU reply was 1.
    ''' </summary>
    Public Function WSL868_CheckSuperUserPassword(ByVal password As String, ByRef boRadioEnabled As Boolean) As Boolean
        Try
            stCurrentPacket.Request = eWSL868_Request.REQUEST_ATCOMMAND_QUEUED
            stCurrentPacket.NumOfRxRequest = 0
            stCurrentPacket.ExpectedNumOfRxRequest = CheckSuperUserPassword_RequestStart(password)

            If WaitResponse(eWSL868_Request.REQUEST_ATCOMMAND_DONE, COMMAND_TIMEOUT_MSEC) Then
                If m_CommandResponse > 0 Then
                    boRadioEnabled = False
                    Return False
                Else
                    boRadioEnabled = m_boRadioEnabled
                    Return True
                End If
            Else
                Return False
            End If
        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return False
        End Try
    End Function
    Public Function CheckSuperUserPassword_RequestStart(ByVal password As String) As Integer

        Dim ATcommand As t_API_FRAME
        Try
            ATcommand = BuildUpATCommand(e_WS868_COMMANDS.AT_RU_CheckSuperUserPassword, password, t_NUMERIC_TYPES.IS_STRING)
            commMessageQueue_PutNewMsg(ATcommand)
            commMessageQueue_SendMessage()
            Return 1
        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return 0
        End Try

    End Function

    'Sniffer mode
    Public Function WSL868_RssiLogger() As Boolean
        ' Unlike the other wrappers, ExpectedNumOfRxRequest is set after the write and fixed at 1.
        ' On success m_Mode switches, so the receive handler passes raw blocks of at most 17 bytes
        ' as RCV_RSSI until any queued frame is written again.
        Dim ATcommand As New t_API_FRAME
        Try
            stCurrentPacket.Request = eWSL868_Request.REQUEST_ATCOMMAND_QUEUED
            stCurrentPacket.NumOfRxRequest = 0

            ATcommand = BuildUpATCommand(e_WS868_COMMANDS.AT_RS_RssiLogger)
            commMessageQueue_PutNewMsg(ATcommand)
            commMessageQueue_SendMessage()
            stCurrentPacket.ExpectedNumOfRxRequest = 1

            If WaitResponse(eWSL868_Request.REQUEST_ATCOMMAND_DONE, COMMAND_TIMEOUT_MSEC) Then
                If m_CommandResponse > 0 Then
                    Return False
                Else
                    m_Mode = e_Mode.RSSI_Logger
                    Return True
                End If
            Else
                Return False
            End If

        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return False

        End Try

    End Function


    'Test Mode (frequency generation at carrier frequency)
    Private Function ActivateFrequencyGeneration_RequestStart(ByVal FrequencyMode As Byte) As Integer
        Dim ATcommand As t_API_FRAME
        Dim rval As Integer = 0

        Try
            ATcommand = BuildUpATCommand(e_WS868_COMMANDS.AT_PX_ActivateFrequencyGenerator, FrequencyMode.ToString, t_NUMERIC_TYPES.IS_BYTE)
            commMessageQueue_PutNewMsg(ATcommand)
            rval += 1

            commMessageQueue_SendMessage()
            Return rval

        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return 0

        End Try

    End Function

    ''' <summary>
    ''' deviceStatus is the PX reply read as a little-endian number, or the previous value when the
    ''' reply carried no data.
    ''' </summary>
    Public Function WSL868_ActivateFrequencyGeneration(ByVal FrequencyMode As Byte, ByVal Timeout As Integer, ByRef deviceStatus As Byte) As Boolean

        Try

            stCurrentPacket.Request = eWSL868_Request.REQUEST_ATCOMMAND_QUEUED
            stCurrentPacket.NumOfRxRequest = 0
            stCurrentPacket.ExpectedNumOfRxRequest = ActivateFrequencyGeneration_RequestStart(FrequencyMode)

            If WaitResponse(eWSL868_Request.REQUEST_ATCOMMAND_DONE, Timeout) Then
                deviceStatus = m_DeviceStatus
                If m_CommandResponse > 0 Then
                    Return False
                Else
                    Return True
                End If
            Else
                Return False
            End If

        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return False

        End Try

    End Function
    ''' <summary>
    ''' Each member needs a two-letter code in GetATcmdCode, its reverse in GetATcmdCodeFromATstring
    ''' and a case in ParseAPI_ReceiveResponse; without the first its frames carry the letters of
    ''' "ERROR".
    ''' </summary>
    Public Enum e_WS868_COMMANDS
        NoCommand = 0
        AT_SN_SerialNumber
        AT_CH_Channel
        AT_ID_PanId
        AT_MY_SourceAddress
        AT_VR_FirmwareVersion
        AT_RF_RadioConfig
        AT_PA_PowerLevel
        AT_WT_WakeupTime
        AT_PL_PacketLength
        AT_CS_CCACriteria
        AT_WR_WriteCommand
        AT_FR_ResetDevice
        AT_KC_KeyCounter
        AT_SF_Sniffer
        AT_WU_WriteSuperUserPassword
        AT_RU_CheckSuperUserPassword
        AT_RS_RssiLogger
        AT_PX_ActivateFrequencyGenerator
    End Enum
    Public Enum t_UserAction
        COMMAND_WRITE
        COMMAND_READ
        MESSAGE_SEND
    End Enum
    ''' <summary>
    ''' HexResponse holds only the data bytes after the status byte, or Nothing when the reply had
    ''' none.
    ''' </summary>
    Private Structure t_API_rxATresponse
        Public ATcmdStr As String
        Public RxCmdOpcode As e_WS868_COMMANDS
        Public FrameID As Byte
        Public ATcmdStatus As Byte
        Public HexResponse() As Byte
    End Structure

    Public Enum e_WSL868_EVENTS
        LOCAL_AT_RESP
        REMOTE_AT_RESP
        RCV_RX
        RCV_STATUS
        RESPONSE_ERROR
        RESPONSE_TIMEOUT
        RAISED_EXCEPTIONS
        RAISED_UserMessage
        RCV_RSSI
        RCV_MBUS
    End Enum
    Public Enum e_WSL868_ACTION_STATUS As Byte
        TX_STATUS_OK
        TX_STATUS_TIMEOUT                       'No ACK received
        TX_STATU_CCA_TOOHIGH                    'CCA exceeds threshold
        TX_STATUS_PACKET_TOOBIG
        PORT_IS_BUSY
        ATCMD_RESPONSE_FRAMEID_MISSIMATCH 'incoming device async message
        ATCMD_RESPONSE_NOT_OK                   'response status is different than zero
        ATCMD_RCV_INVALID_CMD
        DEVICE_HARDWARE_RESET 'incoming device simple message
        DEVICE_WATCHOG_RESET
        RCV_PACKET
        RCV_RSSI
        RCV_MBUS_PACKET
    End Enum

    'Received packet
    Public Structure t_RxPacket
        Public u64Addr As UInt64
        Public RSSI As Integer
        Public LQI As Byte
        Public Options As Byte
        ''' <summary>
        ''' For RX frames u16Addr, RSSI, LQI, Options and this buffer are filled; RSSI events fill
        ''' only the buffer, and MBUS events the buffer and Mode.
        ''' </summary>
        Public buffer() As Byte
        Public index As Integer
        Public Mode As CWSL868CommPort.e_WSL868_APID
        Public u16Addr As UInt16
    End Structure

    Public Structure st_Node
        Public MySourceAddress As UInt32
        Public SerialNumberHi As UInt32
        Public SerialNumberLow As UInt32
        Public SerialNumber As UInt64
        Public DB As Int32
        Public NI As String

    End Structure

End Class
