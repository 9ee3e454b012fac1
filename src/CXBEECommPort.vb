''' <summary>
''' Driver of a Digi XBee 802.15.4 module in API mode (AP = 1, no escaping). CWSL868CommPort was
''' derived from this class: the same framing (7E, big-endian length, payload, checksum), the same
''' queue and wait machinery, and the node list, coordinator-enable and modem-status types, which
''' are declared once in CWSL868CommPort and used from here. Unlike the WSL868, XBee parameter
''' values are big-endian.
''' </summary>
Public Class CXBEECommPort

    Private m_CTraceLog As New SEUTILS.CLogManager
    Public WithEvents serialPort As System.IO.Ports.SerialPort

    Public Event XbeeEvent(ByVal action As t_XbeeEvents, ByVal command As t_XbeeCommands, ByVal formText As String)
    Public Event XbeeRx64Event(ByVal action As t_XbeeEvents, ByVal rxmsg As CInterfaces.t_INTERFACE_PACKET)

    Private Const m_MODULENAME As String = "XBEE Communication Interface"
    Private Const XBEE_PACKET_STARTBYTE As Byte = &H7E
    Private Const DEFAULT_DATABIT As Integer = 8
    ''' <summary>
    ''' Factory guard time (GT) of the module: the silence it needs before and after "+++".
    ''' </summary>
    Private Const XBEE_GUARD_TIME_MSEC As Integer = 1000

    Private m_stRxBuffer As String = ""
    Private m_strATOK As String = "OK"
    Private m_CurrentATcommand As t_API_FRAME
    Private m_MessageLogListCallback As ArrayList
    Private m_ATCommand_MsgList As New ArrayList  'This queue is progressivly written and read every time
    Private m_strCommPortName As String
    Private m_CurrentFrameID As Byte
    Private m_CommandResponse As Byte
    Private m_ResponseData() As Byte
    Private m_NodeList() As CWSL868CommPort.st_Node = New CWSL868CommPort.st_Node() {}
    Private m_Mode As e_Mode = e_Mode.API_Mode

    Private stCurrentPacket As CWSL868CommPort.t_CSPROD_RX_INTERFACE
    ''' <summary>
    ''' A Windows Forms Timer: its Tick, and so a timeout, comes only while WaitResponse pumps
    ''' messages on the caller's thread.
    ''' </summary>
    Public WithEvents stPacketTimer As New Timer

    ''' <summary>
    ''' The port is only named here. OpenPort opens it.
    ''' </summary>
    Public Sub New(ByVal CommPortNumber As String, ByRef ArrayList_Callback As ArrayList)

        m_strCommPortName = CommPortNumber
        serialPort = New System.IO.Ports.SerialPort
        serialPort.PortName = m_strCommPortName
        If ArrayList_Callback IsNot Nothing Then
            m_MessageLogListCallback = ArrayList_Callback
            TraceLog(SEUTILS.CLogManager.e_MESSAGE_LEVEL.INFO, SEUTILS.CLogManager.e_MESSAGE_TYPE.USER_MESSAGE, "XBEE Comm Port has been Reserved")
        End If
    End Sub

    ''' <summary>
    ''' Runs on the serial worker thread. In command mode the text is gathered until a CR; in API
    ''' mode each complete frame is handed to ReceiveAPI_Response.
    ''' </summary>
    Public Sub commMessageQueue_onDataReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs) Handles serialPort.DataReceived

        Dim i, endByteNumber As Integer
        Dim rxBuffer() As Byte
        Try
            If m_Mode = e_Mode.Command_Mode Then
                m_stRxBuffer = m_stRxBuffer & serialPort.ReadExisting()
                If m_stRxBuffer.EndsWith(vbCr) Then
                    LogDebugRX(m_stRxBuffer)
                    CheckFlagStatus()
                End If
            Else
                Do
                    rxBuffer = New Byte(2) {}
                    rxBuffer(0) = CByte(serialPort.ReadByte)
                    If (XBEE_PACKET_STARTBYTE = rxBuffer(0)) Then
                        rxBuffer(1) = CByte(serialPort.ReadByte)
                        rxBuffer(2) = CByte(serialPort.ReadByte)
                        ' Big-endian payload length, then the payload and the checksum.
                        endByteNumber = CInt(rxBuffer(1)) * 256 + rxBuffer(2)
                        ReDim Preserve rxBuffer(3 + endByteNumber)
                        For i = 0 To endByteNumber
                            rxBuffer(3 + i) = CByte(serialPort.ReadByte)
                        Next i
                        TraceLog_ByteArray(rxBuffer, SEUTILS.CLogManager.e_MESSAGE_TYPE.RX)
                        ReceiveAPI_Response(rxBuffer)
                    Else
                        ' Not a frame start: drop what is pending and resynchronise on fresh bytes.
                        serialPort.DiscardInBuffer()
                    End If
                Loop Until serialPort.BytesToRead <= 0
            End If
        Catch ex As Exception
            m_CTraceLog.TraceException(ex, False)
        End Try
    End Sub

    Public Sub TraceLog(ByVal msgLevel As SEUTILS.CLogManager.e_MESSAGE_LEVEL, ByVal msgType As SEUTILS.CLogManager.e_MESSAGE_TYPE, ByVal msg As String)
        If SEUTILS.CLogManager.g_LowLevelEnableLog Then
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

    Private Sub TraceException(ByVal moduleName As String, ByVal ex As Exception)
        Dim tracemsg As String

        tracemsg = "Exception: " & ex.Message & " Module: " & moduleName & ". Method: " & ex.TargetSite.Name & "Stack Trace: " & ex.StackTrace
        TraceLog(SEUTILS.CLogManager.e_MESSAGE_LEVEL.ERR, SEUTILS.CLogManager.e_MESSAGE_TYPE.EXCEPTION_ENCOUNTERED, tracemsg)
        RaiseEvent XbeeEvent(t_XbeeEvents.Raised_Exception, m_CurrentATcommand.ATCommandName, ex.Message)
    End Sub

    Public Sub onErrorReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialErrorReceivedEventArgs) Handles serialPort.ErrorReceived
        TraceLog(SEUTILS.CLogManager.e_MESSAGE_LEVEL.ERR, SEUTILS.CLogManager.e_MESSAGE_TYPE.EXCEPTION_ENCOUNTERED, "Exception (Serial Error): " & e.EventType.ToString)
    End Sub

    Private Sub TraceLog_ByteArray(ByVal buff() As Byte, ByVal msgType As SEUTILS.CLogManager.e_MESSAGE_TYPE)
        Dim dataByte As String = ""
        For Each b As Byte In buff
            dataByte = dataByte & b.ToString("X2") & " "
        Next
        TraceLog(SEUTILS.CLogManager.e_MESSAGE_LEVEL.INFO, msgType, msgType.ToString & ": " & dataByte)
    End Sub

    Private Function LogDebugRX(ByVal st As String) As Boolean
        TraceLog(SEUTILS.CLogManager.e_MESSAGE_LEVEL.INFO, SEUTILS.CLogManager.e_MESSAGE_TYPE.RX, serialPort.PortName & " RX: " & st)
        Return True
    End Function

    Private Sub Pause_msec(ByVal millisec As Integer)
        Dim dTimeToPause As DateTime = Now.AddMilliseconds(millisec)
        Do
            Application.DoEvents()
        Loop While Now <= dTimeToPause
    End Sub

    '**********************************************************************************************
    'Open Port
    '**********************************************************************************************
    Public Function OpenPort(ByVal PortName As String, ByVal Baudrate As Integer, ByVal Parity As IO.Ports.Parity, ByVal DataBits As Integer, ByVal StopBits As IO.Ports.StopBits, ByVal Handshake As IO.Ports.Handshake) As Boolean
        Try
            If serialPort.IsOpen Then
                serialPort.Close()
            End If
            With serialPort
                .PortName = PortName
                .BaudRate = Baudrate
                .Parity = Parity
                ' The XBee UART always uses 8 data bits.
                .DataBits = DEFAULT_DATABIT
                .StopBits = StopBits
                .Handshake = Handshake
                .WriteTimeout = 1500
                .ReadTimeout = 1000
            End With
            serialPort.Open()
            ' Whatever the cable held from before is not an answer to this session.
            serialPort.DiscardInBuffer()
            MonoSerial.WatchDataReceived(serialPort)
            TraceLog(SEUTILS.CLogManager.e_MESSAGE_LEVEL.INFO, SEUTILS.CLogManager.e_MESSAGE_TYPE.USER_MESSAGE, serialPort.PortName & " connected.")
            Return True
        Catch ex As Exception
            m_CTraceLog.TraceException(ex, False)
            Return False
        End Try
    End Function

    '**********************************************************************************************
    'Close Port
    '**********************************************************************************************
    Public Function ClosePort() As Boolean
        Try
            If serialPort.IsOpen Then
                serialPort.DiscardInBuffer()
                serialPort.Close()
            End If
            TraceLog(SEUTILS.CLogManager.e_MESSAGE_LEVEL.INFO, SEUTILS.CLogManager.e_MESSAGE_TYPE.USER_MESSAGE, serialPort.PortName & " disconnected.")
            Return True
        Catch ex As Exception
            m_CTraceLog.TraceException(ex, False)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Puts the module in API mode with AP = 1. A module already in API mode acknowledges the AP
    ''' frame. Otherwise command mode is entered: a guard time of silence, "+++", "OK" after the
    ''' guard time, then ATAP1 and ATCN, each answered "OK". All of it within TimeoutMs.
    ''' </summary>
    Public Function OpenApiModeConnection(ByVal TimeoutMs As Integer) As Boolean
        Dim sw As Stopwatch = Stopwatch.StartNew
        Try
            m_Mode = e_Mode.API_Mode
            If XBEE_ATCommand(t_XbeeCommands.AT_AP_ApiEnable, New Byte() {1}, Math.Min(TimeoutMs, XBEE_GUARD_TIME_MSEC)) Then
                Return True
            End If

            m_Mode = e_Mode.Command_Mode
            Pause_msec(XBEE_GUARD_TIME_MSEC \ 5)
            For Each strCmd As String In New String() {"+++", "ATAP1" & vbCr, "ATCN" & vbCr}
                If Not SendTextCommand(strCmd, CInt(TimeoutMs - sw.ElapsedMilliseconds)) Then
                    Return False
                End If
            Next
            Return True

        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return False
        Finally
            m_Mode = e_Mode.API_Mode
        End Try
    End Function

    ''' <summary>
    ''' Command mode: sends the text and waits for the "OK" line.
    ''' </summary>
    Private Function SendTextCommand(ByVal strCmd As String, ByVal Timeout As Integer) As Boolean
        If Timeout <= 0 Then
            Return False
        End If
        m_stRxBuffer = ""
        stCurrentPacket.Request = CWSL868CommPort.eWSL868_Request.REQUEST_ATCOMMAND_QUEUED
        stCurrentPacket.NumOfRxRequest = 0
        stCurrentPacket.ExpectedNumOfRxRequest = 1
        TraceLog(SEUTILS.CLogManager.e_MESSAGE_LEVEL.INFO, SEUTILS.CLogManager.e_MESSAGE_TYPE.TX, serialPort.PortName & " TX: " & strCmd)
        serialPort.Write(strCmd)
        Return WaitResponse(Timeout) AndAlso m_stRxBuffer.TrimEnd(vbCr(0)) = m_strATOK
    End Function

    Private Function commMessageQueue_PutNewMsg(ByVal newATcommand As t_API_FRAME) As Boolean
        m_ATCommand_MsgList.Add(newATcommand)
        Return True
    End Function

    ''' <summary>
    ''' Sends the head of the queue. The next one goes after the response to this one is handled.
    ''' </summary>
    Private Function commMessageQueue_SendMessage() As Boolean
        Try
            If m_ATCommand_MsgList.Count = 0 Then
                Return False
            End If
            m_CurrentATcommand = CType(m_ATCommand_MsgList(0), t_API_FRAME)
            m_ATCommand_MsgList.RemoveAt(0)
            Return SendAPICommand(m_CurrentATcommand.FrameData)
        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Frames the payload: 7E, big-endian length, payload, and a checksum that makes the payload
    ''' plus checksum sum to &HFF.
    ''' </summary>
    Public Function SendAPICommand(ByVal FrameData As Byte()) As Boolean
        Dim i As Integer
        Dim chkSum As Integer = 0
        Try
            Dim txBuffer() As Byte = New Byte(FrameData.Length + 3) {}
            txBuffer(0) = XBEE_PACKET_STARTBYTE
            txBuffer(1) = CByte(FrameData.Length \ 256)
            txBuffer(2) = CByte(FrameData.Length Mod 256)
            For i = 0 To FrameData.Length - 1
                txBuffer(3 + i) = FrameData(i)
                chkSum = chkSum + FrameData(i)
            Next
            txBuffer(3 + FrameData.Length) = CByte(255 - (chkSum Mod 256))

            TraceLog_ByteArray(txBuffer, SEUTILS.CLogManager.e_MESSAGE_TYPE.TX)
            serialPort.Write(txBuffer, 0, txBuffer.Length)
            Return True
        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return False
        End Try
    End Function

    Private Function VerifyChecksumReceiveAPIcommand(ByVal rxBuffer() As Byte) As Boolean
        Dim chkSum As Integer = 0
        Dim j As Integer
        ' Payload and checksum together sum to &HFF modulo 256.
        For j = 3 To rxBuffer.Length - 1
            chkSum = chkSum + rxBuffer(j)
        Next
        Return (chkSum Mod 256) = &HFF
    End Function

    '*************************************************************************
    'ReceiveAPI_Response
    'Received an incoming API frame
    '*************************************************************************
    Private Function ReceiveAPI_Response(ByVal rxBuffer() As Byte) As Boolean
        Dim totDataByte As Integer = CInt(rxBuffer(1)) * 256 + rxBuffer(2)
        Dim rxATresponse As t_API_rxATresponse
        Dim rxPacket As CInterfaces.t_INTERFACE_PACKET

        If Not VerifyChecksumReceiveAPIcommand(rxBuffer) Then
            TraceLog(SEUTILS.CLogManager.e_MESSAGE_LEVEL.ERR, SEUTILS.CLogManager.e_MESSAGE_TYPE.RX, "Checksum Error")
            Return False
        End If

        Select Case CType(rxBuffer(3), e_XBEE_APID)
            Case e_XBEE_APID.AT_COMMAND_RESPONSE
                ' [4] frame id, [5..6] the two command letters, [7] status, [8..] data.
                rxATresponse.FrameID = rxBuffer(4)
                rxATresponse.RxCmdOpcode = GetATcmdCodeFromATstring(Chr(rxBuffer(5)) & Chr(rxBuffer(6)))
                rxATresponse.ATcmdStatus = rxBuffer(7)
                rxATresponse.HexResponse = New Byte(totDataByte - 5 - 1) {}
                Array.Copy(rxBuffer, 8, rxATresponse.HexResponse, 0, totDataByte - 5)
                TraceLog(SEUTILS.CLogManager.e_MESSAGE_LEVEL.INFO, SEUTILS.CLogManager.e_MESSAGE_TYPE.RX, "Received API AT Command: " & rxATresponse.RxCmdOpcode.ToString & " Status: " & rxATresponse.ATcmdStatus.ToString)

                ' An answer to another frame than the one in flight ends the wait as failed.
                If m_CurrentATcommand.FrameId <> rxATresponse.FrameID Then
                    stCurrentPacket.StopWaiting = True
                    Return False
                End If
                m_CommandResponse = rxATresponse.ATcmdStatus
                If rxATresponse.ATcmdStatus > 0 Then
                    ' 1 error, 2 invalid command, 3 invalid parameter: counted as the answer.
                    CheckFlagStatus()
                    RaiseEvent XbeeEvent(t_XbeeEvents.Response_WithError, rxATresponse.RxCmdOpcode, "Status " & rxATresponse.ATcmdStatus.ToString)
                    commMessageQueue_SendMessage()
                    Return False
                End If
                ParseAPI_ReceiveResponse(rxATresponse)

            Case e_XBEE_APID.TX_STATUS
                RaiseEvent XbeeEvent(t_XbeeEvents.API_TX64bit_Status, t_XbeeCommands.NoCommand, CType(rxBuffer(5), t_API_TxStatus).ToString)

            Case e_XBEE_APID.MODEM_STATUS
                RaiseEvent XbeeEvent(t_XbeeEvents.API_Modem_Status, t_XbeeCommands.NoCommand, CType(rxBuffer(4), CWSL868CommPort.t_API_ModemStatus).ToString)

            Case e_XBEE_APID.RX64
                ' [4..11] 64-bit source (big-endian), [12] RSSI as -dBm, [13] options, [14..] data.
                rxPacket.Mode = CInterfaces.t_INTERFACE_MODE.XBEE_RX64
                rxPacket.u64Addr = ConvertBigEndianByteArrayToNumber(rxBuffer, 4, 8)
                rxPacket.RSSI = -1 * rxBuffer(12)
                rxPacket.Options = rxBuffer(13)
                rxPacket.RFdata = New Byte(totDataByte - 11 - 1) {}
                Array.Copy(rxBuffer, 14, rxPacket.RFdata, 0, totDataByte - 11)
                RaiseEvent XbeeRx64Event(t_XbeeEvents.API_RX64, rxPacket)
        End Select
        Return True
    End Function

    ''' <summary>
    ''' Node discovery answers one frame per node and ends with an empty one; only that last frame
    ''' completes the request. Every other command completes with its single answer.
    ''' </summary>
    Private Sub ParseAPI_ReceiveResponse(ByVal rxATresponse As t_API_rxATresponse)
        Dim data() As Byte = rxATresponse.HexResponse
        If rxATresponse.RxCmdOpcode = t_XbeeCommands.AT_ND_NodeDiscover AndAlso data.Length > 0 Then
            ' MY(2) SH(4) SL(4) DB(1, -dBm) NI... 00
            Dim node As New CWSL868CommPort.st_Node
            node.MySourceAddress = CUInt(ConvertBigEndianByteArrayToNumber(data, 0, 2))
            node.SerialNumberHi = CUInt(ConvertBigEndianByteArrayToNumber(data, 2, 4))
            node.SerialNumberLow = CUInt(ConvertBigEndianByteArrayToNumber(data, 6, 4))
            node.SerialNumber = ConvertBigEndianByteArrayToNumber(data, 2, 8)
            node.DB = -1 * data(10)
            node.NI = System.Text.Encoding.ASCII.GetString(data, 11, data.Length - 11).TrimEnd(Chr(0))
            ReDim Preserve m_NodeList(m_NodeList.Length)
            m_NodeList(m_NodeList.Length - 1) = node
            RaiseEvent XbeeEvent(t_XbeeEvents.Response_Ok, rxATresponse.RxCmdOpcode, node.NI)
            Return
        End If

        m_ResponseData = data
        CheckFlagStatus()
        If data.Length = 0 Then
            RaiseEvent XbeeEvent(t_XbeeEvents.Response_Ok_NoData, rxATresponse.RxCmdOpcode, "")
        Else
            RaiseEvent XbeeEvent(t_XbeeEvents.Response_Ok, rxATresponse.RxCmdOpcode, "")
        End If
        commMessageQueue_SendMessage()
    End Sub

    Private Function ConvertBigEndianByteArrayToNumber(ByVal DataArray() As Byte, Optional ByVal StartIndex As Integer = 0, Optional ByVal Count As Integer = -1) As UInt64
        Dim rValue As UInt64 = 0
        Dim i As Integer
        If Count < 0 Then
            Count = DataArray.Length - StartIndex
        End If
        ' The first byte is the most significant. Example: {&H33, &H32} gives &H3332.
        For i = StartIndex To StartIndex + Count - 1
            rValue = rValue * 256UL + DataArray(i)
        Next
        Return rValue
    End Function

    Private Function ConvertNumberToBigEndianByteArray(ByVal Value As UInt64, ByVal NumOfByte As Integer) As Byte()
        Dim rval(NumOfByte - 1) As Byte
        Dim i As Integer
        For i = NumOfByte - 1 To 0 Step -1
            rval(i) = CByte(Value Mod 256UL)
            Value = Value \ 256UL
        Next
        Return rval
    End Function

    Private Sub CheckFlagStatus()
        If stCurrentPacket.Request = CWSL868CommPort.eWSL868_Request.REQUEST_ATCOMMAND_QUEUED Then
            stCurrentPacket.NumOfRxRequest += 1
            If stCurrentPacket.NumOfRxRequest >= stCurrentPacket.ExpectedNumOfRxRequest Then
                stCurrentPacket.Request = CWSL868CommPort.eWSL868_Request.REQUEST_ATCOMMAND_DONE
            End If
        End If
    End Sub

    ''' <summary>
    ''' One-shot: the first tick marks the timeout and stops the timer.
    ''' </summary>
    Private Sub RxTimer_Enable_TimeExpired(ByVal sender As Object, ByVal e As EventArgs) Handles stPacketTimer.Tick
        stCurrentPacket.TimeoutIsExpired = True
        stPacketTimer.Enabled = False
    End Sub

    ''' <summary>
    ''' Pumps messages until the queued request is done, a foreign frame id stops it, or the timer
    ''' expires. On timeout the queue is dropped and Response_Timeout is raised.
    ''' </summary>
    Private Function WaitResponse(ByVal TimeoutMillisec As Integer) As Boolean
        stCurrentPacket.StopWaiting = False
        stPacketTimer.Enabled = False
        stPacketTimer.Interval = TimeoutMillisec
        stCurrentPacket.TimeoutIsExpired = False
        stPacketTimer.Enabled = True

        While Not (stCurrentPacket.Request = CWSL868CommPort.eWSL868_Request.REQUEST_ATCOMMAND_DONE) And _
              Not (stCurrentPacket.TimeoutIsExpired)
            Application.DoEvents()
            If stCurrentPacket.StopWaiting Then
                stPacketTimer.Enabled = False
                Return False
            End If
        End While
        stPacketTimer.Enabled = False

        If Not (stCurrentPacket.Request = CWSL868CommPort.eWSL868_Request.REQUEST_ATCOMMAND_DONE) Then
            m_ATCommand_MsgList.Clear()
            RaiseEvent XbeeEvent(t_XbeeEvents.Response_Timeout, m_CurrentATcommand.ATCommandName, "")
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' One AT command round trip in API mode. Parameter Nothing reads; the answer's data is left in
    ''' m_ResponseData. True only for an answer with status 0 within Timeout.
    ''' </summary>
    Private Function XBEE_ATCommand(ByVal ATCommand As t_XbeeCommands, ByVal Parameter() As Byte, ByVal Timeout As Integer) As Boolean
        Dim ATframe As New t_API_FRAME
        Dim strCode As String = GetATcmdCode(ATCommand)

        ' Frame ids run 2..255 after the first wrap; 0 would ask the module for no answer.
        If m_CurrentFrameID = 255 Then
            m_CurrentFrameID = 1
        End If
        m_CurrentFrameID += 1
        If Parameter Is Nothing Then
            Parameter = New Byte() {}
        End If
        ATframe.ATCommandName = ATCommand
        ATframe.FrameId = m_CurrentFrameID
        ATframe.FrameData = New Byte() {e_XBEE_APID.AT_COMMAND, m_CurrentFrameID, CByte(Asc(strCode(0))), CByte(Asc(strCode(1)))}.Concat(Parameter).ToArray

        m_ResponseData = New Byte() {}
        m_CommandResponse = 0
        stCurrentPacket.Request = CWSL868CommPort.eWSL868_Request.REQUEST_ATCOMMAND_QUEUED
        stCurrentPacket.NumOfRxRequest = 0
        stCurrentPacket.ExpectedNumOfRxRequest = 1
        commMessageQueue_PutNewMsg(ATframe)
        commMessageQueue_SendMessage()

        Return WaitResponse(Timeout) AndAlso m_CommandResponse = 0
    End Function

    Private Function XBEE_ReadNumber(ByVal ATCommand As t_XbeeCommands, ByRef Value As UInt64, ByVal Timeout As Integer) As Boolean
        If Not XBEE_ATCommand(ATCommand, Nothing, Timeout) Then
            Return False
        End If
        Value = ConvertBigEndianByteArrayToNumber(m_ResponseData)
        Return True
    End Function

    ''' <summary>
    ''' A 1-byte parameter; False when the module answers with a wider value.
    ''' </summary>
    Private Function XBEE_ReadByte(ByVal ATCommand As t_XbeeCommands, ByRef Value As Byte, ByVal Timeout As Integer) As Boolean
        Dim u64Value As UInt64
        If Not XBEE_ReadNumber(ATCommand, u64Value, Timeout) OrElse u64Value > Byte.MaxValue Then
            Return False
        End If
        Value = CByte(u64Value)
        Return True
    End Function

    ''' <summary>
    ''' Writes the parameter, then WR so the module keeps it over a reset.
    ''' </summary>
    Private Function XBEE_WriteParameter(ByVal ATCommand As t_XbeeCommands, ByVal Parameter() As Byte, ByVal Timeout As Integer) As Boolean
        Return XBEE_ATCommand(ATCommand, Parameter, Timeout) AndAlso XBEE_ATCommand(t_XbeeCommands.AT_WR_Write, Nothing, Timeout)
    End Function

    Private Function BitsToByte(ByVal ParamArray bits() As Boolean) As Byte
        Dim i As Integer
        Dim rval As Integer = 0
        For i = 0 To bits.Length - 1
            If bits(i) Then
                rval = rval Or (1 << i)
            End If
        Next
        Return CByte(rval)
    End Function

    ''' <summary>
    ''' Three round trips (ID, CH, MY), each with its own Timeout.
    ''' </summary>
    Public Function XBEE_GetNetworkInfo(ByRef PanID As UInt16, ByRef Channel As Byte, ByRef SrcAddr As UInt16, ByVal Timeout As Integer) As Boolean
        Dim u64ID, u64CH, u64MY As UInt64
        Try
            If XBEE_ReadNumber(t_XbeeCommands.AT_ID_PanId, u64ID, Timeout) AndAlso _
               XBEE_ReadNumber(t_XbeeCommands.AT_CH_Channel, u64CH, Timeout) AndAlso _
               XBEE_ReadNumber(t_XbeeCommands.AT_MY_SourceAddress, u64MY, Timeout) Then
                PanID = CUShort(u64ID)
                Channel = CByte(u64CH)
                SrcAddr = CUShort(u64MY)
                Return True
            End If
            Return False
        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return False
        End Try
    End Function

    Public Function XBEE_READ_NetworkIdentifier(ByRef Value As String, ByVal Timeout As Integer) As Boolean
        If Not XBEE_ATCommand(t_XbeeCommands.AT_NI_NodeIdentifier, Nothing, Timeout) Then
            Return False
        End If
        Value = System.Text.Encoding.ASCII.GetString(m_ResponseData)
        Return True
    End Function

    Public Function XBEE_WRITE_NetworkIdentifier(ByVal Value As String, ByVal Timeout As Integer) As Boolean
        Return XBEE_WriteParameter(t_XbeeCommands.AT_NI_NodeIdentifier, System.Text.Encoding.ASCII.GetBytes(Value), Timeout)
    End Function

    ''' <summary>
    ''' Empties the node list and fills it from the ND answers, one per neighbour node.
    ''' </summary>
    Public Function XBEE_NodeDiscovery(ByVal Timeout As Integer) As Boolean
        m_NodeList = New CWSL868CommPort.st_Node() {}
        Return XBEE_ATCommand(t_XbeeCommands.AT_ND_NodeDiscover, Nothing, Timeout)
    End Function

    Public ReadOnly Property GetNodeList() As CWSL868CommPort.st_Node()
        Get
            Return m_NodeList
        End Get
    End Property

    ''' <summary>
    ''' SC: bit i allows channel 11 + i.
    ''' </summary>
    Public Function XBEE_Get_ValidChannels(ByRef Value As UInteger, ByVal Timeout As Integer) As Boolean
        Dim u64Value As UInt64
        Try
            If Not XBEE_ReadNumber(t_XbeeCommands.AT_SC_ScanChannels, u64Value, Timeout) Then
                Return False
            End If
            Value = CUInt(u64Value)
            Return True
        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return False
        End Try
    End Function

    Public Function XBEE_Set_ValidChannels(ByVal Value As UInteger, ByVal Timeout As Integer) As Boolean
        Return XBEE_WriteParameter(t_XbeeCommands.AT_SC_ScanChannels, ConvertNumberToBigEndianByteArray(Value, 2), Timeout)
    End Function

    ''' <summary>
    ''' A2: bit 0 reassign PAN id, bit 1 reassign channel, bit 2 allow association.
    ''' </summary>
    Public Function XBEE_Get_CoordinatorAssociationStatus(ByRef Value As Byte, ByVal Timeout As Integer) As Boolean
        Return XBEE_ReadByte(t_XbeeCommands.AT_A2_CoordinatorAssociation, Value, Timeout)
    End Function

    ''' <summary>
    ''' The window always passes False as the first argument, which has no bit in A2.
    ''' </summary>
    Public Function XBEE_Set_CoordinatorAssociationStatus(ByVal boUnused As Boolean, ByVal ReassignPanID As Boolean, ByVal ReassignChannel As Boolean, ByVal AllowAssociation As Boolean, ByVal Timeout As Integer) As Boolean
        Return XBEE_WriteParameter(t_XbeeCommands.AT_A2_CoordinatorAssociation, New Byte() {BitsToByte(ReassignPanID, ReassignChannel, AllowAssociation)}, Timeout)
    End Function

    ''' <summary>
    ''' A1: bit 0 reassign PAN id, bit 1 reassign channel, bit 2 auto-associate, bit 3 poll the
    ''' coordinator on pin wake.
    ''' </summary>
    Public Function XBEE_GET_EndDeviceNetworkAssociation(ByRef Value As Byte, ByVal Timeout As Integer) As Boolean
        Return XBEE_ReadByte(t_XbeeCommands.AT_A1_EndDeviceAssociation, Value, Timeout)
    End Function

    ''' <summary>
    ''' The window always passes False as the first argument, which has no bit in A1.
    ''' </summary>
    Public Function XBEE_SET_EndDeviceNetworkAssociation(ByVal boUnused As Boolean, ByVal ReassignPanID As Boolean, ByVal ReassignChannel As Boolean, ByVal AutoAssociate As Boolean, ByVal PollCoordOnPinWake As Boolean, ByVal Timeout As Integer) As Boolean
        Return XBEE_WriteParameter(t_XbeeCommands.AT_A1_EndDeviceAssociation, New Byte() {BitsToByte(ReassignPanID, ReassignChannel, AutoAssociate, PollCoordOnPinWake)}, Timeout)
    End Function

    ''' <summary>
    ''' CE: 0 end device, 1 coordinator.
    ''' </summary>
    Public Function XBEE_Get_CoordinatorEnabledStatus(ByRef Value As CWSL868CommPort.t_CoordinatorEnable, ByVal Timeout As Integer) As Boolean
        Dim u8Value As Byte
        If Not XBEE_ReadByte(t_XbeeCommands.AT_CE_CoordinatorEnable, u8Value, Timeout) Then
            Return False
        End If
        Value = CType(u8Value, CWSL868CommPort.t_CoordinatorEnable)
        Return True
    End Function

    Public Function XBEE_Set_CoordinatorEnabledStatus(ByVal Value As CWSL868CommPort.t_CoordinatorEnable, ByVal Timeout As Integer) As Boolean
        Return XBEE_WriteParameter(t_XbeeCommands.AT_CE_CoordinatorEnable, New Byte() {CByte(Value)}, Timeout)
    End Function

    Public Function XBEE_GetAssociationInfo(ByRef Value As t_AssociationIndication, ByVal Timeout As Integer) As Boolean
        Dim u8Value As Byte
        If Not XBEE_ReadByte(t_XbeeCommands.AT_AI_AssociationIndication, u8Value, Timeout) Then
            Return False
        End If
        Value = CType(u8Value, t_AssociationIndication)
        Return True
    End Function

    ''' <summary>
    ''' DH holds the upper 32 bits and DL the lower 32 bits, read in two round trips.
    ''' </summary>
    Public Function XBEE_GetDestinationLongAddress(ByRef Value As UInt64, ByVal Timeout As Integer) As Boolean
        Dim u64DH, u64DL As UInt64
        If XBEE_ReadNumber(t_XbeeCommands.AT_DH_DestinationHigh, u64DH, Timeout) AndAlso _
           XBEE_ReadNumber(t_XbeeCommands.AT_DL_DestinationLow, u64DL, Timeout) Then
            Value = (u64DH << 32) Or u64DL
            Return True
        End If
        Return False
    End Function

    Public Function XBEE_SetDestinationLongAddress(ByVal Value As UInt64, ByVal Timeout As Integer) As Boolean
        Return XBEE_ATCommand(t_XbeeCommands.AT_DH_DestinationHigh, ConvertNumberToBigEndianByteArray(Value >> 32, 4), Timeout) AndAlso _
               XBEE_WriteParameter(t_XbeeCommands.AT_DL_DestinationLow, ConvertNumberToBigEndianByteArray(Value And &HFFFFFFFFUL, 4), Timeout)
    End Function

    ''' <summary>
    ''' The two letters sent on the wire are characters 4 and 5 of the member name.
    ''' </summary>
    Private Function GetATcmdCode(ByVal atcmd As t_XbeeCommands) As String
        Return atcmd.ToString.Substring(3, 2)
    End Function

    Private Function GetATcmdCodeFromATstring(ByVal ATcommandString As String) As t_XbeeCommands
        For Each atcmd As t_XbeeCommands In [Enum].GetValues(GetType(t_XbeeCommands))
            If atcmd <> t_XbeeCommands.NoCommand AndAlso GetATcmdCode(atcmd) = ATcommandString Then
                Return atcmd
            End If
        Next
        Return t_XbeeCommands.NoCommand
    End Function

    Private Enum e_Mode
        API_Mode
        Command_Mode
    End Enum

    Private Enum e_XBEE_APID As Byte
        AT_COMMAND = &H8
        AT_COMMAND_RESPONSE = &H88
        TX_STATUS = &H89
        MODEM_STATUS = &H8A
        RX64 = &H80
    End Enum

    Private Structure t_API_FRAME
        Public ATCommandName As t_XbeeCommands
        Public FrameId As Byte
        Public FrameData() As Byte
    End Structure

    Private Structure t_API_rxATresponse
        Public RxCmdOpcode As t_XbeeCommands
        Public FrameID As Byte
        Public ATcmdStatus As Byte
        Public HexResponse() As Byte
    End Structure

    Public Enum t_XbeeEvents
        Raised_Exception
        API_Modem_Status
        API_TX64bit_Status
        API_RX64
        Response_Ok
        Response_Ok_NoData
        Response_WithError
        Response_Timeout
    End Enum

    ''' <summary>
    ''' Characters 4 and 5 of each name are the AT command sent (see GetATcmdCode).
    ''' </summary>
    Public Enum t_XbeeCommands
        NoCommand = 0
        AT_AP_ApiEnable
        AT_ID_PanId
        AT_CH_Channel
        AT_MY_SourceAddress
        AT_NI_NodeIdentifier
        AT_ND_NodeDiscover
        AT_SC_ScanChannels
        AT_A1_EndDeviceAssociation
        AT_A2_CoordinatorAssociation
        AT_CE_CoordinatorEnable
        AT_AI_AssociationIndication
        AT_DH_DestinationHigh
        AT_DL_DestinationLow
        AT_WR_Write
    End Enum

    Public Enum t_API_TxStatus As Byte
        Success = 0
        No_ACK = 1
        CCA_Failure = 2
        Purged = 3
    End Enum

    ''' <summary>
    ''' AI codes.
    ''' </summary>
    Public Enum t_AssociationIndication As Byte
        Success = &H0
        ActiveScan_Timeout = &H1
        ActiveScan_NoPANs = &H2
        ActiveScan_AssociationNotAllowed = &H3
        ActiveScan_BeaconMismatch = &H4
        ActiveScan_PanIdMismatch = &H5
        ActiveScan_ChannelMismatch = &H6
        EnergyScan_Timeout = &H7
        Coordinator_StartFailed = &H8
        Coordinator_InvalidParameter = &H9
        Coordinator_Realignment = &HA
        AssociationRequest_NotSent = &HB
        AssociationRequest_TimedOut = &HC
        AssociationRequest_InvalidParameter = &HD
        AssociationRequest_ChannelAccessFailure = &HE
        RemoteCoordinator_NoAck = &HF
        RemoteCoordinator_NoReply = &H10
        SyncLost = &H12
        Disassociated = &H13
        Scanning = &HFF
    End Enum

End Class
