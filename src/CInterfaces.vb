' Manages the device's hardware links and the protocol state carried over them. It holds one port
' object per link type (XBEE, GSM, RS232, BITxxRM, WSL868), the serial and radio settings, the
' connection status and the events that pass received packets and messages on to the form. Each
' Open...Connection function first checks the status, then clears the shared message log and
' builds the port object. It sets a CONNECTING status, opens the port and only then attaches the
' event handler. The shared routines list the serial ports and fill a toolbar combo box with them.
Imports ObriNix.ModuleCommand
Imports ObriNix.CSe7MsgCommon
Imports ObriNix.FirmwareVersion
Imports SEUTILS.CLogManager

Imports ObriNix.CSMsgs
Imports System
Imports System.Math
Imports System.Array
Imports System.DateTime
Imports System.Char
Imports System.IO.Ports
Imports System.String
Imports System.Drawing
Imports System.Windows.Forms

Imports System.Threading
Imports System.Runtime.InteropServices
Imports ObriNix.CInterfaces.t_PORT_LIST_ENTRY

''' <summary>
''' Classe Accesso periferica 
''' </summary>
''' <remarks>
''' Gestisce la connessione hardware,gestione protocollo trasmissivo del link
''' Gestisce il protocollo applicativo
''' </remarks>
Partial Public Class CInterfaces
#Disable Warning BC40014 ' bloccate le variabili che escono dallo scope
    Public WithEvents XBEEInterface As ObriNix.CXBEECommPort
#Enable Warning BC40014 ' bloccate le variabili che escono dallo scope
    Private cMulti As CMultiPack


#Region "Evento XBEE "
    ''' <summary>
    ''' The marshal subs replace these delegate fields with a new instance on every event, so each
    ''' field only holds the one most recently created.
    ''' </summary>
    Private OnXbeeEvent As OnXbeeEventMarshalDelegate
    Private OnXbeeEvent_Rx64 As OnXbeeEventMarshalDelegate_Rx64
#End Region
#Disable Warning BC40014 ' bloccate le variabili che escono dallo scope
    Public WithEvents GSMInterface As ObriNix.CGSMCommPort
    Public WithEvents RS232Interface As ObriNix.CRS232CommPort
    Public WithEvents BITxxRMInterface As ObriNix.CBITxxRMCommPort
    Public WithEvents WSL868Interface As ObriNix.CWSL868CommPort
#Enable Warning BC40014 ' bloccate le variabili che escono dallo scope

#Region "Evento GSM"
    Private OnGSMEvent As OnGSMEvent_MarshalDelegate
#End Region
#Region "Evento RS232"
    Private OnRS232IFEvent As OnRS232IFEvent_MarshalDelegate
#End Region
#Region "Evento BITxxRM"
    Private OnBITxxRMIFEvent As OnBITxxRMIFEvent_MarshalDelegate
#End Region
#Region "Evento RS232 HDLC"
    Private OnRS232IFEventHDLC As OnRS232IFEventHDLC_MarshalDelegate
#End Region
#Region "Evento WSL868 HDLC"
    Private OnWSL868IFEvent As OnWSL868IFEvent_MarshalDelegate
#End Region

    '   In Input Protocollo TMTC Point to Point e Broadcast
    Public Event onRxDataPacket As onRxDataPacketEventHandler
    '   In Input Protocollo HDLC Point to Point e Broadcast
    Public Event onRxDataPacketHDLC As onRxDataPacketHDLCEventHandler
    ' Visualizzazione messaggio nella Form correnti
    Public Event onStrMsg As onStrMsgEventHandler
    ' Evento hApp necessario per modificare il PacketStatistic della My.Form corrente
    Public Event onPacketStatisticEvent As onPacketStatisticEventEventHandler
    Public Event ExecutedNewTC As ExecutedNewTCEventHandler

#Region "Proprita' Interface"

#Region "Costanti Generali"
    Public Const KEY_INSTALLATION_COUNTER As Integer = 0
#End Region
#Region "Costanti Protocollo HDLC"
    ''' <summary>
    ''' All sixteen bits set (65535), the top value a UShort node address can take.
    ''' </summary>
    Public Const HDLC_BROADCAST_ADDRESS As UShort = &HFFFF
    Public Const HDLC_REQUEST As Byte = &H0
    Public Const HDLC_RESPONSE As Byte = &H1
    Public Const HDLC_CEO As Byte = &H7D
    Public Const HDLC_START_FLAG As Byte = &H7E
    Public Const HDLC_STOP_FLAG As Byte = &H7F
#Enable Warning BC40005 ' Nomi dei Membri Condivisi diversi solo per maiuscolo/minuscolo
    Private HDLCResponse() As HDLC
#Enable Warning BC40005 ' Nomi dei Membri Condivisi diversi solo per maiuscolo/minuscolo
#End Region
#Region "Costanti Protocollo TMTC"
    Public stInterfaceInfo As t_CommandInterfaceHandler
    Public m_stChannel As t_CHANNEL
    ''' <summary>
    ''' Read through PacketCounterStatistic and reset by ClearPacketCounterStatistic; nothing else
    ''' in this class writes it.
    ''' </summary>
    Private m_stTMTCPacketCounter As t_TMTCPacketCounter

#End Region
#End Region

#Region "Gestione Connessione"
    '   Variabili da cambiare in funzione della form su cui mi trovo.
    Private m_CurrentPort As t_INTERFACE_PORT
    Private m_CurrentMode As t_INTERFACE_MODE
    ''' <summary>
    ''' Drives IsConnetted and isOneConnectionAlreadyOpened. The open functions move it to a
    ''' CONNECTING state, then to FAILED or to the state left after a successful open.
    ''' </summary>
    Private m_CurrentConnectionStatus As t_CINTERFACE_CONNECTION_STATUS

#End Region

#Region "Definizione variabili COMM"
    ''' <summary>
    ''' Backs the CommPortName property, and each open function overwrites it with the port name
    ''' only when the open succeeds.
    ''' </summary>
    Private m_CurrentCommPort As String
    Private m_CommPortName As String
    ''' <summary>
    ''' Stored only through the public properties; the open functions take their port settings as
    ''' parameters and do not read these fields.
    ''' </summary>
    Private m_CommBaudRate As Integer
    Private m_CommParityBit As Parity
    Private m_CommDataBit As Integer
    Private m_CommStopBit As StopBits
    Private m_CommReadTimeout As Integer
#End Region

#Region "Definizione variabili XBEE"
    Private m_CurrentRadioPanID As UShort
    Private m_CurrentRadioChannel As Byte
#End Region

#Region "Definizione variabili GSM"
    Private m_GSMPhoneNumber As String
#End Region

#Region "Definizione variabili Gestione Informazioni seriale"
    Private m_CurrentSourceAddr As UInt16
    Private m_u16CSSourceAddr As UInt16
    Private m_DestAddr As UInt16 ' built-in destination address
    Private m_NextHopDestAddr As UInt16 ' built-in destination address
#End Region


#Region "Definizione variabili BroadCast GSM"
    Private m_boGSMForceBroadCast As Boolean
#End Region

#Region "Definizione informazioni sulla scheda"
    Private m_CurrentDeviceFirmwareVersion As t_DeviceFirmware
    Private m_CurrentDeviceBoardVersion As Byte
    Private m_CurrentRadioProtocolVersion As t_DeviceCode
    Private m_DeviceSerialNumber As String
    Private m_ModelName As String
#End Region

#Region "STOP/clear buffer interface"
#End Region

#Region "Modular Interface"
#End Region


#Region "RS232 LastRSSI"
    ''' <summary>
    ''' Exposed read-only through LastRSSI and LastLQI; the properties never change them.
    ''' </summary>
    Private m_LastRSSI As Integer
    Private m_LastLQI As Integer
#End Region

#Region "Costruttori"

    Private ConsoleMessage_Function As ConsoleMessage_Delegate

#End Region


#Region "Proprieta' pubbliche"
    Public ReadOnly Property DeviceModelName As String
        Get
            Return m_ModelName
        End Get
    End Property

    ''' <summary>
    ''' Must be set before OpenRS232Connection. It decides whether the RS232 port is built in HDLC
    ''' mode and which of the two receive events gets a handler.
    ''' </summary>
    Public Property ProtocolType As e_PROTOCOL_TYPE
        Get
            Return m_ProtocolType
        End Get
        Set(ByVal value As e_PROTOCOL_TYPE)
            m_ProtocolType = value
        End Set
    End Property

    Public Property Channel As t_CHANNEL
        Get
            Return m_stChannel
        End Get
        Set(ByVal value As t_CHANNEL)
            m_stChannel = value
        End Set
    End Property

    Public ReadOnly Property DeviceSerialNumber As String
        Get
            Return m_DeviceSerialNumber
        End Get
    End Property

    Public ReadOnly Property PacketCounterStatistic As t_TMTCPacketCounter
        Get
            Return m_stTMTCPacketCounter
        End Get
    End Property

    Public Sub ClearPacketCounterStatistic()
        ' Assigning Nothing puts the counter back to its type's default value rather than keeping
        ' the old totals.
        m_stTMTCPacketCounter = Nothing
    End Sub

    Public Property CurrentPanID As UShort
        Get
            Return m_CurrentRadioPanID
        End Get
        Set(ByVal value As UShort)
            m_CurrentRadioPanID = value
        End Set
    End Property

    Public Property SourceAddr As UShort
        Get
            Return m_CurrentSourceAddr
        End Get
        Set(ByVal value As UShort)
            m_CurrentSourceAddr = value
        End Set
    End Property

    Public Property CurrentChannel As Byte
        Get
            Return m_CurrentRadioChannel
        End Get
        Set(ByVal value As Byte)
            m_CurrentRadioChannel = value
        End Set
    End Property

    ''' <summary>
    ''' GetInterfaceChannelFromPannel goes on only when this is GSM, and copies it into the
    ''' channel's Port field.
    ''' </summary>
    Public Property CurrentInterface As t_INTERFACE_PORT
        Get
            Return m_CurrentPort
        End Get
        Set(ByVal value As t_INTERFACE_PORT)
            m_CurrentPort = value
        End Set
    End Property

    ''' <summary>
    ''' Copied into the channel's Mode field by GetInterfaceChannelFromPannel.
    ''' </summary>
    Public Property CurrentMode As t_INTERFACE_MODE
        Get
            Return m_CurrentMode
        End Get
        Set(ByVal value As t_INTERFACE_MODE)
            m_CurrentMode = value
        End Set
    End Property

    Public ReadOnly Property ConnectionStatus As t_CINTERFACE_CONNECTION_STATUS
        Get
            Return m_CurrentConnectionStatus
        End Get
    End Property

    Public ReadOnly Property CurrentDeviceFirmwareVersion As t_DeviceFirmware
        Get
            Return m_CurrentDeviceFirmwareVersion
        End Get
    End Property

    Public ReadOnly Property CurrentDeviceBoardVersion As Byte
        Get
            Return m_CurrentDeviceBoardVersion
        End Get
    End Property

    Public ReadOnly Property Device As t_DeviceCode
        Get
            Return m_CurrentRadioProtocolVersion
        End Get
    End Property

    Public ReadOnly Property IsConnetted As Boolean
        Get
            ' For WSL868 only the CONNECTED_IN_USE state counts here. Any CONNECTING, FAILED or
            ' other status gives False, so a link that is still opening is not reported as
            ' connected.
            If ConnectionStatus = t_CINTERFACE_CONNECTION_STATUS.GSM_CONNECTED Or _
               ConnectionStatus = t_CINTERFACE_CONNECTION_STATUS.XBEE_CONNECTED Or _
               ConnectionStatus = t_CINTERFACE_CONNECTION_STATUS.RS232_CONNECTED Or _
               ConnectionStatus = t_CINTERFACE_CONNECTION_STATUS.BITxxRM_CONNECTED Or _
               ConnectionStatus = t_CINTERFACE_CONNECTION_STATUS.WSL868_CONNECTED_IN_USE Then
                Return True
            End If
            Return False
        End Get
    End Property

    ''' <summary>
    ''' TraceLogger is the same object handed to the BITxxRM and RS232 port constructors, so these
    ''' settings reach those ports' logging too.
    ''' </summary>
    Public Sub TraceLogConfiguration(ByVal logFilename As String, ByVal boEnabled As Boolean, ByVal boLogOnFile As Boolean)
        TraceLogger.SetLogFilename = logFilename
        TraceLogger.EnableLogging = boEnabled
        TraceLogger.LogOnFile = boLogOnFile
    End Sub

    ''' <summary>
    ''' Reads and writes m_CurrentCommPort, so after a successful open it returns the name of the
    ''' port that was actually opened.
    ''' </summary>
    Public Property CommPortName As String
        Get
            Return m_CurrentCommPort
        End Get
        Set(ByVal value As String)
            m_CurrentCommPort = value
        End Set
    End Property

    Public Property CommBaudRate As Integer
        Get
            Return m_CommBaudRate
        End Get
        Set(ByVal value As Integer)
            m_CommBaudRate = value
        End Set
    End Property

    ''' <summary>
    ''' CommDataBits and CommDataBit share m_CommDataBit, so setting either one changes the value
    ''' read by the other.
    ''' </summary>
    Public Property CommDataBits As Integer
        Get
            Return m_CommDataBit
        End Get
        Set(ByVal value As Integer)
            m_CommDataBit = value
        End Set
    End Property

    Public Property CommReadTimeout As Integer
        Get
            Return m_CommReadTimeout
        End Get
        Set(ByVal value As Integer)
            m_CommReadTimeout = value
        End Set
    End Property

    Public Property CommDataBit As Integer
        Get
            Return m_CommDataBit
        End Get
        Set(ByVal value As Integer)
            m_CommDataBit = value
        End Set
    End Property

    Public Property CommParityBit As Parity
        Get
            Return m_CommParityBit
        End Get
        Set(ByVal value As Parity)
            m_CommParityBit = value
        End Set
    End Property

    Public Property CommStopBit As StopBits
        Get
            Return m_CommStopBit
        End Get
        Set(ByVal value As StopBits)
            m_CommStopBit = value
        End Set
    End Property

    ''' <summary>
    ''' Uses m_CommHandshake, which, like m_ProtocolType, is declared outside this file's field
    ''' regions.
    ''' </summary>
    Public Property CommHandshake As Handshake
        Get
            Return m_CommHandshake
        End Get
        Set(ByVal value As Handshake)
            m_CommHandshake = value
        End Set
    End Property

    Public Property GSMPhoneNumber As String
        Get
            Return m_GSMPhoneNumber
        End Get
        Set(ByVal value As String)
            m_GSMPhoneNumber = value
        End Set
    End Property

    Public Property GSMForceBroadCast As Boolean
        Get
            Return m_boGSMForceBroadCast
        End Get
        Set(ByVal value As Boolean)
            m_boGSMForceBroadCast = value
        End Set
    End Property

    Public ReadOnly Property GSMConnectionStatus As String
        Get
            ' Without a GSM port object there is no AT reply to show, so an empty string is
            ' returned.
            If Not IsNothing(GSMInterface) Then
                Return GSMInterface.m_RcvATResponse
            End If
            Return ""
        End Get
    End Property

    Public ReadOnly Property LastRSSI As Integer
        Get
            Return m_LastRSSI
        End Get
    End Property

    Public ReadOnly Property LastLQI As Integer
        Get
            Return m_LastLQI
        End Get
    End Property
#End Region

#Region "Gestione lista interfacce"
    ''' <summary>
    ''' Enumerates the serial devices into astComList. It then either forces every entry to
    ''' ForcedInterface or keeps only the entries of PredefinedInterface, and refills the combo box.
    ''' Because astComList is ByRef, the caller ends up with the forced or filtered list.
    ''' </summary>
    Public Shared Sub RefreshConnectionsPannel(ByVal boForceInterface As Boolean, ByVal ForcedInterface As t_INTERFACE_PORT, ByVal PredefinedInterface As t_INTERFACE_PORT, ByRef astComList As t_INTERFACE_PORT_LIST, ByRef cbo As ToolStripComboBox, Optional ByVal strInterfaceDefaultPort As String = "", Optional ByVal boDisableMessages As Boolean = False, Optional ByVal populateInReverseOrder As Boolean = False)
        Dim astFilteredList As t_INTERFACE_PORT_LIST = Nothing
        CommPortEnumerateProducts(astComList)
        Dim stEntry As t_PORT_LIST_ENTRY
        Dim i As Integer
        Dim strMsg As String

        ' Forced mode keeps every port but relabels it. The entry is read, changed and written
        ' back so the new type is stored in the list even when the entry is a structure.
        If boForceInterface Then
            For i = 0 To astComList.PortList.Count - 1
                stEntry = astComList.PortList(i)
                stEntry.InterfaceType = ForcedInterface
                astComList.PortList(i) = stEntry
            Next
            ' The violet background and tooltip show that the port types on screen were forced and
            ' not detected.
            cbo.BackColor = Color.Violet
            cbo.ToolTipText = "Tutte le Seriali sono Forzate a " & ForcedInterface.ToString()
        Else
            astFilteredList.PortList = New List(Of t_PORT_LIST_ENTRY)
            ' Returning here skips the combo box refresh and the warning, so the combo keeps
            ' whatever it showed before.
            If IsNothing(astComList.PortList) Then
                Return
            End If
            If Not populateInReverseOrder Then
                For Each stItem As t_PORT_LIST_ENTRY In astComList.PortList
                    If stItem.InterfaceType = PredefinedInterface Then
                        astFilteredList.PortList.Add(stItem)
                    End If
                Next
            Else
                ' Walks from the last entry down to index 0. For ports A, B and C that all match,
                ' the filtered list becomes C, B, A.
                For i = astComList.PortList.Count - 1 To 0 Step -1
                    Dim stItem As t_PORT_LIST_ENTRY = astComList.PortList(i)
                    If stItem.InterfaceType = PredefinedInterface Then
                        astFilteredList.PortList.Add(stItem)
                    End If
                Next
            End If
            ' Replaces the caller's list with the filtered one, so any later lookup by combo index
            ' lines up with these entries.
            astComList = astFilteredList
            cbo.BackColor = Color.White
            cbo.ToolTipText = ""
        End If

        If boForceInterface Then
            RefreshComListComboBox(cbo, astComList.PortList, strInterfaceDefaultPort, ForcedInterface)
        Else
            RefreshComListComboBox(cbo, astComList.PortList, strInterfaceDefaultPort, PredefinedInterface)
        End If

        ' The warning is shown only when no port is left and messages are not disabled. It names
        ' PredefinedInterface even in forced mode.
        If astComList.PortList.Count = 0 AndAlso Not boDisableMessages Then
            strMsg = String.Format(MLString.ml_string(253, "Nessuna interfaccia di tipo {0} è stata trovata.{1}Verificare che la periferica sia correttamente inserita"), PredefinedInterface.ToString(), vbCrLf)
            MessageBox.Show(strMsg, MLString.ml_string(254, "Ricerca Interfaccia ") & PredefinedInterface.ToString(), MessageBoxButtons.OK, MessageBoxIcon.Asterisk)
        End If
    End Sub

    ''' <summary>
    ''' Clears and refills the combo with one "type - number" item per entry. It then selects the
    ''' entry that matches both DefaultComPortNumber and PredefinedInterface, or else the first
    ''' entry of that type.
    ''' </summary>
    Public Shared Sub RefreshComListComboBox(ByRef cbo As ToolStripComboBox, ByVal ComList As List(Of t_PORT_LIST_ENTRY), ByVal DefaultComPortNumber As String, ByVal PredefinedInterface As t_INTERFACE_PORT)
        Dim stEntry As t_PORT_LIST_ENTRY = Nothing
        cbo.Items.Clear()
        cbo.Text = ""
        ' With no list the combo is left empty, with blank text.
        If IsNothing(ComList) Then
            Return
        End If

        Dim i As Integer
        For i = 0 To ComList.Count - 1
            stEntry = ComList(i)
            ' Items.Add returns the new item's index. After the Clear above this equals i, so the
            ' loop still visits every entry and combo item k matches ComList(k).
            i = cbo.Items.Add(stEntry.InterfaceType.ToString() & " - " & stEntry.Number)
        Next

        For i = 0 To ComList.Count - 1
            stEntry = ComList(i)
            ' Both the number and the type must match. A default number that belongs to a port of
            ' another type is not selected.
            If stEntry.Number = DefaultComPortNumber And stEntry.InterfaceType = PredefinedInterface Then
                cbo.Text = cbo.Items(i).ToString()
                Exit For
            End If
        Next

        ' The loop variable ends at ComList.Count only when no Exit For ran. For 3 entries with no
        ' default match, i is 3 and the fallback picks the first entry of PredefinedInterface. If
        ' no entry has that type, the text stays empty.
        If i >= ComList.Count Then
            For i = 0 To ComList.Count - 1
                stEntry = ComList(i)
                If stEntry.InterfaceType = PredefinedInterface Then
                    cbo.Text = cbo.Items(i).ToString()
                    Exit For
                End If
            Next
        End If
    End Sub
#End Region

#Region "Apertura connessioni"
    ''' <summary>
    ''' Refused without side effects when any link is open or opening. Otherwise the caller's
    ''' variable receives the new port object even when the open fails.
    ''' </summary>
    Public Function OpenXBEEConnection(ByRef XbeeConnection As CXBEECommPort, ByVal cPortName As String, ByVal cBaudrate As Integer, ByVal cParityBits As Parity, ByVal cDataBits As Integer, ByVal cStopBits As StopBits, ByVal cHandshake As Handshake) As Boolean
        If isOneConnectionAlreadyOpened() Then
            Return False
        End If
        ' The message log is cleared and then shared with the new port object, so it only holds
        ' this connection's messages.
        m_aMessageLog.Clear()
        XbeeConnection = New CXBEECommPort(cPortName, m_aMessageLog)
        m_CurrentConnectionStatus = t_CINTERFACE_CONNECTION_STATUS.XBEE_CONNECTING
        Dim boResult As Boolean = XbeeConnection.OpenPort(cPortName, cBaudrate, cParityBits, cDataBits, cStopBits, cHandshake)
        If boResult Then
            ' Handlers are attached only after a successful open, so a failed port raises nothing
            ' into this class.
            AddHandler XbeeConnection.XbeeEvent, AddressOf XbeeEventMarshal
            AddHandler XbeeConnection.XbeeRx64Event, AddressOf XbeeEventMarshal_Rx64
            ' A successful open still leaves XBEE_CONNECTING, which IsConnetted does not count but
            ' which still blocks any further open.
            m_CurrentConnectionStatus = t_CINTERFACE_CONNECTION_STATUS.XBEE_CONNECTING
            m_CurrentCommPort = cPortName
        Else
            ' FAILED is not among the blocking states, so a new open can be tried right away.
            m_CurrentConnectionStatus = t_CINTERFACE_CONNECTION_STATUS.XBEE_FAILED
        End If
        Return boResult
    End Function

    Private Sub XbeeEventMarshal(ByVal action As CXBEECommPort.t_XbeeEvents, ByVal command As CXBEECommPort.t_XbeeCommands, ByVal formText As String)
        ' A new delegate is built on each event, and Invoke runs onXbeeDeviceEvents at once on the
        ' thread that raised the event.
        OnXbeeEvent = New OnXbeeEventMarshalDelegate(AddressOf onXbeeDeviceEvents)
        OnXbeeEvent.Invoke(action, command, formText)
    End Sub

    Private Sub XbeeEventMarshal_Rx64(ByVal action As CXBEECommPort.t_XbeeEvents, ByVal rxmsg As t_INTERFACE_PACKET)
        ' Same pattern for 64-bit address receive frames: the packet goes straight to
        ' onXbeeDeviceEvents_rx64 on the raising thread.
        OnXbeeEvent_Rx64 = New OnXbeeEventMarshalDelegate_Rx64(AddressOf onXbeeDeviceEvents_rx64)
        OnXbeeEvent_Rx64.Invoke(action, rxmsg)
    End Sub

    ''' <summary>
    ''' Fills a TMTC channel from text-field values and checks them in order. It stops at the first
    ''' invalid one with a message box, so fields set before that point stay changed in the caller's
    ''' channel.
    ''' </summary>
    Public Function GetInterfaceChannelFromPannel(ByRef TMTC_Channel As t_CHANNEL, ByVal strXbee64DestAddr As String, ByVal strSrcNodeId As String, ByVal strDestNodeId As String, ByVal strNextHopNodeId As String, ByVal strNumOfRetry As String, ByVal strTMwaitTimeout As String, ByVal boDisableTimeout As Boolean, ByVal strBroadCastTimeout As String, ByVal strCaptionMsg As String) As Boolean
        ' Only the GSM interface is accepted, and its 64-bit radio address is set to zero. Any
        ' other interface returns False before any parsing.
        If CurrentInterface = t_INTERFACE_PORT.GSM Then
            TMTC_Channel.stAPIframe.u64Addr = 0UL
        Else
            Return False
        End If

        If Not SEUTILS.CUtils.ConvertString2NodeId(strSrcNodeId, TMTC_Channel.SrcNodeId) Then
            MessageBox.Show("Invalid My NodeID", strCaptionMsg)
            Return False
        End If
        If Not SEUTILS.CUtils.ConvertString2NodeId(strDestNodeId, TMTC_Channel.DestNodeId) Then
            MessageBox.Show("Invalid Destination NodeID", strCaptionMsg)
            Return False
        End If
        If Not SEUTILS.CUtils.ConvertString2NodeId(strNextHopNodeId, TMTC_Channel.NextHopNodeId) Then
            MessageBox.Show("Invalid NextHop NodeID", strCaptionMsg)
            Return False
        End If

        ' One temporary holds both timeouts in turn. Each value is copied into the channel before
        ' the next parse overwrites it.
        Dim u16Value As UShort
        If Not SEUTILS.CUtils.ConvertString2Uint16(strTMwaitTimeout, u16Value) Then
            MessageBox.Show("Invalid TM WaitTime", strCaptionMsg)
            Return False
        End If
        TMTC_Channel.TimeoutMillisec = u16Value
        TMTC_Channel.DisableTimeout = boDisableTimeout

        ' The retry count is parsed straight into a byte field, so text outside the byte range
        ' fails with "Invalid NumOfRetry".
        If Not SEUTILS.CUtils.ConvertStringToByteValue(strNumOfRetry, TMTC_Channel.NumOfRetry) Then
            MessageBox.Show("Invalid NumOfRetry", strCaptionMsg)
            Return False
        End If

        If Not SEUTILS.CUtils.ConvertString2Uint16(strBroadCastTimeout, u16Value) Then
            MessageBox.Show("Invalid BroadCast WaitTime", strCaptionMsg)
            Return False
        End If
        TMTC_Channel.broadCastWaitTime = u16Value
        ' Port and mode come from the current properties and not from the panel, and are set only
        ' when every field has parsed.
        TMTC_Channel.Port = CurrentInterface
        TMTC_Channel.Mode = CurrentMode
        Return True
    End Function

    ''' <summary>
    ''' Same sequence as the other open functions, except that the BITxxRM port also gets the trace
    ''' logger and a read timeout. A successful open likewise leaves BITxxRM_CONNECTING.
    ''' </summary>
    Public Function OpenBITxxRMRS232Connection(ByRef BITxxRMConnection As CBITxxRMCommPort, ByVal CommPortName As String, ByVal CommBaudrate As Integer, ByVal CommParityBits As Parity, ByVal CommDataBits As Integer, ByVal CommStopBits As StopBits, ByVal CommHandshake As Handshake, ByVal CommReadTimeout As Integer) As Boolean
        If isOneConnectionAlreadyOpened() Then
            Return False
        End If
        m_aMessageLog.Clear()
        BITxxRMConnection = New CBITxxRMCommPort(CommPortName, m_aMessageLog, TraceLogger)
        m_CurrentConnectionStatus = t_CINTERFACE_CONNECTION_STATUS.BITxxRM_CONNECTING
        Dim boResult As Boolean = BITxxRMConnection.OpenPort(CommPortName, CommBaudrate, CommParityBits, CommDataBits, CommStopBits, CommHandshake, CommReadTimeout)
        If boResult Then
            AddHandler BITxxRMConnection.BITxxRMEvent, AddressOf onBITxxRMEventMarshal
            m_CurrentConnectionStatus = t_CINTERFACE_CONNECTION_STATUS.BITxxRM_CONNECTING
            m_CurrentCommPort = CommPortName
        Else
            m_CurrentConnectionStatus = t_CINTERFACE_CONNECTION_STATUS.BITxxRM_FAILED
        End If
        Return boResult
    End Function

    ''' <summary>
    ''' Same sequence for the GSM port. A successful open leaves GSM_CONNECTING and attaches
    ''' onGSMEventMarshal.
    ''' </summary>
    Public Function OpenGSMConnection(ByRef GSMConnection As CGSMCommPort, ByVal CommPortName As String, ByVal CommBaudrate As Integer, ByVal CommParityBits As Parity, ByVal CommDataBits As Integer, ByVal CommStopBits As StopBits, ByVal CommHandshake As Handshake) As Boolean
        If isOneConnectionAlreadyOpened() Then
            Return False
        End If
        m_aMessageLog.Clear()
        GSMConnection = New CGSMCommPort(CommPortName, m_aMessageLog)
        m_CurrentConnectionStatus = t_CINTERFACE_CONNECTION_STATUS.GSM_CONNECTING
        Dim boResult As Boolean = GSMConnection.OpenPort(CommPortName, CommBaudrate, CommParityBits, CommDataBits, CommStopBits, CommHandshake)
        If boResult Then
            AddHandler GSMConnection.GSMEvent, AddressOf onGSMEventMarshal
            m_CurrentConnectionStatus = t_CINTERFACE_CONNECTION_STATUS.GSM_CONNECTING
            m_CurrentCommPort = CommPortName
        Else
            m_CurrentConnectionStatus = t_CINTERFACE_CONNECTION_STATUS.GSM_FAILED
        End If
        Return boResult
    End Function

    ''' <summary>
    ''' Every connected state that IsConnetted counts, and every CONNECTING state left by the open
    ''' functions, blocks a new open. A closed or failed status lets a new open proceed.
    ''' </summary>
    Private Function isOneConnectionAlreadyOpened() As Boolean
        If IsConnetted Or _
           m_CurrentConnectionStatus = t_CINTERFACE_CONNECTION_STATUS.GSM_CONNECTING Or _
           m_CurrentConnectionStatus = t_CINTERFACE_CONNECTION_STATUS.XBEE_CONNECTING Or _
           m_CurrentConnectionStatus = t_CINTERFACE_CONNECTION_STATUS.RS232_CONNECTING Or _
           m_CurrentConnectionStatus = t_CINTERFACE_CONNECTION_STATUS.BITxxRM_CONNECTING Or _
           m_CurrentConnectionStatus = t_CINTERFACE_CONNECTION_STATUS.WSL868_CONNECTING Then
            Return True
        End If
        Return False
    End Function

    Public Function OpenRS232Connection(ByRef RS232if As CRS232CommPort, ByVal CommPortName As String, ByVal CommBaudrate As Integer, ByVal CommParityBits As Parity, ByVal CommDataBits As Integer, ByVal CommStopBits As StopBits, ByVal CommHandshake As Handshake) As Boolean
        If isOneConnectionAlreadyOpened() Then
            Return False
        End If
        m_aMessageLog.Clear()
        ' The last argument is True only for the HDLC protocol, so ProtocolType must be set before
        ' this call.
        RS232if = New CRS232CommPort(CommPortName, m_aMessageLog, TraceLogger, m_ProtocolType = e_PROTOCOL_TYPE.HDLC)
        m_CurrentConnectionStatus = t_CINTERFACE_CONNECTION_STATUS.RS232_CONNECTING
        Dim boResult As Boolean = RS232if.OpenPort(CommPortName, CommBaudrate, CommParityBits, CommDataBits, CommStopBits, CommHandshake)
        If boResult Then
            ' TMTC gets the plain receive event, and every other protocol type gets the HDLC
            ' event. Only one of the two handlers is ever attached per connection.
            If m_ProtocolType = e_PROTOCOL_TYPE.TMTC Then
                AddHandler RS232if.onRS232IFEvent, AddressOf onRS232IF_EventMarshal
            Else
                AddHandler RS232if.onRS232IFEventHDLC, AddressOf onRS232IFHDLC_EventMarshal
            End If
            ' Unlike the other open functions, RS232 goes straight to RS232_CONNECTED, which
            ' IsConnetted reports as True.
            m_CurrentConnectionStatus = t_CINTERFACE_CONNECTION_STATUS.RS232_CONNECTED
            m_CurrentCommPort = CommPortName
        Else
            m_CurrentConnectionStatus = t_CINTERFACE_CONNECTION_STATUS.RS232_FAILED
        End If
        Return boResult
    End Function

    ''' <summary>
    ''' rxdata and rxStr are passed ByRef through the delegate, so any change onRS232IFDeviceEvent
    ''' makes to them reaches the port object that raised the event.
    ''' </summary>
    Private Sub onRS232IF_EventMarshal(ByVal action As CRS232CommPort.t_RS232IFEvents, ByRef rxdata() As Byte, ByRef rxStr As String)
        OnRS232IFEvent = New OnRS232IFEvent_MarshalDelegate(AddressOf onRS232IFDeviceEvent)
        OnRS232IFEvent.Invoke(action, rxdata, rxStr)
    End Sub
#End Region

End Class
