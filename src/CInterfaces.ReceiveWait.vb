' Handles the receive side of the interface. The XBee, BITxxRM and GSM event handlers store
' incoming packets in the shared stInterfaceInfo. A packet either completes a pending synchronous
' request, moving Response from a QUEUED value to the matching DONE value, or is raised through
' onRxDataPacket as unsolicited. The wait functions poll those same stInterfaceInfo flags while
' pumping UI messages, and stop on the awaited state, on the one-shot timer that sets
' boTimeoutIsExpired, or on boStopWaiting. A caller must set Response to a QUEUED value before the
' reply arrives and then wait. SendTCWaitTM wraps a send-and-receive in a retry loop.
Imports SEUTILS.CLogManager
Imports ObriNix.CTMTC
Imports ObriNix.CBITxxRMCommPort
Imports ObriNix.CGSMCommPort
Imports ObriNix.CMaddalenaAMR
Imports ObriNix.CXBEECommPort


Partial Public Class CInterfaces


  ''' <summary>
  ''' Receives 64-bit-addressed XBee packets. If a wait has queued RX64, the packet completes it and
  ''' the RX64_DONE loop in WaitTMTCPacketResponse_IsTimeoutExpired ends. Otherwise the packet is
  ''' forwarded through onRxDataPacket. Exceptions are only traced.
  ''' </summary>
  Public Sub onXbeeDeviceEvents_rx64(action As CXBEECommPort.t_XbeeEvents, rxmsg As t_INTERFACE_PACKET)
    ' Stays Nothing because no TMTC decoding happens in this handler, so the trace and the event
    ' get an empty channel.
    Dim RX_CHANNEL As t_CHANNEL = Nothing
    Dim strmessage As String = ""
    Try
      ' RX64_QUEUED means a caller is polling for this packet, and setting RX64_DONE is exactly
      ' the condition its loop checks.
      If stInterfaceInfo.Response = e_INTERFACE_REQUEST.RX64_QUEUED Then
        stInterfaceInfo.Response = e_INTERFACE_REQUEST.RX64_DONE
        stInterfaceInfo.stPackage = rxmsg
        TraceLogTMTCPacket(RX_CHANNEL, stInterfaceInfo.stPackage.RFdata, stInterfaceInfo.stPackage.Options, 0, 0)
      Else
        ' The package is overwritten on the unsolicited path as well, so stInterfaceInfo.stPackage
        ' always holds the latest packet.
        stInterfaceInfo.stPackage = rxmsg
        TraceLogger.TraceLogMessage(Now, CommPortName, "Received Asynchrornous TMTC Packet", Color.GreenYellow, False, Color.DarkBlue, 0, False, Nothing)
        TraceLogTMTCPacket(RX_CHANNEL, stInterfaceInfo.stPackage.RFdata, stInterfaceInfo.stPackage.Options, 0, 0)
        RaiseEvent onRxDataPacket(RX_CHANNEL, stInterfaceInfo, strmessage)
      End If

    Catch ex As Exception
      TraceLogger.TraceException(ex, False)
    End Try
  End Sub

  ''' <summary>
  ''' Status events are only logged, at levels 4 or 5, and AT responses fall through with no action.
  ''' Data responses are checked by TMTC_BuildSwitch and then either complete a pending RX_QUEUED
  ''' wait or are raised as unsolicited.
  ''' </summary>
  Public Sub OnBITxxRMDeviceEvent(action As CBITxxRMCommPort.t_BITxxRMEvents, ByRef rxdata() As Byte, ByRef rxStr As String)
    Dim TMTC As New ObriNix.CTMTC
    Dim RX_CHANNEL As t_CHANNEL = Nothing
    Dim strmessage As String = ""
    Dim bOk As Boolean
    Try

      Select Case action

        Case CBITxxRMCommPort.t_BITxxRMEvents.RESPONSE_Timeout
          TraceLogger.TraceLogMessage(Now, Me.GSMInterface.serialPort.PortName, "BITxxRM Response: " + action.ToString, Color.Black, False, Color.White, 4, False, Nothing)

        Case CBITxxRMCommPort.t_BITxxRMEvents.RESPONSE_WithError
          TraceLogger.TraceLogMessage(Now, Me.GSMInterface.serialPort.PortName, "BITxxRM Response: " + action.ToString, Color.Black, False, Color.White, 4, False, Nothing)

        Case CBITxxRMCommPort.t_BITxxRMEvents.RAISED_Exception
          TraceLogger.TraceLogMessage(Now, Me.GSMInterface.serialPort.PortName, "BITxxRM Response: " + action.ToString, Color.Black, False, Color.White, 4, False, Nothing)

        Case CBITxxRMCommPort.t_BITxxRMEvents.RAISED_UserMessage
          TraceLogger.TraceLogMessage(Now, Me.GSMInterface.serialPort.PortName, "BITxxRM Response: " + action.ToString, Color.Black, False, Color.White, 5, False, Nothing)

        Case CBITxxRMCommPort.t_BITxxRMEvents.RESPONSE_AT

        Case CBITxxRMCommPort.t_BITxxRMEvents.RESPONSE_RxData
          ' The raw bytes go into the package before TMTC_BuildSwitch checks them as an RX packet
          ' for the BITxxRM port and supplies RX_CHANNEL, which the traces and events below use.
          stInterfaceInfo.stPackage.RFdata = rxdata
          bOk = TMTC.TMTC_BuildSwitch(stInterfaceInfo.stPackage, t_INTERFACE_PORT.BITxxRM, t_INTERFACE_MODE.MODE_RX, RX_CHANNEL)
          If bOk = False Then
            strmessage = "BITxxRM Received Bad TMTC"
            TraceLogger.TraceLogMessage(Now, CommPortName, strmessage, Color.Black, False, Color.White, 0, False, Nothing)
            ' A bad packet only increments the bad counter and publishes statistics. It never
            ' completes a pending wait, so the waiter runs on to its timeout.
            m_stTMTCPacketCounter.NumPacketReceivedBadTMTC = m_stTMTCPacketCounter.NumPacketReceivedBadTMTC + 1
            RaiseEvent onPacketStatisticEvent(m_stTMTCPacketCounter)
          Else
            ' A synchronous wait is pending. Both address fields are zeroed and RFdata is set back
            ' to the raw bytes, so the waiter sees the undecoded payload whatever TMTC_BuildSwitch
            ' left in the package.
            If stInterfaceInfo.Response = e_INTERFACE_REQUEST.RX_QUEUED Then
              stInterfaceInfo.Response = e_INTERFACE_REQUEST.RX_DONE
              stInterfaceInfo.stPackage.u64Addr = 0
              stInterfaceInfo.stPackage.u16Addr = 0
              stInterfaceInfo.stPackage.RFdata = rxdata
              TraceLogTMTCPacket(RX_CHANNEL, stInterfaceInfo.stPackage.RFdata, 0, 0, 0)
            Else
              ' Only u16Addr is cleared on the unsolicited path, so u64Addr keeps whatever value
              ' it held before.
              stInterfaceInfo.stPackage.u16Addr = 0
              stInterfaceInfo.stPackage.RFdata = rxdata
              TraceLogTMTCPacket(RX_CHANNEL, stInterfaceInfo.stPackage.RFdata, 0, 0, 0)
              RaiseEvent onRxDataPacket(RX_CHANNEL, stInterfaceInfo, strmessage)
              ' Statistics are published here even though no counter changed in this branch.
              RaiseEvent onPacketStatisticEvent(m_stTMTCPacketCounter)
            End If
          End If

      End Select

    Catch ex As Exception
      TraceLogger.TraceException(ex, True)
    End Try
  End Sub

  ''' <summary>
  ''' Follows the same flow as OnBITxxRMDeviceEvent, with GSM passed as the port to
  ''' TMTC_BuildSwitch. Unsolicited GSM packets raise onRxDataPacket but no statistics event.
  ''' </summary>
  Public Sub onGSMDeviceEvent(action As CGSMCommPort.t_GSMEvents, ByRef rxdata() As Byte, ByRef rxStr As String)
    Dim TMTC As New ObriNix.CTMTC
    Dim RX_CHANNEL As t_CHANNEL = Nothing
    Dim strmessage As String = ""
    Dim bOk As Boolean
    Try

      Select Case action

        Case CGSMCommPort.t_GSMEvents.GSM_Response_Timeout
          TraceLogger.TraceLogMessage(Now, Me.GSMInterface.serialPort.PortName, "GSM Response: " + action.ToString, Color.Black, False, Color.White, 4, False, Nothing)

        Case CGSMCommPort.t_GSMEvents.GSM_Response_WithError
          TraceLogger.TraceLogMessage(Now, Me.GSMInterface.serialPort.PortName, "GSM Response: " + action.ToString, Color.Black, False, Color.White, 4, False, Nothing)

        Case CGSMCommPort.t_GSMEvents.GSM_Raised_Exception
          TraceLogger.TraceLogMessage(Now, Me.GSMInterface.serialPort.PortName, "GSM Response: " + action.ToString, Color.Black, False, Color.White, 4, False, Nothing)

        Case CGSMCommPort.t_GSMEvents.GSM_Raise_UserMessage
          TraceLogger.TraceLogMessage(Now, Me.GSMInterface.serialPort.PortName, "GSM Response: " + action.ToString, Color.Black, False, Color.White, 5, False, Nothing)

        Case CGSMCommPort.t_GSMEvents.GSM_Response_AT

        Case CGSMCommPort.t_GSMEvents.GSM_Response_RxData
          stInterfaceInfo.stPackage.RFdata = rxdata
          bOk = TMTC.TMTC_BuildSwitch(stInterfaceInfo.stPackage, t_INTERFACE_PORT.GSM, t_INTERFACE_MODE.MODE_RX, RX_CHANNEL)
          If bOk = False Then
            strmessage = "GSM Received Bad TMTC"
            TraceLogger.TraceLogMessage(Now, CommPortName, strmessage, Color.Black, False, Color.White, 0, False, Nothing)
            ' Bad GSM packets share the same bad-TMTC counter as the BITxxRM path.
            m_stTMTCPacketCounter.NumPacketReceivedBadTMTC = m_stTMTCPacketCounter.NumPacketReceivedBadTMTC + 1
            RaiseEvent onPacketStatisticEvent(m_stTMTCPacketCounter)
          Else
            ' Response is set to RX_DONE here, which is the state the RX_DONE wait loops poll for.
            If stInterfaceInfo.Response = e_INTERFACE_REQUEST.RX_QUEUED Then
              stInterfaceInfo.Response = e_INTERFACE_REQUEST.RX_DONE
              stInterfaceInfo.stPackage.u64Addr = 0
              stInterfaceInfo.stPackage.u16Addr = 0
              stInterfaceInfo.stPackage.RFdata = rxdata
              TraceLogTMTCPacket(RX_CHANNEL, stInterfaceInfo.stPackage.RFdata, 0, 0, 0)
            Else
              stInterfaceInfo.stPackage.u16Addr = 0
              stInterfaceInfo.stPackage.RFdata = rxdata
              TraceLogTMTCPacket(RX_CHANNEL, stInterfaceInfo.stPackage.RFdata, 0, 0, 0)
              RaiseEvent onRxDataPacket(RX_CHANNEL, stInterfaceInfo, strmessage)
            End If
          End If

      End Select

    Catch ex As Exception
      TraceLogger.TraceException(ex, True)
    End Try
  End Sub


#Region "RECEIVE"

  ''' <summary>
  ''' Wraps boStopWaiting, which every wait loop checks after pumping messages. Setting it True
  ''' makes the current wait return False on its next pass. Each new wait overwrites it from
  ''' UserForceStopAction.
  ''' </summary>
  Public Property StopCurrentAction As Boolean
    Get
      Return stInterfaceInfo.boStopWaiting
    End Get
    Set(value As Boolean)
      stInterfaceInfo.boStopWaiting = value
    End Set
  End Property

  ''' <summary>
  ''' A sticky stop that is copied into boStopWaiting at the start of each wait. While it is True,
  ''' any wait that enters a polling loop returns False on its first pass.
  ''' </summary>
  Public Property UserForceStopAction As Boolean
    Get
      Return m_boUserForceStop
    End Get
    Set(value As Boolean)
      m_boUserForceStop = value
    End Set
  End Property


  ''' <summary>False to force a boolean True if a Timeoutè expired</summary>
  ''' <remarks></remarks>
  Public Function WaitTMTCPacketResponse_IsTimeoutExpiredHDLC(WaitRequestType As CInterfaces.e_INTERFACE_REQUEST, TimeoutMillisec As Integer, Optional DisableTimeout As Boolean = False, Optional boRestartTimeout As Boolean = True, Optional bMulti As Boolean = False) As Boolean
    ' Returns True when the awaited response arrived, and False on timer expiry, on a stop request
    ' or on an exception.
    Dim boTimeout As Boolean
    Dim boTimeoutNotExpired As Boolean
    Dim loopCounter As Integer
    '
    Try
      '
      stInterfaceInfo.boStopWaiting = m_boUserForceStop
      ' Pumps pending window messages so the timer Tick and the receive handlers can run and
      ' change the flags polled below.
      Application.DoEvents()
      '
      If DisableTimeout Then
        '
        stInterfaceInfo.boTimeoutIsExpired = False
        ' With the timer off and the flag cleared, the loop can end only on a response or a stop.
        stInterfaceInfo_timer.Enabled = False

      Else
        '
        If boRestartTimeout Then WaitTMTCPacketResponse_Start(TimeoutMillisec)
        '
      End If

      ' boTimeout actually means "keep looping". loopCounter remembers the highest HDLCResponse
      ' index already seen.
      boTimeout = True
      loopCounter = 0
      boTimeoutNotExpired = True
      Do While boTimeout

        If bMulti Then
          ' The short sleep keeps the multi-frame poll from spinning at full speed.
          System.Threading.Thread.Sleep(5)
          ' If no HDLC frames exist yet, the loop waits for RX_DONE exactly as in single mode.
          If IsNothing(HDLCResponse) Then
            boTimeout = ((stInterfaceInfo.Response <> e_INTERFACE_REQUEST.RX_DONE) And (stInterfaceInfo.boTimeoutIsExpired = False))
          Else
            ' Keeps waiting until the last frame's ushortLenInfo equals 4 or the timer expires.
            boTimeout = (stInterfaceInfo.boTimeoutIsExpired = False) And (HDLCResponse(HDLCResponse.Length - 1).ushortLenInfo <> 4)
            ' Each newly appended frame restarts the timer, so TimeoutMillisec limits the gap
            ' between frames rather than the total wait. For example, if the array grows from 1 to
            ' 3 entries between passes, loopCounter goes from 0 to 2 and the timer restarts once.
            If HDLCResponse.Length - 1 > loopCounter Then
              loopCounter = HDLCResponse.Length - 1
              WaitTMTCPacketResponse_Start(TimeoutMillisec)
            End If
          End If
        Else
          boTimeout = ((stInterfaceInfo.Response <> e_INTERFACE_REQUEST.RX_DONE) And (stInterfaceInfo.boTimeoutIsExpired = False))
        End If


        Application.DoEvents()
        ' Checked after DoEvents because the handlers run during pumping may have set the stop
        ' flag.
        If stInterfaceInfo.boStopWaiting Then
          Return (False)
        End If
      Loop
      '
      If stInterfaceInfo.boTimeoutIsExpired Then
        Return (False)
      End If
      '
      Return (True)
      '
    Catch ex As Exception
      TraceLogger.TraceException(ex, False)
      Return (False)
    End Try

  End Function
  '
  ''' <summary>False to force a boolean True if a Timeoutè expired</summary>
  ''' <remarks></remarks>
  Public Function WaitTMTCPacketResponse_IsTimeoutExpired(WaitRequestType As CInterfaces.e_INTERFACE_REQUEST, TimeoutMillisec As Integer, Optional DisableTimeout As Boolean = False, Optional boRestartTimeout As Boolean = True,
                                                          Optional bMulti As Boolean = False, Optional ByVal DiscoveryRTU_TimeoutMilliseconds As Integer = 0) As Boolean

    ' ATCOMMAND and TX waits compare Request, while RX waits compare Response. A WaitRequestType
    ' with no branch below skips waiting and returns True unless the expiry flag is already set,
    ' which can only be a stale flag when boRestartTimeout is False.
    Try
      '
      stInterfaceInfo.boStopWaiting = m_boUserForceStop
      Application.DoEvents()
      '
      If DisableTimeout Then
        '
        stInterfaceInfo.boTimeoutIsExpired = False
        stInterfaceInfo_timer.Enabled = False

      Else

        If boRestartTimeout Then

          ' A positive discovery timeout replaces the normal one. For example, TimeoutMillisec
          ' 2000 with DiscoveryRTU_TimeoutMilliseconds 10000 arms the timer for 10000, while 0
          ' keeps 2000.
          If DiscoveryRTU_TimeoutMilliseconds > 0 Then
            WaitTMTCPacketResponse_Start(DiscoveryRTU_TimeoutMilliseconds)
          Else
            WaitTMTCPacketResponse_Start(TimeoutMillisec)
          End If
          '
        End If
      End If

      ' The AT wait also ends once NumOfRxRequest reaches ExpectedNumOfRxRequest. With 3 expected,
      ' it ends after the third reply even if Request never becomes ATCOMMAND_DONE, and returns
      ' True unless the timer expired.
      If WaitRequestType = e_INTERFACE_REQUEST.ATCOMMAND_DONE Then
        '
        Do While stInterfaceInfo.Request <> WaitRequestType And stInterfaceInfo.boTimeoutIsExpired = False _
                 And stInterfaceInfo.NumOfRxRequest < stInterfaceInfo.ExpectedNumOfRxRequest

          Application.DoEvents()
          If stInterfaceInfo.boStopWaiting Then
            Return (False)
          End If
          '
        Loop
        '
      ElseIf WaitRequestType = e_INTERFACE_REQUEST.RX64_DONE Then
        '
        Do While stInterfaceInfo.Response <> e_INTERFACE_REQUEST.RX64_DONE And stInterfaceInfo.boTimeoutIsExpired = False

          ' Ends when onXbeeDeviceEvents_rx64 moves Response from RX64_QUEUED to RX64_DONE.
          Application.DoEvents()
          If stInterfaceInfo.boStopWaiting Then
            Return (False)
          End If
          '
        Loop
        '
      ElseIf WaitRequestType = e_INTERFACE_REQUEST.RX16_DONE Then
        '
        Do While stInterfaceInfo.Response <> e_INTERFACE_REQUEST.RX16_DONE And stInterfaceInfo.boTimeoutIsExpired = False

          Application.DoEvents()
          If stInterfaceInfo.boStopWaiting Then
            Return (False)
          End If
          '
        Loop
        '
      ElseIf WaitRequestType = e_INTERFACE_REQUEST.TX64_DONE Then
        '
        Do While stInterfaceInfo.Request <> e_INTERFACE_REQUEST.TX64_DONE And stInterfaceInfo.boTimeoutIsExpired = False

          Application.DoEvents()
          If stInterfaceInfo.boStopWaiting Then
            Return (False)
          End If
          ' A TX64_ERROR in Request ends the wait at once as a failure. boStopWaiting stays True,
          ' as StopCurrentAction shows, until the next wait resets it.
          If stInterfaceInfo.Request = e_INTERFACE_REQUEST.TX64_ERROR Then
            stInterfaceInfo.boStopWaiting = True
            Return (False)
          End If
          '
        Loop
        '
      ElseIf WaitRequestType = e_INTERFACE_REQUEST.TX16_DONE Then
        '
        Do While stInterfaceInfo.Request <> e_INTERFACE_REQUEST.TX16_DONE And stInterfaceInfo.boTimeoutIsExpired = False

          Application.DoEvents()
          If stInterfaceInfo.boStopWaiting Then
            Return (False)
          End If
          '
        Loop

      ElseIf WaitRequestType = e_INTERFACE_REQUEST.RX_DONE Then
        '
        Do While stInterfaceInfo.Response <> e_INTERFACE_REQUEST.RX_DONE And stInterfaceInfo.boTimeoutIsExpired = False

          ' Ends when the BITxxRM or GSM handler sets RX_DONE after finding Response at RX_QUEUED.
          Application.DoEvents()
          If stInterfaceInfo.boStopWaiting Then
            Return (False)
          End If
          '
        Loop

      End If
      '
      If stInterfaceInfo.boTimeoutIsExpired Then
        ' The state may have been reached on the same pass the timer fired, but expiry still
        ' counts as failure.
        Return (False)
      End If
      '
      Return (True)
      '
    Catch ex As Exception
      TraceLogger.TraceException(ex, False)
      Return (False)
    End Try

  End Function

  ''' <summary>
  ''' Makes the timer one-shot: the flag is set once per start and stays True until
  ''' WaitTMTCPacketResponse_Start or a DisableTimeout wait clears it.
  ''' </summary>
  Private Sub stInterfaceInfo_timer_Tick(sender As Object, e As EventArgs) Handles stInterfaceInfo_timer.Tick

    stInterfaceInfo.boTimeoutIsExpired = True
    Me.stInterfaceInfo_timer.Enabled = False

  End Sub

  ''' <summary>
  ''' Disabling before changing Interval and then re-enabling restarts the countdown from the full
  ''' interval even if the timer was already running. Clearing the expiry flag keeps an old expiry
  ''' from ending the next wait.
  ''' </summary>
  Public Function WaitTMTCPacketResponse_Start(Interval As Integer) As Boolean
    '
    Try
      Me.stInterfaceInfo_timer.Enabled = False
      Me.stInterfaceInfo_timer.Interval = Interval
      Me.stInterfaceInfo_timer.Enabled = True
      '
      Me.stInterfaceInfo.boTimeoutIsExpired = False
      '
      Return (True)
      '
    Catch ex As Exception
      TraceLogger.TraceException(ex, False)
      Return (False)
    End Try

  End Function

  ''' <summary>
  ''' Only halts the timer and leaves boTimeoutIsExpired as it is, so a wait already in progress can
  ''' then end only on a response or a stop.
  ''' </summary>
  Public Function WaitTMTCPacketResponse_TimerStop() As Boolean
    '
    Try
      '
      Me.stInterfaceInfo_timer.Stop()
      Return (True)
      '
    Catch ex As Exception
      TraceLogger.TraceException(ex, False)
      Return (False)
    End Try

  End Function


  ''' <summary>
  ''' Opens the XBee serial port with the class's stored communication settings. In API mode it then
  ''' switches the module into API mode, with 5000 passed to OpenApiModeConnection.
  ''' </summary>
  Public Function OpenXbeeRS232Interface(ByVal xbee_mode As t_XBEE_MODE) As Boolean

    Try

      Dim bOP As Boolean = OpenXBEEConnection(Me.XBEEInterface, CommPortName, CommBaudRate, CommParityBit, CommDataBits, CommStopBit, CommHandshake)
      OpenXbeeRS232Interface = bOP

      If xbee_mode = t_XBEE_MODE.API_MODE Then

        ' The API-mode result replaces bOP as the return value and alone decides XBEE_FAILED or
        ' XBEE_CONNECTED. It is attempted whatever bOP was.
        OpenXbeeRS232Interface = XBEEInterface.OpenApiModeConnection(5000)

        If Not OpenXbeeRS232Interface Then
          Me.XBEEInterface.ClosePort()
          m_CurrentConnectionStatus = t_CINTERFACE_CONNECTION_STATUS.XBEE_FAILED
        Else
          m_CurrentConnectionStatus = t_CINTERFACE_CONNECTION_STATUS.XBEE_CONNECTED
        End If

      Else
        ' The port opened above is closed again, as when entering API mode fails.
        If bOP Then
          Me.XBEEInterface.ClosePort()
          m_CurrentConnectionStatus = t_CINTERFACE_CONNECTION_STATUS.XBEE_FAILED
        End If
        ' Any mode other than API mode returns False.
        Return (False)
        '
      End If
      ' 
      Return (OpenXbeeRS232Interface)

    Catch ex As Exception
      ' Restores the default cursor before the exception text is shown in a message box.
      Cursor.Current = Cursors.Default
      MessageBox.Show(ex.ToString, "internal error")
      Return (False)
    End Try

  End Function

#End Region

#Region "TM/TC"

  Public Function SendTCWaitTM(ByVal stChannel As t_CHANNEL, ByVal TypeSubtype As Byte, ByVal TxData() As Byte, ByRef RxData() As Byte,
                               Optional ByVal ErrMsgCaption As String = "", Optional ByRef LastRSSI As Integer = 0,
                               Optional ByVal boCheckCounter As Boolean = True, Optional verbose As Byte = 0, Optional DiscoveryRTU_TimeoutMilliseconds As Integer = 0) As CTMTC.e_TMTC_ERRORCODES

    Dim retCode As CTMTC.e_TMTC_ERRORCODES = CTMTC.e_TMTC_ERRORCODES.OK
    ' Counts attempts starting from 1 and is compared against stChannel.NumOfRetry.
    Dim NumRetry As Byte = 1
    '
    If IsConnetted = False Then
      Return (CTMTC.e_TMTC_ERRORCODES.NO_ACTIVE_CONNECTIONS)
    End If

    Do
      retCode = SendTmTcPacketToSwitch_WithRetry(stChannel, TypeSubtype, TxData, RxData, ErrMsgCaption, LastRSSI, boCheckCounter, verbose, DiscoveryRTU_TimeoutMilliseconds)
      ' Only these four codes lead to another attempt. OK and every other code leave the loop at
      ' once with that code.
      If retCode = CTMTC.e_TMTC_ERRORCODES.TMTC_TM_NOT_RECEIVED Or retCode = CTMTC.e_TMTC_ERRORCODES.TMTC_CANNOT_SEND_TC _
      Or retCode = CTMTC.e_TMTC_ERRORCODES.TMTC_SEND_TC_FAILED Or retCode = CTMTC.e_TMTC_ERRORCODES.GENERIC_ERROR Then
        '
        TraceLogger.TraceLogMessage(Now, "APPL ", "...Retry #" + NumRetry.ToString + " of " + stChannel.NumOfRetry.ToString,
                                    Color.Black, True, Color.RosyBrown, 1, False, Nothing)
        Application.DoEvents()
        ' With NumOfRetry 2, the first failure logs "Retry #1 of 2" and NumRetry becomes 2, the
        ' second logs "#2 of 2" and NumRetry becomes 3, and Loop Until stops, giving two attempts.
        ' With NumOfRetry 0, a single attempt is made.
        If NumRetry > stChannel.NumOfRetry Then Exit Do
        NumRetry = NumRetry + 1

      Else
        Exit Do
      End If

    Loop Until NumRetry > stChannel.NumOfRetry

    ' Raised with TC_RX_TM_SUCCESS on every path past the connection check, so callers must judge
    ' the outcome by the returned code.
    RaiseEvent ExecutedNewTC(E_TCAPPRESPONSE.TC_RX_TM_SUCCESS)
    Return (retCode)
    '
  End Function

#End Region

End Class
