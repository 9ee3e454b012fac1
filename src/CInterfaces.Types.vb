' Declares the data types shared across CInterfaces: port and mode identifiers, a packet structure
' holding one radio frame with its addresses and link quality, a channel structure that wraps a
' packet with routing and retry settings, and a handler structure that pairs both with the pending
' request and wait flags. Counters, GSM connection details and connection status values complete
' the data side. The delegate signatures define how events from the XBee, WSL868, RS232 and GSM
' port classes, and HDLC packets, are passed on to listeners.
Imports SEUTILS.FileAndDir.CmFileUtils
Imports SEUTILS.DateAndTime

Partial Public Class CInterfaces

    ''' <summary>
    ''' Renumbering these explicit byte values changes the byte each port is represented by.
    ''' NONE_USB is the plain serial port, no USB dongle: the RS232 type.
    ''' </summary>
    Public Enum t_INTERFACE_PORT As Byte
        UNKNOWN = 0
        XBEE = 1
        GSM = 2
        RS232 = 3
        BITxxRM = 4
        WSL868 = 5
        ''' <summary>
        ''' Because NONE_USB shares the value 3 with RS232, equality tests and Select Case branches
        ''' cannot tell the two names apart.
        ''' </summary>
        NONE_USB = RS232
    End Enum

    Public Enum t_INTERFACE_MODE As Byte
        UNKNOWN
        XBEE_RX64
        XBEE_RX16
        XBEE_TX64
        XBEE_TX16
        ''' <summary>
        ''' XBEE_RX64 to XBEE_TX16 take 1 to 4 by implicit numbering, and 5 to 9 are unassigned.
        ''' Inserting a member before MODE_RX would renumber the XBee modes but not MODE_RX or
        ''' MODE_TX.
        ''' </summary>
        MODE_RX = 10
        MODE_TX = 11
    End Enum

    Structure t_INTERFACE_PACKET
        Dim u64Addr As UInt64
        ''' <summary>
        ''' Arrays are reference types, so copying this structure copies only the reference, and
        ''' both copies share one byte buffer. The field stays Nothing until an array is assigned.
        ''' </summary>
        Dim RFdata() As Byte
        Dim index As Integer
        Dim Mode As Byte
        Dim u16Addr As UInt16
        Dim LQI As Integer
        Dim RSSI As Integer
        Dim Options As Byte
    End Structure

    ''' <summary>
    ''' Implicit numbering gives BUSY 1, SUCCESS 2 and CONNECTION_ERROR 3.
    ''' </summary>
    Public Enum e_INTERFACE_RESPONSE
        COMMAND_NOT_SUPPORTED = 0
        BUSY
        SUCCESS
        CONNECTION_ERROR
    End Enum

    Public Enum e_PROTOCOL_TYPE
        TMTC = 0
        HDLC = 1
    End Enum

    ''' <summary>
    ''' Most values come in queued and done pairs numbered from 0 in declaration order. For example,
    ''' TX64_QUEUED is 2 and RX_RSSI_BUFFER is 13.
    ''' </summary>
    Public Enum e_INTERFACE_REQUEST
        ATCOMMAND_QUEUED = 0
        ATCOMMAND_DONE
        TX64_QUEUED
        TX64_DONE
        TX64_ERROR
        TX16_QUEUED
        TX16_DONE
        RX64_QUEUED
        RX64_DONE
        RX16_QUEUED
        RX16_DONE
        RX_QUEUED
        RX_DONE
        RX_RSSI_BUFFER
    End Enum

    Enum t_XBEE_MODE
        API_MODE = 0
        TRANSPARENT_MODE
    End Enum

    Structure t_PORT_LIST_ENTRY
        Dim Number As String
        Dim Description As String
        Dim InterfaceType As CInterfaces.t_INTERFACE_PORT
    End Structure

    Structure t_INTERFACE_PORT_LIST
        ''' <summary>
        ''' A new instance holds Nothing here, so a List must be created before entries are added.
        ''' </summary>
        Dim PortList As List(Of t_PORT_LIST_ENTRY)
    End Structure

    Structure t_DeviceFirmware
        Dim Major As Byte
        Dim Minor As Byte
        Dim Review As Byte
    End Structure

    Structure t_DeviceCode
        Dim Family As Byte
        Dim Type As Byte
        Dim Model As Byte
    End Structure

    Structure t_CHANNEL
        Dim Port As t_INTERFACE_PORT
        Dim Mode As t_INTERFACE_MODE
        Dim SrcNodeId As UInt16
        Dim DestNodeId As UInt16
        Dim NextHopNodeId As UInt16
        Dim TMTC_Command As CTMTC.e_TMTC_COMMAND_ID
        ''' <summary>
        ''' The packet is embedded by value, so assigning a channel copies the packet's scalar
        ''' fields but still shares its RFdata array.
        ''' </summary>
        Dim stAPIframe As t_INTERFACE_PACKET
        Dim DisableTimeout As Boolean
        Dim TimeoutMillisec As Integer
        Dim NumOfRetry As Byte
        Dim broadCastWaitTime As Integer
    End Structure

    Enum t_TM_WAIT_TIMEOUT_MS
        WAIT_5000_MS = 5000
        WAIT_10000_MS = 10000
        WAIT_30000_MS = 30000
        WAIT_60000_MS = 60000
        ''' <summary>
        ''' WAIT_INF is a finite count. 99999999 ms is about 27.8 hours.
        ''' </summary>
        WAIT_INF = 99999999
    End Enum

    ''' <summary>
    ''' Bundles the request, the matching response, the received-count target, the packet, the
    ''' channel and the stop and timeout flags into one value that can be passed whole to a receive
    ''' handler.
    ''' </summary>
    Structure t_CommandInterfaceHandler
        Dim Request As e_INTERFACE_REQUEST
        Dim Response As e_INTERFACE_REQUEST
        Dim NumOfRxRequest As Integer
        Dim ExpectedNumOfRxRequest As Integer
        Dim stPackage As t_INTERFACE_PACKET
        Dim stChannel As t_CHANNEL
        Dim boStopWaiting As Boolean
        Dim boTimeoutIsExpired As Boolean
        Dim rcvStatus As Byte
    End Structure

    Structure t_TMTCPacketCounter
        Dim NumTCsend As Integer
        Dim NumTCNotSentToSwicthLayer As Integer
        Dim NumTMvalidReceived As Integer
        Dim NumTMreveived As Integer
        Dim NumPacketNotUsed As Integer
        Dim NumPacketReceivedBeforeBroadcast As Integer
        Dim NumPacketReceivedAfterBroadcast As Integer
        Dim NumPacketInvalidDuringWait As Integer
        Dim NumOfExitFromTimeout As Integer
        Dim NumTCNotSent As Integer
        Dim NumPacketReceivedBadTMTC As Integer
    End Structure

    ''' <summary>
    ''' This is the only structure here marked Serializable, so serializers that require the
    ''' attribute accept it.
    ''' </summary>
    <Serializable()> _
    Structure t_GSM_CONNECTION_INFO
        Dim PhoneNumber As String
        Dim CSNodeID As UInt16
        Dim GSMNodeID As UInt16
        Dim UtenteName As String
    End Structure

    Enum t_CINTERFACE_CONNECTION_STATUS
        NOT_CONNECTED
        CONNECTION_CLOSED
        UNKNOW
        XBEE_CONNECTING
        XBEE_CONNECTED
        XBEE_CLOSE_FAILED
        XBEE_FAILED
        GSM_CONNECTING
        GSM_CONNECTED
        GSM_CLOSE_FAILED
        GSM_FAILED
        RS232_CONNECTING
        RS232_CONNECTED
        RS232_CLOSE_FAILED
        RS232_FAILED
        BITxxRM_CONNECTING
        BITxxRM_CONNECTED
        BITxxRM_CLOSE_FAILED
        BITxxRM_FAILED
        WSL868_CONNECTING
        WSL868_CONNECTED_IN_USE
        WSL868_CLOSE_FAILED
        WSL868_FAILED
        WSL868_CONNECTED_NOT_IN_USE
    End Enum

#Region "XBEE_DELEGATES"
    ''' <summary>
    ''' The WSL868, RS232 and GSM signatures take some arguments ByRef, so a handler that reassigns
    ''' them changes the caller's variables.
    ''' </summary>
    Private Delegate Sub OnXbeeEventMarshalDelegate(ByVal action As CXBEECommPort.t_XbeeEvents, ByVal command As CXBEECommPort.t_XbeeCommands, ByVal msg As String)
    Private Delegate Sub OnXbeeEventMarshalDelegate_Rx64(ByVal action As CXBEECommPort.t_XbeeEvents, ByVal rxmsg As CInterfaces.t_INTERFACE_PACKET)
    Private Delegate Sub OnWSL868IFEvent_MarshalDelegate(ByVal action As CWSL868CommPort.e_WSL868_EVENTS, ByVal command As CWSL868CommPort.e_WS868_COMMANDS, ByRef rxPkt As CWSL868CommPort.t_RxPacket, ByRef rcvStatus As CWSL868CommPort.e_WSL868_ACTION_STATUS)
    Private Delegate Sub OnRS232IFEvent_MarshalDelegate(ByVal action As CRS232CommPort.t_RS232IFEvents, ByRef rxdata() As Byte, ByRef rxStr As String)
    Private Delegate Sub OnGSMEvent_MarshalDelegate(ByVal action As CGSMCommPort.t_GSMEvents, ByRef rxdata() As Byte, ByRef rxStr As String)
    Private Delegate Sub OnRS232IFEventHDLC_MarshalDelegate(ByRef shdlcPacket As HDLC)

#End Region

#Region "DEVELOP_XBEE_STANDARD_EVENT"
    Public Delegate Sub onStrMsgEventHandler(ByVal msg As String)
    ''' <summary>
    ''' RxPacket is passed ByVal, so a handler gets its own copy of the scalar fields while still
    ''' sharing the packet's RFdata array.
    ''' </summary>
    Public Delegate Sub onRxDataPacketEventHandler(ByVal TMTC_channel As t_CHANNEL, ByVal RxPacket As t_CommandInterfaceHandler, ByVal msg As String)
    Public Delegate Sub onRxDataPacketHDLCEventHandler(ByRef shdlcPacket As HDLC)
#End Region

    ''' <summary>
    ''' The counters are passed ByVal as a structure, so a handler receives a copy of the counts at
    ''' the moment of the call.
    ''' </summary>
    Public Delegate Sub onPacketStatisticEventEventHandler(ByVal stTMTCPacketCounter As t_TMTCPacketCounter)

End Class
