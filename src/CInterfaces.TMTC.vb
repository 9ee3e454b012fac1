' Sends a TC packet over the active link (GSM, RS232 or WSL868) and waits for the matching TM
' reply, alongside thin wrappers for WSL868 network settings, flash writes and AT commands.
' SendTmTcPacketToSwitch_WithRetry builds the TC with CTMTC and hands it to SendPacketToSwitch. It
' then loops on WaitTMTCPacketResponse_IsTimeoutExpired, decoding each reception with
' BuildUpChannel and keeping only a TM whose type/subtype byte and sequence counter match the TC.
' WaitChannelIsFree drains traffic before and after broadcasts. The methods share stInterfaceInfo,
' whose Request and Response fields are armed before each wait and whose stPackage is read
' afterwards, and they count every outcome in m_stTMTCPacketCounter, raising
' onPacketStatisticEvent after each change.
Imports SEUTILS.CUtils
Imports SEUTILS.MyLogTrace
Imports SEUTILS.CHexFile
Imports ObriNix.CTMTC
Imports ObriNix.CWSL868CommPort

Partial Public Class CInterfaces
    ''' <summary>
    ''' Logger shared by every method here; each trace call passes a timestamp, a source tag, the
    ''' text and its display colours.
    ''' </summary>
    Public TraceLogger As New SEUTILS.CLogManager
    Private m_strModuleInfo As String = System.Windows.Forms.Application.ProductName

#Region "Parameters"


    ''' <summary>
    ''' Declared WithEvents so a Handles clause in this partial class can bind to its Tick event.
    ''' </summary>
    Public WithEvents stInterfaceInfo_timer As System.Windows.Forms.Timer = New System.Windows.Forms.Timer


    Private m_CommHandshake As System.IO.Ports.Handshake = System.IO.Ports.Handshake.None
    ''' <summary>
    ''' Copied into stInterfaceInfo.boStopWaiting at the start of WaitChannelIsFree, so a True value
    ''' here pre-sets the stop flag that decides that method's result.
    ''' </summary>
    Private m_boUserForceStop As Boolean = False
    ''' <summary>
    ''' Selects how BuildUpChannel treats RS232 receptions and which protocol flag
    ''' SendPacketToSwitch passes to the RS232 port; the default TMTC value uses the CTMTC parser.
    ''' </summary>
    Private m_ProtocolType As e_PROTOCOL_TYPE = e_PROTOCOL_TYPE.TMTC

#End Region

    '*********************************************************************************************************************
    '
    '*********************************************************************************************************************

#Region "PORT Common Interfaces"
    Public m_use_GSM_connection As Boolean = False
    Public m_use_GSM_cmd_timeout As Integer = 8000

#End Region
    ''' <summary>
    ''' Returns OK only after a TM arrives whose type/subtype byte and sequence counter match the TC
    ''' just sent; every other outcome returns an error code. RxData is cleared first and, like
    ''' LastRSSI, is set only on success. The TC is sent once; the loop repeats only the wait for a
    ''' reply.
    ''' </summary>
    Public Function SendTmTcPacketToSwitch_WithRetry(ByVal TMTC_Channel As t_CHANNEL, _
                                                     ByVal TypeSubtype As Byte, ByVal TxData() As Byte, ByRef RxData() As Byte, Optional ByVal ErrMsgCaption As String = "", Optional ByRef LastRSSI As Integer = 0, _
                                                     Optional ByVal boCheckCounter As Boolean = True, Optional ByVal verbose As Byte = 0, _
                                                     Optional ByVal DiscoveryRTU_TimeoutMilliseconds As Integer = 0) As e_TMTC_ERRORCODES

        Dim ctmtc As New CTMTC
        Dim pkg() As Byte = Nothing
        ' The channel's timeout and disable flag are reused for the WSL868 transmit confirmation
        ' and for every TM wait in the loop.
        Dim Timeout As Integer = TMTC_Channel.TimeoutMillisec
        Dim Notimeout As Boolean = TMTC_Channel.DisableTimeout
        Dim RespOK As Boolean = False
        Dim bRunning As Boolean = True
        Dim sError As String = ""
        Dim Err As e_TMTC_ERRORCODES = e_TMTC_ERRORCODES.OK
        Dim RxChannel As t_CHANNEL = New t_CHANNEL
        Dim TC_SeqCntr As UInt16
        Dim seqCntr As UInt16
        Dim verTypeSubtype As Byte
        Dim TypeSubtype_RX As Byte

        Dim TCTM_WAIT_REQ As e_INTERFACE_REQUEST

        '##############################
        TraceLogger.TraceLogMessage(Now, "APPL ", "Action: Send TC Wait TM", _
                                    Color.Gray, True, Color.White, 1, False, Nothing)

        '##############################

        If ((TMTC_Channel.NextHopNodeId = &HFFFF) _
            AndAlso (verbose = 0)) Then
            ' A next hop of &HFFFF is handled as a broadcast: unless verbose is non-zero, the TC
            ' is held back until broadCastWaitTime passes with no traffic, and the result of that
            ' wait is ignored.
            WaitChannelIsFree(TMTC_Channel, TMTC_Channel.broadCastWaitTime, True)
        End If

        bRunning = True
        RxData = Nothing
        RespOK = False

        ' Cleared before waiting; the failure returns for TC creation, TC send and TM timeout set
        ' it back to True.
        stInterfaceInfo.boStopWaiting = False

        '***********************
        '1) ATTENTO AL VALORE DI bRunning 
        '	ESCO SE BRUNNING = FALSE
        '***********************

        If (TMTC_Channel.Port = t_INTERFACE_PORT.GSM) Then
            ' GSM
            stInterfaceInfo.Response = e_INTERFACE_REQUEST.RX_QUEUED
            ' Every supported port waits for RX_DONE with Response armed as RX_QUEUED; this port
            ' test reads TMTC_Channel.Port, while the send, decode and transmit-confirm steps
            ' below dispatch on CurrentInterface.
            TCTM_WAIT_REQ = e_INTERFACE_REQUEST.RX_DONE
            bRunning = True

        ElseIf (TMTC_Channel.Port = t_INTERFACE_PORT.RS232) Then
            ' RS232
            stInterfaceInfo.Response = e_INTERFACE_REQUEST.RX_QUEUED
            TCTM_WAIT_REQ = e_INTERFACE_REQUEST.RX_DONE
            bRunning = True
        ElseIf (TMTC_Channel.Port = t_INTERFACE_PORT.WSL868) Then
            ' WSL868
            stInterfaceInfo.Request = e_INTERFACE_REQUEST.TX16_QUEUED
            ' WSL868 also queues a TX16 request, whose TX16_DONE completion is awaited after the
            ' send so the radio's transmit status can be read.
            stInterfaceInfo.Response = e_INTERFACE_REQUEST.RX_QUEUED
            TCTM_WAIT_REQ = e_INTERFACE_REQUEST.RX_DONE
            bRunning = True
        Else
            ' Any other port, BITxxRM included, returns before a TC is built, so nothing is sent
            ' or counted.
            Return e_TMTC_ERRORCODES.TMTC_INVALID_TMTC_CHANNEL_PORT
        End If

        ' On success pkg holds the encoded TC; byte 8 is kept as the type/subtype the reply must
        ' echo, and bytes 2 and 1 form the sequence counter it must repeat.
        If (ctmtc.TMTC_CreateTC(pkg, TMTC_Channel.SrcNodeId, TMTC_Channel.DestNodeId, TypeSubtype, TxData) = True) Then
            TypeSubtype_RX = pkg(8)
            TC_SeqCntr = ConvertBytesToUint16(pkg(2), pkg(1))
            ' verbose is passed in the DiscoveryRTU position, so on RS232 a non-zero verbose takes
            ' the discovery send path.
            If (SendPacketToSwitch(TMTC_Channel, pkg, verbose) = False) Then
                m_stTMTCPacketCounter.NumTCNotSentToSwicthLayer += 1
                RaiseEvent onPacketStatisticEvent(m_stTMTCPacketCounter)
                stInterfaceInfo.boStopWaiting = True
                Return (e_TMTC_ERRORCODES.TMTC_CANNOT_SEND_TC)
            End If
        Else
            stInterfaceInfo.boStopWaiting = True
            Return (e_TMTC_ERRORCODES.TMTC_CANNOT_CREATE_TC)
        End If

        If CurrentInterface = t_INTERFACE_PORT.WSL868 Then
            ' WSL868 only: a timeout while waiting for TX16_DONE counts as NumTCNotSent, and a
            ' completed transmit whose rcvStatus is not TX_STATUS_OK returns TMTC_SEND_TC_FAILED
            ' without touching the counters.
            If WaitTMTCPacketResponse_IsTimeoutExpired(e_INTERFACE_REQUEST.TX16_DONE, Timeout, Notimeout, True, False, 0) = False Then
                m_stTMTCPacketCounter.NumTCNotSent += 1
                RaiseEvent onPacketStatisticEvent(m_stTMTCPacketCounter)
                Return (e_TMTC_ERRORCODES.TMTC_CANNOT_SEND_TC)
            Else
                Dim rcvStatus As e_WSL868_ACTION_STATUS = CType(stInterfaceInfo.rcvStatus, e_WSL868_ACTION_STATUS)
                If rcvStatus = e_WSL868_ACTION_STATUS.TX_STATUS_OK Then
                    TraceLogger.TraceLogMessage(Now, "APPL ", "TC Send OK", Color.Gray, True, Color.White, 1, False, Nothing)
                Else
                    TraceLogger.TraceLogMessage(Now, "APPL ", "Send TC Failed due to:" + rcvStatus.ToString, Color.Gray, True, Color.White, 1, False, Nothing)
                    Return (e_TMTC_ERRORCODES.TMTC_SEND_TC_FAILED)
                End If
            End If
        End If
        ' NumTCsend is counted only once the TC has left the port and, on WSL868, been confirmed.
        m_stTMTCPacketCounter.NumTCsend += 1
        RaiseEvent onPacketStatisticEvent(m_stTMTCPacketCounter)

        ' The loop ends only through RespOK or a return; each reception that is not the wanted TM
        ' re-arms Response as RX64_QUEUED and starts a new wait with the same Timeout.
        Do
            '***********************
            '1) Try Wait TM
            '***********************
            If WaitTMTCPacketResponse_IsTimeoutExpired(TCTM_WAIT_REQ, Timeout, Notimeout, bRunning, False, DiscoveryRTU_TimeoutMilliseconds) = False Then
                ' False from the wait means nothing arrived in time, so the TC counts as
                ' unanswered and the call fails with TMTC_TM_NOT_RECEIVED.
                stInterfaceInfo.boStopWaiting = True
                m_stTMTCPacketCounter.NumOfExitFromTimeout += 1
                RaiseEvent onPacketStatisticEvent(m_stTMTCPacketCounter)
                Return (e_TMTC_ERRORCODES.TMTC_TM_NOT_RECEIVED)
            End If

            ' Re-armed at once for the next reception; bRunning False is what every later wait in
            ' this loop receives.
            stInterfaceInfo.Response = e_INTERFACE_REQUEST.RX64_QUEUED
            bRunning = False
            TraceLogger.TraceLogMessage(Now, "APPL ", "Received TMTC Packet", Color.Lime, True, Color.Maroon, 1, False, Nothing)
            m_stTMTCPacketCounter.NumTMreveived += 1
            RaiseEvent onPacketStatisticEvent(m_stTMTCPacketCounter)

            ' Pumps UI messages between receptions because the whole exchange runs on the calling
            ' thread.
            Application.DoEvents()
            '***********************
            '2) BUILD UP COMPATIBLE STRUCTURES TC_CHANNEL<-->INTERFACE HANDLER
            '***********************
            Err = Me.BuildUpChannel(TMTC_Channel, stInterfaceInfo, RxChannel, sError)
            ' A reception CTMTC cannot decode aborts the call with GENERIC_ERROR rather than
            ' waiting for another packet; sError is filled but not returned.
            If Err <> e_TMTC_ERRORCODES.OK Then
                Cursor.Current = Cursors.Default
                Return (e_TMTC_ERRORCODES.GENERIC_ERROR)
            End If
            '***********************
            '3) CHECK RX Command (IS IT A TM?) IF NOT CONTINUE WAITING STILL TIMEOUT
            '***********************
            If RxChannel.TMTC_Command <> e_TMTC_COMMAND_ID.TM Then
                ' A decoded packet that is not a TM, such as a TC, is dropped, and the wait
                ' resumes without touching the counters.
                stInterfaceInfo.Response = e_INTERFACE_REQUEST.RX64_QUEUED
                bRunning = False
                TraceLogger.TraceLogMessage(Now, "APPL ", " Received TC, Packet Discharged", Color.LemonChiffon, True, Color.DarkBlue, 1, False, Nothing)
            ElseIf stInterfaceInfo.stPackage.RFdata.Length < 18 Then
                ' Qui leggo un pacchetto piu corto. Lo rigetto
                stInterfaceInfo.Response = e_INTERFACE_REQUEST.RX64_QUEUED
                ' RFdata needs at least 18 bytes because the match reads indices 15, 16 and 17; a
                ' 17-byte TM is dropped here instead of raising an index error.
                bRunning = False
                TraceLogger.TraceLogMessage(Now, "APPL ", "Received TM too Short", Color.LemonChiffon, True, Color.Cornsilk, 1, False, Nothing)
            Else
                ' If byte 0 is not the TM id, type/subtype and counter both become 0, which
                ' matches only a TC whose byte 8 and counter were also 0.
                If stInterfaceInfo.stPackage.RFdata(0) = e_TMTC_COMMAND_ID.TM Then
                    verTypeSubtype = stInterfaceInfo.stPackage.RFdata(15)
                    ' Arguments are given in the same order as for the TC counter, so received
                    ' bytes 17 and 16 pair with TC bytes 2 and 1.
                    seqCntr = ConvertBytesToUint16(stInterfaceInfo.stPackage.RFdata(17), stInterfaceInfo.stPackage.RFdata(16))
                Else
                    verTypeSubtype = 0
                    seqCntr = 0
                End If
                '***********************
                '4) CHECK RX PACKET IF IT IS THE RIGHT ANSWER TO MY TC
                '***********************
                If TMTC_Channel.Port = t_INTERFACE_PORT.GSM Then
                    If (verTypeSubtype = TypeSubtype_RX And _
                        seqCntr = TC_SeqCntr) Then
                        RespOK = True
                    Else
                        TraceLogger.TraceLogMessage(Now, "APPL ", "GSM RX - Invalid TypeSubType Or SeqCntr", Color.LemonChiffon, True, Color.DarkBlue, 1, False, Nothing)
                        stInterfaceInfo.Response = e_INTERFACE_REQUEST.RX64_QUEUED
                        bRunning = False
                    End If
                ElseIf TMTC_Channel.Port = t_INTERFACE_PORT.RS232 Then
                    ' With boCheckCounter False the received counter is overwritten with the TC's,
                    ' so on RS232 only type/subtype must match; GSM and WSL868 always compare
                    ' both.
                    If boCheckCounter = False Then
                        seqCntr = TC_SeqCntr
                    End If
                    If (verTypeSubtype = TypeSubtype_RX And _
                        seqCntr = TC_SeqCntr) Then
                        RespOK = True
                    Else
                        TraceLogger.TraceLogMessage(Now, "APPL ", "RS232 RX - Invalid TypeSubType Or SeqCntr", Color.LemonChiffon, True, Color.DarkBlue, 1, False, Nothing)
                        stInterfaceInfo.Response = e_INTERFACE_REQUEST.RX64_QUEUED
                        bRunning = False
                    End If
                ElseIf TMTC_Channel.Port = t_INTERFACE_PORT.WSL868 Then
                    If (verTypeSubtype = TypeSubtype_RX And _
                        seqCntr = TC_SeqCntr) Then
                        RespOK = True
                    Else
                        TraceLogger.TraceLogMessage(Now, "APPL ", "BITxxRM RX - Invalid TypeSubType Or SeqCntr", Color.LemonChiffon, True, Color.DarkBlue, 1, False, Nothing)
                        stInterfaceInfo.Response = e_INTERFACE_REQUEST.RX64_QUEUED
                        bRunning = False
                    End If
                End If ' PORTO
                ' A rejected TM counts as both NumPacketNotUsed and NumPacketInvalidDuringWait;
                ' earlier drops (non-TM or too short) are only logged.
                If RespOK = False Then
                    m_stTMTCPacketCounter.NumPacketNotUsed += 1
                    m_stTMTCPacketCounter.NumPacketInvalidDuringWait += 1
                    RaiseEvent onPacketStatisticEvent(m_stTMTCPacketCounter)
                Else
                    m_stTMTCPacketCounter.NumTMvalidReceived += 1
                    RaiseEvent onPacketStatisticEvent(m_stTMTCPacketCounter)
                End If
            End If

        Loop Until RespOK

        ' RxData is the full RFdata buffer, starting with the command id at index 0, not just the
        ' payload.
        RxData = stInterfaceInfo.stPackage.RFdata
        LastRSSI = stInterfaceInfo.stPackage.RSSI

        ' CI ASPETTO DI ANDARE SULL'ULTIMA POSIZIONE 
        If stInterfaceInfo.stPackage.Options > 0 Or TMTC_Channel.Port = t_INTERFACE_PORT.GSM Then
            ' After a reply with non-zero Options, or any GSM reply, the call waits for
            ' broadCastWaitTime of silence; the result is not checked, so it never changes the OK
            ' return.
            WaitChannelIsFree(TMTC_Channel, TMTC_Channel.broadCastWaitTime, False)
        End If
        TraceLogger.TraceLogMessage(Now, "APPL ", "End Action: Send TC Wait TM", _
                                    Color.Gray, True, Color.White, 1, False, Nothing)
        Return e_TMTC_ERRORCODES.OK
    End Function

    ''' <summary>
    ''' Returns only after one whole MaxWaitTimeoutMillisec window passes with no reception. Each
    ''' packet that arrives is decoded for the log, counted as unused before or after the broadcast
    ''' according to boCalledBeforeTC, and discarded, and then the wait starts over. The result is
    ''' False when stInterfaceInfo.boStopWaiting is set at loop exit; that flag starts from
    ''' m_boUserForceStop.
    ''' </summary>
    Private Function WaitChannelIsFree(ByVal TMTC_Channel As t_CHANNEL, ByVal MaxWaitTimeoutMillisec As Integer, _
                                       ByVal boCalledBeforeTC As Boolean, Optional ByVal bMulti As Boolean = False) As Boolean

        Dim RxPacketOK As Boolean = False
        Dim bRunning As Boolean = True
        Dim Err As e_TMTC_ERRORCODES = e_TMTC_ERRORCODES.OK
        Dim RxChannel As t_CHANNEL = New t_CHANNEL
        Dim strErr = ""

        stInterfaceInfo.boStopWaiting = m_boUserForceStop

        Do

            ' A zero window exits before any wait, so no traffic is drained and the result rests
            ' only on the stop flag.
            If MaxWaitTimeoutMillisec = 0 Then Exit Do

            Application.DoEvents()

            stInterfaceInfo.Response = e_INTERFACE_REQUEST.RX64_QUEUED

            ' Waits for RX64_DONE, unlike the RX_DONE used by the TM wait in
            ' SendTmTcPacketToSwitch_WithRetry.
            Dim TCTM_WAIT_REQ As e_INTERFACE_REQUEST = e_INTERFACE_REQUEST.RX64_DONE
            bRunning = True
            ' Init prima di wait
            RxPacketOK = False    ' Assunzione: non ho ricevuto il pkt aspettato

            ' Aspetto un pkt  valido da utilizzare x sapere il canale libero o meno
            If WaitTMTCPacketResponse_IsTimeoutExpired(TCTM_WAIT_REQ, MaxWaitTimeoutMillisec, False, bRunning, bMulti, 0) = False Then
                ' False from the wait means the window passed with no packet, which is read as a
                ' free channel and ends the loop.
                RxPacketOK = True
            Else
                ' A decode failure is only logged, under the XBEEInterface port name whatever the
                ' interface; the packet is discarded either way.
                Err = Me.BuildUpChannel(TMTC_Channel, stInterfaceInfo, RxChannel, strErr)
                If Err <> e_TMTC_ERRORCODES.OK Then
                    TraceLogger.TraceLogMessage(Now, XBEEInterface.serialPort.PortName, strErr, Color.Red, False, Color.White, 0, False, Nothing)
                End If
                TraceLogger.TraceLogMessage(Now, "FB_SIM", "Discarging Packet...", Color.LightSkyBlue, True, Color.LightCyan, 1, False, Nothing)
                If boCalledBeforeTC Then
                    m_stTMTCPacketCounter.NumPacketReceivedBeforeBroadcast += 1
                Else
                    m_stTMTCPacketCounter.NumPacketReceivedAfterBroadcast += 1
                End If
                m_stTMTCPacketCounter.NumPacketNotUsed += 1
                RaiseEvent onPacketStatisticEvent(m_stTMTCPacketCounter)
                RxPacketOK = False
                bRunning = False
            End If
        Loop Until RxPacketOK
        ' Uscito dal loop od il tempo o ho ricevuto un pkt buono
        If stInterfaceInfo.boStopWaiting Then
            Return False
        Else
            Return True
        End If

    End Function

    ''' <summary>
    ''' Decodes stRxInterface.stPackage into TMTC_RxChannel with CTMTC.TMTC_BuildSwitch in receive
    ''' mode for the port given by CurrentInterface. On failure it sets msg, logs it under that
    ''' port's serial port name, restores the default cursor and returns GENERIC_ERROR. Any port
    ''' other than GSM, RS232 or WSL868 returns GENERIC_ERROR without setting msg.
    ''' </summary>
    Public Function BuildUpChannel(ByVal TMTC_Channel As t_CHANNEL, ByVal stRxInterface As t_CommandInterfaceHandler, _
                                   ByRef TMTC_RxChannel As t_CHANNEL, ByRef msg As String, Optional ByVal HDLCRaw() As Byte = Nothing) As e_TMTC_ERRORCODES

        Dim TMTC_rx As New CTMTC
        Select Case CurrentInterface
            Case t_INTERFACE_PORT.GSM
                ' RX interface Handler
                If TMTC_rx.TMTC_BuildSwitch(stRxInterface.stPackage, t_INTERFACE_PORT.GSM, _
                                   t_INTERFACE_MODE.MODE_RX, TMTC_RxChannel) = False Then
                    msg = "CSPROD_SendTCWaitTM - Received GSM RX Bad TMTC"
                    TraceLogger.TraceLogMessage(Now, GSMInterface.serialPort.PortName, msg, Color.Black, False, Color.White, 0, False, Nothing)
                    Cursor.Current = Cursors.Default
                    Return e_TMTC_ERRORCODES.GENERIC_ERROR

                End If

            Case t_INTERFACE_PORT.RS232
                ' RX interface Handler
                If (Me.m_ProtocolType = e_PROTOCOL_TYPE.TMTC) Then
                    If TMTC_rx.TMTC_BuildSwitch(stRxInterface.stPackage, t_INTERFACE_PORT.RS232, _
                                   t_INTERFACE_MODE.MODE_RX, TMTC_RxChannel) = False Then
                        msg = "CSPROD_SendTCWaitTM - Received RS232 RX Bad TMTC"
                        TraceLogger.TraceLogMessage(Now, RS232Interface.serialPort.PortName, msg, Color.Black, False, Color.White, 0, False, Nothing)
                        Cursor.Current = Cursors.Default
                        Return e_TMTC_ERRORCODES.GENERIC_ERROR
                    End If
                Else
                    ' With RS232 and a protocol other than TMTC nothing is decoded: the call
                    ' succeeds only when HDLCRaw is supplied, and TMTC_RxChannel stays as passed;
                    ' callers in this file pass no HDLCRaw, so they get GENERIC_ERROR in that
                    ' mode.
                    Dim boParamInvalid As Boolean = False
                    If IsNothing(HDLCRaw) Then
                        boParamInvalid = True
                    End If
                    If boParamInvalid Then
                        msg = "CSPROD_SendTCWaitTM - Received RS232 RX Bad HDLC"
                        TraceLogger.TraceLogMessage(Now, RS232Interface.serialPort.PortName, msg, Color.Black, False, Color.White, 0, False, Nothing)
                        Cursor.Current = Cursors.Default
                        Return e_TMTC_ERRORCODES.GENERIC_ERROR
                    End If
                End If
            Case t_INTERFACE_PORT.WSL868
                ' RX interface Handler
                If TMTC_rx.TMTC_BuildSwitch(stRxInterface.stPackage, t_INTERFACE_PORT.WSL868, _
                                   t_INTERFACE_MODE.MODE_RX, TMTC_RxChannel) = False Then
                    msg = "CSPROD_SendTCWaitTM - Received WSL868 RX Bad TMTC"
                    TraceLogger.TraceLogMessage(Now, WSL868Interface.serialPort.PortName, msg, Color.Black, False, Color.White, 0, False, Nothing)
                    Cursor.Current = Cursors.Default
                    Return e_TMTC_ERRORCODES.GENERIC_ERROR
                End If
            Case Else
                Return (e_TMTC_ERRORCODES.GENERIC_ERROR)

        End Select
        Return e_TMTC_ERRORCODES.OK

    End Function


#Region "SEND PACKET"
    ''' <summary>
    ''' Logs the outgoing packet, then hands it to the port object for CurrentInterface and returns
    ''' that port's send result; an unknown port or any exception gives False. DiscoveryRTU matters
    ''' only on RS232.
    ''' </summary>
    Public Function SendPacketToSwitch(ByVal TMTC_Channel As t_CHANNEL, ByVal TMTCPacket() As Byte, _
                                       Optional ByVal DiscoveryRTU As Byte = 0) As Boolean

        Dim HDLCFlag As Boolean = False

        Try
            TraceLogTMTCPacket(TMTC_Channel, TMTCPacket, 0, 0, 0)
            Application.DoEvents()
            Select Case CurrentInterface
                Case t_INTERFACE_PORT.GSM
                    SendPacketToSwitch = GSMInterface.SendDataPacket(TMTCPacket)
                Case t_INTERFACE_PORT.RS232
                    ' The RS232 port's second argument is a protocol flag: on a normal send it is
                    ' True only in HDLC mode, while on a discovery send it is True only in TMTC
                    ' mode, with DiscoveryRTU passed on.
                    If DiscoveryRTU = 0 Then
                        SendPacketToSwitch = RS232Interface.SendDataPacket(TMTCPacket, m_ProtocolType = e_PROTOCOL_TYPE.HDLC, 0)
                    Else
                        SendPacketToSwitch = RS232Interface.SendDataPacket(TMTCPacket, m_ProtocolType = e_PROTOCOL_TYPE.TMTC, DiscoveryRTU)
                    End If

                Case t_INTERFACE_PORT.WSL868
                    ' WSL868 addresses the frame to NextHopNodeId, using the APPL_WOR_FRAME APID
                    ' when the radio is in WOR frame mode and RAW_TX otherwise.
                    If WSL868Interface.FrameMode = e_WSL868_FRAME_MODE.WOR_FRAME Then
                        SendPacketToSwitch = WSL868Interface.SendDataPacket(CWSL868CommPort.e_WSL868_APID.APPL_WOR_FRAME, TMTC_Channel.NextHopNodeId, TMTCPacket, False, False)
                    Else
                        SendPacketToSwitch = WSL868Interface.SendDataPacket(CWSL868CommPort.e_WSL868_APID.RAW_TX, TMTC_Channel.NextHopNodeId, TMTCPacket, False, False)
                    End If

                Case Else
                    TraceLogger.TraceLogMessage(Now, "SendTmTcPacketToSwitch", "invalid CurrentPort", Color.Red, True, Color.Beige, 0, False, Nothing)
                    Return False

            End Select
        Catch ex As Exception
            ' Exceptions from tracing or the port are logged and reported as a failed send rather
            ' than propagated.
            TraceLogger.TraceException(ex, False)
            Return False
        End Try
    End Function
#End Region
    ''' <summary>
    ''' Copies the mode flags into globals, fixes the brand to SAVE_ENERGY and gives m_stChannel a
    ''' default 5000 timeout with timeouts enabled.
    ''' </summary>
    Public Sub New(Optional ByVal MODE_SUPERUSER As Boolean = False, Optional ByVal MODE_DEBUG As Boolean = False, _
                   Optional ByVal BRAND As String = "", Optional ByVal SUPERUSER_PASSWORD As Boolean = False)
        globals.g_MODE_DEBUG = MODE_DEBUG
        globals.g_MODE_SUPERUSER = MODE_SUPERUSER
        globals.g_USE_SUPERUSER_PASSWORD = SUPERUSER_PASSWORD

        globals.g_BRAND = globals.e_BRAND.SAVE_ENERGY

        Me.m_stChannel.TimeoutMillisec = 5000
        Me.m_stChannel.DisableTimeout = False

    End Sub
    ' Added Configure Function for RF4463F30
    Public Function SET_NetworkInfo(PanId As UInt16, ch As Byte, MyAddr As UInt16, ByVal TimeoutMS As Integer) As Boolean
        ' Only WSL868 supports this; the PAN id is reduced to one byte with Mod 255 before being
        ' written, so 300 becomes 45 and 255 becomes 0.
        If (CurrentInterface = t_INTERFACE_PORT.WSL868) Then
            Dim TempPAN As Byte = Convert.ToByte(PanId Mod 255)
            If (WSL868Interface.WSL868_SetNetworkInfo(TempPAN, ch, MyAddr, TimeoutMS) = False) Then
                Return False
            Else
                ' quù temporaneo perchù volutamente ch=99 ricevuto per non avere l'handler STOP_WAITING
                If (ch = 99) Then
                    Return True
                End If
                ' The settings are read back, and only the values the radio reports are cached; a
                ' failed read-back returns False even though the write succeeded.
                If (WSL868Interface.WSL868_GetNetworkInfo(TempPAN, ch, MyAddr, TimeoutMS) = False) Then
                    Return False
                End If
                ' PanId is ByVal, so this assignment only feeds the cache line below; the caller's
                ' value is unchanged.
                PanId = TempPAN
                Me.CurrentPanID = PanId : Me.CurrentChannel = ch : Me.SourceAddr = MyAddr
            End If
        Else
            ' Other interfaces show a modal message box and return False, blocking the calling
            ' thread until it is dismissed.
            System.Windows.Forms.MessageBox.Show("The " & CurrentInterface.ToString & " interface is not valid for this!, you cannot set pan and channel")
            Return False
        End If
        Return True
    End Function

    Public Function WriteFlash() As Boolean
        ' Interfaces other than WSL868 return True without writing anything; WSL868 uses
        ' CONST_TM_WAIT_BROADCAST_TIMEOUT_MS as its timeout and shows an error box on failure.
        If (CurrentInterface = t_INTERFACE_PORT.WSL868) Then
            If (WSL868Interface.WSL868_WriteFlash(CONST_TM_WAIT_BROADCAST_TIMEOUT_MS) = False) Then
                System.Windows.Forms.MessageBox.Show("Error during WSL868 Write_Config Request", "WSL868 Comunication")
                Return False
            End If
        End If
        Return True
    End Function

    ' Added Get Configure Function for RF4463F30
    Public Function GET_NetworkInfo(ByRef PanId As UInt16, ByRef ch As Byte, ByRef MyAddr As UInt16, ByVal TimeoutMS As Integer) As Boolean
        Dim FName As String = "GET_NetworkInfo"
        If (CurrentInterface = t_INTERFACE_PORT.WSL868) Then
            ' The incoming PanId is reduced with Mod 255 only to seed the byte passed to the read;
            ' on success PanId, ch and MyAddr are overwritten with the radio's values and cached,
            ' so PanId comes back as at most 255.
            Dim TempPAN As Byte = Convert.ToByte(PanId Mod 255)
            If (WSL868Interface.WSL868_GetNetworkInfo(TempPAN, ch, MyAddr, TimeoutMS) = False) Then
                System.Windows.Forms.MessageBox.Show("Errors Reading WSL868 Network Info", FName)
                Return False
            Else
                PanId = TempPAN
                Me.CurrentPanID = PanId : Me.CurrentChannel = ch : Me.SourceAddr = MyAddr
            End If
        Else
            System.Windows.Forms.MessageBox.Show("Invalid Interface", FName)
            Return False
        End If
        Return True
    End Function

    ''' <summary>
    ''' Only GSM forwards the command; RS232 returns False silently, and every other port, WSL868
    ''' and BITxxRM included, shows a message box first.
    ''' </summary>
    Public Function SendATCommand(ByVal strATCmd As String) As Boolean
        Select Case CurrentInterface
            Case t_INTERFACE_PORT.GSM
                Return GSMInterface.SendATCommand(strATCmd)
            Case t_INTERFACE_PORT.RS232
                Return False
            Case Else
                System.Windows.Forms.MessageBox.Show("Invalid Port selection", "SendATCommand")
                Return False
        End Select
    End Function

    ''' <summary>
    ''' GSM and BITxxRM. RS232 and WSL868 return False without a message, and RcvATResponse is left
    ''' as passed in.
    ''' </summary>
    Public Function SendATcmdWaitResponse(ByVal ATstring As String, ByRef RcvATResponse As String, ByVal Timeout As Integer, ByVal boCheckResponse As Boolean, ByVal strCheckAtResp As String) As Boolean
        Select Case CurrentInterface
            Case t_INTERFACE_PORT.GSM
                Return GSMInterface.SendATcmdWaitResponse(ATstring, RcvATResponse, Timeout, boCheckResponse, strCheckAtResp)
            ' BITxxRM is accepted here, although SendTmTcPacketToSwitch_WithRetry rejects that
            ' port.
            Case t_INTERFACE_PORT.BITxxRM
                Return BITxxRMInterface.SendATcmdWaitResponse(ATstring, RcvATResponse, Timeout, boCheckResponse, strCheckAtResp)
            Case t_INTERFACE_PORT.RS232
                Return False
            Case t_INTERFACE_PORT.WSL868
                Return False
            Case Else
                System.Windows.Forms.MessageBox.Show("Invalid Port selection", "SendATcmdWaitResponse")
                Return False
        End Select

    End Function

End Class
