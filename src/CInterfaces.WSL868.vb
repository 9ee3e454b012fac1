' Opens and closes the serial link to a WSL868 radio dongle and drives it. It also covers key
' counter reads and increments, radio wake-up of field devices, and an HDLC send with retry.
' Execute_OpenConnection chooses serial settings from the port entry type, opens the port, saves
' those settings to the registry and sets up the shared m_stChannel. The send, wait and wake-up
' routines then read m_stChannel. The wake-up routines first read the dongle's wake-up time, then
' write radio network settings with a random node id. They then point m_stChannel at the broadcast
' address with a timeout derived from that wake-up time, and hand the request to CDevice868. The
' counter routines wrap each operation in its own open and close.
Imports System.IO.Ports
Imports System.Windows.Forms
Imports System.Drawing
Imports SEUTILS

Partial Public Class CInterfaces

    '----------------------------
    '----------------------------

#Region "WSL868 implementation"
    ''' <summary>
    ''' Sets the port name and serial parameters from ComEntry, opens the port, writes the settings
    ''' to the registry, then fills m_stChannel for RS232 or WSL868. Any exception, including one
    ''' from OpenConnection, yields False. An unsupported interface type shows a warning and returns
    ''' False before anything is opened.
    ''' </summary>
    Public Function Execute_OpenConnection(ByVal ComEntry As t_PORT_LIST_ENTRY, ByVal boShowMessages As Boolean, Optional ByVal boVerbose As Boolean = True) As Boolean
        Try
            Execute_OpenConnection = False

            '-----------------------
            ' Set Interface Entry
            '-----------------------
            Me.CommPortName = ComEntry.Number
            '----------------------
            Select Case ComEntry.InterfaceType
                ' For RS232 the baud rate depends on m_ProtocolType: 230400 for HDLC, otherwise
                ' the RS232 default. The GSM flag below can still replace these values.
                Case t_INTERFACE_PORT.RS232
                    Me.CurrentInterface = t_INTERFACE_PORT.RS232
                    Me.CurrentMode = t_INTERFACE_MODE.MODE_TX
                    If m_ProtocolType = e_PROTOCOL_TYPE.HDLC Then
                        Me.CommBaudRate = 230400
                    Else
                        Me.CommBaudRate = CRS232CommPort.DEFAULT_BAUDRATE
                    End If

                    Me.CommParityBit = Parity.None
                    Me.CommDataBit = CRS232CommPort.DEFAULT_DATABIT
                    Me.CommStopBit = StopBits.One
                    Me.CommHandshake = Handshake.None
                    ' When m_use_GSM_connection is set, the RS232 entry takes the GSM modem's
                    ' serial settings, including RTS/CTS handshake. CurrentInterface stays RS232.
                    If Me.m_use_GSM_connection Then
                        Me.CurrentMode = t_INTERFACE_MODE.MODE_TX

                        Me.CommBaudRate = CGSMCommPort.DEFAULT_BAUDRATE
                        Me.CommParityBit = Parity.None
                        Me.CommDataBit = CGSMCommPort.DEFAULT_DATABIT
                        Me.CommStopBit = StopBits.One
                        Me.CommHandshake = Handshake.RequestToSend
                    End If
                Case t_INTERFACE_PORT.GSM
                    Me.CurrentInterface = t_INTERFACE_PORT.GSM
                    Me.CurrentMode = t_INTERFACE_MODE.MODE_TX

                    Me.CommBaudRate = CGSMCommPort.DEFAULT_BAUDRATE
                    Me.CommParityBit = Parity.None
                    Me.CommDataBit = CGSMCommPort.DEFAULT_DATABIT
                    Me.CommStopBit = StopBits.One
                    Me.CommHandshake = Handshake.RequestToSend
                Case t_INTERFACE_PORT.WSL868
                    Me.CurrentInterface = t_INTERFACE_PORT.WSL868
                    Me.CurrentMode = t_INTERFACE_MODE.MODE_TX
                    Me.CommBaudRate = CWSL868CommPort.DEFAULT_BAUDRATE
                    Me.CommParityBit = Parity.None
                    Me.CommDataBit = CWSL868CommPort.DEFAULT_DATABIT
                    Me.CommStopBit = StopBits.One
                    Me.CommHandshake = Handshake.None
                Case Else
                    MessageBox.Show(MLString.ml_string(271, "Selezionata una connessione non supportata"), "Open Connection", MessageBoxButtons.OK, MessageBoxIcon.Warning)
                    Return False
            End Select
            ' The port is opened only after every Comm* property is set. The registry writes below
            ' therefore store the settings that actually opened.
            If Not (OpenConnection(boShowMessages, boVerbose)) Then Return False
            Dim s As String

            CRegistry.SetValue(CRegistry.ERegistry.CommPortName, Me.CommPortName)
            s = ""
            ' Parity is stored as a single letter, for example Parity.None becomes "N".
            Select Case Me.CommParityBit
                Case IO.Ports.Parity.Even
                    s = "E"
                Case IO.Ports.Parity.None
                    s = "N"
                Case IO.Ports.Parity.Odd
                    s = "O"
                Case IO.Ports.Parity.Mark
                    s = "M"
                Case IO.Ports.Parity.Space
                    s = "S"
                    Return False
            End Select
            CRegistry.SetValue(CRegistry.ERegistry.CommParityBit, s)

            ' Stop bits are stored as text, so StopBits.OnePointFive becomes "1.5". Handshake and
            ' baud rate are stored by their ToString form just below.
            Select Case Me.CommStopBit
                Case IO.Ports.StopBits.None
                    s = "N"
                Case IO.Ports.StopBits.One
                    s = "1"
                Case IO.Ports.StopBits.OnePointFive
                    s = "1.5"
                Case IO.Ports.StopBits.Two
                    s = "2"
            End Select
            CRegistry.SetValue(CRegistry.ERegistry.CommStopBit, s)

            CRegistry.SetValue(CRegistry.ERegistry.CommBaudRate, Me.CommBaudRate.ToString)
            CRegistry.SetValue(CRegistry.ERegistry.CommHandShake, Me.CommHandshake.ToString)

            ' A GSM interface leaves m_stChannel unchanged. RS232 and WSL868 both address the RTU
            ' maintenance node from the maintenance master address. They differ in timeout and
            ' retry settings.
            If (Me.CurrentInterface = t_INTERFACE_PORT.GSM) Then
            ElseIf (Me.CurrentInterface = t_INTERFACE_PORT.RS232) Then
                Me.m_stChannel.Port = Me.CurrentInterface
                Me.m_stChannel.Mode = Me.CurrentMode
                Me.m_stChannel.SrcNodeId = CRS232CommPort.MAINTENANCE_MasterAddress
                Me.m_stChannel.DestNodeId = CRS232CommPort.MAINTENANCE_RTUAddr ' By Default the Interface is done toward the MODEM
                Me.m_stChannel.NextHopNodeId = CRS232CommPort.MAINTENANCE_RTUAddr
                Me.m_stChannel.TimeoutMillisec = CRS232CommPort.COMMAND_TIMEOUT_MSEC
                Me.m_stChannel.DisableTimeout = False
                Me.m_stChannel.broadCastWaitTime = 200
                If (Me.m_use_GSM_connection = True) Then
                    ' With the GSM flag set, the RS232 command timeout is replaced by the
                    ' configured GSM command timeout.
                    Me.m_stChannel.TimeoutMillisec = Me.m_use_GSM_cmd_timeout
                End If
            ElseIf (Me.CurrentInterface = t_INTERFACE_PORT.WSL868) Then
                Me.m_stChannel.Port = Me.CurrentInterface
                Me.m_stChannel.Mode = Me.CurrentMode
                Me.m_stChannel.SrcNodeId = CRS232CommPort.MAINTENANCE_MasterAddress
                Me.m_stChannel.DestNodeId = CRS232CommPort.MAINTENANCE_RTUAddr ' By Default the Interface is done toward the MODEM
                Me.m_stChannel.NextHopNodeId = CRS232CommPort.MAINTENANCE_RTUAddr
                ' The WSL868 channel uses a fixed 1500 ms command timeout and NumOfRetry = 2.
                ' SendTCWaitTMHDLC reads that value as its attempt limit.
                Me.m_stChannel.TimeoutMillisec = 1500
                Me.m_stChannel.DisableTimeout = False
                Me.m_stChannel.broadCastWaitTime = 200
                Me.m_stChannel.NumOfRetry = 2
            Else
            End If
            Return True

        Catch ex As Exception
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Returns True when no connection is active. With boForceClose False and boAskToClose True,
    ''' the user must answer Yes before an active connection is closed. Any other answer returns
    ''' False and leaves the connection open.
    ''' </summary>
    Public Function Execute_CloseConnection(ByVal boForceClose As Boolean, ByVal boAskToClose As Boolean) As Boolean
        Try
            Execute_CloseConnection = False
            If (Me.IsConnetted = True) Then
                Dim R As DialogResult

                If (boForceClose = False) Then
                    If boAskToClose Then
                        R = MessageBox.Show("A Connection different from the one selected is already Active, do you want close and continue?", m_strModuleInfo, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Warning)
                        If (R <> DialogResult.Yes) Then Return False
                    End If
                End If
                ' The wait cursor is shown while CloseConnection runs. An exception from
                ' CloseConnection is shown to the user and turns into False.
                Cursor.Current = Cursors.WaitCursor()
                Try
                    Me.CloseConnection()
                Catch ex As Exception
                    MessageBox.Show(ex.Message, m_strModuleInfo, MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Return False
                End Try
                Cursor.Current = Cursors.Default
                ' IsConnetted is checked again after closing. If it is still True, the user can
                ' choose to continue, or False is returned. Without prompts the method goes on and
                ' returns True.
                If Me.IsConnetted = True Then
                    'Something go wrong
                    If boAskToClose Then
                        R = MessageBox.Show("The Connection seem not to be closed correctly, continue anyway?", m_strModuleInfo, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Warning)
                        If (R <> DialogResult.Yes) Then Return False
                    End If
                End If
            End If
            Return True

        Catch ex As Exception
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Builds a TC with CTMTC from the channel's source and destination node ids and sends it
    ''' through the switch layer. It then waits for the TX16_DONE state and checks the dongle's
    ''' action status. True is returned only when that status is TX_STATUS_OK, and only then is
    ''' NumTCsend incremented.
    ''' </summary>
    Public Function Send_WOR_Frame(ByVal TypeSubtype As Byte, ByVal TxData() As Byte, ByRef RxData() As Byte, ByRef ErrorCode As CTMTC.e_TMTC_ERRORCODES) As Boolean
        Dim tmtc As New CTMTC
        Dim buf() As Byte = Nothing

        ' The channel's timeout and disable flag are captured before any other step and passed to
        ' the wait routine as its limits.
        Dim stSavedTimeoutMillisec As Integer = m_stChannel.TimeoutMillisec
        Dim stSavedDisableTimeoutFlag As Boolean = m_stChannel.DisableTimeout

        '--------------------------------------------
        Dim u16IdPacket As UInt16
        Dim u8Packet As Byte
        '--------------------------------------------

        Send_WOR_Frame = True


        TraceLogger.TraceLogMessage(Now, "WSL868 WAKEUP FRAME", "Action: Send the WAKEUP FRAME and WAIT ACK", Color.Gray, True, Color.White, 1, False, Nothing)
        Send_WOR_Frame = True
        RxData = Nothing


        ' boStopWaiting is cleared before sending and set to True on every early send failure.
        ' After the wait it tells a timeout apart from a failure the dongle reported.
        stInterfaceInfo.boStopWaiting = False

        ' Only a WSL868 channel is accepted. m_stChannel must already have been set up, for
        ' example by Execute_OpenConnection.
        If (m_stChannel.Port <> t_INTERFACE_PORT.WSL868) Then
            ErrorCode = CTMTC.e_TMTC_ERRORCODES.TMTC_INVALID_TMTC_CHANNEL_PORT
            Return False
        End If

        ' The request and response state in stInterfaceInfo is set before the packet goes out, so
        ' it is already in place when the wait below runs.
        stInterfaceInfo.Request = e_INTERFACE_REQUEST.TX16_QUEUED
        stInterfaceInfo.Response = e_INTERFACE_REQUEST.RX_DONE

        u16IdPacket = Nothing
        u8Packet = Nothing


        Send_WOR_Frame = True

        If (True) Then
            ' TMTC_CreateTC fills buf. If creation fails, nothing is sent and ErrorCode becomes
            ' TMTC_CANNOT_CREATE_TC.
            If (tmtc.TMTC_CreateTC(buf, m_stChannel.SrcNodeId, m_stChannel.DestNodeId, TypeSubtype, TxData) = True) Then
                '----------------------------------
                ' getting Fields from TC Packet

                '------------------------------------------
                ' E CAMBIATO MODO DI PRELEVARE L'u16IdPacket e il u8Packet dal pacchetto TC
                u8Packet = buf(8)
                ' The packet id is built from bytes 1 and 2 of the created TC, passed in the order
                ' (buf(2), buf(1)) to ConvertBytesToUint16. The value in byte 8 is also kept.
                u16IdPacket = CUtils.ConvertBytesToUint16(buf(2), buf(1))
                ' A switch-layer refusal increments the not-sent counter and raises the statistics
                ' event before returning.
                If (SendPacketToSwitch(Me.m_stChannel, buf, 0) = False) Then
                    m_stTMTCPacketCounter.NumTCNotSentToSwicthLayer += 1
                    RaiseEvent onPacketStatisticEvent(m_stTMTCPacketCounter)
                    stInterfaceInfo.boStopWaiting = True
                    ErrorCode = CTMTC.e_TMTC_ERRORCODES.TMTC_CANNOT_SEND_TC
                    Return False
                End If
            Else
                stInterfaceInfo.boStopWaiting = True

                ErrorCode = CTMTC.e_TMTC_ERRORCODES.TMTC_CANNOT_CREATE_TC
                Return False
            End If
        End If


        ' A False result from the wait is handled as failure. If boStopWaiting is still False, the
        ' logged reason is rcvStatus cast to the WSL868 action status. Otherwise a timeout is
        ' logged.
        If (WaitTMTCPacketResponse_IsTimeoutExpired(e_INTERFACE_REQUEST.TX16_DONE, stSavedTimeoutMillisec, stSavedDisableTimeoutFlag, True, False, 0) = False) Then
            RaiseEvent onPacketStatisticEvent(m_stTMTCPacketCounter)
            ErrorCode = CTMTC.e_TMTC_ERRORCODES.TMTC_CANNOT_SEND_TC
            If (stInterfaceInfo.boStopWaiting = False) Then
                Dim TxStatus As CWSL868CommPort.e_WSL868_ACTION_STATUS = CType(stInterfaceInfo.rcvStatus, CWSL868CommPort.e_WSL868_ACTION_STATUS)
                TraceLogger.TraceLogMessage(Now, "APPL ", "WSL868 WAKEUP FRAME Failed due to:" + TxStatus.ToString, Color.Gray, True, Color.White, 1, False, Nothing)
            Else
                TraceLogger.TraceLogMessage(Now, "APPL ", "WSL868 WAKEUP FRAME Failed due to Timeout Exipiried", Color.Gray, True, Color.White, 1, False, Nothing)
            End If
            Return False
        Else
            ErrorCode = CTMTC.e_TMTC_ERRORCODES.TMTC_SEND_TC_FAILED
            ' Even after the wait completes, the dongle status decides the result, so any status
            ' other than TX_STATUS_OK returns False.
            Dim TxStatus As CWSL868CommPort.e_WSL868_ACTION_STATUS = CType(stInterfaceInfo.rcvStatus, CWSL868CommPort.e_WSL868_ACTION_STATUS)

            If (TxStatus = CWSL868CommPort.e_WSL868_ACTION_STATUS.TX_STATUS_OK) Then
                TraceLogger.TraceLogMessage(Now, "APPL ", "WSL868 WAKEUP OK", Color.Gray, True, Color.White, 1, False, Nothing)
            Else
                TraceLogger.TraceLogMessage(Now, "APPL ", "WSL868 WAKEUP FRAME Failed due to:" + TxStatus.ToString, Color.Gray, True, Color.White, 1, False, Nothing)
                Return False
            End If

            m_stTMTCPacketCounter.NumTCsend += 1
        End If
        Return True
    End Function

#End Region
#Region "WSL868 Direct Interface"
    ''' <summary>
    ''' Opens the given WSL868 port and returns the serial number and firmware version held in this
    ''' object after the open. It then reads the key counters through WSL868Interface and copies
    ''' them into CounterList. Any other interface type returns COMMAND_NOT_SUPPORTED without
    ''' opening the port.
    ''' </summary>
    Public Function GetProtectionInfo(ByVal ComEntry As t_PORT_LIST_ENTRY, ByRef SerialNumber As String, ByRef FwVer As t_DeviceFirmware, ByRef CounterList() As Integer, Optional ByVal boDisableMessages As Boolean = False) As e_INTERFACE_RESPONSE
        Try
            ' lst(10) declares 11 elements, indexes 0 to 10. This is the buffer size passed to
            ' WSL868_GetKeyCounters.
            Dim lst(10) As UInt16
            If (ComEntry.InterfaceType <> t_INTERFACE_PORT.WSL868) Then
                Return e_INTERFACE_RESPONSE.COMMAND_NOT_SUPPORTED
            End If
            ' If the open fails, a forced close with no prompts is still run before returning
            ' CONNECTION_ERROR.
            If (Me.Execute_OpenConnection(ComEntry, False) = False) Then
                Me.Execute_CloseConnection(True, False)
                Return e_INTERFACE_RESPONSE.CONNECTION_ERROR
            End If

            SerialNumber = m_DeviceSerialNumber
            FwVer = m_CurrentDeviceFirmwareVersion


            If (Me.WSL868Interface.WSL868_GetKeyCounters(lst)) = False Then
                If (boDisableMessages = False) Then
                    MessageBox.Show("Errors during Reading of WSL868 Key Counters")
                End If
                Me.Execute_CloseConnection(True, False)
                Return e_INTERFACE_RESPONSE.COMMAND_NOT_SUPPORTED
            End If
            ' CounterList is resized to match lst, so it gets 11 entries, and each UInt16 is
            ' widened to Integer.
            ReDim CounterList(lst.Length - 1)
            For i As Integer = 0 To lst.Length - 1
                CounterList(i) = lst(i)
            Next
            Me.Execute_CloseConnection(True, False)
            Return e_INTERFACE_RESPONSE.SUCCESS
        Catch ex As Exception
            Me.TraceLogger.TraceException(ex, True)
            Return e_INTERFACE_RESPONSE.CONNECTION_ERROR
        Finally
            ' The Finally block runs on every exit, so a forced close with no prompts follows each
            ' return and each exception.
            Me.Execute_CloseConnection(True, False)
        End Try
    End Function

    ''' <summary>
    ''' Wraps WSL868_IncrementCounter in its own open and forced close, so the caller needs no
    ''' connection already open. The inner method's result is passed through unchanged.
    ''' </summary>
    Public Function IncrementCounter(ByVal ComEntry As t_PORT_LIST_ENTRY, ByVal CounterIndex As Integer, Optional ByVal boDisableMessages As Boolean = False) As e_INTERFACE_RESPONSE
        If (ComEntry.InterfaceType <> t_INTERFACE_PORT.WSL868) Then
            Return e_INTERFACE_RESPONSE.COMMAND_NOT_SUPPORTED
        End If
        If (Me.Execute_OpenConnection(ComEntry, False) = False) Then
            Me.Execute_CloseConnection(True, False)
            Return e_INTERFACE_RESPONSE.CONNECTION_ERROR
        End If
        Dim res = WSL868_IncrementCounter(CounterIndex, boDisableMessages)
        Me.Execute_CloseConnection(True, False)
        Return res
    End Function


    ''' <summary>
    ''' Requires an interface already opened as WSL868. A failure from the dongle returns
    ''' COMMAND_NOT_SUPPORTED and shows a message box unless boDisableMessages is set.
    ''' </summary>
    Public Function WSL868_IncrementCounter(ByVal CounterIndex As Integer, ByVal boDisableMessages As Boolean) As e_INTERFACE_RESPONSE
        If (Me.CurrentInterface <> t_INTERFACE_PORT.WSL868) Then
            Return e_INTERFACE_RESPONSE.COMMAND_NOT_SUPPORTED
        End If
        If (Me.WSL868Interface.WSL868_IncrementKeyCounters(CounterIndex) = False) Then
            If (boDisableMessages = False) Then
                MessageBox.Show("Errors during Reading of WSL868 Key Counters")
            End If
            Return e_INTERFACE_RESPONSE.COMMAND_NOT_SUPPORTED
        End If
        Return e_INTERFACE_RESPONSE.SUCCESS
    End Function
#End Region

#Region "Wakeup specific funtions"
    ''' <summary>
    ''' Wakes one device, chosen by serial number or by node id, through the dongle. The wake-up
    ''' request also carries the tamper and building-password options. The dongle's wake-up time is
    ''' read first, because the broadcast timeout below is built from it.
    ''' </summary>
    Public Function Execute_WakeUpFromSerialNumber(ByVal boUseSerial As Boolean, ByVal SerialNumber As String, ByVal u16NodeId As UInt16,
                                                   ByVal boActivateTamperProtection As Boolean, ByVal boWriteBuildingPassword As Boolean, ByVal BuildingPassword As String,
                                                   ByVal boWriteNodeID As Boolean, ByVal boUseFactoryRadioConfig As Boolean,
                                                    ByVal RadioPanId As Byte, ByVal RadioCH As Byte, ByVal RadioPowerLevel As Byte, ByVal ResponsePowerLevel As Byte, ByRef lblStatus As Windows.Forms.Label, _
                                                   Optional ByVal wls868NIDseed As Integer = 0) As Boolean
        Dim dev As New CDevice868
        Dim IOerror As CTMTC.e_TMTC_ERRORCODES

        Dim st_TC As CDevice868.st_TC_WAKEUP_FROM_WOR = Nothing
        Dim st_TM As CDevice868.st_TM_WAKEUP_FROM_WOR = Nothing
        Dim u16WaitTime As UInt16


        ' The interface check comes before any dongle access. On any interface other than WSL868,
        ' the method returns False without touching the radio.
        If (Me.CurrentInterface <> t_INTERFACE_PORT.WSL868) Then
            MessageBox.Show("L'interfaccia selezionata non supporta il comando di Wakeup")
            Return False
        End If

        ' boUseSerial selects the wake-up mode. Only the matching field, SerialNumber or
        ' u16NodeId, is filled in st_TC.
        If (boUseSerial = True) Then
            st_TC.WakeUpMode = CDevice868.e_TC_WAKEUP_FROM_WOR_TYPE.USE_SERIAL
            st_TC.SerialNumber = SerialNumber
        Else
            st_TC.WakeUpMode = CDevice868.e_TC_WAKEUP_FROM_WOR_TYPE.USE_NODEID
            st_TC.u16NodeId = u16NodeId
        End If
        st_TC.ResponseRadioPL = ResponsePowerLevel
        st_TC.Options.boActivateTamperProtection = boActivateTamperProtection
        st_TC.Options.boWriteBuildingPassword = boWriteBuildingPassword
        st_TC.Options.au8BuildingPassword = BuildingPassword

        Me.ConsoleMessage("Read Wakeup Time From WSL868 Dongle...", False, lblStatus)
        ' If the wake-up time cannot be read, the method returns before any radio setting is
        ' changed.
        If Me.WSL868Interface.WSL868_GetWakeupFromWor(u16WaitTime, CWSL868CommPort.COMMAND_TIMEOUT_MSEC) = False Then
            MessageBox.Show("CannotRead the Wakeup Time")
            Return False
        End If
        Me.ConsoleMessage("Read Wakeup Time From WSL868 Dongle... " + u16WaitTime.ToString + " msec", False, lblStatus)

        ' The factory option replaces the caller's PAN id and channel with 165 and 0.
        If (boUseFactoryRadioConfig = True) Then
            RadioPanId = 165
            RadioCH = 0
        End If
        Dim rndnid As New Random

        ' Random.Next excludes its upper bound, so with seed 0 the dongle id falls in 4096..4351.
        ' A seed of 16 gives 4112..4335. A seed of 128 makes both bounds 4224, and Random.Next
        ' returns 4224. Above 128 the lower bound exceeds the upper, Random.Next throws
        ' ArgumentOutOfRangeException, and this method has no handler.
        Dim RandomNodeId As UInt16 = Convert.ToUInt16(rndnid.Next(&H1000 + wls868NIDseed, &H1100 - wls868NIDseed))
        ''----------------------------------------
        If (Me.WSL868Interface.WSL868_SetPowerLevel(RadioPowerLevel, CWSL868CommPort.COMMAND_TIMEOUT_MSEC) = False) Then
            Me.ConsoleMessage("Cannot Write Radio Power Level, Operation Aborted", False, lblStatus)
            Return False
        End If

        ' The power level is written first, then the PAN id, channel and random node id. Either
        ' failure aborts before any wake-up frame is sent.
        If Me.SET_NetworkInfo(RadioPanId, RadioCH, RandomNodeId, CWSL868CommPort.COMMAND_TIMEOUT_MSEC) = False Then
            Me.ConsoleMessage("Cannot Write Radio Info, Operation Aborted", False, lblStatus)
            Return False
        End If
        ''----------------------------------------
        dev.SetCurrentInterface = Me

        ' Set The Channel to be used for future Communications
        Me.m_stChannel.Port = Me.CurrentInterface
        ' The channel is pointed at the broadcast node id, so the following wake-up reaches
        ' devices by radio instead of the maintenance RTU address set when the connection opened.
        Me.m_stChannel.Mode = Me.CurrentMode
        Me.m_stChannel.SrcNodeId = Me.SourceAddr
        Me.m_stChannel.DestNodeId = CWSL868CommPort.BROADCAST_NODEID
        Me.m_stChannel.NextHopNodeId = CWSL868CommPort.BROADCAST_NODEID
        ' The timeout is the dongle's wake-up time plus twice CONST_TM_WAIT_BROADCAST_TIMEOUT_MS.
        ' For example, a read of 1000 ms gives 1000 plus two of those constants.
        Me.m_stChannel.TimeoutMillisec = u16WaitTime + CONST_TM_WAIT_BROADCAST_TIMEOUT_MS + CONST_TM_WAIT_BROADCAST_TIMEOUT_MS
        Me.m_stChannel.DisableTimeout = False
        Me.m_stChannel.broadCastWaitTime = 200

        Me.m_stChannel.NumOfRetry = 2 'Default for WSL868
        Me.ConsoleMessage("Wakeup...Wait...", False, lblStatus)
        ' CDevice868 sends the request through this object, assigned via SetCurrentInterface.
        ' IOerror returns its error code, which is shown on failure.
        If (dev.Execute_WakeUpFromWOR(st_TC, st_TM, True, IOerror, True) = False) Then
            Me.ConsoleMessage("Wakeup...Failed " + IOerror.ToString, False, lblStatus)
            Return False
        Else
            Me.ConsoleMessage("Wakeup...OK", False, lblStatus)
            Return True
        End If
    End Function

    ''' <summary>
    ''' Wakes a range of devices by broadcast. Each device is addressed by an offset between
    ''' u16StartOffset and u16EndOffset and answers after TcDelayBetweenDevices. All option flags
    ''' and the requested TM type and parameters are placed into the wake-up TC. ErrorCode is filled
    ''' by CDevice868.
    ''' </summary>
    Public Function Execute_WakeUpViaBroadcast(ByVal u16StartOffset As UInt16, ByVal u16EndOffset As UInt16, ByVal TcDelayBetweenDevices As Integer,
                                               ByVal TmType As Byte, ByVal TmParam1 As Byte, ByVal TmParam2 As Byte,
                                               ByVal boActivateTamperProtection As Boolean, ByVal boWriteBuildingPassword As Boolean, ByVal boClearFailure As Boolean, ByVal boResetBatteryCharge As Boolean,
                                               ByVal boInvalidFailureMask As Boolean, ByVal u16InvalidFailureMaskValue As UInt16, ByVal boInvalidFailureMaskOnDisplay As Boolean,
                                               ByVal BuildingPassword As String,
                                               ByVal RadioPanId As Byte, ByVal RadioCH As Byte, ByVal RadioPL As Byte, ByVal ResponseRadioPL As Byte,
                                               ByVal boUpdateRadioConfig As Boolean, ByVal NewRadioPassword As String, ByVal NewRadioNA As Byte, ByVal NewRadioCH As Byte,
                                               ByVal boUpdateRTCC As Boolean, ByVal boUpdateRTCC_SyncHistoryCalendar As Boolean, ByVal daUpdateRTCC_NewDateValue As DateTime,
                                               ByRef ErrorCode As CTMTC.e_TMTC_ERRORCODES, ByRef lblStatus As Windows.Forms.Label, Optional ByVal TmParam3 As Byte = &HFF) As Boolean

        Dim dev As New CDevice868
        Dim st_TC As CDevice868.st_TC_WAKEUP_FROM_WOR = Nothing
        Dim st_TM As CDevice868.st_TM_WAKEUP_FROM_WOR = Nothing



        ' USE_SYNCH_DELAY mode uses the address offsets and the per-device delay instead of a
        ' serial number or node id.
        st_TC.WakeUpMode = CDevice868.e_TC_WAKEUP_FROM_WOR_TYPE.USE_SYNCH_DELAY
        st_TC.TcDelayBetweenDevices = TcDelayBetweenDevices
        st_TC.TcDeviceAddressStartOffset = u16StartOffset
        st_TC.TcDeviceAddressEndOffset = u16EndOffset
        st_TC.TmType = TmType
        st_TC.TmParam1 = TmParam1
        st_TC.TmParam2 = TmParam2
        st_TC.TmParam3 = TmParam3


        ' ““Reset Failure (Warning RC/RF), Reset Show RC/RF    /////    Activate the Tamper Protection”” allowed
        st_TC.Options.boActivateTamperProtection = boActivateTamperProtection
        st_TC.Options.boWriteBuildingPassword = boWriteBuildingPassword
        st_TC.Options.au8BuildingPassword = BuildingPassword
        st_TC.Options.boClearFailure = boClearFailure
        st_TC.Options.boResetBatteryCharge = boResetBatteryCharge
        st_TC.Options.boInvalidFailureMask = boInvalidFailureMask
        st_TC.Options.u16InvalidFailureMaskValue = u16InvalidFailureMaskValue
        st_TC.Options.boInvalidFailureMaskOnDisplay = boInvalidFailureMaskOnDisplay
        st_TC.Options.boUpdateRadioConfig = boUpdateRadioConfig
        st_TC.Options.u8NewNA = NewRadioNA
        st_TC.Options.u8NewCH = NewRadioCH
        st_TC.Options.stNewPassword = NewRadioPassword
        st_TC.Options.boUpdateRTCC = boUpdateRTCC
        st_TC.Options.boUpdateRTCC_SyncHistoryCalendar = boUpdateRTCC_SyncHistoryCalendar
        st_TC.Options.daUpdateRTCC_NewDateValue = daUpdateRTCC_NewDateValue
        st_TC.ResponseRadioPL = ResponseRadioPL

        ' Here the interface check follows the st_TC setup. On a non-WSL868 interface nothing is
        ' sent and the status label shows the error.
        If (Me.CurrentInterface <> t_INTERFACE_PORT.WSL868) Then
            Me.ConsoleMessage("Operation Failed. The Selected Interface Cannot Support the Radio wakeup funtion", True, lblStatus)
            Return False
        End If

        Dim u16WaitTime As UInt16

        Me.ConsoleMessage("Read Wakeup Time From WSL868 Dongle...", False, lblStatus)

        ' The wake-up time read is attempted twice. The first timeout is COMMAND_TIMEOUT_MSEC +
        ' 500. The second adds CONST_TM_WAIT_BROADCAST_TIMEOUT_MS to that.
        Dim LocalCount = 0
        Dim boReadOk As Boolean = False
        Dim TempTo As Integer = 500
        While LocalCount < 2
            boReadOk = Me.WSL868Interface.WSL868_GetWakeupFromWor(u16WaitTime, CWSL868CommPort.COMMAND_TIMEOUT_MSEC + TempTo)
            If (boReadOk = True) Then
                Exit While
            End If
            Try
                ' Between attempts, leftover bytes from a late reply are cleared from the serial
                ' input buffer, so they are not read as the next answer. Errors while clearing are
                ' ignored.
                While (Me.WSL868Interface.serialPort.BytesToRead > 0)
                    Me.WSL868Interface.serialPort.DiscardInBuffer()
                End While
            Catch ex As Exception
            End Try

            LocalCount += 1
            TempTo += CONST_TM_WAIT_BROADCAST_TIMEOUT_MS


        End While

        If (boReadOk = False) Then
            Me.ConsoleMessage(MLString.ml_string(1213, "Impossibile leggere nel Wakeup Time"), True, Nothing)
            Return False
        End If
        Me.ConsoleMessage("Read Wakeup Time From WSL868 Dongle... " + u16WaitTime.ToString + " msec", False, lblStatus)

        Dim rndnid As New Random

        ' The dongle gets a random node id in 4096..4351. This method has no seed to narrow the
        ' range and does not write a power level.
        Dim RandomNodeId As UInt16 = Convert.ToUInt16(rndnid.Next(&H1000, &H1100))
        If Me.SET_NetworkInfo(RadioPanId, RadioCH, RandomNodeId, CWSL868CommPort.COMMAND_TIMEOUT_MSEC) = False Then
            Me.ConsoleMessage("Cannot Write Radio Info, Operation Aborted", False, lblStatus)
            Return False
        End If

        ' This channel setup matches the single-device wake-up: broadcast destination, the same
        ' timeout formula built from u16WaitTime, and two retries.
        dev.SetCurrentInterface = Me
        Me.m_stChannel.Port = Me.CurrentInterface
        Me.m_stChannel.Mode = Me.CurrentMode
        Me.m_stChannel.SrcNodeId = Me.SourceAddr
        Me.m_stChannel.DestNodeId = CWSL868CommPort.BROADCAST_NODEID
        Me.m_stChannel.NextHopNodeId = CWSL868CommPort.BROADCAST_NODEID
        Me.m_stChannel.TimeoutMillisec = u16WaitTime + CONST_TM_WAIT_BROADCAST_TIMEOUT_MS + CONST_TM_WAIT_BROADCAST_TIMEOUT_MS
        Me.m_stChannel.DisableTimeout = False
        Me.m_stChannel.broadCastWaitTime = 200

        Me.m_stChannel.NumOfRetry = 2 'Default for WSL868
        Me.ConsoleMessage("Wakeup...Wait...", False, lblStatus)


        ' ErrorCode is passed straight through to CDevice868, so the caller sees the code it
        ' reports.
        If (dev.Execute_WakeUpFromWOR(st_TC, st_TM, True, ErrorCode, True) = False) Then
            Me.ConsoleMessage("Wakeup...Failed" + ErrorCode.ToString, False, lblStatus)
            Return False
        Else
            Me.ConsoleMessage("Wakeup...OK", False, lblStatus)
            Return True
        End If
    End Function

#End Region

#Region "HDLC protocoll"
    ''' <summary>
    ''' Sends a TC over HDLC through SendTmTcPacketToSwitch_WithRetryHDLC and repeats it for the
    ''' error codes listed below. It returns the last error code, or GENERIC_ERROR if an exception
    ''' occurs. NO_ACTIVE_CONNECTIONS is returned before any send when no link is open.
    ''' </summary>
    Public Function SendTCWaitTMHDLC(ByVal stChannel As t_CHANNEL, ByVal TypeSubtype As UInt16, ByVal TxData As Byte(), ByRef HDLCRX() As HDLC, Optional ByVal ErrMsgCaption As String = "", Optional ByRef LastRSSI As Integer = Nothing, Optional ByVal bMulty As Boolean = False) As CTMTC.e_TMTC_ERRORCODES
        Try
            Dim IORetVal As CTMTC.e_TMTC_ERRORCODES = CTMTC.e_TMTC_ERRORCODES.OK
            ' Attempt counting: with NumOfRetry n of 1 or more, the loop makes n attempts. For n =
            ' 2, RetryCnt goes 1, 2, 3, and the Loop While test stops it after the second failure.
            ' With n = 0, the check right after the first failure exits.
            Dim RetryCnt As Byte = 1

            If Me.IsConnetted = False Then
                Return CTMTC.e_TMTC_ERRORCODES.NO_ACTIVE_CONNECTIONS
            End If

            ' HDLCRX is reset before the first attempt, so no stale frames from an earlier call
            ' remain.
            HDLCRX = Nothing
            Do
                IORetVal = Me.SendTmTcPacketToSwitch_WithRetryHDLC(stChannel, TypeSubtype, TxData, HDLCRX, ErrMsgCaption, LastRSSI, bMulty)

                ' Only these four codes lead to another attempt. Any other code, OK included,
                ' leaves the loop at once and is returned.
                If (IORetVal = CTMTC.e_TMTC_ERRORCODES.TMTC_TM_NOT_RECEIVED Or
                    IORetVal = CTMTC.e_TMTC_ERRORCODES.TMTC_CANNOT_SEND_TC Or
                    IORetVal = CTMTC.e_TMTC_ERRORCODES.TMTC_SEND_TC_FAILED Or
                    IORetVal = CTMTC.e_TMTC_ERRORCODES.GENERIC_ERROR) Then
                    Me.TraceLogger.TraceLogMessage(Now, "APPL ", "...Retry #" + RetryCnt.ToString + " of " + stChannel.NumOfRetry.ToString, Color.Black, True, Color.RosyBrown, 1, False, Nothing)
                    ' DoEvents lets the form process pending messages between attempts while the
                    ' call blocks.
                    Application.DoEvents()
                Else
                    Exit Do

                End If
                If (RetryCnt > stChannel.NumOfRetry) Then Exit Do
                RetryCnt += 1
            Loop While (RetryCnt <= stChannel.NumOfRetry)
            ' ExecutedNewTC is raised with TC_RX_TM_SUCCESS whenever the loop ends without an
            ' exception. The actual outcome is carried only by the returned code.
            RaiseEvent ExecutedNewTC(E_TCAPPRESPONSE.TC_RX_TM_SUCCESS)

            Return IORetVal
        Catch ex As Exception
            Me.TraceLogger.TraceException(ex, False)
            Return CTMTC.e_TMTC_ERRORCODES.GENERIC_ERROR
        End Try
    End Function
#End Region
End Class
