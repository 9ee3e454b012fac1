Imports SEUTILS.CLogManager
Imports System.IO.Ports
Imports System.Threading.Thread

Public Class CGSMCommPort

	Public Const DEFAULT_BAUDRATE = 115200 'Baud rate
	Public Const DEFAULT_IO_PARITY As IO.Ports.Parity = IO.Ports.Parity.None
	Public Const DEFAULT_DATABIT As Integer = 8
	Public Const DEFAULT_PORT_BITS As IO.Ports.StopBits = IO.Ports.StopBits.One
	Public Const DEFAULT_HANDSHAKE As IO.Ports.Handshake = IO.Ports.Handshake.RequestToSend

	''' <summary>
	''' For AT replies rxdata is Nothing and rxStr holds the text. For packets rxStr is empty and
	''' rxdata holds the full packet.
	''' </summary>
	Public Event GSMEvent(ByVal action As t_GSMEvents, ByRef rxdata() As Byte, ByRef rxStr As String)

	Private Const m_MODULENAME As String = "GSM Com Ports"

	'CONSTANTS:
	Const TMTC_TC_HEADER_SIZE As Byte = 9
	''' <summary>
	''' These are the first-byte values that mark a TC or TM packet.
	''' </summary>
	Const TMTC_TC As Byte = 8
	Const TMTC_TM As Byte = 12

	'=========================================================================
	'Variables
	Private m_strCommPortName As String
	Private m_MessageLogListCallback As ArrayList
	Private m_PortStatus As t_PORTSTATUS = t_PORTSTATUS.Idle

	Enum t_CommandMode
		GSM_COMMAND_MODE_AT = 0
		GSM_COMMAND_MODE_DATA ' = 1 ' Data Mode for GSM Module
	End Enum

	''' <summary>
	''' The class starts in data mode, so bytes that arrive before any AT command are parsed as TMTC
	''' packets.
	''' </summary>
	Private m_GSMCommandMode As t_CommandMode = t_CommandMode.GSM_COMMAND_MODE_DATA ' Every parsing strings i need to know what kind of response i need to parse string

	Enum t_PORTSTATUS
		Idle = 0
		busy = 1
	End Enum

	Structure t_GSMCommand
		Dim Command As t_CommandMode
		Dim NumberOfByteToRx As Integer
		Dim CheckExpectedResponse As Boolean
		Dim ATResponseExpected As String
		Dim ATCommandString As String
		Dim WaitMillisecBeforeNextCommand As Integer
		Dim DataPacket() As Byte
	End Structure

	Private m_GSMMsgList As New ArrayList() ' contiene byte e stringhe ad esempio
	Private m_GSMCurrentMsg As t_GSMCommand

	Enum t_RequestType
		REQUEST_ATCOMMAND_QUEUED = 0
		REQUEST_ATCOMMAND_DONE = 1
		REQUEST_RX_DATA_QUEUED = 2
		REQUEST_RX_DATA_DONE = 3
		REQUEST_TX_DATA_QUEUED = 4
		REQUEST_TX_DATA_DONE = 5
	End Enum

	Structure t_CommandInterfaceHandler
		Dim Request As t_RequestType
		Dim Response As t_RequestType
		Dim NumOfRxRequest As Integer
		Dim ExpectedNumOfRxRequest As Integer
		Dim StopWaiting As Boolean
		Dim TimeoutIsExpired As Boolean
	End Structure

	Enum t_GSMEvents
		GSM_Response_AT = 0
		GSM_Response_RxData = 1
		GSM_Response_WithError = 2
		GSM_Response_Timeout = 3
		GSM_Raised_Exception = 4
		GSM_Raise_UserMessage = 5
	End Enum

	Public WithEvents serialPort As IO.Ports.SerialPort

	Private WithEvents timerStop As New Timer() ' timer creato per fare dei sleep
	Private g_timerStopIsExpired As Boolean = False

	Private stCommandInterface As t_CommandInterfaceHandler


	Public m_RcvATResponse As String

	'=========================================================================
	'Subs

	Public Sub New(ByVal CommPortNumber As String, ByRef ArrayList_Callback As ArrayList)

		m_strCommPortName = CommPortNumber

		serialPort = New IO.Ports.SerialPort
		serialPort.PortName = m_strCommPortName

		If ArrayList_Callback IsNot Nothing Then
			m_MessageLogListCallback = ArrayList_Callback
			TraceLog(e_MESSAGE_LEVEL.Normal, e_MESSAGE_TYPE.UserAlert, "GSM Com Port has been Reserved")
		End If

	End Sub

	'COMMAND MODE GSM 
	Public Property CallingActionCommandMode() As t_CommandMode
		Get
			Return m_GSMCommandMode
		End Get
		Set(value As t_CommandMode)
			m_GSMCommandMode = value
		End Set
	End Property

	Public Sub TraceLog(ByVal msgLevel As e_MESSAGE_LEVEL, ByVal msgType As e_MESSAGE_TYPE, ByVal msg As String)

		' Nothing is logged unless g_LowLevelEnableLog is set and a log list was passed to the
		' constructor.
		If g_LowLevelEnableLog AndAlso m_MessageLogListCallback IsNot Nothing Then
			Dim logMsg As t_MESSAGE = New t_MESSAGE
			' The list is shared with its owner, so Add runs under SyncRoot. A reader locking the
			' same root never sees a partial Add.
			SyncLock m_MessageLogListCallback.SyncRoot
				logMsg.strComPort = serialPort.PortName
				logMsg.strMessage = msg
				logMsg.eLevel = msgLevel
				logMsg.eType = msgType
				logMsg.daTimestamp = Now
				logMsg.eForeColor = Color.Black
				logMsg.eBackColor = Color.LightGray
				Me.m_MessageLogListCallback.Add(logMsg)
			End SyncLock
		End If

	End Sub

	Private Sub TraceException(moduleName As String, ByVal ex As Exception)

		Dim msg As String
		msg = "Exception: " & ex.Message & " Module: " & moduleName & ". Method: " & ex.TargetSite.Name & "Stack Trace: " & ex.StackTrace
		TraceLog(e_MESSAGE_LEVEL.Fatal_Error, e_MESSAGE_TYPE.SystemException, msg)

	End Sub

	Private Function LogDebugUser(msgType As SEUTILS.CLogManager.e_MESSAGE_TYPE, st As String) As Boolean

		TraceLog(e_MESSAGE_LEVEL.Normal, msgType, st)

	End Function

	Private Sub TraceLog_ByteArray(buff() As Byte, totbyte As Integer, msgType As SEUTILS.CLogManager.e_MESSAGE_TYPE)

		Dim strOutBuff As String = ""
		Dim i As Integer

		' totbyte must not exceed buff.Length.
		For i = 0 To totbyte - 1
			strOutBuff = strOutBuff & buff(i).ToString("X2") & " "
		Next i

		If msgType = e_MESSAGE_TYPE.DebugInfoDetail Then
			strOutBuff = "GSM RX: " & strOutBuff
		ElseIf msgType = e_MESSAGE_TYPE.DebugInfoCriticalDetail Then
			strOutBuff = "GSM TX: " & strOutBuff
		ElseIf msgType = e_MESSAGE_TYPE.UserAlert Then
			strOutBuff = "GSM USER: " & strOutBuff
		Else
			strOutBuff = "GSM ???: " & strOutBuff
		End If

		LogDebugUser(msgType, strOutBuff)

	End Sub

	Private Function LogDebugRX(st As String) As Boolean

		Dim stca() As Char = st.ToCharArray(), i As Integer, stHex As String = ""

		For i = 0 To stca.Length - 1
			stHex = stHex + " " + Asc(stca(i)).ToString("X2")
		Next

		st = st.Replace(ControlChars.Lf, "<Lf>")
		st = st.Replace(ControlChars.Cr, "<Cr>")
		st = st.Replace(ControlChars.FormFeed, "<0x12>")
		stHex = "(hex): " + stHex + " || (text):" + st

		TraceLog(e_MESSAGE_LEVEL.Normal, e_MESSAGE_TYPE.DebugInfoDetail, serialPort.PortName + " RX: " + stHex)
		Return True

	End Function

	Private Function LogDebugTX(st As String) As Boolean

		TraceLog(e_MESSAGE_LEVEL.Normal, e_MESSAGE_TYPE.DebugInfoCriticalDetail, serialPort.PortName + " TX: " + st)
		Return True

	End Function

	Private Sub LogDataReceived(ByVal stRxBuffer As String)

		Try
			LogDebugRX(stRxBuffer)
		Catch ex As Exception
			TraceException(m_MODULENAME, ex)
		End Try

	End Sub

	Public Function OpenPort(PortName As String, Baudrate As Integer, Parity As IO.Ports.Parity, DataBits As Integer, StopBits As IO.Ports.StopBits, Handshake As IO.Ports.Handshake) As Boolean

		Try
			' PortName cannot be changed on an open port, so the port is closed before it is
			' reconfigured.
			If serialPort.IsOpen = True Then
				serialPort.Close()
			End If

			With serialPort
				.PortName = PortName
				.BaudRate = Baudrate
				.Parity = Parity
				.DataBits = DataBits
				.StopBits = StopBits
				.Handshake = Handshake
				' With a threshold of 1, DataReceived fires as soon as a single byte is available.
				' Mono throws NotImplementedException on this setter; 1 is already its default there.
				If Not MonoSerial.IsMono Then .ReceivedBytesThreshold = 1
				' Bounds each ReadByte of a data packet, so a packet cut short cannot hold the handler.
				.ReadTimeout = 500
				' onDataReceived: Scatta appena ricevuto un byte
			End With

			serialPort.Open()
			MonoSerial.WatchDataReceived(serialPort)
			TraceLog(e_MESSAGE_LEVEL.Normal, e_MESSAGE_TYPE.UserAlert, serialPort.PortName + " connected.")
			Return True
		Catch ex As Exception
			' A failed open returns False without logging.
			Return False
		End Try

	End Function

	Public Function ClosePort() As Boolean

		Try
			If serialPort.IsOpen Then
				' Unread bytes are dropped so they are not delivered after a reopen.
				serialPort.DiscardInBuffer() ' Nel caso ci siano ancora dati non letti
				serialPort.Close()
			End If

			TraceLog(e_MESSAGE_LEVEL.Normal, e_MESSAGE_TYPE.UserAlert, serialPort.PortName + " disconnected.")
			Return True

		Catch ex As Exception
			Return False
		End Try

	End Function

	Public Sub onErrorReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialErrorReceivedEventArgs) Handles serialPort.ErrorReceived
		Dim msg As String = "Exception (Serial Error): " + e.EventType.ToString
		TraceLog(e_MESSAGE_LEVEL.Fatal_Error, e_MESSAGE_TYPE.SystemException, msg)
	End Sub

	Public Sub commMessageQueue_onDataReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs) Handles serialPort.DataReceived

		If CallingActionCommandMode = t_CommandMode.GSM_COMMAND_MODE_AT Then
			Dim numchars As Integer = serialPort.BytesToRead
			Dim stRxBuffer As String = ""
			' The 500 ms collection window is timed by the clock: a WinForms timer would tick only on
			' a thread that pumps messages, which this serial thread does not. ReadExisting is called
			' only with bytes waiting, since with none it blocks (Mono).
			Dim daCollectEnd As DateTime = Now.AddMilliseconds(500)
			Do
				If serialPort.BytesToRead > 0 Then stRxBuffer &= serialPort.ReadExisting()
			Loop Until Now >= daCollectEnd

			LogDebugRX(stRxBuffer)

			' The port is marked idle before parsing because the parse error path calls
			' commMessageQueue_SendMessage, which refuses to send while busy.
			m_PortStatus = t_PORTSTATUS.Idle
			ParseReceivedString(stRxBuffer)
			' The reply is counted once ParseReceivedString has stored it and before the event is
			' raised, so a caller blocked in WaitRequestResponse can return with this reply.
			CheckCommandInterfaceFlags()

			RaiseEvent GSMEvent(t_GSMEvents.GSM_Response_AT, Nothing, stRxBuffer)

		ElseIf CallingActionCommandMode = t_CommandMode.GSM_COMMAND_MODE_DATA Then
			' receive data - Wait for 9 bytes for the TMTC header packet ( HDR: |TYPE|SRC ADD|DST ADD|    DATA SIZE    ...etc.. 
			Dim i As Integer

			Try
				' One DataReceived event may cover a stray byte and the packet behind it, or several
				' packets, and no new event comes for bytes already waiting. The loop reads until none
				' are pending.
				Do
					Dim rxBuff(TMTC_TC_HEADER_SIZE - 1) As Byte
					' ReadByte blocks until a byte arrives or the port's ReadTimeout (500 ms) expires, so
					' the handler waits here for the whole packet.
					rxBuff(0) = CType(serialPort.ReadByte(), Byte)
					' Only a first byte of TC or TM starts a packet. Otherwise just that one byte is
					' consumed and logged, and the loop goes on with the bytes behind it.
					If rxBuff(0) = TMTC_TC Or rxBuff(0) = TMTC_TM Then
						rxBuff(1) = CType(serialPort.ReadByte(), Byte)
						rxBuff(2) = CType(serialPort.ReadByte(), Byte)
						rxBuff(3) = CType(serialPort.ReadByte(), Byte)
						rxBuff(4) = CType(serialPort.ReadByte(), Byte)
						rxBuff(5) = CType(serialPort.ReadByte(), Byte)
						rxBuff(6) = CType(serialPort.ReadByte(), Byte)
						rxBuff(7) = CType(serialPort.ReadByte(), Byte)
						rxBuff(8) = CType(serialPort.ReadByte(), Byte)

						' A length below 9 would shrink the buffer under the header size, so the packet is
						' dropped here and its remaining bytes are left in the port.
						If rxBuff(3) < TMTC_TC_HEADER_SIZE Then
							LogDebugRX("Bad TMTC")
							TraceLog_ByteArray(rxBuff, rxBuff.Length, e_MESSAGE_TYPE.DebugInfoDetail)
							Return
						End If

						' Byte 3 of the header is the total packet length, header included. For example,
						' 20 grows the buffer to 20 bytes, and the loop below reads 11 payload bytes after
						' the 9 header bytes. Being one byte, a packet is at most 255 bytes.
						ReDim Preserve rxBuff(rxBuff(3) - 1) ' resize array

						' reading all bytes, the packet is completed
						For i = 0 To rxBuff.Length - TMTC_TC_HEADER_SIZE - 1
							rxBuff(TMTC_TC_HEADER_SIZE + i) = CType(serialPort.ReadByte(), Byte)
						Next i

						TraceLog_ByteArray(rxBuff, rxBuff.Length, e_MESSAGE_TYPE.DebugInfoDetail)

						m_PortStatus = t_PORTSTATUS.Idle
						ProcessTMTCPacket(rxBuff)

					Else

						LogDebugRX("Bad TMTC")
						TraceLog_ByteArray(rxBuff, rxBuff.Length, e_MESSAGE_TYPE.DebugInfoDetail)

					End If
				Loop While serialPort.BytesToRead > 0
			Catch ex As TimeoutException
				' A packet cut short is dropped with the bytes read of it.
				TraceException(m_MODULENAME, ex)
			End Try

		End If

	End Sub

	Public Function ParseReceivedString(strRxBuffer As String) As Boolean

		Try
			Dim ATExpectedResponse As Boolean
			ATExpectedResponse = ParseATCommandResponse(m_GSMCurrentMsg, strRxBuffer)

			Return True

		Catch ex As Exception
			TraceException(m_MODULENAME, ex)
			' After a failure, the next queued message is sent so the queue does not stall.
			commMessageQueue_SendMessage()  ' gestione degli errori sul recevive
			Return False
		End Try

	End Function


	Private Function ParseATCommandResponse(currentCmd As t_GSMCommand, strRxBuffer As String) As Boolean
		' se è TRUE allora TUTTO DTE va bene e quindi arriva la risposto attesa
		m_RcvATResponse = strRxBuffer

		If currentCmd.CheckExpectedResponse Then
			ParseATCommandResponse = CheckStandardResponse(currentCmd.ATResponseExpected, strRxBuffer)

			If ParseATCommandResponse = True Then
				LogDebugUser(e_MESSAGE_TYPE.DebugInfoDetail, "check AT command:  OK")
			Else
				LogDebugUser(e_MESSAGE_TYPE.DebugInfoDetail, "check AT command:  ERRROR")
			End If
		End If
	End Function

	Function CheckStandardResponse(ATResponseExpected As String, ReceivedString As String) As Boolean

		' This is an exact, case-sensitive compare of the whole buffer, CrLf included.
		If (String.Compare(ReceivedString, ATResponseExpected) = 0) Then
			Return True
		End If

		Return False

	End Function


	'	PROCESSING PACKET TMTC
	Private Function ProcessTMTCPacket(rxBuff() As Byte) As Boolean

		RaiseEvent GSMEvent(t_GSMEvents.GSM_Response_RxData, rxBuff, "")

	End Function


	Private Function commMessageQueue_PutNewMsg(newATcommand As t_GSMCommand) As Boolean

		m_GSMMsgList.Add(newATcommand)

	End Function


	Function SendATCommand(strATCmd As String) As Boolean
		Dim msg As t_GSMCommand

		Try
			' CrLf is appended here, so callers pass the bare command.
			msg.ATCommandString = strATCmd & ControlChars.CrLf
			msg.ATResponseExpected = ""
			msg.CheckExpectedResponse = False
			msg.WaitMillisecBeforeNextCommand = 0 ' Wait n MilliSec AfterConnection has been established
			msg.DataPacket = Nothing
			msg.Command = t_CommandMode.GSM_COMMAND_MODE_AT
			msg.NumberOfByteToRx = 1

			commMessageQueue_PutNewMsg(msg)
			commMessageQueue_SendMessage()
			Return True

		Catch ex As Exception
			TraceException(m_MODULENAME, ex)
			Return False
		End Try

	End Function


	'=========================================================================
	Function SendDataPacket(ByVal txBuffer() As Byte) As Boolean

		Dim msg As t_GSMCommand

		Try
			msg.ATCommandString = ""
			msg.ATResponseExpected = ""
			msg.CheckExpectedResponse = False
			msg.WaitMillisecBeforeNextCommand = 0 ' Wait n MilliSec AfterConnection has been established
			msg.DataPacket = txBuffer
			msg.Command = t_CommandMode.GSM_COMMAND_MODE_DATA
			msg.NumberOfByteToRx = 1

			commMessageQueue_PutNewMsg(msg)
			If Not commMessageQueue_SendMessage() Then Return False
			Return True

		Catch ex As Exception
			TraceException(m_MODULENAME, ex)
			Return False
		End Try

	End Function

	Private Function commMessageQueue_SendMessage() As Boolean

		Try
			If m_GSMMsgList.Count = 0 Then
				Return False
			End If
			' When the port is busy or in break state, nothing is dequeued. The message stays
			' queued until commMessageQueue_SendMessage runs again, from a later send or a parse
			' error.
			If m_PortStatus = t_PORTSTATUS.busy Or serialPort.BreakState = True Then
				RaiseEvent GSMEvent(t_GSMEvents.GSM_Raised_Exception, Nothing, "")
				TraceLog(e_MESSAGE_LEVEL.Exceptional, e_MESSAGE_TYPE.UserAlert, " Command Posponed. Port is still busy")
				Return False
			End If

			' The queue is FIFO. Items are boxed t_GSMCommand values, unboxed here.
			m_GSMCurrentMsg = m_GSMMsgList.Item(0)
			m_GSMMsgList.RemoveAt(0)

			' The mode is switched before writing, because DataReceived chooses AT text or packet
			' parsing from this value.
			CallingActionCommandMode = m_GSMCurrentMsg.Command ' Put in Parsing State

			If CallingActionCommandMode = t_CommandMode.GSM_COMMAND_MODE_AT Then
				' Busy covers only the write itself, not the wait for the reply.
				m_PortStatus = t_PORTSTATUS.busy
				LogDebugTX(m_GSMCurrentMsg.ATCommandString)
				serialPort.Write(m_GSMCurrentMsg.ATCommandString)
				m_PortStatus = t_PORTSTATUS.Idle
			ElseIf CallingActionCommandMode = t_CommandMode.GSM_COMMAND_MODE_DATA Then
				m_PortStatus = t_PORTSTATUS.busy
				Dim boSent As Boolean = rs232SendPacket(m_GSMCurrentMsg.DataPacket)
				m_PortStatus = t_PORTSTATUS.Idle
				If Not boSent Then Return False
			End If

			Return True

		Catch ex As Exception
			TraceException(m_MODULENAME, ex)
			' A failed write must not leave the port busy for every later send.
			m_PortStatus = t_PORTSTATUS.Idle
			Return False
		End Try

	End Function

	Public Function rs232SendPacket(ByVal txBuffer() As Byte) As Boolean

		Try

			TraceLog_ByteArray(txBuffer, txBuffer.Length, e_MESSAGE_TYPE.DebugInfoCriticalDetail)

			serialPort.Write(txBuffer, 0, txBuffer.Length) ' scrivo l'intero pacchetto

			Return True

		Catch ex As Exception
			TraceException(m_MODULENAME, ex)
			Return False
		End Try

	End Function

	'=========================================================================
	' Gestione della risposta all'AT comando sincronizzato

	Public WithEvents stCommandInterface_timer As New Timer()
	Private Sub stCommandInterface_Timer_TimeExpired(ByVal sender As Object, ByVal e As EventArgs) Handles stCommandInterface_timer.Tick
		stCommandInterface.TimeoutIsExpired = True
		stCommandInterface_timer.Enabled = False
	End Sub


	Private Function stCommandInterface_Timer_EnabledTimeout(ByVal Interval As Integer) As Boolean

		Try
			' Disabling before re-enabling restarts the count from zero instead of continuing the
			' old interval.
			stCommandInterface_timer.Enabled = False
			stCommandInterface_timer.Interval = Interval
			stCommandInterface_timer.Enabled = True
			stCommandInterface.TimeoutIsExpired = False

			Return True

		Catch ex As Exception
			Return False
		End Try

	End Function


	Private Sub CheckCommandInterfaceFlags()
		' check flags conditions of checkInterfaceHandler
		If stCommandInterface.Request = t_RequestType.REQUEST_ATCOMMAND_QUEUED Then
			stCommandInterface.NumOfRxRequest = stCommandInterface.NumOfRxRequest + 1
			If stCommandInterface.NumOfRxRequest >= stCommandInterface.ExpectedNumOfRxRequest Then
				stCommandInterface.Request = t_RequestType.REQUEST_ATCOMMAND_DONE
			End If
		End If
	End Sub

	' Questa funzione si mette in attesa di un comando e si sblocca al timeout oppure ad un comando ricevuto correttamente oppure aspetta dei dati
	Public Function WaitRequestResponse(ByVal WaitRequestType As t_RequestType, ByVal TimeoutMillisec As Integer, Optional DisableTimeout As Boolean = False, Optional boRestartTimeout As Boolean = True) As Boolean

		stCommandInterface.StopWaiting = False

		If DisableTimeout = True Then
			'Check async in interrupt like timer or else
			' I need to disable timeout counter and i will wait for string/byte ever
			stCommandInterface.TimeoutIsExpired = False ' reset flag
			stCommandInterface_timer.Enabled = False
		Else
			' When boRestartTimeout is False, the running timer keeps its earlier deadline, and an
			' already expired flag makes the wait return False at once.
			If boRestartTimeout Then _
				stCommandInterface_Timer_EnabledTimeout(TimeoutMillisec)
		End If


		If (WaitRequestType = t_RequestType.REQUEST_ATCOMMAND_DONE) Then

			' This loop exit at Timeout or ready is true and i have received all the numbers of requests sent
			While (stCommandInterface.Request <> WaitRequestType And _
			   stCommandInterface.TimeoutIsExpired = False And _
			   (stCommandInterface.NumOfRxRequest < stCommandInterface.ExpectedNumOfRxRequest))

				' DoEvents keeps the message loop running so the Windows Forms timer's Tick and
				' other UI events can still be processed.
				Application.DoEvents()
				If stCommandInterface.StopWaiting Then Return False
			End While

		ElseIf (WaitRequestType = t_RequestType.REQUEST_RX_DATA_DONE) Then

			While stCommandInterface.Response <> t_RequestType.REQUEST_RX_DATA_DONE And stCommandInterface.TimeoutIsExpired = False
				Application.DoEvents()
				If stCommandInterface.StopWaiting Then Return False
			End While
		End If

		Application.DoEvents()

		If stCommandInterface.TimeoutIsExpired Then Return False

		Return True
	End Function


	Function SendATCmd_StartRequest(strATCmd As String) As Integer
		Dim msg As t_GSMCommand

		Try
			msg.ATCommandString = strATCmd & ControlChars.CrLf
			msg.ATResponseExpected = ""
			msg.CheckExpectedResponse = False
			msg.WaitMillisecBeforeNextCommand = 0 ' Wait n MilliSec AfterConnection has been established
			msg.DataPacket = Nothing
			msg.Command = t_CommandMode.GSM_COMMAND_MODE_AT
			msg.NumberOfByteToRx = 1

			commMessageQueue_PutNewMsg(msg)
			commMessageQueue_SendMessage()
			' per ora il numero di byte da ricevere non lo considero ma poi lo aggiungero quando conosceremo il protocollo GSM per le risposte generiche
			Return 1

		Catch ex As Exception
			TraceException(m_MODULENAME, ex)
			Return 0
		End Try

	End Function

	' Voglio spedire un comando e aspetto una risposta
	Function SendATcmdWaitResponse(ATstring As String, ByRef RcvATResponse As String, Timeout As Integer, boCheckResponse As Boolean, strCheckAtResp As String) As Boolean

		Try
			' prima di iniziare setta il timeout sull'interfaccia
			stCommandInterface.Request = t_RequestType.REQUEST_ATCOMMAND_QUEUED
			stCommandInterface.NumOfRxRequest = 0
			' SendATCmd_StartRequest returns 1, so the first AT reply event completes the request.
			stCommandInterface.ExpectedNumOfRxRequest = SendATCmd_StartRequest(ATstring)

			If WaitRequestResponse(t_RequestType.REQUEST_ATCOMMAND_DONE, Timeout) = False Then
				RcvATResponse = ""
				Return False
			Else
				RcvATResponse = m_RcvATResponse
				' verifico che sia quello che mi aspettavo
				If boCheckResponse = False Then Return True

				' This is a substring match, so echoed command text and CrLf around the expected
				' token still pass.
				If RcvATResponse.Contains(strCheckAtResp) Then Return True
			End If

			Return False
		Catch ex As Exception
			TraceException(m_MODULENAME, ex)
			Return False
		End Try


	End Function


	''' <summary>
	''' timerStop exists only to provide a sleep that keeps the UI responsive.
	''' </summary>
	Private Sub onTimerStop1_TimeExpired(ByVal sender As Object, ByVal e As EventArgs) Handles timerStop.Tick ' aggancio il timer creato apposta per fare dei sleep

		timerStop.Enabled = False
		g_timerStopIsExpired = True ' setto il timeout scattato, TimeoutIsExpired è un flag

	End Sub

	Private Function timerStop_EnabledTimeout(Interval As Integer) As Boolean
		Try
			g_timerStopIsExpired = False
			timerStop.Interval = Interval
			timerStop.Enabled = True
			Return True

		Catch ex As Exception
			TraceException(m_MODULENAME, ex)
			Return False
		End Try

	End Function


	Function CloseGSMDATAConnection() As Boolean

		Dim NomeFunzione = "CloseGSMDATAConnection", rcvAtResponse As String = "", txPacket(2) As Byte

		' "+++" is the Hayes escape sequence from data mode back to command mode. It is sent as a
		' raw packet, without CrLf.
		txPacket(0) = Asc("+")
		txPacket(1) = Asc("+")
		txPacket(2) = Asc("+")
		If SendDataPacket(txPacket) = False Then
			MessageBox.Show("Error Sending a Data Packet: + + + ", NomeFunzione)
			Return False
		End If

		' The modem accepts a command only after a quiet guard time following the escape sequence,
		' so nothing is sent for 2 s.
		timerStop_EnabledTimeout(2000)
		Do : Application.DoEvents() : Loop Until g_timerStopIsExpired = True

		' The response check is off, so any reply within 2000 ms counts as success.
		If SendATcmdWaitResponse("ATH", rcvAtResponse, 2000, False, "OK") = False Then
			MessageBox.Show("Cannot activate communication on (ATH Command Error)", NomeFunzione)
			Return False
		End If

		' The port is closed only after ATH has been answered.
		CloseGSMDATAConnection = ClosePort()

	End Function
End Class
