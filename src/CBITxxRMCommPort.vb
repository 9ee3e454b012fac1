' Talks to a device on a serial port in two modes: AT command text, and binary packets whose first
' byte is TMTC_TC or TMTC_TM. Outgoing commands are appended to a FIFO list and written at once by
' commMessageQueue_SendMessage, which also sets the mode the DataReceived handler uses to read
' whatever arrives next. Replies arrive on the serial thread. AT text is stored in m_RcvATResponse
' and counted in stCommandInterface, and packets and text are passed out through BITxxRMEvent. The
' Read_ and Write_ methods wrap SendATcmdWaitResponse, which queues one command and pumps the UI
' message loop until the reply count is reached or a WinForms timer expires. OpenPort must succeed
' before a command can be written, and activity is logged to the list handed to the constructor.
Imports System
Imports System.Collections
Imports System.Collections.Generic
Imports System.Drawing
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports SEUTILS

Public Class CBITxxRMCommPort

    ''' <summary>
    ''' Raised on the serial thread for AT replies (text in rxStr, no bytes) and for packets (bytes
    ''' in rxdata, empty text). It is raised on the sending thread with RAISED_Exception when a
    ''' command is postponed, so handlers that touch controls must marshal to the UI thread.
    ''' </summary>
    Public Event BITxxRMEvent(ByVal action As t_BITxxRMEvents, ByRef rxdata() As Byte, ByRef rxStr As String)

    ''' <summary>
    ''' Created in the constructor but opened only by OpenPort; its DataReceived and ErrorReceived
    ''' events are handled below.
    ''' </summary>
    Public WithEvents serialPort As System.IO.Ports.SerialPort
    ''' <summary>
    ''' One-shot timer for the fixed pause in CloseBITxxRMDATAConnection; like
    ''' stCommandInterface_timer, it ticks only while the thread that enabled it pumps messages.
    ''' </summary>
    Private WithEvents timerStop As New System.Windows.Forms.Timer

    ''' <summary>
    ''' Replaced in the constructor by the logger passed in; here it is used only to report read
    ''' failures in the DataReceived handler.
    ''' </summary>
    Private m_CTraceLog As New CLogManager

    ''' <summary>
    ''' One-shot timer whose tick marks the current WaitRequestResponse wait as expired.
    ''' </summary>
    Public WithEvents stCommandInterface_timer As New System.Windows.Forms.Timer
    ''' <summary>
    ''' Shared between the waiting UI thread, which arms the request and reads the flags, and the
    ''' serial thread, which counts replies through CheckCommandInterfaceFlags.
    ''' </summary>
    Private stCommandInterface As t_CommandInterfaceHandler
    ''' <summary>
    ''' Last raw AT reply text, written on the serial thread by ParseATCommandResponse and copied
    ''' out by SendATcmdWaitResponse.
    ''' </summary>
    Private m_RcvATResponse As String


    ''' <summary>
    ''' Number of header bytes read one at a time before the length byte at index 3 decides how many
    ''' more follow.
    ''' </summary>
    Const TMTC_TC_HEADER_SIZE As Byte = 9
    ''' <summary>
    ''' In data mode, a first byte equal to this or to TMTC_TM starts a binary packet; any other
    ''' first byte is read as text.
    ''' </summary>
    Const TMTC_TC As Byte = &H8
    Const TMTC_TM As Byte = &HC
    'User Constant and Enumeration
    Const m_MODULENAME As String = "BITxxRM Com Ports"

    'User Type and Structure
    Public Enum e_PORTSTATUS
        IDLE
        BUSY
    End Enum
    ''' <summary>
    ''' The AT pair drives SendATcmdWaitResponse through the Request field; REQUEST_RX_DATA_DONE is
    ''' what WaitRequestResponse waits for in the Response field.
    ''' </summary>
    Enum t_RequestType
        REQUEST_ATCOMMAND_QUEUED
        REQUEST_ATCOMMAND_DONE

        REQUEST_RX_DATA_QUEUED
        REQUEST_RX_DATA_DONE

        REQUEST_TX_DATA_QUEUED
        REQUEST_TX_DATA_DONE
    End Enum
    ''' <summary>
    ''' Decides both how a queued command is written and how the DataReceived handler reads incoming
    ''' bytes.
    ''' </summary>
    Enum t_CommandMode
        COMMAND_MODE_AT
        COMMAND_MODE_DATA
    End Enum
    ''' <summary>
    ''' NumOfRxRequest counts AT reply bursts since the request was armed, and the wait ends once it
    ''' reaches ExpectedNumOfRxRequest. TimeoutIsExpired is set by the timer tick, and StopWaiting
    ''' ends a wait with False.
    ''' </summary>
    Structure t_CommandInterfaceHandler
        Dim Request As t_RequestType
        Dim Response As t_RequestType
        Dim NumOfRxRequest As Integer
        Dim ExpectedNumOfRxRequest As Integer
        Dim StopWaiting As Boolean
        Dim TimeoutIsExpired As Boolean
    End Structure

    ''' <summary>
    ''' One queue entry. AT entries carry ATCommandString with its line ending already appended, and
    ''' data entries carry DataPacket.
    ''' </summary>
    Structure t_BITxxRMCommand
        Dim Command As t_CommandMode
        Dim NumberOfByteToRx As Integer
        Dim CheckExpectedResponse As Boolean
        Dim ATResponseExpected As String
        Dim ATCommandString As String
        Dim WaitMillisecBeforeNextCommand As Integer
        Dim DataPacket() As Byte
    End Structure
    Public Enum t_BITxxRMEvents
        RESPONSE_AT = 0
        RESPONSE_RxData
        RESPONSE_WithError
        RESPONSE_Timeout
        RAISED_Exception
        RAISED_UserMessage
    End Enum

    ''' <summary>
    ''' Creates the port object without opening it; OpenPort later sets the name and line settings.
    ''' The log list is assigned before the first TraceLog because TraceLog exits while it is
    ''' Nothing. The port is created first because TraceLog reads serialPort.PortName. With no list
    ''' given, TraceLog produces no output at all.
    ''' </summary>
    Public Sub New(ByVal CommPortNumber As String, ByRef ArrayList_Callback As ArrayList, ByRef TraceLogger As CLogManager)

        'Port Initialization
        m_strCommPortName = CommPortNumber
        serialPort = New System.IO.Ports.SerialPort
        serialPort.PortName = m_strCommPortName

        If Not ArrayList_Callback Is Nothing Then
            m_MessageLogListCallback = ArrayList_Callback
            TraceLog(CLogManager.e_MESSAGE_LEVEL.NOTICE, CLogManager.e_MESSAGE_TYPE.USER, "BITxxRM Com Port has been Reserved")
        End If

        ' Overwrites the instance created at field initialisation, so the caller's logger receives
        ' the packet-read errors.
        m_CTraceLog = TraceLogger

    End Sub

#Region "EVT Trace System"

    #Region "Message Logger"

    Private m_MessageLogListCallback As System.Collections.ArrayList
    Private m_strCommPortName As String
    ''' <summary>
    ''' BUSY only while a command is being written. It returns to IDLE after the write and after
    ''' each received reply, and commMessageQueue_SendMessage refuses to send while it reads BUSY.
    ''' </summary>
    Private m_PortStatus As e_PORTSTATUS = e_PORTSTATUS.IDLE

    ''' <summary>
    ''' Both the UI thread and the DataReceived thread log here, so appends to the shared list are
    ''' locked on its SyncRoot. Nothing is logged when g_LowLevelEnableLog is False or no list was
    ''' passed to the constructor.
    ''' </summary>
    Public Sub TraceLog(ByVal msgLevel As CLogManager.e_MESSAGE_LEVEL, ByVal msgType As CLogManager.e_MESSAGE_TYPE, ByVal msg As String)

        If CLogManager.g_LowLevelEnableLog = False OrElse m_MessageLogListCallback Is Nothing Then Exit Sub

        Dim OutLogMessage As CLogManager.t_MESSAGE = New CLogManager.t_MESSAGE
        SyncLock m_MessageLogListCallback.SyncRoot
            OutLogMessage.strComPort = serialPort.PortName
            OutLogMessage.strMessage = msg
            OutLogMessage.eLevel = msgLevel
            OutLogMessage.eType = msgType
            ' The timestamp and the Add both happen under the lock, so entries added here appear
            ' in timestamp order.
            OutLogMessage.daTimestamp = Now
            OutLogMessage.eForeColor = Color.Black
            OutLogMessage.eBackColor = Color.LightGray
            m_MessageLogListCallback.Add(OutLogMessage)
        End SyncLock

    End Sub

    Private Sub TraceException(ByVal moduleName As String, ByVal ex As Exception)
        ' Builds one line from the exception message, the module name, the name of the method that
        ' threw and the stack trace, and logs it as an error of type EXCEPTION.
        Dim msg As String = "Exception: " + ex.Message + " Module: " + moduleName + ". Method: " + ex.TargetSite.Name + "Stack Trace: " + ex.StackTrace
        TraceLog(CLogManager.e_MESSAGE_LEVEL.ERR, CLogManager.e_MESSAGE_TYPE.EXCEPTION, msg)
    End Sub

    ''' <summary>
    ''' Starts in data mode, so bytes arriving before the first command are read as packets or stray
    ''' text.
    ''' </summary>
    Private m_BITxxRMCommandMode As t_CommandMode = t_CommandMode.COMMAND_MODE_DATA
    ''' <summary>
    ''' FIFO of t_BITxxRMCommand entries: added at the tail by commMessageQueue_PutNewMsg and taken
    ''' from index 0 by commMessageQueue_SendMessage.
    ''' </summary>
    Private m_BITxxRMMsgList As New ArrayList
    ''' <summary>
    ''' Copy of the entry most recently taken from the queue; ParseATCommandResponse reads its
    ''' expected-reply settings when the reply arrives.
    ''' </summary>
    Private m_BITxxRMCurrentMsg As t_BITxxRMCommand

    ''' <summary>
    ''' Logs the text followed by the two-digit hex code of each character, e.g. "AT" gives "(char)
    ''' AT(hex)  41 54". If st is Nothing, ToCharArray throws and the Catch replaces it with one
    ''' space, logged as hex 20 after the prefix "exp- ". The Finally logs in both cases.
    ''' </summary>
    Private Function LogDebugUser(ByVal msgType As CLogManager.e_MESSAGE_TYPE, ByVal st As String) As Boolean
        Dim buff() As Char
        Dim i As Integer
        Dim HexValue As String = ""
        Try

            buff = st.ToCharArray
            For i = 0 To buff.Length - 1
                HexValue &= " " & Asc(buff(i)).ToString("X2")
            Next i
            If IsNothing(st) Then
                st = " "
            End If
            HexValue = "(hex) " & HexValue
        Catch exp As Exception
            If IsNothing(st) Then
                st = " "
            End If
            buff = st.ToCharArray
            For i = 0 To buff.Length - 1
                HexValue &= " " & Asc(buff(i)).ToString("X2")
            Next i
            If IsNothing(st) Then
                st = " "
            End If
            HexValue = "exp- (hex) " & HexValue
        Finally
            TraceLog(CLogManager.e_MESSAGE_LEVEL.NOTICE, msgType, "(char) " & st & HexValue & vbCrLf)
        End Try
    End Function
    ''' <summary>
    ''' Formats the first totbyte bytes as hex, adds a direction label chosen by msgType, and passes
    ''' the line to LogDebugUser, which appends a per-character hex dump of that text. For example,
    ''' bytes 08 1A with totbyte 2 give "BITxxRM RX: (2 Bytes) 08 1A ". totbyte must not exceed
    ''' buff.Length, or the loop reads past the array.
    ''' </summary>
    Private Sub TraceLog_ByteArray(ByVal buff() As Byte, ByVal totbyte As Integer, ByVal msgType As CLogManager.e_MESSAGE_TYPE)

        Dim s As String
        Dim i As Integer

        s = "(" & totbyte.ToString & " Bytes) "
        For i = 0 To totbyte - 1
            s &= buff(i).ToString("X2") & " "
        Next i
        s = s.Replace(vbLf, "<Lf>")
        s = s.Replace(vbCr, "<Cr>")
        If msgType = CLogManager.e_MESSAGE_TYPE.RECV Then
            s = "BITxxRM RX: " & s
        ElseIf msgType = CLogManager.e_MESSAGE_TYPE.SEND Then
            s = "BITxxRM TX: " & s
        ElseIf msgType = CLogManager.e_MESSAGE_TYPE.USER Then
            s = "BITxxRM USER: " & s
        Else
            s = "BITxxRM ???: " & s
        End If

        LogDebugUser(msgType, s)

    End Sub

    ''' <summary>
    ''' The hex dump is taken from the raw characters before CR, LF and form feed are swapped for
    ''' visible markers in the text part, so both views of the same reply appear on one line.
    ''' </summary>
    Private Function LogDebugRX(ByVal st As String) As Boolean
        Dim buff() As Char
        Dim i As Integer
        Dim HexValue As String = ""

        buff = st.ToCharArray()
        For i = 0 To buff.Length - 1
            HexValue &= " " & Asc(buff(i)).ToString("X2")
        Next i
        st = st.Replace(vbLf, "<Lf>")
        st = st.Replace(vbCr, "<Cr>")
        st = st.Replace(vbFormFeed, "<0x12>")
        HexValue = "(hex): " & HexValue & " || (text):" & st

        TraceLog(CLogManager.e_MESSAGE_LEVEL.NOTICE, CLogManager.e_MESSAGE_TYPE.RECV, serialPort.PortName & " RX: " & HexValue)

        Return True
    End Function
    ''' <summary>
    ''' Same layout as LogDebugRX, logged as SEND with a TX label.
    ''' </summary>
    Private Function LogDebugTX(ByVal st As String) As Boolean
        Dim buff() As Char
        Dim i As Integer
        Dim HexValue As String = ""

        buff = st.ToCharArray()
        For i = 0 To buff.Length - 1
            HexValue &= " " & Asc(buff(i)).ToString("X2")
        Next i

        st = st.Replace(vbLf, "<Lf>")
        st = st.Replace(vbCr, "<Cr>")
        st = st.Replace(vbFormFeed, "<0x12>")
        HexValue = "(hex): " & HexValue & " || (text):" & st

        TraceLog(CLogManager.e_MESSAGE_LEVEL.NOTICE, CLogManager.e_MESSAGE_TYPE.SEND, serialPort.PortName & " TX: " & HexValue)
        Return True
    End Function
    ''' <summary>
    ''' Wraps LogDebugRX so that a formatting failure is logged as an exception instead of leaving
    ''' this method.
    ''' </summary>
    Private Sub LogDataReceived(ByVal stRxBuffer As String)

        Try
            LogDebugRX(stRxBuffer)
        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
        End Try

    End Sub

    #End Region

#End Region

#Region "Open Close Port"

    ''' <summary>
    ''' Any open connection is closed first so the new settings take effect. ReceivedBytesThreshold 1
    ''' raises DataReceived as soon as one byte is buffered. ReadTimeout bounds each ReadByte in the packet path. Any failure returns False
    ''' without logging.
    ''' </summary>
    Public Function OpenPort(ByVal PortName As String, ByVal Baudrate As Integer, ByVal Parity As System.IO.Ports.Parity, ByVal DataBits As Integer, ByVal StopBits As System.IO.Ports.StopBits, ByVal Handshake As System.IO.Ports.Handshake, Optional ByVal ReadTimeoutMS As Integer = 500) As Boolean
        Try
            If serialPort.IsOpen Then serialPort.Close()
            With serialPort
                .PortName = PortName
                .BaudRate = Baudrate
                .Parity = Parity
                .DataBits = DataBits
                .StopBits = StopBits
                .Handshake = Handshake
                ' Mono throws NotImplementedException on this setter; 1 is already its default there.
                If Not MonoSerial.IsMono Then .ReceivedBytesThreshold = 1
                .ReadTimeout = ReadTimeoutMS
            End With
            serialPort.Open()
            ' Called only after Open succeeds; if Open throws, the Catch returns False before
            ' reaching it.
            MonoSerial.WatchDataReceived(serialPort)
            TraceLog(CLogManager.e_MESSAGE_LEVEL.NOTICE, CLogManager.e_MESSAGE_TYPE.USER, serialPort.PortName & " connected.")
            Return True
        Catch ex As Exception
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Unread input is discarded before closing. The disconnect is logged and True is returned even
    ''' when the port was not open; only an exception from the discard or the close returns False.
    ''' </summary>
    Public Function ClosePort() As Boolean

        Try
            If serialPort.IsOpen Then
                serialPort.DiscardInBuffer()
                serialPort.Close()
            End If

            TraceLog(CLogManager.e_MESSAGE_LEVEL.NOTICE, CLogManager.e_MESSAGE_TYPE.USER, serialPort.PortName & " disconnected.")
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function

#End Region

#Region "Receiver Event Function"

    ''' <summary>
    ''' Runs on the serial thread for line errors such as Frame, Overrun or RXParity. The error is
    ''' only logged, and the queued command and the mode are left as they are.
    ''' </summary>
    Sub onErrorReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialErrorReceivedEventArgs) Handles serialPort.ErrorReceived

        Dim errorMessage As String

        errorMessage = "Exception (Serial Error): " & e.EventType.ToString
        TraceLog(CLogManager.e_MESSAGE_LEVEL.ERR, CLogManager.e_MESSAGE_TYPE.EXCEPTION, errorMessage)

    End Sub
    ''' <summary>
    ''' Set by commMessageQueue_SendMessage from each command it sends and read by the DataReceived
    ''' handler. Incoming bytes are therefore decoded according to the most recent command, not by
    ''' their own content.
    ''' </summary>
    Public Property CallingActionCommandMode() As t_CommandMode
        Get
            Return m_BITxxRMCommandMode
        End Get
        Set(ByVal value As t_CommandMode)
            m_BITxxRMCommandMode = value
        End Set
    End Property
    ''' <summary>
    ''' Runs on a serial port thread, not the UI thread. In AT mode it gathers text for a fixed
    ''' window, stores and counts it as one reply, and raises RESPONSE_AT. In data mode it reads one
    ''' byte: a packet start byte leads to a header-plus-length read that is raised as
    ''' RESPONSE_RxData, and any other byte starts a text read that is only logged. Both paths set
    ''' the port to IDLE.
    ''' </summary>
    Sub commMessageQueue_onDataReceived(ByVal sender As Object, ByVal e As System.IO.Ports.SerialDataReceivedEventArgs) Handles serialPort.DataReceived
        Dim strRcvAux As String
        Dim buff() As Byte
        Dim i As Integer

        If CallingActionCommandMode = t_CommandMode.COMMAND_MODE_AT Then
            strRcvAux = ""
            ' An AT reply is everything that arrives within 500 ms of this event; bytes arriving
            ' after that are left for a later DataReceived. The window is timed by the clock: a
            ' WinForms timer would tick only on a thread that pumps messages, which this serial
            ' thread does not. ReadExisting is called only with bytes waiting, since with none it
            ' waits ReadTimeout and throws (Mono).
            Dim daCollectEnd As DateTime = Now.AddMilliseconds(500)
            Do
                If serialPort.BytesToRead > 0 Then strRcvAux &= serialPort.ReadExisting()
            Loop Until Now >= daCollectEnd

            LogDebugRX(strRcvAux)
            ParseReceivedString(strRcvAux)
            ' Counts this burst as one reply for SendATcmdWaitResponse, once the reply it reads is
            ' stored. Any text counts, including an error string.
            CheckCommandInterfaceFlags()
            m_PortStatus = e_PORTSTATUS.IDLE

            ' Raised after the reply is stored and counted and the port is IDLE, so a handler may
            ' queue the next command right away.
            RaiseEvent BITxxRMEvent(t_BITxxRMEvents.RESPONSE_AT, Nothing, strRcvAux)

        ElseIf CallingActionCommandMode = t_CommandMode.COMMAND_MODE_DATA Then

            ' If this first ReadByte times out or fails, the byte becomes 0, which is not a packet
            ' start, so the text branch below handles it.
            ReDim buff(0)
            Try
                buff(0) = CByte(serialPort.ReadByte)
            Catch exp As Exception
                m_CTraceLog.TraceException(exp, False)
                buff(0) = 0
            End Try

            If buff(0) = TMTC_TC Or buff(0) = TMTC_TM Then
                Try
                    ' Each ReDim Preserve grows the array by one before the next header byte is
                    ' stored, so after index 8 it holds TMTC_TC_HEADER_SIZE bytes.
                    ReDim Preserve buff(buff.Length)
                    buff(1) = CByte(serialPort.ReadByte)
                    ReDim Preserve buff(buff.Length)
                    buff(2) = CByte(serialPort.ReadByte)
                    ReDim Preserve buff(buff.Length)
                    buff(3) = CByte(serialPort.ReadByte)
                    ReDim Preserve buff(buff.Length)
                    buff(4) = CByte(serialPort.ReadByte)
                    ReDim Preserve buff(buff.Length)
                    buff(5) = CByte(serialPort.ReadByte)
                    ReDim Preserve buff(buff.Length)
                    buff(6) = CByte(serialPort.ReadByte)
                    ReDim Preserve buff(buff.Length)
                    buff(7) = CByte(serialPort.ReadByte)
                    ReDim Preserve buff(buff.Length)
                    buff(8) = CByte(serialPort.ReadByte)
                    ' Byte 3 is the total packet length including the header. For 12, the array
                    ' becomes 12 bytes and the loop reads 3 more into indices 9 to 11. For exactly
                    ' 9, no more bytes are read; a value below 9 shortens the array and the loop
                    ' does not run.
                    ReDim Preserve buff(buff(3) - 1)
                    For i = 0 To (buff.Length - TMTC_TC_HEADER_SIZE) - 1
                        buff(TMTC_TC_HEADER_SIZE + i) = CByte(serialPort.ReadByte)
                    Next

                Catch exp As Exception
                    m_CTraceLog.TraceException(exp, False)
                End Try


                TraceLog_ByteArray(buff, buff.Length, CLogManager.e_MESSAGE_TYPE.RECV)

                m_PortStatus = e_PORTSTATUS.IDLE
                ' Raised on the serial thread with the port already IDLE.
                ProcessTMTCPacket(buff)

            Else
                ' Text that does not start a packet: the first byte plus all buffered input is
                ' drained and logged as an EXCEPTION-type entry, and no event is raised.
                strRcvAux = Convert.ToChar(buff(0))
                Do
                    strRcvAux &= serialPort.ReadExisting()
                Loop Until (serialPort.BytesToRead = 0)

                LogDebugUser(CLogManager.e_MESSAGE_TYPE.EXCEPTION, strRcvAux)
                m_PortStatus = e_PORTSTATUS.IDLE
            End If

        End If

    End Sub
    ''' <summary>
    ''' The result is True whenever ParseATCommandResponse does not throw, whether or not the reply
    ''' matched. On an exception it logs, tries to send the next queued command, and returns False.
    ''' </summary>
    Public Function ParseReceivedString(ByVal strRxBuffer As String) As Boolean

        Try
            ParseReceivedString = ParseATCommandResponse(m_BITxxRMCurrentMsg, strRxBuffer)
            Return True
        Catch ex As Exception

            TraceException(m_MODULENAME, ex)

            commMessageQueue_SendMessage() 'When there are any error the next command has to be sent....

            Return False
        End Try

    End Function

#End Region

#Region "InterPacket Control"
    ''' <summary>
    ''' Stores the raw reply first, so SendATcmdWaitResponse sees it whatever the check finds. The
    ''' comparison runs only when the command asks for it. SendATCommand, SendDataPacket and
    ''' SendATCmd_StartRequest all set CheckExpectedResponse False, and the result is then False.
    ''' </summary>
    Private Function ParseATCommandResponse(ByVal currentCmd As t_BITxxRMCommand, ByVal strRxBuffer As String) As Boolean

        m_RcvATResponse = strRxBuffer

        If currentCmd.CheckExpectedResponse Then
            ParseATCommandResponse = CheckStandardResponse(currentCmd.ATResponseExpected, strRxBuffer)
            If ParseATCommandResponse Then
                LogDebugUser(CLogManager.e_MESSAGE_TYPE.RECV, "check AT command:  OK")
            Else
                LogDebugUser(CLogManager.e_MESSAGE_TYPE.RECV, "check AT command:  ERRROR")
            End If
        End If

    End Function

    ''' <summary>
    ''' Exact, case-sensitive match of the whole reply, line endings included: "OK" &amp; vbCrLf
    ''' against "OK" returns False.
    ''' </summary>
    Public Function CheckStandardResponse(ByVal ATResponseExpected As String, ByVal ReceivedString As String) As Boolean

        If String.Compare(ReceivedString, ATResponseExpected) = 0 Then
            Return True
        Else
            Return False

        End If

    End Function
#End Region

#Region "TmTc Control Section"


    ''' <summary>
    ''' Hands a received packet to BITxxRMEvent handlers with empty text, on the serial thread.
    ''' </summary>
    Private Function ProcessTMTCPacket(ByVal rxBuff() As Byte) As Boolean

        RaiseEvent BITxxRMEvent(t_BITxxRMEvents.RESPONSE_RxData, rxBuff, "")


    End Function

#End Region

#Region "Commmessage Queue Manager"

    ''' <summary>
    ''' Adds a copy of the structure at the tail; the caller decides when to try sending it.
    ''' </summary>
    Private Function commMessageQueue_PutNewMsg(ByVal newATcommand As t_BITxxRMCommand) As Boolean
        m_BITxxRMMsgList.Add(newATcommand)
    End Function
    ''' <summary>
    ''' Queues one AT command ending in CR LF and tries to send it at once. It returns True even
    ''' when the send was postponed because the port was BUSY; the entry then stays queued until a
    ''' later send call takes it from the head.
    ''' </summary>
    Public Function SendATCommand(ByVal strATCmd As String) As Boolean
        Dim ATCmd As t_BITxxRMCommand
        Try
            ATCmd.ATCommandString = strATCmd & vbCrLf
            ATCmd.ATResponseExpected = ""
            ATCmd.CheckExpectedResponse = False
            ATCmd.WaitMillisecBeforeNextCommand = 0
            ATCmd.DataPacket = Nothing
            ATCmd.Command = t_CommandMode.COMMAND_MODE_AT
            ATCmd.NumberOfByteToRx = 1

            commMessageQueue_PutNewMsg(ATCmd)
            commMessageQueue_SendMessage()

            Return True
        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return False
        End Try
    End Function
    ''' <summary>
    ''' Queues a binary packet and sends it at once. False means it was not written now: it is
    ''' either still queued because the port was busy, or already removed after a write failure.
    ''' </summary>
    Public Function SendDataPacket(ByVal txBuffer() As Byte) As Boolean
        Dim ATCmd As t_BITxxRMCommand
        Try
            ATCmd.ATCommandString = ""
            ATCmd.ATResponseExpected = ""
            ATCmd.CheckExpectedResponse = False
            ATCmd.WaitMillisecBeforeNextCommand = 0
            ATCmd.DataPacket = txBuffer
            ATCmd.Command = t_CommandMode.COMMAND_MODE_DATA
            ATCmd.NumberOfByteToRx = 1

            commMessageQueue_PutNewMsg(ATCmd)
            If Not commMessageQueue_SendMessage() Then Return False

            Return True
        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Spins on a Stopwatch without sleeping or pumping messages, so the calling thread is fully
    ''' occupied for intervalMS; zero or a negative value returns at once.
    ''' </summary>
    Private Sub WaitWithThreadMillisec(ByVal intervalMS As Integer)
        Dim sw As New Stopwatch
        sw.Start()
        Do While sw.ElapsedMilliseconds() < intervalMS
            ' wait
        Loop
        sw.Stop()
    End Sub
    ''' <summary>
    ''' When True, AT commands are written one character at a time with iATCmdWithCharDelay ms after
    ''' each character. With the default 20 ms, "AT+NA=???" plus CR (10 characters) takes about 200
    ''' ms.
    ''' </summary>
    Public boATcmdWithCharDelay As Boolean = True
    Public iATCmdWithCharDelay As Integer = 20
    ''' <summary>
    ''' Sends the head of the queue, at most one entry per call, and returns False for an empty
    ''' queue. A BUSY port or an active break raises RAISED_Exception, logs, and returns False with
    ''' the entry left queued. Otherwise the entry is removed before writing, so a failed write is
    ''' not retried.
    ''' </summary>
    Private Function commMessageQueue_SendMessage() As Boolean

        Dim i As Integer

        Try

            If m_BITxxRMMsgList.Count = 0 Then
                Return False
            End If

            ' On a closed port BreakState throws; the outer Catch logs it and returns False with
            ' the entry still queued.
            If m_PortStatus = e_PORTSTATUS.BUSY Or serialPort.BreakState Then
                RaiseEvent BITxxRMEvent(t_BITxxRMEvents.RAISED_Exception, Nothing, "")
                TraceLog(CLogManager.e_MESSAGE_LEVEL.EXCEPTION, CLogManager.e_MESSAGE_TYPE.USER, " Command Posponed. Port is still busy")
                Return False
            End If
            m_BITxxRMCurrentMsg = CType(m_BITxxRMMsgList.Item(0), t_BITxxRMCommand)
            m_BITxxRMMsgList.RemoveAt(0)

            ' Set before writing, so a reply that arrives during a character-delayed write is
            ' already decoded in the right mode.
            CallingActionCommandMode = m_BITxxRMCurrentMsg.Command

            If CallingActionCommandMode = t_CommandMode.COMMAND_MODE_AT Then
                m_PortStatus = e_PORTSTATUS.BUSY

                LogDebugTX(m_BITxxRMCurrentMsg.ATCommandString)

                If boATcmdWithCharDelay Then
                    Dim buff() As Char
                    buff = m_BITxxRMCurrentMsg.ATCommandString.ToCharArray()
                    For i = 0 To buff.Length - 1
                        serialPort.Write(buff, i, 1)
                        If iATCmdWithCharDelay > 0 Then
                            WaitWithThreadMillisec(iATCmdWithCharDelay)
                        End If
                    Next i
                Else
                    serialPort.Write(m_BITxxRMCurrentMsg.ATCommandString)
                End If

                ' Back to IDLE as soon as the text is written; the reply is not awaited here.
                m_PortStatus = e_PORTSTATUS.IDLE

            ElseIf CallingActionCommandMode = t_CommandMode.COMMAND_MODE_DATA Then
                m_PortStatus = e_PORTSTATUS.BUSY
                Try
                    ' A Nothing DataPacket throws here, is logged, and returns False; the Finally
                    ' still resets the port to IDLE.
                    TraceLog_ByteArray(m_BITxxRMCurrentMsg.DataPacket, m_BITxxRMCurrentMsg.DataPacket.Length, CLogManager.e_MESSAGE_TYPE.SEND)
                    serialPort.Write(m_BITxxRMCurrentMsg.DataPacket, 0, m_BITxxRMCurrentMsg.DataPacket.Length)
                Catch ex As Exception
                    TraceException(m_MODULENAME, ex)
                    Return False
                Finally
                    m_PortStatus = e_PORTSTATUS.IDLE
                End Try

            End If
            Return True
        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            ' A failed AT write must not leave the port BUSY for every later command.
            m_PortStatus = e_PORTSTATUS.IDLE
            Return False
        End Try


    End Function

#End Region

#Region "Command Interface Function"

    ''' <summary>
    ''' Runs on the thread that enabled the timer, during its DoEvents calls. It marks the wait as
    ''' expired and disables the timer, so it fires once per arming.
    ''' </summary>
    Private Sub stCommandInterface_Timer_TimeExpired(ByVal sender As Object, ByVal e As System.EventArgs) Handles stCommandInterface_timer.Tick
        stCommandInterface.TimeoutIsExpired = True
        stCommandInterface_timer.Enabled = False
    End Sub
    ''' <summary>
    ''' Disabling first restarts the countdown from the new interval even if an earlier wait left
    ''' the timer running, and the expired flag is cleared after arming. An interval below 1 makes
    ''' the setter throw, and False is returned.
    ''' </summary>
    Private Function stCommandInterface_Timer_EnabledTimeout(ByVal Interval As Integer) As Boolean

        Try
            stCommandInterface_timer.Enabled = False

            stCommandInterface_timer.Interval = Interval
            stCommandInterface_timer.Enabled = True
            stCommandInterface.TimeoutIsExpired = False
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Called once per AT reply burst from the serial thread. With ExpectedNumOfRxRequest 1, the
    ''' first burst moves Request from QUEUED to DONE; bursts arriving when no AT request is queued
    ''' leave the counts unchanged.
    ''' </summary>
    Private Sub CheckCommandInterfaceFlags()
        ' Check the Response Expected
        If stCommandInterface.Request = t_RequestType.REQUEST_ATCOMMAND_QUEUED Then
            stCommandInterface.NumOfRxRequest += 1
            If stCommandInterface.NumOfRxRequest >= stCommandInterface.ExpectedNumOfRxRequest Then
                stCommandInterface.Request = t_RequestType.REQUEST_ATCOMMAND_DONE
            End If
        End If

    End Sub
    ''' <summary>
    ''' Blocks the caller while pumping the message loop with Application.DoEvents, which lets the
    ''' timeout timer tick and other UI events run meanwhile. It returns True when the awaited state
    ''' comes first, and False on StopWaiting or an expired timeout. DisableTimeout stops the timer
    ''' and waits without a limit; boRestartTimeout False keeps a deadline that is already running.
    ''' </summary>
    Public Function WaitRequestResponse(ByVal WaitRequestType As t_RequestType, ByVal TimeoutMillisec As Integer, Optional ByVal DisableTimeout As Boolean = False, Optional ByVal boRestartTimeout As Boolean = True) As Boolean

        stCommandInterface.StopWaiting = False
        If DisableTimeout Then
            stCommandInterface.TimeoutIsExpired = False
            stCommandInterface_timer.Enabled = False
        Else
            If boRestartTimeout Then
                stCommandInterface_Timer_EnabledTimeout(TimeoutMillisec)
            End If
        End If

        If WaitRequestType = t_RequestType.REQUEST_ATCOMMAND_DONE Then
            ' The count test also ends the wait when ExpectedNumOfRxRequest is 0, which happens if
            ' SendATCmd_StartRequest threw: 0 >= 0 holds at once.
            Do Until (stCommandInterface.Request = WaitRequestType) Or stCommandInterface.TimeoutIsExpired Or (stCommandInterface.NumOfRxRequest >= stCommandInterface.ExpectedNumOfRxRequest)
                Application.DoEvents()
                If stCommandInterface.StopWaiting = True Then
                    Return False
                End If
            Loop
        ElseIf WaitRequestType = t_RequestType.REQUEST_RX_DATA_DONE Then
            Do Until (stCommandInterface.Response = t_RequestType.REQUEST_RX_DATA_DONE) Or stCommandInterface.TimeoutIsExpired
                Application.DoEvents()
                If stCommandInterface.StopWaiting = True Then
                    Return False
                End If
            Loop
        End If

        ' One last pump lets a pending tick set the flag, so a reply and a timeout that coincide
        ' report False.
        Application.DoEvents()
        If stCommandInterface.TimeoutIsExpired = True Then
            Return False
        End If

        Return True

    End Function
    ''' <summary>
    ''' Same as SendATCommand but ends the command with CR only. The return value is used as the
    ''' number of replies to wait for: 1 after queuing, even if the send was postponed, and 0 if
    ''' building or queuing threw.
    ''' </summary>
    Public Function SendATCmd_StartRequest(ByVal strATCmd As String) As Integer

        Dim ATCmd As t_BITxxRMCommand

        Try
            ATCmd.ATCommandString = strATCmd & vbCr
            ATCmd.ATResponseExpected = ""
            ATCmd.CheckExpectedResponse = False
            ATCmd.WaitMillisecBeforeNextCommand = 0
            ATCmd.DataPacket = Nothing
            ATCmd.Command = t_CommandMode.COMMAND_MODE_AT
            ATCmd.NumberOfByteToRx = 1

            commMessageQueue_PutNewMsg(ATCmd)
            commMessageQueue_SendMessage()

            Return 1
        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return 0
        End Try
    End Function
    ''' <summary>
    ''' Arms stCommandInterface for one reply, sends, then waits up to Timeout ms. On timeout the
    ''' reply is "" and the result False; otherwise the reply is the last text stored by
    ''' ParseATCommandResponse. With boCheckResponse the reply must contain strCheckAtResp, e.g.
    ''' "OK" is found in "OK" &amp; vbCrLf. Without it, any reply text counts as success.
    ''' </summary>
    Public Function SendATcmdWaitResponse(ByVal ATstring As String, ByRef RcvATResponse As String, ByVal Timeout As Integer, ByVal boCheckResponse As Boolean, ByVal strCheckAtResp As String) As Boolean

        Try
            ' The request is armed before sending, so a reply that arrives during the
            ' character-delayed write is already counted.
            With stCommandInterface
                .Request = t_RequestType.REQUEST_ATCOMMAND_QUEUED
                .NumOfRxRequest = 0
                .ExpectedNumOfRxRequest = SendATCmd_StartRequest(ATstring)
            End With

            If WaitRequestResponse(t_RequestType.REQUEST_ATCOMMAND_DONE, Timeout) = False Then
                RcvATResponse = ""
                Return False
            Else
                RcvATResponse = m_RcvATResponse
                If boCheckResponse = False Then
                    Return True
                Else
                    If RcvATResponse.Contains(strCheckAtResp) Then
                        Return True
                    Else
                        Return False
                    End If
                End If
            End If
        Catch ex As Exception
            TraceException(m_MODULENAME, ex)
            Return False
        End Try
    End Function

#End Region

#Region "Specific Command Interface Function"

    ''' <summary>
    ''' Set by the timerStop tick and polled by CloseBITxxRMDATAConnection.
    ''' </summary>
    Private g_timerStopIsExpired As Boolean = False
    Private Sub onTimerStop1_TimeExpired(ByVal sender As Object, ByVal e As System.EventArgs) Handles timerStop.Tick
        timerStop.Enabled = False
        g_timerStopIsExpired = True
    End Sub
    ''' <summary>
    ''' Clears the flag before enabling, so a True left from an earlier pause does not end the new
    ''' one at once.
    ''' </summary>
    Private Function timerStop_EnabledTimeout(ByVal Interval As Integer) As Boolean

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
    ''' <summary>
    ''' Leaves data mode and hangs up before closing. The three-byte packet is sent in data mode, a
    ''' fixed 2000 ms pause follows with messages pumped, and then ATH must get a reply within 2000
    ''' ms. Only then is the port closed, and ClosePort's result is returned. Each earlier failure
    ''' shows a message box and returns False with the port still open.
    ''' </summary>
    Public Function CloseBITxxRMDATAConnection() As Boolean

        Dim FunctionName As String
        Dim strATResponse As String
        Dim txpacket(2) As Byte

        FunctionName = "CloseBITxxRMDATAConnection"
        strATResponse = ""

        txpacket(0) = &H2B
        txpacket(1) = &H2B
        txpacket(2) = &H2B

        ' Leave Data Mode and come back to AT COmmand Mode
        '   The Command is + + + (transmitted Without ENTER)
        If SendDataPacket(txpacket) = False Then
            MessageBox.Show("Error Sending a Data Packet: + + + ", FunctionName)
            Return False
        End If

        ' now wait 2 sec to be sure that escape code sequence has been done. 
        timerStop_EnabledTimeout(2000)
        ' Pumps messages so the timerStop tick can run; this loop has no other exit.
        Do
            Application.DoEvents()
        Loop Until g_timerStopIsExpired


        ' The reply text is not checked (boCheckResponse False); any text within the timeout
        ' counts.
        If SendATcmdWaitResponse("ATH", strATResponse, 2000, False, "OK") = False Then
            MsgBox("Cannot activate communication on (ATH Command Error)", MsgBoxStyle.OkOnly, FunctionName)
            Return False
        End If

        CloseBITxxRMDATAConnection = ClosePort()


    End Function

    ''' <summary>
    ''' Read pattern shared by the Read_ methods below. The local query, or with boRemoteControl the
    ''' RC form, is sent; CR and LF in the reply become spaces, and CUtils converts the text. On a
    ''' timeout the output argument is left unchanged; if conversion fails it is set to 0. Both
    ''' cases return False.
    ''' </summary>
    Public Function Read_NetworkAddress(ByRef u8NetworkAddress As Byte, ByVal boRemoteControl As Boolean, ByVal Timeout As Integer) As Boolean

        Dim strATResponse As String = ""
        Dim strCmd As String = "AT+NA=???"
        Dim strRcmd As String = "AT+RCNA=???"
        Dim u8tmp As Byte = CByte(255)

        If boRemoteControl Then
            strCmd = strRcmd
        End If
        If Not SendATcmdWaitResponse(strCmd, strATResponse, Timeout, False, "") Then Return False
        strATResponse = strATResponse.Replace(vbCr, " ")
        strATResponse = strATResponse.Replace(vbLf, " ")
        If Not SEUTILS.CUtils.ConvertStringToByteValue(strATResponse, u8tmp) Then
            u8NetworkAddress = CByte(0)
            Return False
        End If
        u8NetworkAddress = u8tmp
        Return True

    End Function
    ''' <summary>
    ''' Write pattern shared by the Write_ methods below. The value is padded to three digits, e.g.
    ''' 7 gives "AT+NA=007". Success needs the reply, after CR and LF are blanked and outer spaces
    ''' trimmed, to equal "Ok", so "Ok" &amp; vbCrLf passes.
    ''' </summary>
    Public Function Write_NetworkAddress(ByVal u8NetworkAddress As Byte, ByVal boRemoteControl As Boolean, ByVal Timeout As Integer) As Boolean
        Dim strATResponse As String = ""
        Dim strCmd As String = "AT+NA="
        Dim strRcmd As String = "AT+RCNA="
        Dim strValue As String
        Dim u8tmp As Byte = CByte(255)

        If boRemoteControl Then
            strCmd = strRcmd
        End If

        strValue = u8NetworkAddress.ToString("000")
        strCmd &= strValue

        If Not SendATcmdWaitResponse(strCmd, strATResponse, Timeout, False, "") Then Return False
        strATResponse = strATResponse.Replace(vbCr, " ")
        strATResponse = strATResponse.Replace(vbLf, " ")
        If Trim(strATResponse) = "Ok" Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Uses ConvertString2Uint16 for the 16-bit value; on conversion failure the output is set to
    ''' 0.
    ''' </summary>
    Public Function Read_MyAddress(ByRef u16MyAddress As UInt16, ByVal boRemoteControl As Boolean, ByVal Timeout As Integer) As Boolean

        Dim strATResponse As String = ""
        Dim strCmd As String = "AT+MA=?????"
        Dim strRcmd As String = "AT+RCMA=?????"
        Dim u16tmp As UInt16 = 65535

        If boRemoteControl Then
            strCmd = strRcmd
        End If
        If Not SendATcmdWaitResponse(strCmd, strATResponse, Timeout, False, "") Then Return False
        strATResponse = strATResponse.Replace(vbCr, " ")
        strATResponse = strATResponse.Replace(vbLf, " ")
        If Not SEUTILS.CUtils.ConvertString2Uint16(strATResponse, u16tmp) Then
            u16MyAddress = CByte(0)
            Return False
        End If
        u16MyAddress = u16tmp
        Return True

    End Function
    ''' <summary>
    ''' Pads to five digits: 1234 gives "AT+MA=01234", and 65535 fits exactly.
    ''' </summary>
    Public Function Write_MyAddress(ByVal u16MyAddress As UInt16, ByVal boRemoteControl As Boolean, ByVal Timeout As Integer) As Boolean
        Dim strATResponse As String = ""
        Dim strCmd As String = "AT+MA="
        Dim strRcmd As String = "AT+RCMA="
        Dim strValue As String
        Dim u8tmp As Byte = CByte(255)

        If boRemoteControl Then
            strCmd = strRcmd
        End If

        strValue = u16MyAddress.ToString("00000")
        strCmd &= strValue

        If Not SendATcmdWaitResponse(strCmd, strATResponse, Timeout, False, "") Then Return False
        strATResponse = strATResponse.Replace(vbCr, " ")
        strATResponse = strATResponse.Replace(vbLf, " ")
        If Trim(strATResponse) = "Ok" Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Reads a 16-bit value the same way as Read_MyAddress, from the DA query.
    ''' </summary>
    Public Function Read_DestinationAddress(ByRef u16DestinationAddress As UInt16, ByVal boRemoteControl As Boolean, ByVal Timeout As Integer) As Boolean

        Dim strATResponse As String = ""
        Dim strCmd As String = "AT+DA=?????"
        Dim strRcmd As String = "AT+RCDA=?????"
        Dim u16tmp As UInt16 = 65535

        If boRemoteControl Then
            strCmd = strRcmd
        End If
        If Not SendATcmdWaitResponse(strCmd, strATResponse, Timeout, False, "") Then Return False
        strATResponse = strATResponse.Replace(vbCr, " ")
        strATResponse = strATResponse.Replace(vbLf, " ")
        If Not SEUTILS.CUtils.ConvertString2Uint16(strATResponse, u16tmp) Then
            u16DestinationAddress = CByte(0)
            Return False
        End If
        u16DestinationAddress = u16tmp
        Return True

    End Function
    ''' <summary>
    ''' Five-digit padding as in Write_MyAddress, e.g. 80 gives "AT+DA=00080".
    ''' </summary>
    Public Function Write_DestinationAddress(ByVal u16DestinationAddress As UInt16, ByVal boRemoteControl As Boolean, ByVal Timeout As Integer) As Boolean
        Dim strATResponse As String = ""
        Dim strCmd As String = "AT+DA="
        Dim strRcmd As String = "AT+RCDA="
        Dim strValue As String
        Dim u8tmp As Byte = CByte(255)

        If boRemoteControl Then
            strCmd = strRcmd
        End If

        strValue = u16DestinationAddress.ToString("00000")
        strCmd &= strValue

        If Not SendATcmdWaitResponse(strCmd, strATResponse, Timeout, False, "") Then Return False
        strATResponse = strATResponse.Replace(vbCr, " ")
        strATResponse = strATResponse.Replace(vbLf, " ")
        If Trim(strATResponse) = "Ok" Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Byte result via ConvertStringToByteValue, like Read_NetworkAddress.
    ''' </summary>
    Public Function Read_Channel(ByRef u8Channel As Byte, ByVal boRemoteControl As Boolean, ByVal Timeout As Integer) As Boolean

        Dim strATResponse As String = ""
        Dim strCmd As String = "AT+CH=???"
        Dim strRcmd As String = "AT+RCCH=???"
        Dim u8tmp As Byte = CByte(255)

        If boRemoteControl Then
            strCmd = strRcmd
        End If
        If Not SendATcmdWaitResponse(strCmd, strATResponse, Timeout, False, "") Then Return False
        strATResponse = strATResponse.Replace(vbCr, " ")
        strATResponse = strATResponse.Replace(vbLf, " ")
        If Not SEUTILS.CUtils.ConvertStringToByteValue(strATResponse, u8tmp) Then
            u8Channel = CByte(0)
            Return False
        End If
        u8Channel = u8tmp
        Return True

    End Function
    ''' <summary>
    ''' Three-digit padding covers the whole byte range: 255 gives "AT+CH=255" and 0 gives
    ''' "AT+CH=000".
    ''' </summary>
    Public Function Write_Channel(ByVal u8Channel As Byte, ByVal boRemoteControl As Boolean, ByVal Timeout As Integer) As Boolean
        Dim strATResponse As String = ""
        Dim strCmd As String = "AT+CH="
        Dim strRcmd As String = "AT+RCCH="
        Dim strValue As String
        Dim u8tmp As Byte = CByte(255)

        If boRemoteControl Then
            strCmd = strRcmd
        End If

        strValue = u8Channel.ToString("000")
        strCmd &= strValue

        If Not SendATcmdWaitResponse(strCmd, strATResponse, Timeout, False, "") Then Return False
        strATResponse = strATResponse.Replace(vbCr, " ")
        strATResponse = strATResponse.Replace(vbLf, " ")
        If Trim(strATResponse) = "Ok" Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' The CS command letters are used in both the local and the RC form.
    ''' </summary>
    Public Function Write_CCA(ByVal u8CCA As Byte, ByVal boRemoteControl As Boolean, ByVal Timeout As Integer) As Boolean
        Dim strATResponse As String = ""
        Dim strCmd As String = "AT+CS="
        Dim strRcmd As String = "AT+RCCS="
        Dim strValue As String
        Dim u8tmp As Byte = CByte(255)

        If boRemoteControl Then
            strCmd = strRcmd
        End If

        strValue = u8CCA.ToString("000")
        strCmd &= strValue

        If Not SendATcmdWaitResponse(strCmd, strATResponse, Timeout, False, "") Then Return False
        strATResponse = strATResponse.Replace(vbCr, " ")
        strATResponse = strATResponse.Replace(vbLf, " ")
        If Trim(strATResponse) = "Ok" Then
            Return True
        Else
            Return False
        End If

    End Function
    Public Function Write_RFConfig(ByVal u8RFConfig As Byte, ByVal boRemoteControl As Boolean, ByVal Timeout As Integer) As Boolean
        Dim strATResponse As String = ""
        Dim strCmd As String = "AT+RF="
        Dim strRcmd As String = "AT+RCRF="
        Dim strValue As String
        Dim u8tmp As Byte = CByte(255)

        If boRemoteControl Then
            strCmd = strRcmd
        End If

        strValue = u8RFConfig.ToString("000")
        strCmd &= strValue

        If Not SendATcmdWaitResponse(strCmd, strATResponse, Timeout, False, "") Then Return False
        strATResponse = strATResponse.Replace(vbCr, " ")
        strATResponse = strATResponse.Replace(vbLf, " ")
        If Trim(strATResponse) = "Ok" Then
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' The Timeout argument bounds the wait for the reply, while u8Timeout is the value written,
    ''' e.g. 30 gives "AT+TO=030".
    ''' </summary>
    Public Function Write_Timeout(ByVal u8Timeout As Byte, ByVal boRemoteControl As Boolean, ByVal Timeout As Integer) As Boolean
        Dim strATResponse As String = ""
        Dim strCmd As String = "AT+TO="
        Dim strRcmd As String = "AT+RCTO="
        Dim strValue As String
        Dim u8tmp As Byte = CByte(255)

        If boRemoteControl Then
            strCmd = strRcmd
        End If

        strValue = u8Timeout.ToString("000")
        strCmd &= strValue

        If Not SendATcmdWaitResponse(strCmd, strATResponse, Timeout, False, "") Then Return False
        strATResponse = strATResponse.Replace(vbCr, " ")
        strATResponse = strATResponse.Replace(vbLf, " ")
        If Trim(strATResponse) = "Ok" Then
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' On a reply timeout u8PowerLevel keeps the caller's value; only a failed conversion sets it
    ''' to 0.
    ''' </summary>
    Public Function Read_PowerLevel(ByRef u8PowerLevel As Byte, ByVal boRemoteControl As Boolean, ByVal Timeout As Integer) As Boolean

        Dim strATResponse As String = ""
        Dim strCmd As String = "AT+PA=???"
        Dim strRcmd As String = "AT+RCPA=???"
        Dim u8tmp As Byte = CByte(255)

        If boRemoteControl Then
            strCmd = strRcmd
        End If
        If Not SendATcmdWaitResponse(strCmd, strATResponse, Timeout, False, "") Then Return False
        strATResponse = strATResponse.Replace(vbCr, " ")
        strATResponse = strATResponse.Replace(vbLf, " ")
        If Not SEUTILS.CUtils.ConvertStringToByteValue(strATResponse, u8tmp) Then
            u8PowerLevel = CByte(0)
            Return False
        End If
        u8PowerLevel = u8tmp
        Return True

    End Function
    Public Function Write_PowerLevel(ByVal u8PowerLevel As Byte, ByVal boRemoteControl As Boolean, ByVal Timeout As Integer) As Boolean
        Dim strATResponse As String = ""
        Dim strCmd As String = "AT+PA="
        Dim strRcmd As String = "AT+RCPA="
        Dim strValue As String
        Dim u8tmp As Byte = CByte(255)

        If boRemoteControl Then
            strCmd = strRcmd
        End If

        strValue = u8PowerLevel.ToString("000")
        strCmd &= strValue

        If Not SendATcmdWaitResponse(strCmd, strATResponse, Timeout, False, "") Then Return False
        strATResponse = strATResponse.Replace(vbCr, " ")
        strATResponse = strATResponse.Replace(vbLf, " ")
        If Trim(strATResponse) = "Ok" Then
            Return True
        Else
            Return False
        End If

    End Function
    ''' <summary>
    ''' Reads the CS query whose value Write_CCA sets.
    ''' </summary>
    Public Function Read_CCA(ByRef u8CCA As Byte, ByVal boRemoteControl As Boolean, ByVal Timeout As Integer) As Boolean

        Dim strATResponse As String = ""
        Dim strCmd As String = "AT+CS=???"
        Dim strRcmd As String = "AT+RCCS=???"
        Dim u8tmp As Byte = CByte(255)

        If boRemoteControl Then
            strCmd = strRcmd
        End If
        If Not SendATcmdWaitResponse(strCmd, strATResponse, Timeout, False, "") Then Return False
        strATResponse = strATResponse.Replace(vbCr, " ")
        strATResponse = strATResponse.Replace(vbLf, " ")
        If Not SEUTILS.CUtils.ConvertStringToByteValue(strATResponse, u8tmp) Then
            u8CCA = CByte(0)
            Return False
        End If
        u8CCA = u8tmp
        Return True

    End Function
    Public Function Read_RFConfig(ByRef u8RFConfig As Byte, ByVal boRemoteControl As Boolean, ByVal Timeout As Integer) As Boolean

        Dim strATResponse As String = ""
        Dim strCmd As String = "AT+RF=???"
        Dim strRcmd As String = "AT+RCRF=???"
        Dim u8tmp As Byte = CByte(255)

        If boRemoteControl Then
            strCmd = strRcmd
        End If
        If Not SendATcmdWaitResponse(strCmd, strATResponse, Timeout, False, "") Then Return False
        strATResponse = strATResponse.Replace(vbCr, " ")
        strATResponse = strATResponse.Replace(vbLf, " ")
        If Not SEUTILS.CUtils.ConvertStringToByteValue(strATResponse, u8tmp) Then
            u8RFConfig = CByte(0)
            Return False
        End If
        u8RFConfig = u8tmp
        Return True

    End Function

    ''' <summary>
    ''' As in Write_Timeout, the Timeout argument is the reply wait in ms, not the value read.
    ''' </summary>
    Public Function Read_Timeout(ByRef u8Timeout As Byte, ByVal boRemoteControl As Boolean, ByVal Timeout As Integer) As Boolean

        Dim strATResponse As String = ""
        Dim strCmd As String = "AT+TO=???"
        Dim strRcmd As String = "AT+RCTO=???"
        Dim u8tmp As Byte = CByte(255)

        If boRemoteControl Then
            strCmd = strRcmd
        End If
        If Not SendATcmdWaitResponse(strCmd, strATResponse, Timeout, False, "") Then Return False
        strATResponse = strATResponse.Replace(vbCr, " ")
        strATResponse = strATResponse.Replace(vbLf, " ")
        If Not SEUTILS.CUtils.ConvertStringToByteValue(strATResponse, u8tmp) Then
            u8Timeout = CByte(0)
            Return False
        End If
        u8Timeout = u8tmp
        Return True

    End Function

    Public Function Read_PacketLength(ByRef u8PacketLength As Byte, ByVal boRemoteControl As Boolean, ByVal Timeout As Integer) As Boolean

        Dim strATResponse As String = ""
        Dim strCmd As String = "AT+PL=???"
        Dim strRcmd As String = "AT+RCPL=???"
        Dim u8tmp As Byte = CByte(255)

        If boRemoteControl Then
            strCmd = strRcmd
        End If
        If Not SendATcmdWaitResponse(strCmd, strATResponse, Timeout, False, "") Then Return False
        strATResponse = strATResponse.Replace(vbCr, " ")
        strATResponse = strATResponse.Replace(vbLf, " ")
        If Not SEUTILS.CUtils.ConvertStringToByteValue(strATResponse, u8tmp) Then
            u8PacketLength = CByte(0)
            Return False
        End If
        u8PacketLength = u8tmp
        Return True

    End Function
    ''' <summary>
    ''' Three-digit padding, e.g. 64 gives "AT+PL=064".
    ''' </summary>
    Public Function Write_PacketLength(ByVal u8PacketLength As Byte, ByVal boRemoteControl As Boolean, ByVal Timeout As Integer) As Boolean
        Dim strATResponse As String = ""
        Dim strCmd As String = "AT+PL="
        Dim strRcmd As String = "AT+RCPL="
        Dim strValue As String
        Dim u8tmp As Byte = CByte(255)

        If boRemoteControl Then
            strCmd = strRcmd
        End If

        strValue = u8PacketLength.ToString("000")
        strCmd &= strValue

        If Not SendATcmdWaitResponse(strCmd, strATResponse, Timeout, False, "") Then Return False
        strATResponse = strATResponse.Replace(vbCr, " ")
        strATResponse = strATResponse.Replace(vbLf, " ")
        If Trim(strATResponse) = "Ok" Then
            Return True
        Else
            Return False
        End If

    End Function

    ''' <summary>
    ''' Returns the reply exactly as received, CR and LF included, with no conversion; on timeout
    ''' strValue is left unchanged.
    ''' </summary>
    Public Function Read_Config(ByRef strValue As String, ByVal boRemoteControl As Boolean, ByVal Timeout As Integer) As Boolean

        Dim strATResponse As String = ""
        Dim strCmd As String = "AT+CF=???"
        Dim strRcmd As String = "AT+RCCF=???"

        If boRemoteControl Then
            strCmd = strRcmd
        End If
        If Not SendATcmdWaitResponse(strCmd, strATResponse, Timeout, False, "") Then Return False

        strValue = strATResponse
        Return True

    End Function
    ''' <summary>
    ''' strValue is appended without formatting or checks, so the caller supplies the full parameter
    ''' text.
    ''' </summary>
    Public Function Write_Config(ByVal strValue As String, ByVal boRemoteControl As Boolean, ByVal Timeout As Integer) As Boolean
        Dim strATResponse As String = ""
        Dim strCmd As String = "AT+CF="
        Dim strRcmd As String = "AT+RCCF="
        Dim u8tmp As Byte = CByte(255)

        If boRemoteControl Then
            strCmd = strRcmd
        End If

        strCmd &= strValue

        If Not SendATcmdWaitResponse(strCmd, strATResponse, Timeout, False, "") Then Return False
        strATResponse = strATResponse.Replace(vbCr, " ")
        strATResponse = strATResponse.Replace(vbLf, " ")
        ' A form feed is also blanked before the comparison with "Ok".
        strATResponse = strATResponse.Replace(vbFormFeed, " ")
        If Trim(strATResponse) = "Ok" Then
            Return True
        Else
            Return False
        End If

    End Function

#End Region


End Class
