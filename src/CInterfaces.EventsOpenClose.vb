' Receives events from the serial radio and modem ports and opens or closes whichever interface
' CurrentInterface selects. Each port event reaches a handler through a small marshal sub that
' wraps the handler in a delegate and invokes it. The handlers write into the shared
' stInterfaceInfo (Request/Response flags and stPackage) and update m_stTMTCPacketCounter,
' m_LastRSSI and m_LastLQI. They then raise onRxDataPacket, onRxDataPacketHDLC or
' onPacketStatisticEvent. WSL868 receive frames are either dumped by TraceMRFIframe in sniffer
' mode, or decoded through CTMTC; multi-part telemetry is gathered in cMulti until it is whole.
' OpenConnection and CloseConnection dispatch on CurrentInterface and record the outcome in
' m_CurrentConnectionStatus, and OpenConnection also saves the serial settings to the registry.
Imports System.Drawing
Imports System.Windows.Forms
Imports System.IO.Ports
Imports SEUTILS

Partial Public Class CInterfaces

    ' ******************* PUBLIC VARIABLES ******************* '

    ' ******************* COMM INTERFACES ******************* '

    ' ******************* PRIVATE VARIABLES ******************* '
    ' ******************* MULTI PACK ******************** '
    ' ******************* EVENT SOURCES ******************* '

    ' *************************** 'EVENTS ************************** '


    Public Sub onRS232IFDeviceEvent(ByVal action As CRS232CommPort.t_RS232IFEvents, ByRef rxdata() As Byte, ByRef rxStr As String)
        Dim boResponseResult As Boolean
        Dim msgstring As String = ""
        ' A fresh CTMTC decoder and an empty channel are made on every call, so nothing decoded
        ' from an earlier frame carries over into this one.
        Dim stTMTC As New CTMTC
        Dim channel As New t_CHANNEL

        ' Any exception raised while decoding or raising events is logged through TraceException
        ' and swallowed, so it never returns to the port that raised the event.
        Try
            Select Case action

                ' The timeout, error and exception cases only write a trace line at level 4, and
                ' the user-message case writes at level 5. None of them touches stInterfaceInfo,
                ' so a request still waiting for data stays queued.
                Case CRS232CommPort.t_RS232IFEvents.Response_Timeout
                    TraceLogger.TraceLogMessage(Now, GSMInterface.serialPort.PortName, "RS232 Response: " & action.ToString, Color.Black, False, Color.White, 4, False, Nothing)
                Case CRS232CommPort.t_RS232IFEvents.Response_WithError
                    TraceLogger.TraceLogMessage(Now, GSMInterface.serialPort.PortName, "RS232 Response: " & action.ToString, Color.Black, False, Color.White, 4, False, Nothing)
                Case CRS232CommPort.t_RS232IFEvents.Raised_Exception
                    TraceLogger.TraceLogMessage(Now, GSMInterface.serialPort.PortName, "RS232 Response: " & action.ToString, Color.Black, False, Color.White, 4, False, Nothing)
                Case CRS232CommPort.t_RS232IFEvents.Raise_UserMessage
                    TraceLogger.TraceLogMessage(Now, GSMInterface.serialPort.PortName, "RS232 Response: " & action.ToString, Color.Black, False, Color.White, 5, False, Nothing)
                ' AT responses are accepted and ignored here.
                Case CRS232CommPort.t_RS232IFEvents.Response_AT

                Case CRS232CommPort.t_RS232IFEvents.Response_RxData

                    ' RFdata must hold the received bytes before TMTC_BuildSwitch runs, because
                    ' the decoder reads the package it is given rather than rxdata.
                    stInterfaceInfo.stPackage.RFdata = rxdata
                    ' ********** REFER THIS PART OF CODE TO ONEXCHANGEEVENT ************** '
                    boResponseResult = stTMTC.TMTC_BuildSwitch(stInterfaceInfo.stPackage, CInterfaces.t_INTERFACE_PORT.RS232, CInterfaces.t_INTERFACE_MODE.MODE_RX, channel)

                    ' A frame that fails to decode is counted as bad and reported through the
                    ' statistics event, and the sub then exits. It never reaches the Response
                    ' check below, so an RX_QUEUED request stays pending.
                    If Not boResponseResult Then
                        msgstring = "RS232 Received Bad TMTC"
                        TraceLogger.TraceLogMessage(Now, Me.CommPortName, msgstring, Color.Black, False, Color.White, 0, False, Nothing)
                        m_stTMTCPacketCounter.NumPacketReceivedBadTMTC = m_stTMTCPacketCounter.NumPacketReceivedBadTMTC + 1
                        RaiseEvent onPacketStatisticEvent(m_stTMTCPacketCounter)
                        Exit Sub
                    End If

                    ' When a receive was queued, the frame answers it: Response flips to RX_DONE,
                    ' and the requester reads stPackage rather than getting an event. In that
                    ' branch both addresses are cleared and onRxDataPacket is not raised.
                    If stInterfaceInfo.Response = CInterfaces.e_INTERFACE_REQUEST.RX_QUEUED Then
                        stInterfaceInfo.Response = CInterfaces.e_INTERFACE_REQUEST.RX_DONE
                        stInterfaceInfo.stPackage.u64Addr = 0
                        stInterfaceInfo.stPackage.u16Addr = 0
                        stInterfaceInfo.stPackage.RFdata = rxdata
                        TraceLogTMTCPacket(channel, stInterfaceInfo.stPackage.RFdata, 0, 0, 0)
                    Else
                        ' With no queued receive, the frame is treated as unsolicited and handed
                        ' to subscribers through onRxDataPacket, together with the channel filled
                        ' by the decoder.
                        stInterfaceInfo.stPackage.u16Addr = 0
                        stInterfaceInfo.stPackage.RFdata = rxdata
                        TraceLogTMTCPacket(channel, stInterfaceInfo.stPackage.RFdata, 0, 0, 0)
                        RaiseEvent onRxDataPacket(channel, stInterfaceInfo, msgstring)
                    End If
            End Select

        Catch ex As Exception
            TraceLogger.TraceException(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' A new delegate is built on every event, and Invoke runs onRS232IFHDLCDeviceEvent
    ''' synchronously on the thread that raised the event.
    ''' </summary>
    Private Sub onRS232IFHDLC_EventMarshal(ByRef shdlcPacket As HDLC)
        OnRS232IFEventHDLC = New OnRS232IFEventHDLC_MarshalDelegate(AddressOf onRS232IFHDLCDeviceEvent)
        OnRS232IFEventHDLC.Invoke(shdlcPacket)
    End Sub

    ''' <summary>
    ''' Accepts one HDLC frame. A frame with a CRC mismatch is counted as bad and dropped, and a
    ''' good frame is appended to HDLCResponse and announced through onRxDataPacketHDLC.
    ''' </summary>
    Public Sub onRS232IFHDLCDeviceEvent(ByRef shdlcPacket As HDLC)
        Dim msgstring As String = ""
        Try

            ' The received CRC16 is compared with the value computed over the frame; any
            ' difference rejects it before it is stored or marks Response as done.
            If shdlcPacket.ushortCRC16 <> shdlcPacket.ushortCRC16Calc Then
                msgstring = msgstring & "RS232 Received Bad HDLC (CRC_Error)"
                TraceLogger.TraceLogMessage(Now, Me.CommPortName, msgstring, Color.Black, False, Color.White, 0, False, Nothing)
                m_stTMTCPacketCounter.NumPacketReceivedBadTMTC = m_stTMTCPacketCounter.NumPacketReceivedBadTMTC + 1
                RaiseEvent onPacketStatisticEvent(m_stTMTCPacketCounter)
                Exit Sub
            End If

            ' HDLCResponse grows by one slot per accepted frame and is never trimmed here. ReDim
            ' (0) creates a one-element array; otherwise ReDim Preserve with the current Length as
            ' the new upper bound adds exactly one slot. For example, a length of 3 becomes 4, and
            ' the frame lands at index 3.
            If IsNothing(HDLCResponse) Then
                ReDim HDLCResponse(0)
            Else
                ReDim Preserve HDLCResponse(HDLCResponse.Length)
            End If

            ' Response is marked RX_DONE on every good frame, whether or not a receive was queued.
            stInterfaceInfo.Response = CInterfaces.e_INTERFACE_REQUEST.RX_DONE
            HDLCResponse(HDLCResponse.Length - 1) = shdlcPacket
            RaiseEvent onRxDataPacketHDLC(shdlcPacket)

        Catch ex As Exception
            TraceLogger.TraceException(ex, False)
        End Try
    End Sub

    ''' <summary>
    ''' Same pattern as the HDLC marshal: a new delegate per event, invoked synchronously with the
    ''' GSM action and the received data.
    ''' </summary>
    Private Sub onGSMEventMarshal(ByVal action As CGSMCommPort.t_GSMEvents, ByRef rxdata() As Byte, ByRef rxStr As String)
        OnGSMEvent = New CInterfaces.OnGSMEvent_MarshalDelegate(AddressOf onGSMDeviceEvent)
        OnGSMEvent.Invoke(action, rxdata, rxStr)
    End Sub

    ''' <summary>
    ''' Same pattern for BITxxRM port events; the arguments pass straight through to
    ''' OnBITxxRMDeviceEvent.
    ''' </summary>
    Private Sub onBITxxRMEventMarshal(ByVal action As CBITxxRMCommPort.t_BITxxRMEvents, ByRef rxdata() As Byte, ByRef rxStr As String)
        OnBITxxRMIFEvent = New OnBITxxRMIFEvent_MarshalDelegate(AddressOf OnBITxxRMDeviceEvent)
        OnBITxxRMIFEvent.Invoke(action, rxdata, rxStr)
    End Sub

    ''' <summary>
    ''' Same pattern for WSL868 port events. This is the sub that OpenWSL868RS232Connection attaches
    ''' to the port's WSL868Event.
    ''' </summary>
    Private Sub onWSL868EventMarshal(ByVal action As CWSL868CommPort.e_WSL868_EVENTS,
                                    ByVal command As CWSL868CommPort.e_WS868_COMMANDS,
                                    ByRef rxPkt As CWSL868CommPort.t_RxPacket,
                                    ByRef rcvStatus As CWSL868CommPort.e_WSL868_ACTION_STATUS)
        OnWSL868IFEvent = New OnWSL868IFEvent_MarshalDelegate(AddressOf OnWSL868DeviceEvent)
        OnWSL868IFEvent.Invoke(action, command, rxPkt, rcvStatus)
    End Sub



    ''' <summary>
    ''' Writes one MRFI radio frame to the trace as a header line plus hex rows of the payload. The
    ''' header holds NA in byte 0, length in byte 1, source from bytes 3 and 2, destination from
    ''' bytes 5 and 4, and mode, counter and type from bytes 6 to 8; the payload starts at byte 9. A
    ''' frame shorter than 9 bytes throws, and nothing here catches it.
    ''' </summary>
    Public Function TraceMRFIframe(ByVal MRFIframe() As Byte) As Boolean
        Dim msgstring As String = ""
        Dim i As Integer
        Dim Destaddr As String
        Dim strlvl3 As String
        Dim SrcAddr As String

        ' ***** INITIALIZE THE LOCAL VARIABLE LISTS ************* '
        Dim lstHEXString() As String = Nothing
        ' Each hex row covers 32 payload bytes, and this width also sets the offset label of each
        ' row.
        Dim maxcols As Integer = 32
        ' _____________________________________________________ '

        ' ******************* BUILD MRFI MESSAGE DISPLAY STRING ******************** '
        msgstring = "RF_FRAME: NA= " + MRFIframe(0).ToString("X2") & " Len= " + MRFIframe(1).ToString

        SrcAddr = " Src = 0x" & CUtils.ConvertBytesToUint16(MRFIframe(3), MRFIframe(2)).ToString("X4")
        Destaddr = " Dest = 0x" & CUtils.ConvertBytesToUint16(MRFIframe(5), MRFIframe(4)).ToString("X4")

        msgstring = msgstring + SrcAddr + Destaddr


        strlvl3 = " - MRFI: (" & "Mode = 0x" & MRFIframe(6).ToString("X2")
        strlvl3 = strlvl3 & " SeqCntr = 0x" & MRFIframe(7).ToString("X2")
        strlvl3 = strlvl3 & " Type = 0x" & MRFIframe(8).ToString("X2")
        strlvl3 = strlvl3 & " NwkPktCntr = 0x" & MRFIframe(7).ToString("X2")
        strlvl3 = strlvl3 & " DevInfo = 0x" & MRFIframe(7).ToString("X2") & ")"

        ' Converts bytes 9 through the last index into hex strings of at most maxcols bytes each.
        ' The result is tested for Nothing before use, because it can be Nothing.
        lstHEXString = CUtils.ByteArrayToHexStrings(MRFIframe, 9, MRFIframe.Length - 1, maxcols, False)

        ' Only the order of the trace lines depends on ConologicSort. When it is False, the data
        ' rows are written before the header; when it is True, the header comes first. The text is
        ' the same either way.
        If TraceLogger.ConologicSort = False Then
            If Not IsNothing(lstHEXString) Then
                For i = 0 To lstHEXString.Length - 1
                    ' The row label is the payload offset formatted with at least two digits: row
                    ' 0 gives "00", row 1 gives "32", row 3 gives "96" and row 4 gives "128".
                    TraceLogger.TraceLogMessage(Now, "MRFI DATA", (i * maxcols).ToString("00") & " = " & lstHEXString(i), Color.Black, True, Color.Lime, 1, False, Nothing)
                Next i
            End If
            TraceLogger.TraceLogMessage(Now, "MRFI HDR", msgstring + strlvl3, Color.Black, True, Color.LimeGreen, 1, False, Nothing)
        Else
            TraceLogger.TraceLogMessage(Now, "MRFI HDR", msgstring + strlvl3, Color.Black, True, Color.LimeGreen, 1, False, Nothing)
            If Not IsNothing(lstHEXString) Then
                For i = 0 To lstHEXString.Length - 1
                    TraceLogger.TraceLogMessage(Now, "MRFI DATA", (i * maxcols).ToString("00") & " = " & lstHEXString(i), Color.Black, True, Color.Lime, 1, False, Nothing)
                Next i
            End If

        End If

    End Function

    ''' <summary>
    ''' Handles one WSL868 port event. Status and error events are only logged, and RCV_STATUS
    ''' completes a queued 16-bit transmit. RSSI, RX and MBUS events hand received data to
    ''' subscribers; RX frames are decoded and multi-part telemetry is reassembled first.
    ''' </summary>
    Public Sub OnWSL868DeviceEvent(ByVal action As CWSL868CommPort.e_WSL868_EVENTS, ByVal command As CWSL868CommPort.e_WS868_COMMANDS, ByRef rxPkt As CWSL868CommPort.t_RxPacket, ByRef rcvStatus As CWSL868CommPort.e_WSL868_ACTION_STATUS)
        Dim boResponseResult As Boolean
        Dim stTMTC As New CTMTC
        Dim channel As New t_CHANNEL
        Dim msgstring As String = ""

        Try

            ' rcvStatus is copied before the action is examined, so every event type, including
            ' the purely logged ones, updates stInterfaceInfo.rcvStatus.
            stInterfaceInfo.rcvStatus = rcvStatus
            Select Case action

                Case CWSL868CommPort.e_WSL868_EVENTS.RESPONSE_TIMEOUT
                    TraceLogger.TraceLogMessage(Now, WSL868Interface.serialPort.PortName, "WSL868 Response: " & action.ToString, Color.Black, False, Color.White, 4, False, Nothing)

                Case CWSL868CommPort.e_WSL868_EVENTS.RESPONSE_ERROR
                    TraceLogger.TraceLogMessage(Now, WSL868Interface.serialPort.PortName, "WSL868 Response: " & action.ToString, Color.Black, False, Color.White, 4, False, Nothing)

                Case CWSL868CommPort.e_WSL868_EVENTS.RAISED_EXCEPTIONS
                    TraceLogger.TraceLogMessage(Now, WSL868Interface.serialPort.PortName, "WSL868 Response: " & action.ToString, Color.Black, False, Color.White, 4, False, Nothing)

                Case CWSL868CommPort.e_WSL868_EVENTS.RAISED_UserMessage
                    TraceLogger.TraceLogMessage(Now, WSL868Interface.serialPort.PortName, "WSL868 Response: " & action.ToString, Color.Black, False, Color.White, 5, False, Nothing)

                ' A status reply completes a transmit only when Request is TX16_QUEUED; any other
                ' Request value is left untouched.
                Case CWSL868CommPort.e_WSL868_EVENTS.RCV_STATUS

                    If stInterfaceInfo.Request = CInterfaces.e_INTERFACE_REQUEST.TX16_QUEUED Then
                        stInterfaceInfo.Request = CInterfaces.e_INTERFACE_REQUEST.TX16_DONE
                    End If

                Case CWSL868CommPort.e_WSL868_EVENTS.LOCAL_AT_RESP

                ' An RSSI reply is delivered undecoded, with Response set to RX_RSSI_BUFFER. The
                ' address, RSSI and LQI fields are zeroed, and the channel is the empty one
                ' created at the start.
                Case CWSL868CommPort.e_WSL868_EVENTS.RCV_RSSI

                    ' ********** REFER THIS PART OF CODE TO ONEXCHANGEEVENT ************** '

                    stInterfaceInfo.stPackage.RFdata = rxPkt.buffer
                    stInterfaceInfo.Response = CInterfaces.e_INTERFACE_REQUEST.RX_RSSI_BUFFER
                    stInterfaceInfo.stPackage.u16Addr = 0
                    stInterfaceInfo.stPackage.RSSI = 0
                    stInterfaceInfo.stPackage.LQI = 0
                    RaiseEvent onRxDataPacket(channel, stInterfaceInfo, msgstring)


                Case CWSL868CommPort.e_WSL868_EVENTS.RCV_RX

                    ' In sniffer mode (IsSniffer = 1), frames are only dumped to the trace.
                    ' Nothing is decoded, counted or raised, and stInterfaceInfo keeps its
                    ' previous package.
                    If WSL868Interface.IsSniffer = 1 Then
                        TraceMRFIframe(rxPkt.buffer)
                    Else

                        stInterfaceInfo.stPackage.RFdata = rxPkt.buffer

                        ' ********** REFER THE FOLLOWING PART OF CODE TO ONEXCHANGEEVENT ************** '
                        boResponseResult = stTMTC.TMTC_BuildSwitch(stInterfaceInfo.stPackage, CInterfaces.t_INTERFACE_PORT.WSL868, CInterfaces.t_INTERFACE_MODE.MODE_RX, channel)

                        ' ********** NOTE: THE APIframe CAN BE INSERTED IN THE eCHANNEL or t_ETH_DATA STRUCTURE IN THE 'TraceTMTC_PACKET PROCEDURE
                        channel.stAPIframe.RSSI = rxPkt.RSSI
                        ' Link quality goes into the channel's API frame so that subscribers of
                        ' onRxDataPacket receive it with the decoded packet.
                        channel.stAPIframe.LQI = rxPkt.LQI
                        ' RSSI and LQI are put in the Custom t_CommandInterfaceHandler Structure of this module !!!
                        m_LastRSSI = rxPkt.RSSI
                        ' m_LastRSSI and m_LastLQI are set before the decode result is checked, so
                        ' even a frame that later fails to decode updates them.
                        m_LastLQI = rxPkt.LQI


                        ' A failed decode is counted and reported, then the sub exits without
                        ' touching Response, just as in the RS232 handler.
                        If boResponseResult = False Then
                            msgstring = "WSL868 Received Bad TMTC"
                            TraceLogger.TraceLogMessage(Now, Me.CommPortName, msgstring, Color.Black, False, Color.White, 0, False, Nothing)
                            m_stTMTCPacketCounter.NumPacketReceivedBadTMTC = m_stTMTCPacketCounter.NumPacketReceivedBadTMTC + 1
                            RaiseEvent onPacketStatisticEvent(m_stTMTCPacketCounter)
                            Exit Sub
                        Else
                            stInterfaceInfo.stPackage.u16Addr = 0
                            stInterfaceInfo.stPackage.RFdata = rxPkt.buffer
                            stInterfaceInfo.stPackage.RSSI = rxPkt.RSSI
                            stInterfaceInfo.stPackage.LQI = rxPkt.LQI
                            m_LastRSSI = rxPkt.RSSI
                            m_LastLQI = rxPkt.LQI

                            TraceLogTMTCPacket(channel, stInterfaceInfo.stPackage.RFdata, 0, stInterfaceInfo.stPackage.RSSI, stInterfaceInfo.stPackage.LQI)

                            ' TM_INIT, TM_MIDDLE and TM_END mark pieces of a multi-part telemetry
                            ' packet. These pieces are held back, and only the assembled whole is
                            ' delivered.
                            If channel.TMTC_Command = CTMTC.e_TMTC_COMMAND_ID.TM_END Or _
                               channel.TMTC_Command = CTMTC.e_TMTC_COMMAND_ID.TM_MIDDLE Or _
                                channel.TMTC_Command = CTMTC.e_TMTC_COMMAND_ID.TM_INIT Then

                                ' ******************* DO NOTHING TILL THE TOTAL MUL-PACK IS RECEIVED ******************* '
                                ' ******************* THEN ANALYZE IT ******************* '

                                If channel.TMTC_Command = CTMTC.e_TMTC_COMMAND_ID.TM_INIT Then

                                    ' An accumulator is created only on TM_INIT and only when none
                                    ' is active. A MIDDLE or END piece that arrives with no
                                    ' accumulator is dropped silently, because the block at 270 is
                                    ' skipped and the sub exits. An INIT that arrives while one is
                                    ' active is added to the existing accumulator.
                                    If IsNothing(cMulti) Then
                                        cMulti = New CMultiPack
                                        cMulti.SN = ""
                                    End If

                                ElseIf channel.TMTC_Command = CTMTC.e_TMTC_COMMAND_ID.TM_MIDDLE Then
                                    ' MIDDLE PACKET ADDING PROCEDURE
                                Else
                                    ' END PACKET PROCEDURE ADDING
                                End If

                                If Not IsNothing(cMulti) Then
                                    cMulti.AddPkt(channel.TMTC_Command, stInterfaceInfo.stPackage.RFdata)
                                    ' VB's And evaluates both IsComplete and NotInError. Only a
                                    ' complete, error-free set goes on, and an incomplete or
                                    ' erroneous one stays in cMulti until a later piece completes
                                    ' it.
                                    If cMulti.IsComplete And cMulti.NotInError Then
                                        Dim NumElements As Integer
                                        ' ******************* SOURCE PROCEDURE (RETURN THE CONSOLIDATED PACKET) ******************* '
                                        channel.TMTC_Command = CTMTC.e_TMTC_COMMAND_ID.TM
                                        ' The assembled packet is traced and delivered as a plain
                                        ' TM, so subscribers never see the INIT, MIDDLE or END
                                        ' labels on the combined data.
                                        TraceLogTMTCPacket(channel, cMulti.TotalArray, 0, stInterfaceInfo.stPackage.RSSI, stInterfaceInfo.stPackage.LQI)

                                        ' stPackage.RFdata is replaced by the concatenated
                                        ' TotalArray, so handlers of onRxDataPacket read the whole
                                        ' payload, not just the last piece.
                                        stInterfaceInfo.stPackage.RFdata = cMulti.TotalArray
                                        stInterfaceInfo.stChannel.TMTC_Command = CTMTC.e_TMTC_COMMAND_ID.TM

                                        If IsNothing(cMulti.TotalArray) Then
                                            NumElements = 0
                                        Else
                                            NumElements = cMulti.TotalArray.Length
                                        End If

                                        ' A queued receive is answered only by the complete
                                        ' packet, never by a single piece.
                                        If stInterfaceInfo.Response = e_INTERFACE_REQUEST.RX_QUEUED Then
                                            stInterfaceInfo.Response = e_INTERFACE_REQUEST.RX_DONE
                                        End If

                                        RaiseEvent onRxDataPacket(channel, stInterfaceInfo, msgstring)
                                        RaiseEvent onPacketStatisticEvent(m_stTMTCPacketCounter)
                                        ' Clearing cMulti after delivery lets the next TM_INIT
                                        ' start a new accumulator.
                                        cMulti = Nothing
                                    End If
                                    ' Every multi-part piece exits here, whether or not it
                                    ' completed a packet, so it never falls into the single-packet
                                    ' branch below.
                                    Exit Sub
                                End If
                            Else
                                ' ******************* NORMALLY MONO PACK ******************** '
                                If stInterfaceInfo.Response = CInterfaces.e_INTERFACE_REQUEST.RX_QUEUED Then
                                    stInterfaceInfo.Response = CInterfaces.e_INTERFACE_REQUEST.RX_DONE
                                End If
                                RaiseEvent onRxDataPacket(channel, stInterfaceInfo, msgstring)
                                RaiseEvent onPacketStatisticEvent(m_stTMTCPacketCounter)

                            End If
                        End If
                    End If

                ' M-Bus frames are passed on raw, without a TMTC decode and with an empty channel.
                ' Only RFdata is replaced, and the other stPackage fields and Response keep their
                ' previous values.
                Case CWSL868CommPort.e_WSL868_EVENTS.RCV_MBUS
                    stInterfaceInfo.stPackage.RFdata = rxPkt.buffer
                    RaiseEvent onRxDataPacket(channel, stInterfaceInfo, msgstring)

                Case CWSL868CommPort.e_WSL868_EVENTS.REMOTE_AT_RESP

            End Select

        Catch ex As Exception
            TraceLogger.TraceException(ex, True)
        End Try
    End Sub



    ''' <summary>
    ''' Closes the active interface and records the outcome in m_CurrentConnectionStatus. It returns
    ''' True for every known interface, even when the close failed, so callers must read the status
    ''' to tell. It returns False only for an interface value not listed.
    ''' </summary>
    Public Function CloseConnection() As Boolean
        Dim boOpResult As Boolean = False

        ' ******************* CASE BY CASE ******************* '
        Select Case CurrentInterface

                ' ******************* GSM CONNECTION ******************* '
            Case CInterfaces.t_INTERFACE_PORT.GSM

                ' CASE GSM PACKET DATA IS CONNECTED
                If ConnectionStatus = CInterfaces.t_CINTERFACE_CONNECTION_STATUS.GSM_CONNECTED Then
                    boOpResult = GSMInterface.CloseGSMDATAConnection()
                Else
                    boOpResult = GSMInterface.ClosePort()
                End If

                If boOpResult Then
                    m_CurrentConnectionStatus = CInterfaces.t_CINTERFACE_CONNECTION_STATUS.CONNECTION_CLOSED
                Else
                    m_CurrentConnectionStatus = CInterfaces.t_CINTERFACE_CONNECTION_STATUS.GSM_CLOSE_FAILED
                End If
                ' The port is closed a second time in every GSM case. The status was already set
                ' from the first result, so this return value changes nothing that the function
                ' reports.
                boOpResult = GSMInterface.ClosePort()

                ' ******************* RS232 CONNECTION ******************* '
            Case CInterfaces.t_INTERFACE_PORT.RS232

                boOpResult = RS232Interface.ClosePort()
                If boOpResult Then
                    m_CurrentConnectionStatus = CInterfaces.t_CINTERFACE_CONNECTION_STATUS.CONNECTION_CLOSED
                Else
                    m_CurrentConnectionStatus = CInterfaces.t_CINTERFACE_CONNECTION_STATUS.RS232_FAILED
                End If

                ' ******************* WSL868 CONNECTION ******************* '
            Case CInterfaces.t_INTERFACE_PORT.WSL868

                ' The True argument is passed to the WSL868 port's ClosePort, the same argument
                ' the failed-open cleanup in OpenWSL868RS232Interface uses.
                boOpResult = WSL868Interface.ClosePort(True)
                If boOpResult Then
                    m_CurrentConnectionStatus = CInterfaces.t_CINTERFACE_CONNECTION_STATUS.CONNECTION_CLOSED
                Else
                    m_CurrentConnectionStatus = CInterfaces.t_CINTERFACE_CONNECTION_STATUS.WSL868_FAILED
                End If
            Case CInterfaces.t_INTERFACE_PORT.XBEE
                ' XBEE and BITxxRM set CONNECTION_CLOSED or their own close-failed status directly
                ' from the ClosePort result.
                m_CurrentConnectionStatus = If(XBEEInterface.ClosePort(), CInterfaces.t_CINTERFACE_CONNECTION_STATUS.CONNECTION_CLOSED, CInterfaces.t_CINTERFACE_CONNECTION_STATUS.XBEE_CLOSE_FAILED)
            Case CInterfaces.t_INTERFACE_PORT.BITxxRM
                m_CurrentConnectionStatus = If(BITxxRMInterface.ClosePort(), CInterfaces.t_CINTERFACE_CONNECTION_STATUS.CONNECTION_CLOSED, CInterfaces.t_CINTERFACE_CONNECTION_STATUS.BITxxRM_CLOSE_FAILED)
            Case Else
                Return False
        End Select

        Return True


    End Function


    ''' <summary>
    ''' Closes the port without checking the result and always marks the connection closed. Only GSM
    ''' and RS232 are handled; any other interface shows a message box and returns False with the
    ''' status unchanged.
    ''' </summary>
    Public Function ForceClosing() As Boolean

        ' ******************* CASE BY CASE ******************* '
        Select Case CurrentInterface

            Case CInterfaces.t_INTERFACE_PORT.GSM
                GSMInterface.ClosePort()
            Case CInterfaces.t_INTERFACE_PORT.RS232
                RS232Interface.ClosePort()
            Case Else

                System.Windows.Forms.MessageBox.Show("Invalid Interface")
                Return False
        End Select

        m_CurrentConnectionStatus = CInterfaces.t_CINTERFACE_CONNECTION_STATUS.CONNECTION_CLOSED
        Return True

    End Function

    ''' <summary>
    ''' Opens the XBEE serial link in API mode and then reads the PAN ID, channel and source address
    ''' from the device, with a 5000 timeout argument. On success they are stored in CurrentPanID,
    ''' CurrentChannel and SourceAddr.
    ''' </summary>
    Private Function XbeeConnectionOpen() As Boolean

        Dim Channel As Byte
        Dim PanID As UInt16
        Dim SrcAddr As UInt16

        Try
            ' ********* OPEN THE XBEE RS232 INTERFACE ********* 
            If Not OpenXbeeRS232Interface(CInterfaces.t_XBEE_MODE.API_MODE) Then
                ' XBEE_FAILED is set only when the port fails to open. The later failures return
                ' False with the status unchanged and the port left as it is.
                m_CurrentConnectionStatus = CInterfaces.t_CINTERFACE_CONNECTION_STATUS.XBEE_FAILED

                MessageBox.Show("Cannot Open the the Comm Port for a XBEE connection", "XBEE Interface", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Return False
            Else
                ' ********* READ XBEE INFO (SOURCE ADDRESS, PANID, CHANNEL, ......) ********* 
            End If

            If IsNothing(XBEEInterface) Then
                MessageBox.Show("Open a Comm Connection before Proceeds")
                Return False
            End If

            ' PanID, Channel and SrcAddr are filled by the call, and they are copied into the
            ' instance properties only when it reports success.
            If XBEEInterface.XBEE_GetNetworkInfo(PanID, Channel, SrcAddr, 5000) Then
                Me.CurrentPanID = PanID
                Me.CurrentChannel = Channel
                Me.SourceAddr = SrcAddr
            Else
                Windows.Forms.MessageBox.Show("Errors during Reading of XBEE Device network Infos")
                Return False
            End If

            Return True

        Catch ex As Exception
            TraceLogger.TraceException(ex, True)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Opens the connection chosen by CurrentInterface, saves the port name and serial settings to
    ''' the registry, and on failure can show a localized warning. The result comes only from the
    ''' interface-specific open routine.
    ''' </summary>
    Public Function OpenConnection(Optional ByVal boShowErrorMessage As Boolean = True, Optional ByVal boVerbose As Boolean = True) As Boolean

        Dim boOpenConnectionResult As Boolean = False


        ' The port name is saved before any attempt to open, so it is stored even when the open
        ' fails.
        CRegistry.SetValue(CRegistry.ERegistry.SERIAL_PORT, CommPortName)


        ' ******************* CASE BY CASE ******************* '
        Select Case CurrentInterface

                ' ******************* GSM ******************* '
            Case CInterfaces.t_INTERFACE_PORT.GSM
                boOpenConnectionResult = GSMConnectionOpen()


                ' ******************* RS232 ******************* '
            Case CInterfaces.t_INTERFACE_PORT.RS232

                boOpenConnectionResult = RS232ConnectionOpen(boVerbose)

                ' ******************* WSL868 ******************* '
            Case CInterfaces.t_INTERFACE_PORT.WSL868

                boOpenConnectionResult = WSL868ConnectionOpen()

            Case CInterfaces.t_INTERFACE_PORT.XBEE
                boOpenConnectionResult = XbeeConnectionOpen()

            Case CInterfaces.t_INTERFACE_PORT.BITxxRM
                boOpenConnectionResult = BITxxRMConnectionOpen()

            ' Only UNKNOWN returns early, and so skips the settings save below. Any other unlisted
            ' interface value falls through with a result of False.
            Case CInterfaces.t_INTERFACE_PORT.UNKNOWN
                Windows.Forms.MessageBox.Show("Invalid Interface")
                Return False
        End Select


        Dim cRegVal As String = ""
        ' Parity is stored as one letter: Even becomes "E", None "N", Odd "O", Mark "M" and Space
        ' "S". All five Parity values are covered, so the letter is always set.
        Select Case CommParityBit
            Case System.IO.Ports.Parity.Even
                cRegVal = "E"
            Case System.IO.Ports.Parity.None
                cRegVal = "N"
            Case System.IO.Ports.Parity.Odd
                cRegVal = "O"
            Case System.IO.Ports.Parity.Mark
                cRegVal = "M"
            Case System.IO.Ports.Parity.Space
                cRegVal = "S"
        End Select
        CRegistry.SetValue(CRegistry.ERegistry.cRegKeyValNamePARITY_BIT, cRegVal)


        ' Stop bits are stored as text: None becomes "N", One "1", OnePointFive "1.5" and Two "2".
        ' This reuses cRegVal, and all four StopBits values are covered.
        Select Case CommStopBit
            Case System.IO.Ports.StopBits.None
                cRegVal = "N"
            Case System.IO.Ports.StopBits.One
                cRegVal = "1"
            Case System.IO.Ports.StopBits.OnePointFive
                cRegVal = "1.5"
            Case System.IO.Ports.StopBits.Two
                cRegVal = "2"
        End Select
        CRegistry.SetValue(CRegistry.ERegistry.cRegKeyValNameSTOP_BIT, cRegVal)


        ' The baud rate and handshake are saved as their ToString text, whatever the outcome of
        ' the open.
        CRegistry.SetValue(CRegistry.ERegistry.cRegKeyValNameBAUD_RATE, CommBaudRate.ToString)


        CRegistry.SetValue(CRegistry.ERegistry.cRegKeyValNameHANDSHAKE, CommHandshake.ToString)


        If boOpenConnectionResult = False Then

            If boShowErrorMessage = True Then
                Dim myString As String
                ' The message is assembled from ml_string lookups, each given a numeric id and a
                ' default text, with the interface name inserted between the first two parts.
                myString = ml_string(274, "Connessione ") + Me.CurrentInterface.ToString + ml_string(273, " fallita") + vbCrLf
                myString = myString + ml_string(272, "Scollegare la chiavetta e ripetere l'operazione") + vbCrLf
                Windows.Forms.MessageBox.Show(myString, ml_string(277, "Interfaccia ") + Me.CurrentInterface.ToString, MessageBoxButtons.OK, MessageBoxIcon.Warning)
                ' The same text is also traced through ConsoleMessage with boMsgBox False, so the
                ' user sees only one message box.
                Me.ConsoleMessage(myString, False, Nothing)
            End If

        End If
        Return boOpenConnectionResult

    End Function

    ''' <summary>
    ''' Builds a new delegate on every call and invokes ConsoleMessage_Implementation synchronously,
    ''' with the TMTC flag and payload left at their defaults.
    ''' </summary>
    Private Sub ConsoleMessage(ByVal message As String, ByVal boMsgBox As Boolean, Optional ByRef lbl As Label = Nothing)
        ConsoleMessage_Function = New ConsoleMessage_Delegate(AddressOf ConsoleMessage_Implementation)
        ConsoleMessage_Function.Invoke(message, boMsgBox, lbl)
    End Sub


    ''' <summary>
    ''' Writes a message to the trace under the port name and interface name. When given, it also
    ''' shows the message on a label, and it can pop a message box titled with m_strModuleInfo.
    ''' </summary>
    Private Sub ConsoleMessage_Implementation(ByVal message As String, ByVal boMsgBox As Boolean, ByRef lbl As Label, Optional ByVal boIsTMTCPacket As Boolean = False, Optional ByVal au8Payload() As Byte = Nothing)
        If Not IsNothing(lbl) Then
            lbl.Visible = True
            lbl.Text = message
            ' Refresh repaints the label at once, so the text appears before any long operation
            ' that follows.
            lbl.Refresh()
        End If
        TraceLogger.TraceLogMessage(Now, CommPortName & " " & CurrentInterface.ToString, message, Color.Black, False, Color.White, 0, boIsTMTCPacket, au8Payload)

        If boMsgBox Then
            Windows.Forms.MessageBox.Show(message, m_strModuleInfo)
        End If
    End Sub

    ''' <summary>
    ''' Opens the WSL868 port using this instance's stored serial settings, and sets
    ''' WSL868_CONNECTED_IN_USE or WSL868_FAILED. An empty CommPortName returns False with no status
    ''' change and no port object created.
    ''' </summary>
    Public Function OpenWSL868RS232Interface(ByRef wsl868Interface As CWSL868CommPort) As Boolean

        Dim msgstring As String = "OpenWSL868RS232Interface"
        Dim boOpResult As Boolean
        Try
            If CommPortName = "" Then
                Return False
            Else
                boOpResult = OpenWSL868RS232Connection(wsl868Interface, CommPortName, _
                                                       CommBaudRate, CommParityBit, _
                                                       CommDataBits, CommStopBit, _
                                                       CommHandshake, CommReadTimeout)

                If Not boOpResult Then
                    ' A refusal because another connection is open leaves that connection alone.
                    If isOneConnectionAlreadyOpened() Then Return False
                    ' Once the guard passes, OpenWSL868RS232Connection has replaced
                    ' wsl868Interface with a new port object. The close here therefore releases
                    ' that object's port before the status is set to failed.
                    wsl868Interface.ClosePort(True)
                    m_CurrentConnectionStatus = CInterfaces.t_CINTERFACE_CONNECTION_STATUS.WSL868_FAILED
                Else
                    m_CurrentConnectionStatus = CInterfaces.t_CINTERFACE_CONNECTION_STATUS.WSL868_CONNECTED_IN_USE
                End If
                Return boOpResult
            End If
        Catch ex As Exception
            TraceLogger.TraceException(ex, True)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Creates and opens a new WSL868 port object, returned through the ByRef argument. It refuses
    ''' to run while any connection is open, and it subscribes to the port's events only when the
    ''' open succeeds.
    ''' </summary>
    Public Function OpenWSL868RS232Connection(ByRef wsl868Interface As CWSL868CommPort, ByVal CommPortName As String, _
                                              ByVal CommBaudrate As Integer, ByVal CommParityBits As System.IO.Ports.Parity, _
                                              ByVal CommDataBits As Integer, ByVal CommStopBits As System.IO.Ports.StopBits, _
                                              ByVal CommHandshake As System.IO.Ports.Handshake, ByVal CommReadTimeout As Integer) As Boolean

        Dim boReturnValue As Boolean

        ' This check runs before anything is created or cleared, so a refused call leaves the
        ' existing port object, the message log and the status untouched.
        If isOneConnectionAlreadyOpened() = True Then Return False

        ' ******************* CLEAR THE MESSAGE LOG BUFFER ******************* '
        CLogManager.m_aMessageLog.Clear()

        ' ******************* OPEN A WSL868 COMM CLASS ******************* '
        wsl868Interface = New CWSL868CommPort(CommPortName, CLogManager.m_aMessageLog, TraceLogger)

        ' ******************* STATUS=CONNECTING ******************* '
        m_CurrentConnectionStatus = CInterfaces.t_CINTERFACE_CONNECTION_STATUS.BITxxRM_CONNECTING

        ' ******************* OPEN COMM PORT ******************* '
        boReturnValue = wsl868Interface.OpenPort(CommPortName, CommBaudrate, CommParityBits, CommDataBits, CommStopBits, CommHandshake, CommReadTimeout, False)

        If boReturnValue Then

            ' ******************* CONNECTION OK ******************* '
            ' ******************* CREATE EVENT DELEGATION ******************* '
            AddHandler wsl868Interface.WSL868Event, AddressOf onWSL868EventMarshal
            ' Success leaves the status at WSL868_CONNECTING; OpenWSL868RS232Interface then raises
            ' it to WSL868_CONNECTED_IN_USE. The port name is recorded in m_CurrentCommPort only
            ' on this path.
            m_CurrentConnectionStatus = CInterfaces.t_CINTERFACE_CONNECTION_STATUS.WSL868_CONNECTING
            m_CurrentCommPort = CommPortName
        Else

            ' ******************* CONNECTION NOT OK ******************* '
            m_CurrentConnectionStatus = CInterfaces.t_CINTERFACE_CONNECTION_STATUS.WSL868_FAILED
        End If
        Return boReturnValue
    End Function


End Class
