Option Strict Off
Option Explicit On
Imports System.IO.Ports
Imports SEUTILS.CLogManager
Partial Public Class CRS232CommPort

#Region "CLASS DECLARATION"
    Public WithEvents serialPort As System.IO.Ports.SerialPort
    Public m_CTraceLog As New SEUTILS.CLogManager

    'CRC and HDLC stuff
    Private shdlcPacket As HDLC
    Private iIdxBuffer As Integer = 0
    Private ushortCRC16 As System.UInt16 = 0

    'Flag for HDLC State Machine
    Private boolRXStartFrame As Boolean = False
    Private boolCEO As Boolean = False

    Private uintCRC16Init As System.UInt32 = &HFFFFUI


#End Region

#Region "RS232 Variables, Constants and Events (Callbacks)"


    'Level 2 Standards
#Region "Constants"

    Public Const DEFAULT_BAUDRATE As Integer = 9600
    Public Const DEFAULT_IO_PARITY As System.IO.Ports.Parity = Parity.None
    Public Const DEFAULT_DATABIT As Integer = 8
    Public Const DEFAULT_PORT_BITS As System.IO.Ports.StopBits = StopBits.One
    Public Const DEFAULT_HANDSHAKE As System.IO.Ports.Handshake = Handshake.None

    'SeMac Node RTU Reserved addresses
    Public Const MAINTENANCE_PAnID As UInt16 = &HD3US
    Public Const MAINTENANCE_Ch As Byte = 2

    Public Const MAINTENANCE_MasterAddress As UInt16 = &HFFFDUS 'Use this address to operate in SeSimpleChannel

    Public Const MAINTENANCE_RTUAddr As UInt16 = &HFFFEUS 'Use this address to operate in SeSimpleChannel

    Public Const ASSOCIATION_WAIT_TM_PRODDESC_MSEC As Integer = 60000 '1mins
    Public Const ASSOCIATION_TC_TIMEOUT_MSEC As Integer = 5000 ' msec

    Public Const COMMAND_TIMEOUT_MSEC As Integer = 2000 ' 2000 msec

#End Region

#Region "RS232 Events"
    ''' <summary>
    ''' rxdata is Nothing for text replies, and rxStr is empty for binary frames.
    ''' </summary>
    Public Event onRS232IFEvent(ByVal action As t_RS232IFEvents, ByRef rxdata() As Byte, ByRef rxStr As String)
    Public Event onRS232IFEventHDLC(ByRef shdlcPacket As HDLC)

#End Region

    'Level 2 Types

#Region "Variables"
    Private Const m_MODULENAME As String = "RS232 Com Ports"

    Private Const TMTC_TC_HEADER_SIZE As Byte = 9
    Private Const TMTC_TC As Byte = 8
    Private Const TMTC_TM As Byte = 12

    'Com port info
    Private m_strCommPortName As String
    Private m_MessageLogListCallback As ArrayList


    Public Enum e_PORTSTATUS
        IDLE
        BUSY
    End Enum
    Private m_PortStatus As e_PORTSTATUS = e_PORTSTATUS.IDLE


    'Received data queue
    Private m_InterfaceCommandMode As t_CommandMode = t_CommandMode.MODE_DATA
    Private m_InterfaceMsgList As New ArrayList()
    Private m_InterfaceCurrentMsg As t_CommandIF

    Private m_iTxDelayBetweenBytes As Integer = 20

#End Region

#End Region


#Region "CONSTRUCTOR/DESTRUCTOR"

    Public Sub New(ByVal CommPortNumber As String, ByRef ArrayList_Callback As ArrayList, ByRef TraceLogger As SEUTILS.CLogManager, Optional ByVal bHDLC As Boolean = False)
        MyBase.New()
        m_strCommPortName = CommPortNumber
        Me.CallingActionCommandMode = IIf(bHDLC = False, t_CommandMode.MODE_DATA, t_CommandMode.MODE_HDLC)
        'Creates the Serial Port
        serialPort = New System.IO.Ports.SerialPort
        ' serialPort must exist before the TraceLog call below, because TraceLog reads
        ' serialPort.PortName.
        serialPort.PortName = m_strCommPortName


        If Not ArrayList_Callback Is Nothing Then
            m_MessageLogListCallback = ArrayList_Callback
            TraceLog(e_MESSAGE_LEVEL.USER, e_MESSAGE_TYPE.USER, "RS232 Com Port has been Reserved")
        End If

        m_CTraceLog = TraceLogger
    End Sub

#End Region


#Region "TRACE AND LOG"


    Public Property CallingActionCommandMode() As t_CommandMode
        Get
            Return m_InterfaceCommandMode
        End Get
        Set(ByVal Value As t_CommandMode)
            m_InterfaceCommandMode = Value
        End Set
    End Property

    Public Sub TraceLog(ByVal msgLevel As e_MESSAGE_LEVEL, ByVal msgType As e_MESSAGE_TYPE, ByVal msg As String)
        ' Nothing is logged when global low-level logging is off or no list was supplied.
        If Not SEUTILS.CLogManager.g_LowLevelEnableLog OrElse m_MessageLogListCallback Is Nothing Then Exit Sub
        Dim t_MsgBox_Element As New t_MESSAGE ' Il ricevente deve visualizzare 1)Com Port , 2)Data e ora, 3)Messaggiom

        ' DataReceived and ErrorReceived run on a serial-port worker thread, so additions are
        ' serialised on the list's SyncRoot. Readers of the list must take the same lock.
        SyncLock (m_MessageLogListCallback.SyncRoot)
            ' 1)  prepara String con COM PORT 
            ' 2)  aggiungi data ed ora corrente
            ' 3)  aggiungi messaggio
            t_MsgBox_Element.strComPort = Me.serialPort.PortName
            t_MsgBox_Element.strMessage = msg
            t_MsgBox_Element.eLevel = msgLevel
            t_MsgBox_Element.eType = msgType
            t_MsgBox_Element.daTimestamp = Now()
            ' colori di default
            t_MsgBox_Element.eForeColor = Color.Black
            t_MsgBox_Element.eBackColor = Color.LightGray

            ' salva elemento in lista con data ora e messaggio
            m_MessageLogListCallback.Add(t_MsgBox_Element)
        End SyncLock
    End Sub

    Private Sub TraceException(ByVal moduleName As String, ByVal ex As Exception)
        Dim st As String = "Exception: " & ex.Message & " Module: " & moduleName & ". Method: " & ex.TargetSite.Name & "Stack Trace: " & ex.StackTrace
        TraceLog(e_MESSAGE_LEVEL.ERR, e_MESSAGE_TYPE.ERROR, st)
    End Sub

    Private Function LogDebugUser(ByVal msgType As e_MESSAGE_TYPE, ByVal st As String) As Boolean
        TraceLog(e_MESSAGE_LEVEL.USER, msgType, st)
    End Function

    ''' <summary>
    ''' totbyte must not exceed buff.Length. For example, {&amp;H01, &amp;HAB} with 2 and TX logs
    ''' "RS232 TX: (2 bytes) 01 AB ".
    ''' </summary>
    Private Sub TraceLog_ByteArray(ByVal buff() As Byte, ByVal totbyte As Integer, ByVal msgType As e_MESSAGE_TYPE, Optional ByVal stOptional As String = "")
        Dim i As Integer
        Dim strOutBuff As String

        strOutBuff = "(" + totbyte.ToString() + " bytes) "

        For i = 0 To totbyte - 1
            strOutBuff = strOutBuff + buff(i).ToString("X2") + " "
        Next

        If msgType = e_MESSAGE_TYPE.RX Then
            If stOptional <> "" Then
                strOutBuff = "RS232 RX " + stOptional + ":  " + strOutBuff
            Else
                strOutBuff = "RS232 RX: " + strOutBuff
            End If
        ElseIf msgType = e_MESSAGE_TYPE.TX Then
            strOutBuff = "RS232 TX: " + strOutBuff
        ElseIf msgType = e_MESSAGE_TYPE.USER Then
            strOutBuff = "RS232 USER: " + strOutBuff
        Else
            strOutBuff = "RS232 ???: " + strOutBuff
        End If

        LogDebugUser(msgType, strOutBuff)
    End Sub

    Private Function LogDebugRX(ByVal st As String) As Boolean
        Dim i As Integer

        Dim char_st() As Char = st.ToCharArray
        Dim stHex As String = ""

        For i = 0 To char_st.Length - 1
            ' The hex dump is built before the control characters are replaced, so it shows the
            ' raw codes.
            stHex = stHex + " " + Asc(char_st(i)).ToString("X2")
        Next

        st = st.Replace(ControlChars.Lf, "<Lf>")
        st = st.Replace(ControlChars.Cr, "<Cr>")
        st = st.Replace(ControlChars.FormFeed, "<0x12>")


        stHex = "(hex): " + stHex + " || (text):" + st

        TraceLog(e_MESSAGE_LEVEL.USER, e_MESSAGE_TYPE.RX, serialPort.PortName + " RX: " + stHex)
        Return True
    End Function

    Private Function LogDebugTX(ByVal st As String) As Boolean
        TraceLog(e_MESSAGE_LEVEL.USER, e_MESSAGE_TYPE.TX, serialPort.PortName + " TX: " + st)
        Return True
    End Function
#End Region

#Region "RS232 HARDWARE INTERFACE FUNCTIONS"

    Public Function OpenPort(ByVal PortName As String,
                            ByVal Baudrate As Integer,
                            ByVal Parity As Parity,
                            ByVal DataBits As Integer,
                            ByVal StopBits As StopBits,
                            ByVal Handshake As Handshake) As Boolean

        Try
            ' Make sure the port isn't already open
            If (serialPort.IsOpen) Then
                serialPort.Close()
            End If


            'set port parameters
            With serialPort
                .PortName = PortName
                .BaudRate = Baudrate
                .Parity = Parity
                .DataBits = DataBits
                .StopBits = StopBits
                .Handshake = Handshake
                If .Handshake = System.IO.Ports.Handshake.RequestToSend Then
                    .RtsEnable = True
                End If
                ' DataReceived can fire as soon as a single byte arrives.
                ' Mono throws NotImplementedException on this setter; 1 is already its default there.
                If Not MonoSerial.IsMono Then .ReceivedBytesThreshold = 1  '1 byte break a trigger event onDataReceived
                .ReadBufferSize = 4096 ' Modified 21.11.2014 replace 1024 for test Modified 08.05.2014. replace 3072
                .WriteBufferSize = 2048

                ' These timeouts bound every blocking ReadByte and Write on this port.
                .ReadTimeout = 1500
                .WriteTimeout = 1500
            End With

            serialPort.Open()
            MonoSerial.WatchDataReceived(serialPort)
            TraceLog(e_MESSAGE_LEVEL.USER, e_MESSAGE_TYPE.USER, serialPort.PortName + " connected.")

            Return True

        Catch ex As System.Exception
            TraceException(m_MODULENAME, ex)
            TraceLog(e_MESSAGE_LEVEL.ERR, e_MESSAGE_TYPE.ERROR, "Impossible to open " + serialPort.PortName)
            Return False
        End Try
    End Function

    Public Function ClosePort() As Boolean
        Try
            If (serialPort.IsOpen) Then
                ' Discard data that is in the receive serial port hardware buffer
                serialPort.DiscardInBuffer()

                ' Close port
                serialPort.Close()
            End If
            ' True is returned even when the port was already closed. An exception returns False
            ' without logging.
            TraceLog(e_MESSAGE_LEVEL.USER, e_MESSAGE_TYPE.USER, serialPort.PortName + " disconnected.")

            Return True

        Catch ex As System.Exception
            Return False
        End Try
    End Function
    Public Sub onErrorReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialErrorReceivedEventArgs) Handles serialPort.ErrorReceived
        Dim strError As String = "Exception (Serial Error): " & e.EventType.ToString()

        TraceLog(e_MESSAGE_LEVEL.ERR, e_MESSAGE_TYPE.ERROR, strError)

    End Sub

    Public Sub commMessageQueue_onDataReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs) Handles serialPort.DataReceived
        Dim rxData As String
        Dim b As Byte

        Dim rxbuff() As Byte
        Dim i As Integer
        Dim rxDataBytes() As Byte
        Dim rxText As String

        Try

            ' send notification event. 
            If (Me.CallingActionCommandMode = t_CommandMode.MODE_AT) Then

                ' A fixed 200 ms collection window from the first DataReceived. The window is not
                ' extended per byte, so bytes arriving after it ends are left for a later
                ' DataReceived. It is timed by the clock: a WinForms timer ticks only on the thread
                ' that first enabled it, and DataReceived runs on worker threads that need not be
                ' that one.
                Dim daCollectEnd As DateTime = Now.AddMilliseconds(200)

                rxData = ""
                Do
                    rxData += serialPort.ReadExisting ' Read data 
                    ' When AT command is first entered the RN4020 enters command mode. After a command is entered and the RN4020 returns a response, the RN4020 module remains in command mode until the “exit” command is entered
                Loop Until Now >= daCollectEnd

                LogDebugRX(rxData)

                m_PortStatus = e_PORTSTATUS.IDLE

                RaiseEvent onRS232IFEvent(t_RS232IFEvents.Response_AT, Nothing, rxData)

                Exit Sub '**************** EXIT 01 *****************

            ElseIf Me.CallingActionCommandMode = t_CommandMode.MODE_HDLC Then

                ' BytesToRead is a snapshot. Bytes arriving after it are read on the next
                ' DataReceived.
                ReDim rxbuff(Me.serialPort.BytesToRead - 1)
                serialPort.Read(rxbuff, 0, rxbuff.Length)
                TraceLog_ByteArray(rxbuff, rxbuff.Length, e_MESSAGE_TYPE.RX)

                For Each b In rxbuff
                    ' Each byte is fed to HDLCReceive on its own, so an exception on one byte does
                    ' not stop the remaining bytes from being processed.
                    Try
                        HDLCReceive(b)
                    Catch
                    End Try
                Next

                Exit Sub '************ **** EXIT 02 ***  ************

            ElseIf (Me.CallingActionCommandMode = t_CommandMode.MODE_DATA) Then

                ReDim rxDataBytes(0)
                rxDataBytes(0) = CType(serialPort.ReadByte, Byte)

                ' A first byte of 8 (TC) or 12 (TM) is taken as the start of a binary frame. Any
                ' other first byte is treated as the start of a text reply.
                If ((rxDataBytes(0) = TMTC_TC Or rxDataBytes(0) = TMTC_TM)) Then
                    ' leggi altri 8 byte dello header 
                    ReDim Preserve rxDataBytes(rxDataBytes.Length)
                    rxDataBytes(1) = CType(serialPort.ReadByte, Byte)

                    ReDim Preserve rxDataBytes(rxDataBytes.Length)
                    rxDataBytes(2) = CType(serialPort.ReadByte, Byte)
                    ReDim Preserve rxDataBytes(rxDataBytes.Length)
                    rxDataBytes(3) = CType(serialPort.ReadByte, Byte)
                    'di messaggio

                    ReDim Preserve rxDataBytes(rxDataBytes.Length)
                    rxDataBytes(4) = CType(serialPort.ReadByte, Byte)
                    ReDim Preserve rxDataBytes(rxDataBytes.Length)
                    rxDataBytes(5) = CType(serialPort.ReadByte, Byte)
                    ReDim Preserve rxDataBytes(rxDataBytes.Length)
                    rxDataBytes(6) = CType(serialPort.ReadByte, Byte)
                    ReDim Preserve rxDataBytes(rxDataBytes.Length)
                    rxDataBytes(7) = CType(serialPort.ReadByte, Byte)
                    ReDim Preserve rxDataBytes(rxDataBytes.Length)
                    rxDataBytes(8) = CType(serialPort.ReadByte, Byte)
                    ' Byte 3 of a TM/TC header holds the total frame length, header included. For
                    ' example, a value of 20 gives a 20-byte array, and the loop below then reads
                    ' 11 payload bytes after the 9 header bytes. A value of 9 or less reads no
                    ' further bytes.
                    ReDim Preserve rxDataBytes(rxDataBytes(3) - 1)    '   Resize the array to the length given in byte 3
                    For i = 0 To rxDataBytes.Length - TMTC_TC_HEADER_SIZE - 1
                        ' ReadByte blocks for up to ReadTimeout (1500 ms). If the sender stops
                        ' mid-frame, the resulting TimeoutException lands in the outer Catch and
                        ' the partial frame is dropped without an event.
                        rxDataBytes(TMTC_TC_HEADER_SIZE + i) = CType(serialPort.ReadByte, Byte)
                    Next
                    TraceLog_ByteArray(rxDataBytes, rxDataBytes.Length, e_MESSAGE_TYPE.RX)
                    m_PortStatus = e_PORTSTATUS.IDLE
                    ProcessTMTCPacket(rxDataBytes)
                Else
                    ' The text ends at a CR or 200 ms after its first byte, timed by the clock as on
                    ' the AT path.
                    Dim daCollectEnd As DateTime = Now.AddMilliseconds(200)
                    rxText = ""
                    ' The first byte was already consumed by the frame test, so it is put back at
                    ' the head of the text.
                    rxText = Convert.ToChar(rxDataBytes(0))
                    ' If nothing follows the first byte, the reply is just that single character.
                    If serialPort.BytesToRead > 0 Then
                        Do
                            ' ReadByte only with a byte waiting: with none it would wait ReadTimeout
                            ' and throw, and the text read so far would be lost.
                            If serialPort.BytesToRead = 0 Then Continue Do
                            rxData = Convert.ToChar(serialPort.ReadByte) ' Read data 

                            'determine if end of string is out, then exit loop
                            If (rxData = ControlChars.Cr) Then
                                rxText += "<cr>"
                                Exit Do
                            Else
                                rxText += rxData
                            End If
                        Loop Until Now >= daCollectEnd
                    End If

                    LogDebugRX(rxText)

                    m_PortStatus = e_PORTSTATUS.IDLE
                    RaiseEvent onRS232IFEvent(t_RS232IFEvents.Response_AT, Nothing, rxText)
                End If

            End If


        Catch ex As Exception
            ' Exceptions here are logged only, and m_PortStatus keeps whatever value it had.
            m_CTraceLog.TraceException(ex, False)
        End Try

    End Sub
    ''' <summary>
    ''' Receive side of CInterfaces.HDLCBuildFrame, one byte at a time: 7E starts a frame, 7D
    ''' makes the next byte its XOR with 20, and 7F ends it. raw then holds address, control,
    ''' information and CRC, and ushortCRC16Calc is the CRC16 (init FFFF) of all but the CRC.
    ''' </summary>
    Private Sub HDLCReceive(ByVal b As Byte)
        If b = HDLC.HDLC_START_FLAG Then
            shdlcPacket = New HDLC(0)
            iIdxBuffer = 0
            boolRXStartFrame = True
            boolCEO = False
        ElseIf Not boolRXStartFrame Then
            Exit Sub
        ElseIf b = HDLC.HDLC_STOP_FLAG Then
            boolRXStartFrame = False
            ' Address, control and CRC take six bytes; anything shorter is no frame.
            If iIdxBuffer < 6 Then Exit Sub
            shdlcPacket.ushortLenInfo = CUShort(iIdxBuffer - 6)
            Dim uintCRC As UInt32 = uintCRC16Init
            ushortCRC16 = CRC16.crc16(shdlcPacket.raw, CUInt(iIdxBuffer - 2), uintCRC)
            shdlcPacket.ushortCRC16Calc = ushortCRC16
            ProcessHDLCPacket(shdlcPacket)
        ElseIf b = HDLC.HDLC_CEO Then
            boolCEO = True
        Else
            If boolCEO Then b = b Xor CByte(&H20)
            boolCEO = False
            ReDim Preserve shdlcPacket.raw(iIdxBuffer)
            shdlcPacket.raw(iIdxBuffer) = b
            iIdxBuffer += 1
        End If
    End Sub

    Private Function ProcessHDLCPacket(ByVal shdlcPacket As HDLC) As Boolean
        Try
            RaiseEvent onRS232IFEventHDLC(shdlcPacket)

        Catch ex As Exception
            m_CTraceLog.TraceException(ex, True)
        End Try
    End Function

    Private Function ProcessTMTCPacket(ByVal rxBuff() As Byte) As Boolean
        Try
            RaiseEvent onRS232IFEvent(t_RS232IFEvents.Response_RxData, rxBuff, "")

        Catch ex As Exception
            m_CTraceLog.TraceException(ex, True)
        End Try
    End Function

    Private Function commMessageQueue_PutNewMsg(ByVal newATcommand As t_CommandIF) As Boolean
        m_InterfaceMsgList.Add(newATcommand)
    End Function

    Public Function SendATCommand(ByVal strATCmd As String) As Boolean
        Dim rs232Command As t_CommandIF
        Try
            'Create rs232 command parameter
            rs232Command.ATCommandString = strATCmd + ControlChars.CrLf 'is always required for RN4020 command mode
            rs232Command.ATResponseExpected = ""
            rs232Command.CheckExpectedResponse = False
            rs232Command.WaitMillisecBeforeNextCommand = 0
            rs232Command.DataPacket = Nothing
            rs232Command.Command = t_CommandMode.MODE_AT
            rs232Command.NumberOfByteToRx = 1


            'put command in queue
            Me.commMessageQueue_PutNewMsg(rs232Command)

            ' Send next message on RS232 Interface only if PORT STATUS is IDLE 
            Me.commMessageQueue_SendMessage()

            Return True 'REQUEST Command submitted
        Catch ex As System.Exception
            TraceException(m_MODULENAME, ex)
            Return False
        End Try


    End Function

    Public Function SendDataPacket(ByVal txBuffer As Byte(), Optional ByVal bHDLC As Boolean = False, Optional ByVal DiscoveryRTU As Byte = 0) As Boolean

        Dim rs232Command As t_CommandIF

        Try
            'Create rs232 command parameter
            rs232Command.ATCommandString = ""
            rs232Command.ATResponseExpected = ""
            rs232Command.CheckExpectedResponse = False
            rs232Command.WaitMillisecBeforeNextCommand = 0
            rs232Command.DataPacket = txBuffer
            If bHDLC = False Then
                rs232Command.Command = t_CommandMode.MODE_DATA
            Else
                ' A non-zero DiscoveryRTU sends the HDLC buffer in MODE_DATA, so its reply is
                ' parsed as a TM/TC frame rather than by the HDLC receiver.
                If DiscoveryRTU = 0 Then
                    rs232Command.Command = t_CommandMode.MODE_HDLC
                Else
                    rs232Command.Command = t_CommandMode.MODE_DATA
                End If
            End If

            rs232Command.NumberOfByteToRx = 1


            'put command in queue
            Me.commMessageQueue_PutNewMsg(rs232Command)

            ' Send next message on RS232 Interface only if PORT STATUS is IDLE 
            If Not Me.commMessageQueue_SendMessage() Then Return False

            Return True 'REQUEST Command submitted

        Catch ex As System.Exception
            TraceException(m_MODULENAME, ex)
            Return False

        End Try

    End Function

    Private Function commMessageQueue_SendMessage() As Boolean

        Try
            If (m_InterfaceMsgList.Count = 0) Then
                Return False
            End If

            'Wait until RS232 interface is available
            If (m_PortStatus = e_PORTSTATUS.BUSY Or serialPort.BreakState) Then
                RaiseEvent onRS232IFEvent(t_RS232IFEvents.Raised_Exception, Nothing, "")
                TraceLog(e_MESSAGE_LEVEL.DEV_DEBUG, e_MESSAGE_TYPE.USER, " Command Posponed. Port is still busy")
                Return False
            End If


            'Put msg to be sent in current variable
            m_InterfaceCurrentMsg = m_InterfaceMsgList.Item(0)
            m_InterfaceMsgList.RemoveAt(0)
            ' The receive handler parses replies in CallingActionCommandMode, so the mode must be
            ' switched to the outgoing message's mode before writing. Otherwise its reply would be
            ' parsed in the previous mode.
            Me.CallingActionCommandMode = m_InterfaceCurrentMsg.Command


            If (Me.CallingActionCommandMode = t_CommandMode.MODE_AT) Then

                'Begin sending the message on RS232 Interface
                m_PortStatus = e_PORTSTATUS.BUSY

                LogDebugTX(m_InterfaceCurrentMsg.ATCommandString)
                serialPort.Write(m_InterfaceCurrentMsg.ATCommandString)

                m_PortStatus = e_PORTSTATUS.IDLE

            ElseIf Me.CallingActionCommandMode = t_CommandMode.MODE_DATA Or Me.CallingActionCommandMode = t_CommandMode.MODE_HDLC Then
                ' BUSY is set and cleared inside this call. It only blocks a send that re-enters
                ' through DoEvents while a byte-paced write is still waiting.
                m_PortStatus = e_PORTSTATUS.BUSY
                Dim boSent As Boolean = Me.rs232SendPacket(m_InterfaceCurrentMsg.DataPacket)
                m_PortStatus = e_PORTSTATUS.IDLE
                If Not boSent Then Return False

            End If

            Return True

        Catch ex As System.Exception
            TraceException(m_MODULENAME, ex)
            ' A failed write must not leave the port BUSY for every later send.
            m_PortStatus = e_PORTSTATUS.IDLE
            Return False
        End Try

    End Function

    Public Property TxDelayBetweenBytes() As Integer
        Get
            Return m_iTxDelayBetweenBytes
        End Get
        Set(ByVal Value As Integer)
            m_iTxDelayBetweenBytes = Value
        End Set
    End Property

    Public Function rs232SendPacket(ByVal txBuffer() As Byte) As Boolean

        Dim i, intervalMS As Integer

        intervalMS = Me.TxDelayBetweenBytes
        Try

            TraceLog_ByteArray(txBuffer, txBuffer.Length, e_MESSAGE_TYPE.TX)
            ' HDLC packets and a zero delay are written in one call. Otherwise each byte is
            ' followed by the delay, for example 10 bytes at 20 ms adds about 200 ms.
            If intervalMS = 0 Or Me.m_InterfaceCommandMode = t_CommandMode.MODE_HDLC Then
                serialPort.Write(txBuffer, 0, txBuffer.Length)

            Else
                'Insert optional waiting time beteween sending bytes
                For i = 0 To txBuffer.Length - 1
                    serialPort.Write(txBuffer, i, 1)
                    ' The wait pumps messages, so events and other sends can run between bytes.
                    Me.WaitWithThreadMillisec(intervalMS)
                Next
            End If
            Return True

        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return False
        End Try

    End Function

    Private Sub WaitWithThreadMillisec(ByVal intervalMS As Integer)

        Dim watch As New System.Diagnostics.Stopwatch()

        watch.Start()

        ' A busy loop that keeps the message loop alive. An interval of 0 or less returns at once.
        Do Until watch.ElapsedMilliseconds >= intervalMS
            Application.DoEvents()
        Loop
        watch.Stop()

    End Sub

#End Region


#Region "API EXPOSED ON RS232 INTERFACE (FIRMWARE DEVELOPER'S USAGE)"

    Public Function DEVICE_PRODUCTION_HOLD(ByRef ErrorCode As Integer) As Boolean

        Try
            If serialPort.IsOpen = False Then
                ' ErrorCode 1 means the port was closed. If an exception is thrown, the function
                ' returns False and ErrorCode is left as it was.
                ErrorCode = 1
                Return False
            Else
                ' RTS stays high until DEVICE_PRODUCTION_LEAVE. The 300 ms pause gives the line
                ' time to settle before the caller continues.
                serialPort.RtsEnable = True
                System.Threading.Thread.Sleep(300)
                ErrorCode = 0
                Return True
            End If
        Catch ex As System.Exception
            m_CTraceLog.TraceException(ex, False)
        End Try
    End Function

    Public Function DEVICE_PRODUCTION_LEAVE(ByRef ErrorCode As Integer) As Boolean

        Try
            If serialPort.IsOpen = False Then
                ErrorCode = 1
                Return False
            Else
                serialPort.RtsEnable = False
                System.Threading.Thread.Sleep(300)
                ErrorCode = 0
                Return True
            End If
        Catch ex As System.Exception
            m_CTraceLog.TraceException(ex, False)
        End Try

    End Function

    ' Raise the DTR pin for 300 milliseconds
    Public Function DEVICE_RESET_VIA_SERIAL_PORT(ByRef ErrorCode As Integer) As Boolean

        If serialPort.IsOpen = False Then
            ErrorCode = 1
            Return False
        End If
        ' DTR is pulsed high for 300 ms and then released, followed by a further 300 ms before
        ' returning. Exceptions are not caught in this method.
        serialPort.DtrEnable = True 'in RN4020 is a HW flow control
        System.Threading.Thread.Sleep(300)
        serialPort.DtrEnable = False

        System.Threading.Thread.Sleep(300)
        ErrorCode = 0
        Return True
    End Function


#End Region


#Region "TYPES"

    Public Structure t_CommandIF
        Public Command As t_CommandMode
        Public NumberOfByteToRx As Integer
        Public CheckExpectedResponse As Boolean
        Public ATResponseExpected As String
        Public ATCommandString As String
        Public WaitMillisecBeforeNextCommand As Integer
        Public DataPacket() As Byte
    End Structure

    Public Enum t_CommandMode
        MODE_AT = 0
        MODE_DATA = 1
        MODE_HDLC = 2
    End Enum

    Public Enum t_RS232IFEvents
        Response_AT = 0
        Response_RxData = 1
        Response_WithError = 2
        Response_Timeout = 3
        Raised_Exception = 4
        Raise_UserMessage = 5
    End Enum

#End Region

End Class
