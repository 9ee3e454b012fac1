' Wraps one CInterfaces connection to a serial port. EnumPorts asks CInterfaces for the available
' RS232 ports, and OpenConnetion opens a chosen entry and records it so Port, Type and Description
' describe it. Status moves to CONNECTING, then to CONNECTED or FAILED, and to CLOSED on
' CloseConnection. While a connection is open, handlers for the interface's received-packet and
' new-TC events are attached, and CloseConnection removes them, so opens and closes should
' alternate.
Imports System.Management
Public Class CRS232
#Region "Variables"

    Dim m_ApplicationName As String = "CRS232 Connection"
    ''' <summary>
    ''' Handlers are attached with AddHandler to whichever instance this field holds at that moment,
    ''' so the connection setter should not replace it while a connection is open.
    ''' </summary>
    Dim WithEvents m_CInterface As New CInterfaces(False, False, "", False)
    Dim m_ForcedInterface As CInterfaces.t_INTERFACE_PORT
    Dim m_InterfaceDefaultPort As String = ""

    'Com Connection Parameters
    Dim m_ComList As CInterfaces.t_INTERFACE_PORT_LIST
    Dim m_CommPort As CInterfaces.t_PORT_LIST_ENTRY

    'SmartCard parameters
    Dim m_SerialNumber As String
    Dim m_Version As String
    Dim m_Model As String

    'CRS232 status
    Public Enum e_ConnectionStatus
        UNKNOWN = 0
        CLOSED = 1
        BUSY = 2
        CONNECTING = 3
        CONNECTED = 4
        FAILED = 5
        NOT_SUPPORTED = 6
    End Enum
    ''' <summary>
    ''' This class sets only CONNECTING, CONNECTED, FAILED and CLOSED; the value starts as UNKNOWN.
    ''' </summary>
    Dim m_Status As e_ConnectionStatus = e_ConnectionStatus.UNKNOWN
    Dim m_AllowConnection As Boolean = False
    Dim m_ShowMessages As Boolean = False

#End Region

    Private Delegate Sub onRxDataPacket_MarshalDelegate(ByVal TMTC_channel As CInterfaces.t_CHANNEL, ByVal RxPacket As CInterfaces.t_CommandInterfaceHandler, ByVal msg As String)
    Dim onRxDataPacketFunction As onRxDataPacket_MarshalDelegate
    ''' <summary>
    ''' Builds a new delegate to onRXPacketHandler for each received packet and invokes it
    ''' synchronously, on the thread that raised the event.
    ''' </summary>
    Private Sub onRxDataPacketFunction_Marshal(ByVal TMTC_channel As CInterfaces.t_CHANNEL, ByVal RxPacket As CInterfaces.t_CommandInterfaceHandler, ByVal msg As String)

        onRxDataPacketFunction = New onRxDataPacket_MarshalDelegate(AddressOf onRXPacketHandler)
        onRxDataPacketFunction.Invoke(TMTC_channel, RxPacket, msg)

    End Sub
    Private Sub onRXPacketHandler(ByVal TMTC_channel As CInterfaces.t_CHANNEL, ByVal RxPacket As CInterfaces.t_CommandInterfaceHandler, ByVal msg As String)

    End Sub

    Public Property connection() As CInterfaces
        Get
            Return m_CInterface
        End Get
        Set(ByVal value As CInterfaces)
            m_CInterface = value
        End Set
    End Property

    Public ReadOnly Property Port As String
        Get
            Return m_CommPort.Number
        End Get
    End Property

    Public ReadOnly Property Type As CInterfaces.t_INTERFACE_PORT
        Get
            Return m_CommPort.InterfaceType
        End Get
    End Property
    Public ReadOnly Property Description As String
        Get
            Return m_CommPort.Description
        End Get
    End Property

    Public ReadOnly Property Name As String
        Get
            Return m_SerialNumber
        End Get
    End Property


    Public ReadOnly Property Model As String
        Get
            Return m_Model
        End Get
    End Property

    Public ReadOnly Property Version As String
        Get
            Return m_Version
        End Get
    End Property

    ''' <summary>
    ''' Stored for callers only; OpenConnetion does not consult it.
    ''' </summary>
    Public Property AllowConnection As Boolean
        Get
            Return m_AllowConnection
        End Get
        Set(ByVal value As Boolean)
            m_AllowConnection = value
        End Set
    End Property

    Public ReadOnly Property Status As e_ConnectionStatus
        Get
            Return m_Status
        End Get
    End Property
#Region "Common Functions"

    Public Function EnumPorts() As List(Of CInterfaces.t_PORT_LIST_ENTRY)
        Dim bol_ForceDllPort As Boolean
        Dim InterfaceType As CInterfaces.t_INTERFACE_PORT = CInterfaces.t_INTERFACE_PORT.RS232

        bol_ForceDllPort = False

        Try

            ' Any forced interface other than UNKNOWN sets the force flag passed to CInterfaces.
            If m_ForcedInterface <> CInterfaces.t_INTERFACE_PORT.UNKNOWN Then bol_ForceDllPort = True
            ' The combo box exists only to satisfy the call and is discarded afterwards; the
            ' result is read from m_ComList.
            Dim PortListStrip As New ToolStripComboBox

            CInterfaces.RefreshConnectionsPannel(bol_ForceDllPort, m_ForcedInterface, InterfaceType, m_ComList, PortListStrip, m_InterfaceDefaultPort, False, False)

            Return m_ComList.PortList

        Catch ex As Exception
            ' On any error the message is shown, and whatever m_ComList holds at that point is
            ' still returned.
            MessageBox.Show(ex.Message, "RS232 GetComPortList")
            Return m_ComList.PortList
        End Try

    End Function

#End Region

    Public Function OpenConnetion(ByVal ComEntry As CInterfaces.t_PORT_LIST_ENTRY, Optional ByVal boVerbose As Boolean = True) As Boolean
        Try
            ' Status stays CONNECTING during the attempt, and the entry is stored before opening,
            ' so Port, Type and Description reflect it even when the open fails.
            m_Status = e_ConnectionStatus.CONNECTING

            m_CommPort = ComEntry

            If m_CInterface.Execute_OpenConnection(m_CommPort, m_ShowMessages, boVerbose) Then

                ' Handlers are added only after a successful open. Each further successful open
                ' adds them again, so CloseConnection should come between opens.
                AddHandler m_CInterface.onRxDataPacket, AddressOf Me.onRxDataPacketFunction_Marshal
                AddHandler m_CInterface.ExecutedNewTC, AddressOf OnEventsRefreshReadProgressBar

                m_Status = e_ConnectionStatus.CONNECTED
                Return True

            Else

                m_Status = e_ConnectionStatus.FAILED
                Return False
            End If

        Catch ex As Exception
            m_Status = e_ConnectionStatus.FAILED
            MessageBox.Show(ex.Message, m_ApplicationName)
            Return False
        End Try
    End Function
    Public Function CloseConnection() As Boolean

        Try

            ' When the interface reports it did not close, Status keeps its previous value but
            ' True is still returned; False comes only from an exception.
            If m_CInterface.CloseConnection Then
                m_Status = e_ConnectionStatus.CLOSED
            End If
            Return True

        Catch ex As Exception
            Return False
        Finally
            ' Handlers are removed in every case, and removing a handler that was never added has
            ' no effect.
            RemoveHandler m_CInterface.onRxDataPacket, AddressOf Me.onRxDataPacketFunction_Marshal
            RemoveHandler m_CInterface.ExecutedNewTC, AddressOf OnEventsRefreshReadProgressBar
        End Try
    End Function
    Private Sub OnEventsRefreshReadProgressBar(ByVal numTc As Integer)

    End Sub

End Class
