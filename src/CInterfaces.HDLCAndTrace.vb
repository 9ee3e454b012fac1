' Builds byte-stuffed HDLC frames with a CRC, sends one over an RS232 channel and waits for its
' reply, writes TC/TM packets to the trace log as readable lines, and wakes WSL868 devices by
' serial number. SendTmTcPacketToSwitch_WithRetryHDLC calls HDLCBuildFrame, which calls
' HDLCAppendEscaped once for each field, then passes the frame to SendPacketToSwitch and waits.
' After the wait it reads the shared HDLCResponse field and the stInterfaceInfo state. It must
' clear HDLCResponse before sending, so that a Nothing value after the wait means no usable reply.
' Packet counters in m_stTMTCPacketCounter are updated and published through
' onPacketStatisticEvent at each outcome.
Imports System.Runtime.InteropServices
Imports System.Text
Imports System.IO.Ports
Imports System.Net.Sockets
Imports System.Management

Imports SEUTILS

Partial Public Class CInterfaces

#Region "Member "


    'Global Variables

#End Region



    Private Delegate Sub ConsoleMessage_Delegate(ByVal message As String, ByVal boMsgBox As Boolean, ByRef lbl As Label)
    Public Delegate Sub ExecutedNewTCEventHandler(ByVal CurrentTCnumber As Integer)
    Private Delegate Sub OnBITxxRMIFEvent_MarshalDelegate(ByVal action As CBITxxRMCommPort.t_BITxxRMEvents, ByRef rxdata() As Byte, ByRef rxStr As String)

    ''' <summary>
    ''' Appends the first p_ushortLength bytes of p_byteInformation to tcPacket, escaping the start
    ''' flag, the stop flag and the escape byte itself as HDLC_CEO followed by &amp;H5E, &amp;H5F or
    ''' &amp;H5D. Every other byte is copied as is. For example, a source byte equal to
    ''' HDLC_STOP_FLAG adds two bytes, HDLC_CEO and &amp;H5F. tcPacket must already exist, because
    ''' its Length is read before growing. A length larger than the source array throws
    ''' IndexOutOfRangeException.
    ''' </summary>
    Private Sub HDLCAppendEscaped(ByVal p_byteInformation() As Byte, ByVal p_ushortLength As UInt16, ByRef tcPacket() As Byte)

        Dim n As Integer

        ' A Nothing source appends nothing and leaves tcPacket unchanged.
        If IsNothing(p_byteInformation) Then
            Exit Sub
        End If
        For n = 0 To p_ushortLength - 1
            If (p_byteInformation(n) = HDLC_START_FLAG) Then
                ' ReDim to an upper bound of Length + 1 grows the array by two slots, one for the
                ' escape byte and one for the substitute code.
                ReDim Preserve tcPacket(tcPacket.Length + 1)
                tcPacket(tcPacket.Length - 2) = HDLC_CEO 'Absolute Char
                tcPacket(tcPacket.Length - 1) = &H5E
            ElseIf p_byteInformation(n) = HDLC_STOP_FLAG Then
                ReDim Preserve tcPacket(tcPacket.Length + 1)
                tcPacket(tcPacket.Length - 2) = HDLC_CEO 'Absolute Char
                tcPacket(tcPacket.Length - 1) = &H5F
            ElseIf p_byteInformation(n) = HDLC_CEO Then
                ReDim Preserve tcPacket(tcPacket.Length + 1)
                tcPacket(tcPacket.Length - 2) = HDLC_CEO 'Absolute Char
                tcPacket(tcPacket.Length - 1) = &H5D
            Else
                ' ReDim to an upper bound of Length grows the array by exactly one slot for the
                ' plain byte.
                ReDim Preserve tcPacket(tcPacket.Length)
                tcPacket(tcPacket.Length - 1) = p_byteInformation(n)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Rebuilds tcPacket as a complete frame: start flag, escaped address (2 bytes), escaped
    ''' control (2 bytes), escaped information field, escaped 16-bit CRC, stop flag. Address and
    ''' control are converted with BitConverter.GetBytes, so their bytes follow the machine's byte
    ''' order (low byte first on little-endian hosts). The CRC is computed over the unescaped bytes,
    ''' and escaping is applied only to what goes into tcPacket. The CRC bytes themselves are
    ''' escaped too.
    ''' </summary>
    Public Sub HDLCBuildFrame(ByVal p_ushortAddress As UInt16, ByRef tcPacket() As Byte, ByVal p_ushortControl As UInt16, ByVal p_byteInformation() As Byte)
        Dim ushortCRC As UInt16 = 0
        ' The same uintCRC32 variable is handed to every crc16 call. ushortCRC is overwritten each
        ' time, so only the value returned by the information-field call is written into the
        ' frame.
        Dim uintCRC32 As UInt32 = &HFFFF

        ' Build TC Packet
        ' FLAG
        ReDim Preserve tcPacket(0)
        ' ReDim Preserve to bound 0 leaves a single slot, whatever tcPacket held before, so the
        ' frame always starts from one byte. A Nothing array is also accepted.
        tcPacket(0) = HDLC_START_FLAG

        ' Address
        ushortCRC = CRC16.crc16(BitConverter.GetBytes(p_ushortAddress), 2, uintCRC32)
        HDLCAppendEscaped(BitConverter.GetBytes(p_ushortAddress), 2, tcPacket)

        ' Control
        ushortCRC = CRC16.crc16(BitConverter.GetBytes(p_ushortControl), 2, uintCRC32)
        HDLCAppendEscaped(BitConverter.GetBytes(p_ushortControl), 2, tcPacket)

        ' Info Field
        Dim Length As UInt32
        ' A Nothing information field is treated as length 0. crc16 then receives Nothing with
        ' length 0, and HDLCAppendEscaped returns without appending anything.
        If (IsNothing(p_byteInformation)) Then
            Length = 0
        Else
            Length = CUInt(p_byteInformation.Length)
        End If
        ushortCRC = CRC16.crc16(p_byteInformation, Length, uintCRC32)
        ' An information field longer than 65535 bytes makes CUShort throw OverflowException.
        HDLCAppendEscaped(p_byteInformation, CUShort(Length), tcPacket)

        ' CRC fields
        HDLCAppendEscaped(System.BitConverter.GetBytes(ushortCRC), 2, tcPacket)
        ' FLAG
        ReDim Preserve tcPacket(tcPacket.Length)
        ' The stop flag is appended unescaped, after the escaped CRC, so it is the frame's last
        ' byte.
        tcPacket(tcPacket.Length - 1) = HDLC_STOP_FLAG
    End Sub

    ''' <summary>
    ''' Sends one HDLC frame on an RS232 channel and waits for a single response. That response is
    ''' returned through HDLCRX, and LastRSSI is set from stInterfaceInfo. The channel's own
    ''' TimeoutMillisec is replaced by a value chosen from TypeSubtype. The result is OK, a send or
    ''' timeout code, TMTC_RECEIVED_BAD_TM_RESPONSE when no response was stored, or GENERIC_ERROR on
    ''' channel, serial-number or exception failures.
    ''' </summary>
    Public Function SendTmTcPacketToSwitch_WithRetryHDLC(ByVal TMTC_Channel As t_CHANNEL, ByVal TypeSubtype As UInt16, ByVal TxData() As Byte, ByRef HDLCRX() As HDLC, Optional ByVal ErrMsgCaption As String = "", Optional ByRef LastRSSI As Integer = 0, Optional ByVal bMulti As Boolean = False) As CTMTC.e_TMTC_ERRORCODES
        Dim TCPacket() As Byte = Nothing

        Dim MyTimeoutValue As Integer = TMTC_Channel.TimeoutMillisec
        Dim TMTCChannelTX As t_CHANNEL
        Dim DisableTimeout As Boolean = TMTC_Channel.DisableTimeout
        Dim ResponsePacket As Boolean = True
        Dim ResponsePacketWaitingPayload As Boolean = False
        Dim ErrMsg As String = ""
        Dim retCode As CTMTC.e_TMTC_ERRORCODES = CTMTC.e_TMTC_ERRORCODES.OK
        Dim MyWaitEvent As e_INTERFACE_REQUEST

        TMTCChannelTX = New t_CHANNEL
        Dim SerialNumber As UInt32 = 0

        Try

            TraceLogger.TraceLogMessage(Now, "APPL ", "Action: Send HDLCTX Wait HDLCRX", Color.Gray, True, Color.White, 1)
            ResponsePacket = True
            ResponsePacketWaitingPayload = False
            stInterfaceInfo.boStopWaiting = False
            Dim bPowerUpFunction As Boolean = False
            ' The timeout defaults to 5000 ms. Only type/subtype 259 (35000 ms), &H1001 (40000 ms)
            ' and &H1000 (10000 ms, or 5000 ms for the DROP case below) change it.
            MyTimeoutValue = 5000

            If TypeSubtype = 259 Then
                MyTimeoutValue = 35000

            ElseIf TypeSubtype = &H1001 Then
                MyTimeoutValue = 40000
            ElseIf TypeSubtype = &H1000 Then
                MyTimeoutValue = 10000
            End If

            ' Any port other than RS232 is rejected before any shared state beyond boStopWaiting
            ' is touched.
            If TMTC_Channel.Port <> t_INTERFACE_PORT.RS232 Then
                Return CTMTC.e_TMTC_ERRORCODES.TMTC_INVALID_TMTC_CHANNEL_PORT
            End If

            ' stInterfaceInfo.Response is set to RX_QUEUED before sending, and the wait below
            ' looks for RX_DONE.
            stInterfaceInfo.Response = e_INTERFACE_REQUEST.RX_QUEUED
            MyWaitEvent = e_INTERFACE_REQUEST.RX_DONE

            Debug.Print(Now.TimeOfDay.ToString & " SendTmTcPacketToSwitch_WithRetryHDLC: Tipo " & CTMTC.ConvertTypeSubTypeToString(TypeSubtype))

            Debug.Print(Now.TimeOfDay.ToString & " SendTmTcPacketToSwitch_WithRetryHDLC: aspetto Seriale RX")

            ResponsePacket = True
            ' The frame is always addressed to HDLC_BROADCAST_ADDRESS, whatever DestNodeId the
            ' caller set.
            TMTC_Channel.DestNodeId = HDLC_BROADCAST_ADDRESS

            'Devo usare il DstNodeId in myTMTC_Channel
            HDLCBuildFrame(TMTC_Channel.DestNodeId, TCPacket, TypeSubtype, TxData)
            ' HDLCResponse is cleared before sending, so a Nothing value after the wait is
            ' reported as a bad response instead of reusing an earlier reply.
            HDLCResponse = Nothing

            ' With no escaped bytes in address or control, frame bytes 5 to 8 are the first four
            ' information bytes. For &H1000 with the text DROP there, the timeout goes back to
            ' 5000 ms.
            If Not IsNothing(TCPacket) AndAlso TCPacket.Length > 8 _
                    AndAlso TypeSubtype = &H1000 AndAlso Chr(TCPacket(5)) & Chr(TCPacket(6)) & Chr(TCPacket(7)) & Chr(TCPacket(8)) = "DROP" Then
                'Caso speciale in cui uso il PowerDown per Drop della catena
                MyTimeoutValue = 5000
                bPowerUpFunction = True
            End If

            ' If the switch layer refuses the frame, the not-sent counter is published and
            ' boStopWaiting is set before returning.
            If Not SendPacketToSwitch(TMTC_Channel, TCPacket, 0) Then
                m_stTMTCPacketCounter.NumTCNotSentToSwicthLayer += 1
                RaiseEvent onPacketStatisticEvent(m_stTMTCPacketCounter)
                stInterfaceInfo.boStopWaiting = True
                Return CTMTC.e_TMTC_ERRORCODES.TMTC_CANNOT_SEND_TC
            End If


            m_stTMTCPacketCounter.NumTCsend += 1
            RaiseEvent onPacketStatisticEvent(m_stTMTCPacketCounter)


            Do

                ' A False result from the wait is treated as a timeout. boStopWaiting is set and
                ' the timeout counter is published.
                If Not WaitTMTCPacketResponse_IsTimeoutExpiredHDLC(MyWaitEvent, MyTimeoutValue, DisableTimeout, ResponsePacket, bMulti) Then
                    stInterfaceInfo.boStopWaiting = True
                    m_stTMTCPacketCounter.NumOfExitFromTimeout += 1
                    RaiseEvent onPacketStatisticEvent(m_stTMTCPacketCounter)
                    Return CTMTC.e_TMTC_ERRORCODES.TMTC_TM_NOT_RECEIVED
                End If


                ' After a response arrives, Response is moved to RX64_QUEUED and ResponsePacket is
                ' cleared before the reply is processed.
                stInterfaceInfo.Response = e_INTERFACE_REQUEST.RX64_QUEUED

                ResponsePacket = False
                Application.DoEvents()

                TraceLogger.TraceLogMessage(Now, "APPL ", "Received TMTC Packet", Color.Lime, True, Color.Maroon, 1)
                m_stTMTCPacketCounter.NumTMreveived += 1
                RaiseEvent onPacketStatisticEvent(m_stTMTCPacketCounter)

                If Not IsNothing(HDLCResponse) Then
                    ' Only the first element of HDLCResponse is used. Its raw bytes are passed to
                    ' BuildUpChannel, and any non-OK result becomes GENERIC_ERROR after the cursor
                    ' is reset.
                    retCode = BuildUpChannel(TMTC_Channel, stInterfaceInfo, TMTCChannelTX, ErrMsg, HDLCResponse(0).raw)
                    If retCode <> CTMTC.e_TMTC_ERRORCODES.OK Then
                        Cursor.Current = Cursors.Default
                        Return CTMTC.e_TMTC_ERRORCODES.GENERIC_ERROR
                    End If

                    If bMulti = True Then
                        If HDLCResponse(0).ushortLenInfo = 4 Then
                            ' In multi mode, a 4-byte information field is read as a serial number
                            ' from raw bytes 4 to 7. 0 is accepted, and so is any value from 771
                            ' to 921. For example, 800 passes while 500 or 1000 returns
                            ' GENERIC_ERROR.
                            SerialNumber = CUtils.ConvertBytesToUint32(HDLCResponse(0).raw(7), HDLCResponse(0).raw(6), HDLCResponse(0).raw(5), HDLCResponse(0).raw(4))
                            If SerialNumber > 0 AndAlso (SerialNumber < 771 Or SerialNumber > 921) Then
                                Return CTMTC.e_TMTC_ERRORCODES.GENERIC_ERROR
                            End If

                        End If
                    End If

                Else
                    Return CTMTC.e_TMTC_ERRORCODES.TMTC_RECEIVED_BAD_TM_RESPONSE
                End If

                ' HDLCRX receives the whole response array, not only its first element.
                HDLCRX = HDLCResponse

                ' The flag is set to True unconditionally, so the loop ends after the first
                ' response and the valid-received counter is incremented.
                ResponsePacketWaitingPayload = True

                If ResponsePacketWaitingPayload = False Then
                    m_stTMTCPacketCounter.NumPacketNotUsed += 1
                    m_stTMTCPacketCounter.NumPacketInvalidDuringWait += 1
                    RaiseEvent onPacketStatisticEvent(m_stTMTCPacketCounter)

                Else
                    m_stTMTCPacketCounter.NumTMvalidReceived += 1
                    RaiseEvent onPacketStatisticEvent(m_stTMTCPacketCounter)


                End If
            Loop Until ResponsePacketWaitingPayload = True

            ' RSSI is taken from stInterfaceInfo.stPackage, not from the HDLC response.
            LastRSSI = stInterfaceInfo.stPackage.RSSI
            TraceLogger.TraceLogMessage(Now, "APPL ", "End Action: Send TC Wait TM", Color.Gray, True, Color.White, 1)
            Return CTMTC.e_TMTC_ERRORCODES.OK

        Catch ex As Exception
            ' Any exception is traced without being rethrown and becomes GENERIC_ERROR. Counters
            ' already published stay as they are.
            TraceLogger.TraceException(ex, False)
            Return CTMTC.e_TMTC_ERRORCODES.GENERIC_ERROR
        End Try
    End Function
    ''' <summary>
    ''' Writes a TC or TM packet to the trace log as a header line followed by hex data lines, and
    ''' returns True. It returns False for a Nothing packet, for a length byte pointing outside the
    ''' array, or when an exception is caught. Byte 0 selects the kind of packet. Bytes 1–2 are a
    ''' counter, byte 3 a length, bytes 4–5 and 6–7 destination and source ids, and byte 8 the TC
    ''' code. The byte at index length − 1 is shown as the CRC.
    ''' </summary>
    Public Function TraceLogTMTCPacket(ByVal TMTC_Channel As t_CHANNEL, ByVal TMTCPacket() As Byte, ByVal BroadCastOptions As Byte, Optional ByVal RSSI As Integer = 0, Optional ByVal LQI As Integer = 0) As Boolean
        Dim TMTCTypeString As String
        Dim iIndex As Integer
        Dim LastTMTC As String
        Dim ModeString As String = "Unknown"
        Dim DataString() As String = Nothing
        Dim NumCharOnLine As Integer = 32
        Dim PcId, Len, Crc, PcDestId, PcSrcId, TC, TimeStamp, Counter, MCC, TmInfo As String

        Try
            ' When neither on-screen logging nor file logging is enabled, nothing is parsed and
            ' True is returned.
            If TraceLogger.EnableLogging = False And TraceLogger.LogOnFile = False Then
                Return True
            End If


            If IsNothing(TMTCPacket) Then
                LastTMTC = "TMTCPacket is nothing"
                TraceLogger.TraceLogMessage(Now, "APPL", LastTMTC, Color.Black, False, Color.White, 3)
                Return False
            End If

            If TMTCPacket(0) = CTMTC.e_TMTC_COMMAND_ID.TC Then
                TMTCTypeString = "TC"
            ElseIf TMTCPacket(0) = CTMTC.e_TMTC_COMMAND_ID.TM Then
                TMTCTypeString = "TM"
            ElseIf TMTCPacket(0) = CTMTC.e_TMTC_COMMAND_ID.TM_INIT Then
                TMTCTypeString = "TM-INIT"
            ElseIf TMTCPacket(0) = CTMTC.e_TMTC_COMMAND_ID.TM_MIDDLE Then
                TMTCTypeString = "TM-MIDDLE"
            ElseIf TMTCPacket(0) = CTMTC.e_TMTC_COMMAND_ID.TM_END Then
                TMTCTypeString = "TM-END"
            Else
                ' A byte 0 that matches none of the TC/TM ids is logged as a plain hex dump of the
                ' whole packet, NumCharOnLine per line. This counts as success.
                TMTCTypeString = "RAW: "
                DataString = SEUTILS.CUtils.ByteArrayToHexStrings(TMTCPacket, 0, TMTCPacket.Length - 1, NumCharOnLine, False)
                If Not IsNothing(DataString) Then
                    For iIndex = 0 To DataString.Length - 1
                        TraceLogger.TraceLogMessage(Now, "APPL", TMTCTypeString & DataString(iIndex), Color.Black, True, Color.Red, 1)
                    Next
                End If
                Return True
            End If

            ' ConvertBytesToUint16 receives the higher-index byte first (2 then 1, and likewise
            ' 5/4, 7/6 and 17/16).
            PcId = "0x" & SEUTILS.CUtils.ConvertBytesToUint16(TMTCPacket(2), TMTCPacket(1)).ToString("X4")
            Len = "0x" & TMTCPacket(3).ToString("X2")
            Try
                ' The CRC sits at index length − 1. With a length byte of 20 it is read from index
                ' 19. A length beyond the array is caught here and returns False. A length of 0
                ' reads index −1 and is also caught.
                Crc = "0x" & TMTCPacket(TMTCPacket(3) - 1).ToString("X2")
            Catch ex As Exception
                Return False
            End Try
            PcDestId = "0x" & SEUTILS.CUtils.ConvertBytesToUint16(TMTCPacket(5), TMTCPacket(4)).ToString("X4")
            PcSrcId = "0x" & SEUTILS.CUtils.ConvertBytesToUint16(TMTCPacket(7), TMTCPacket(6)).ToString("X4")
            TC = "0x" & TMTCPacket(8).ToString("X2")


            ' The TC and TM branches build the same mode text from port and mode. The WSL868
            ' receive text also carries the RSSI and LQI arguments. A non-zero BroadCastOptions
            ' value is appended in hex.
            If TMTCPacket(0) = CTMTC.e_TMTC_COMMAND_ID.TC Then

                If TMTC_Channel.Port = t_INTERFACE_PORT.GSM Then
                    If TMTC_Channel.Mode = t_INTERFACE_MODE.MODE_TX Then
                        ModeString = " GSM TX 0x" & TMTC_Channel.NextHopNodeId.ToString("X4")
                    ElseIf TMTC_Channel.Mode = t_INTERFACE_MODE.MODE_RX Then
                        ModeString = " GSM RX 0x" & TMTC_Channel.NextHopNodeId.ToString("X4")
                    Else
                        ModeString = " GSM  ????"
                    End If

                ElseIf TMTC_Channel.Port = t_INTERFACE_PORT.RS232 Then
                    If TMTC_Channel.Mode = t_INTERFACE_MODE.MODE_TX Then
                        ModeString = " RS232 TX 0x" & TMTC_Channel.NextHopNodeId.ToString("X4")
                    ElseIf TMTC_Channel.Mode = t_INTERFACE_MODE.MODE_RX Then
                        ModeString = " RS232 RX 0x" & TMTC_Channel.NextHopNodeId.ToString("X4")
                    Else
                        ModeString = " RS232 ????"
                    End If
                ElseIf TMTC_Channel.Port = t_INTERFACE_PORT.WSL868 Then
                    If TMTC_Channel.Mode = t_INTERFACE_MODE.MODE_TX Then
                        ModeString = " WSL868 TX 0x" & TMTC_Channel.NextHopNodeId.ToString("X4")
                    ElseIf TMTC_Channel.Mode = t_INTERFACE_MODE.MODE_RX Then
                        ModeString = " WSL868 RX 0x" & TMTC_Channel.NextHopNodeId.ToString("X4")
                        ModeString = ModeString & " RSSI = " & RSSI.ToString & ", LQI = " & LQI.ToString
                    Else
                        ModeString = " WSL868 ????"
                    End If
                Else
                    ModeString = " UNKNOWN PORT"
                End If
                If BroadCastOptions > 0 Then
                    ModeString = ModeString & " BroadCast " & BroadCastOptions.ToString("X2")
                End If

                LastTMTC = "( " & TMTCPacket.Length.ToString & " Bytes) " & TMTCTypeString & " " & TC & " (" & PcDestId & "," & PcSrcId & "," & ModeString & ")"
                LastTMTC = LastTMTC & " Len= " & Len & ", Cntr= " & PcId & ", Crc= " & Crc & " =>"

                ' TC data runs from index 9 through length − 2. With a length byte of 20, that
                ' covers bytes 9 to 18, just before the CRC at 19.
                DataString = SEUTILS.CUtils.ByteArrayToHexStrings(TMTCPacket, 9, TMTCPacket(3) - 2, NumCharOnLine, False)
                ' Without ConologicSort, data lines are written last to first and the header comes
                ' after them. With it, the header comes first and the data lines follow in order.
                ' Each line is prefixed with its index times NumCharOnLine.
                If TraceLogger.ConologicSort = False Then
                    If Not IsNothing(DataString) Then

                        For iIndex = DataString.Length - 1 To 0 Step -1
                            TraceLogger.TraceLogMessage(Now, "APPL", (iIndex * NumCharOnLine).ToString("00") & "                Data= " & DataString(iIndex), Color.Black, True, Color.LightSkyBlue, 1)
                        Next
                    End If

                    TraceLogger.TraceLogMessage(Now, "APPL", LastTMTC, Color.Black, True, Color.LightSkyBlue, 1)
                Else
                    TraceLogger.TraceLogMessage(Now, "APPL", LastTMTC, Color.Black, True, Color.LightSkyBlue, 1)
                    If Not IsNothing(DataString) Then
                        For iIndex = 0 To DataString.Length - 1
                            TraceLogger.TraceLogMessage(Now, "APPL", (iIndex * NumCharOnLine).ToString("00") & "                Data= " & DataString(iIndex), Color.Black, True, Color.LightSkyBlue, 1)
                        Next
                    End If
                End If
            Else

                If TMTC_Channel.Port = t_INTERFACE_PORT.GSM Then
                    If TMTC_Channel.Mode = t_INTERFACE_MODE.MODE_TX Then
                        ModeString = " GSM TX 0x" & TMTC_Channel.NextHopNodeId.ToString("X4")
                    ElseIf TMTC_Channel.Mode = t_INTERFACE_MODE.MODE_RX Then
                        ModeString = " GSM RX 0x" & TMTC_Channel.NextHopNodeId.ToString("X4")
                    Else
                        ModeString = " GSM ?? 0x" & TMTC_Channel.NextHopNodeId.ToString("X4")
                    End If

                ElseIf TMTC_Channel.Port = t_INTERFACE_PORT.RS232 Then
                    If TMTC_Channel.Mode = t_INTERFACE_MODE.MODE_TX Then
                        ModeString = " RS232 TX 0x" & TMTC_Channel.NextHopNodeId.ToString("X4")
                    ElseIf TMTC_Channel.Mode = t_INTERFACE_MODE.MODE_RX Then
                        ModeString = " RS232 RX 0x" & TMTC_Channel.NextHopNodeId.ToString("X4")
                    Else
                        ModeString = " RS232 ?? 0x" & TMTC_Channel.NextHopNodeId.ToString("X4")
                    End If
                ElseIf TMTC_Channel.Port = t_INTERFACE_PORT.WSL868 Then
                    If TMTC_Channel.Mode = t_INTERFACE_MODE.MODE_TX Then
                        ModeString = " WSL868 TX 0x" & TMTC_Channel.NextHopNodeId.ToString("X4")
                    ElseIf TMTC_Channel.Mode = t_INTERFACE_MODE.MODE_RX Then
                        ModeString = " WSL868 RX 0x" & TMTC_Channel.NextHopNodeId.ToString("X4")
                        ModeString = ModeString & " RSSI = " & RSSI.ToString & ", LQI = " & LQI.ToString
                    Else
                        ModeString = " WSL868 ?? 0x" & TMTC_Channel.NextHopNodeId.ToString("X4")
                    End If
                Else
                    ModeString = " UNKNOWN ????"
                End If
                If BroadCastOptions > 0 Then
                    ModeString = ModeString & " BroadCast " & BroadCastOptions.ToString("X2")
                End If

                ' The TM information block starts at byte 9. Byte 9 is a year offset added to
                ' 2000, bytes 11 and 10 are printed before it, and bytes 12–14 are printed as
                ' hh:mm:ss. Byte 15 is shown as the TC counter and bytes 16–17 as Cntr.
                TimeStamp = TMTCPacket(11).ToString("00") & "/" & TMTCPacket(10).ToString("00") & "/" & (2000 + TMTCPacket(9)).ToString
                TimeStamp = TimeStamp & " " & TMTCPacket(12).ToString("00") & ":" & TMTCPacket(13).ToString("00") & ":" & TMTCPacket(14).ToString("00")
                Counter = "0x" & TMTCPacket(15).ToString("X2")
                MCC = "0x" & SEUTILS.CUtils.ConvertBytesToUint16(TMTCPacket(17), TMTCPacket(16)).ToString("X4")
                ' TM data starts at index 18 and runs through length − 2. The last argument is
                ' True only when the channel's TMTC_Command is TM.
                DataString = SEUTILS.CUtils.ByteArrayToHexStrings(TMTCPacket, 18, TMTCPacket(3) - 2, NumCharOnLine, TMTC_Channel.TMTC_Command = CTMTC.e_TMTC_COMMAND_ID.TM)

                LastTMTC = "( " & TMTCPacket.Length.ToString("00") & " Bytes) " & TMTCTypeString & " " & TC & " (" & PcDestId & "," & PcSrcId & "," & ModeString & ")"
                LastTMTC = LastTMTC & " Len= " & Len & ", Cntr= " & PcId & ", Crc= " & Crc & " =>"
                TmInfo = "                    TM_Info: (" & TimeStamp & ",  TC=" & Counter & ", Cntr= " & MCC & ")"

                ' Reverse order puts the data lines first, then TmInfo, then the header.
                ' Chronological order writes the header, then TmInfo, then the data.
                If TraceLogger.ConologicSort = False Then
                    If Not IsNothing(DataString) Then

                        For iIndex = DataString.Length - 1 To 0 Step -1
                            TraceLogger.TraceLogMessage(Now, "APPL", (iIndex * NumCharOnLine).ToString("00") & "                 Data= " & DataString(iIndex), Color.Black, True, Color.LightGreen, 1)
                        Next
                    End If
                    TraceLogger.TraceLogMessage(Now, "APPL", TmInfo, Color.Black, True, Color.LightGreen, 1)
                    TraceLogger.TraceLogMessage(Now, "APPL", LastTMTC, Color.Black, True, Color.LightGreen, 1)
                Else

                    Dim MyColor As Color = Color.LightGreen

                    ' The colour is taken from the channel's TMTC_Command, not from packet byte 0.
                    ' Yellow marks TM_INIT, light coral TM_END and beige TM_MIDDLE, and anything
                    ' else stays light green.
                    Select Case TMTC_Channel.TMTC_Command

                        Case CTMTC.e_TMTC_COMMAND_ID.TM_INIT
                            MyColor = Color.Yellow
                        Case CTMTC.e_TMTC_COMMAND_ID.TM_END
                            MyColor = Color.LightCoral
                        Case CTMTC.e_TMTC_COMMAND_ID.TM_MIDDLE
                            MyColor = Color.Beige

                    End Select
                    TraceLogger.TraceLogMessage(Now, "APPL", LastTMTC, Color.Black, True, MyColor, 1)
                    TraceLogger.TraceLogMessage(Now, "APPL", TmInfo, Color.Black, True, MyColor, 1)

                    If Not IsNothing(DataString) Then
                        For iIndex = 0 To DataString.Length - 1
                            TraceLogger.TraceLogMessage(Now, "APPL", (iIndex * NumCharOnLine).ToString("00") & "                 Data= " & DataString(iIndex), Color.Black, True, MyColor, 1)
                        Next
                    End If
                End If

            End If


            Return True
        Catch ex As Exception
            ' A packet shorter than the indices read above, such as a TM under 18 bytes, throws
            ' IndexOutOfRangeException. The exception is traced here and the method returns False.
            TraceLogger.TraceException(ex, True)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Wakes the listed devices through the WSL868 dongle by serial number and returns True only
    ''' when Execute_WakeUpFromWOR reports success. Progress and the failure code go to
    ''' ConsoleMessage, and a MessageBox is shown for an unsupported interface or an unreadable
    ''' wakeup time.
    ''' </summary>
    Public Function Execute_WakeUpFromSerialNumbers(SerialNumbers As List(Of String), ByVal RadioPowerLevel As Byte, ByVal ResponsePowerLevel As Byte, Optional ByVal wls868NIDseed As Integer = 0) As Boolean
        Dim rv As Boolean = False

        Dim retCode As CTMTC.e_TMTC_ERRORCODES
        Dim CurrentDevice868 As New CDevice868

        Dim TCArg As CDevice868.st_TC_WAKEUP_FROM_WOR = Nothing
        Dim TMArg As CDevice868.st_TM_WAKEUP_FROM_WOR = Nothing
        If CurrentInterface <> t_INTERFACE_PORT.WSL868 Then
            MessageBox.Show("L'interfaccia selezionata non supporta il comando di Wakeup")
            Return False
        End If

        ' The command uses serial-number synchronised delay mode and asks for TM_LOST_ACTIONS
        ' replies at ResponsePowerLevel. Tamper protection and the building-password write are
        ' disabled, and the quick delay between devices is used.
        TCArg.WakeUpMode = CDevice868.e_TC_WAKEUP_FROM_WOR_TYPE.USE_SYNCH_DELAY_SN
        TCArg.SerialNumbers = SerialNumbers
        TCArg.ResponseRadioPL = ResponsePowerLevel

        TCArg.Options.boActivateTamperProtection = False
        TCArg.Options.boWriteBuildingPassword = False
        TCArg.Options.au8BuildingPassword = ""
        TCArg.TmType = ObriNix.CTMTC.e_TMTC_COMMAND_ID.TM_LOST_ACTIONS
        TCArg.TcDelayBetweenDevices = CWSL868CommPort.QUICK_TC_DELAY_BETWEEN_DEVICES

        Dim tmpms As UInt16
        ConsoleMessage("Read Wakeup Time From WSL868 Dongle...", False, Nothing)
        ' The dongle's wakeup time is read first, because the response timeout below is derived
        ' from it. If that read fails, the method stops before touching m_stChannel.
        If WSL868Interface.WSL868_GetWakeupFromWor(tmpms, CWSL868CommPort.COMMAND_TIMEOUT_MSEC) = False Then
            MessageBox.Show("CannotRead the Wakeup Time")
            Return False
        End If
        ConsoleMessage("Read Wakeup Time From WSL868 Dongle... " & tmpms.ToString & " msec", False, Nothing)

        ' The device object is linked to this instance, and the shared m_stChannel is filled with
        ' a broadcast channel before Execute_WakeUpFromWOR runs.
        CurrentDevice868.SetCurrentInterface = Me
        m_stChannel.Port = CurrentInterface
        m_stChannel.Mode = CurrentMode
        m_stChannel.SrcNodeId = SourceAddr
        m_stChannel.DestNodeId = CWSL868CommPort.BROADCAST_NODEID
        m_stChannel.NextHopNodeId = CWSL868CommPort.BROADCAST_NODEID
        ' The timeout is the wakeup time plus twice CONST_TM_WAIT_BROADCAST_TIMEOUT_MS. For
        ' example, a 1000 ms wakeup time with a 500 ms constant gives 2000 ms.
        m_stChannel.TimeoutMillisec = tmpms + CONST_TM_WAIT_BROADCAST_TIMEOUT_MS + CONST_TM_WAIT_BROADCAST_TIMEOUT_MS
        m_stChannel.DisableTimeout = False
        m_stChannel.broadCastWaitTime = 200
        ' Two retries and a 200 ms broadcast wait are set on the channel alongside the timeout.
        m_stChannel.NumOfRetry = 2
        ConsoleMessage("Wakeup...Wait...", False, Nothing)
        If CurrentDevice868.Execute_WakeUpFromWOR(TCArg, TMArg, True, retCode, True) = False Then
            ConsoleMessage("Wakeup...Failed " & retCode.ToString, False, Nothing)
            rv = False
        Else
            ConsoleMessage("Wakeup...OK", False, Nothing)
            rv = True

        End If

        Return rv
    End Function



End Class
