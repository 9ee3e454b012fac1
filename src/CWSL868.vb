' Wraps one WSL868 device reached through a CInterfaces port: it lists ports, probes a device for
' serial number, firmware version and model, opens and closes the link, and switches the device
' into RSSI logging. While connected, received RX_RSSI_BUFFER packets are averaged into windows,
' and each finished window is stored as a time-stamped sample that callers poll with
' GetDataUntilTime. The expected order is EnumPorts, GetConnectionInfo on a chosen entry,
' OpenConnetion, EnableForRSSI, then StopForRSSI and CloseConnection. Packet handlers are attached
' only by OpenConnetion and detached by CloseConnection, and m_Status records where the link
' stands.
Imports System.Threading
Imports System.Windows.Forms
Imports ObriNix.CInterfaces
Public Class CWSL868

    Private m_ApplicationName As String = "CWSL868"
    ''' <summary>
    ''' Link states kept in m_Status; BUSY marks a probe whose first open or identity query failed,
    ''' and NOT_SUPPORTED marks a device that refused RSSI logging.
    ''' </summary>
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
    ''' GetConnectionInfo replaces this with a fresh instance, so handlers must be attached
    ''' afterwards, which happens inside OpenConnetion.
    ''' </summary>
    Private WithEvents m_CInterface As CInterfaces = New CInterfaces(False, False, "", False)
    ''' <summary>
    ''' EnumPorts treats any value other than UNKNOWN as forcing the port search to that interface
    ''' type.
    ''' </summary>
    Private m_ForcedInterface As CInterfaces.t_INTERFACE_PORT
    Private m_InterfaceDefaultPort As String = ""
    Private m_ComList As t_INTERFACE_PORT_LIST = Nothing
    Private m_CommPort As t_PORT_LIST_ENTRY
    Private m_SerialNumber As String
    Private m_Version As String
    Private m_Model As String
    Private m_Status As e_ConnectionStatus = e_ConnectionStatus.UNKNOWN
    Private m_AllowConnection As Boolean = False
    Private m_ShowMessages As Boolean = False
    ''' <summary>
    ''' One averaged RSSI reading: time is the local clock when the window closed or restarted, and
    ''' value is the mean of the negated raw readings.
    ''' </summary>
    Public Structure T_RSSI_SAMPLE
        Dim time As DateTime
        Dim value As Double
    End Structure

    ''' <summary>
    ''' MEAN emits one sample per FilterSize readings; MEAN_WITH_THRESHOLD does the same but also
    ''' emits at once when a reading departs from the running mean by more than RssiThreshold.
    ''' </summary>
    Public Enum e_ACQUISITION_MODE
        MEAN = 0
        MEAN_WITH_THRESHOLD = 1
    End Enum


    Private Delegate Sub onRxDataPacket_MarshalDelegate(ByVal TMTC_channel As CInterfaces.t_CHANNEL, ByVal RxPacket As CInterfaces.t_CommandInterfaceHandler, ByVal msg As String)

    Private onRxDataPacketFunction As onRxDataPacket_MarshalDelegate
    ''' <summary>
    ''' Builds a delegate to onRXPacketHandler and calls Invoke, which runs it synchronously on
    ''' whatever thread raised onRxDataPacket; nothing is posted to the UI thread.
    ''' </summary>
    Private Sub onRxDataPacketFunction_Marshal(ByVal TMTC_channel As CInterfaces.t_CHANNEL, ByVal RxPacket As CInterfaces.t_CommandInterfaceHandler, ByVal msg As String)
        onRxDataPacketFunction = New onRxDataPacket_MarshalDelegate(AddressOf onRXPacketHandler)
        onRxDataPacketFunction.Invoke(TMTC_channel, RxPacket, msg)
    End Sub
    Private m_boHighlight As Boolean = False
    Private m_Color As Drawing.Color = Drawing.Color.Blue


    Private m_RssiSamples As New List(Of T_RSSI_SAMPLE)
    ''' <summary>
    ''' Running sum of negated readings in the current window, not a mean; it is divided by
    ''' m_meanCnt only when a sample is emitted or compared.
    ''' </summary>
    Private m_meanRSSI As Double = 0
    Private m_timeRSSI As DateTime
    Private m_meanCnt As Integer = 0
    Private m_AcquisitionMode As e_ACQUISITION_MODE = e_ACQUISITION_MODE.MEAN_WITH_THRESHOLD
    Private m_FilterSizeMax As Integer = 150
    ''' <summary>
    ''' Window length in effect; copied from m_FilterSizeMax at construction and again each time a
    ''' window completes, so setting FilterSizeMax mid-window does not change the window already
    ''' under way.
    ''' </summary>
    Private m_FilterSize As Integer = m_FilterSizeMax
    ''' <summary>
    ''' Largest allowed distance between a reading and the current window mean before
    ''' MEAN_WITH_THRESHOLD restarts the window.
    ''' </summary>
    Private m_RssiThreshold As Integer = 10
    Public Property AcquisitionMode As e_ACQUISITION_MODE
        Get
            Return m_AcquisitionMode
        End Get
        Set(value As e_ACQUISITION_MODE)
            m_AcquisitionMode = value
        End Set
    End Property
    Public Property FilterSizeMax As Integer
        Get
            Return m_FilterSizeMax
        End Get
        Set(value As Integer)
            m_FilterSizeMax = value
        End Set
    End Property
    Public Property RssiThreshold As Integer
        Get
            Return m_RssiThreshold
        End Get
        Set(value As Integer)
            m_RssiThreshold = value
        End Set
    End Property
    Private Sub onRXPacketHandler(ByVal TMTC_channel As CInterfaces.t_CHANNEL, ByVal RxPacket As CInterfaces.t_CommandInterfaceHandler, ByVal msg As String)
        ' Samples arrive on the serial thread; GetDataUntilTime reads them under the same lock.
        SyncLock m_RssiSamples
            If RxPacket.Response = CInterfaces.e_INTERFACE_REQUEST.RX_RSSI_BUFFER Then
                If m_AcquisitionMode = e_ACQUISITION_MODE.MEAN Then
                    ' Example with FilterSize 150: raw readings 70, 72, ... add -70, -72, ... to
                    ' the sum; on the 150th reading AddNewData stores sum/150 and empties the
                    ' window.
                    For i = 0 To RxPacket.stPackage.RFdata.Length - 1
                        m_meanCnt += 1
                        m_meanRSSI += -1 * RxPacket.stPackage.RFdata(i)
                        If m_meanCnt >= m_FilterSize Then
                            m_FilterSize = m_FilterSizeMax
                            AddNewData()
                        End If
                    Next
                ElseIf m_AcquisitionMode = e_ACQUISITION_MODE.MEAN_WITH_THRESHOLD Then

                    For i = 0 To RxPacket.stPackage.RFdata.Length - 1
                        Dim value As Double = -1 * RxPacket.stPackage.RFdata(i)
                        ' Trace: at the start sum and count are both 0, so 0/0 gives NaN, the
                        ' comparison is False, and the first reading opens a window in the Else
                        ' branch. Later, with a mean of -70 and threshold 10, a reading of -85
                        ' differs by 15 and restarts the window.
                        If Math.Abs(value - m_meanRSSI / m_meanCnt) > m_RssiThreshold Then
                            ' A jump restarts the window at this single reading and records it
                            ' immediately, so a step change shows in the samples without waiting
                            ' for FilterSize readings.
                            m_meanRSSI = value
                            m_meanCnt = 1
                            Dim sample As T_RSSI_SAMPLE
                            sample.time = Now
                            sample.value = m_meanRSSI / m_meanCnt

                            m_RssiSamples.Add(sample)
                        Else


                            m_meanCnt += 1
                            m_meanRSSI += value
                            If m_meanCnt >= m_FilterSize Then
                                ' m_FilterSize picks up a changed FilterSizeMax once a window
                                ' completes, in both modes.
                                m_FilterSize = m_FilterSizeMax
                                Dim sample As T_RSSI_SAMPLE
                                sample.time = Now
                                sample.value = m_meanRSSI / m_meanCnt
                                m_RssiSamples.Add(sample)
                                m_meanRSSI = 0
                                m_meanCnt = 0

                            End If
                        End If
                    Next
                End If
            End If
        End SyncLock

    End Sub
    ''' <summary>
    ''' Closes a MEAN-mode window: stores sum divided by count stamped with Now, then zeroes both
    ''' accumulators so the next reading starts a new window.
    ''' </summary>
    Private Function AddNewData() As Double
        Dim sample As T_RSSI_SAMPLE
        sample.time = Now
        Try
            sample.value = m_meanRSSI / m_meanCnt
        Catch ex As Exception
            Stop

        End Try

        m_meanRSSI = 0
        m_meanCnt = 0
        m_RssiSamples.Add(sample)

    End Function

    ''' <summary>
    ''' Returns a new array of the samples strictly newer than starttime, built under the lock
    ''' shared with onRXPacketHandler so the list is not enumerated while a packet adds to it;
    ''' passing the time of the last sample already seen yields only new ones.
    ''' </summary>
    Public Function GetDataUntilTime(ByVal starttime As DateTime) As T_RSSI_SAMPLE()

        SyncLock m_RssiSamples
            Return (From nd In m_RssiSamples Where nd.time > starttime).ToArray
        End SyncLock

    End Function
    Public Property connection As CInterfaces
        Get
            Return m_CInterface
        End Get
        Set(value As CInterfaces)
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
    Public Property AllowConnection As Boolean
        Get
            Return m_AllowConnection
        End Get
        Set(value As Boolean)
            m_AllowConnection = value
        End Set
    End Property
    ''' <summary>
    ''' Read live from the interface object on each call, not cached here.
    ''' </summary>
    Public ReadOnly Property PAN As Integer
        Get
            Return m_CInterface.CurrentPanID
        End Get
    End Property
    Public ReadOnly Property CH As Integer
        Get
            Return m_CInterface.CurrentChannel
        End Get
    End Property
    Public ReadOnly Property Status As e_ConnectionStatus
        Get
            Return m_Status
        End Get

    End Property

    Public Property Highlight As Boolean
        Get
            Return m_boHighlight
        End Get
        Set(value As Boolean)
            m_boHighlight = value
        End Set
    End Property
    Public Property MyColor As Drawing.Color
        Get
            Return m_Color
        End Get
        Set(value As Drawing.Color)
            m_Color = value
        End Set
    End Property


    Public Function EnumPorts() As List(Of t_PORT_LIST_ENTRY)
        Dim port_type As t_INTERFACE_PORT = t_INTERFACE_PORT.WSL868
        Dim forced As Boolean = False
        Try
            If m_ForcedInterface <> CInterfaces.t_INTERFACE_PORT.UNKNOWN Then forced = True
            CInterfaces.RefreshConnectionsPannel(forced, m_ForcedInterface, port_type, m_ComList, New ToolStripComboBox, m_InterfaceDefaultPort, False, False)
            Return m_ComList.PortList
        Catch ex As Exception
            MessageBox.Show(ex.Message, "WSL868 Enumerate Comm Port")
            Return m_ComList.PortList
        End Try
    End Function

    ''' <summary>
    ''' Probes a port: opens it, resets the device, reopens through OpenConnetion, reads serial
    ''' number and version, then closes again. On success the identity fields are filled,
    ''' AllowConnection becomes True and status ends CLOSED; a failed first open or failed query
    ''' leaves status BUSY, and any exception clears AllowConnection.
    ''' </summary>
    Public Function GetConnectionInfo(ByVal CommPort As t_PORT_LIST_ENTRY, ByVal boHideMsg As Boolean) As Boolean
        Dim serial As String = ""
        Dim fwMajor, fwMinor, fwReview, boardVersion, dtfFamily, dtfType, dtfModel As Byte

        Try
            m_CInterface = New CInterfaces(False, False, "", False)
            m_CommPort = CommPort
            ' Not boHideMsg is passed in the show-messages position that OpenConnetion fills with
            ' m_ShowMessages.
            If m_CInterface.Execute_OpenConnection(m_CommPort, Not boHideMsg, True) = False Then
                m_Status = e_ConnectionStatus.BUSY
                Return False
            End If
            Thread.Sleep(100)
            'disattiva 
            m_CInterface.WSL868Interface.WSL868_ResetDevice(2000)
            ' Closing and reopening after the reset routes the link through OpenConnetion, which
            ' attaches the packet handlers before any query runs; the sleeps space out the device
            ' operations.
            CloseConnection()
            Thread.Sleep(100)
            If OpenConnetion(m_CommPort) = False Then Return False
            Thread.Sleep(100)

            ' Or, not OrElse, so the version query runs even when the serial query fails; either
            ' failure closes the link and marks it BUSY.
            If m_CInterface.WSL868Interface.WSL868_GetDeviceSerialNumber(serial, CWSL868CommPort.COMMAND_TIMEOUT_MSEC) = False Or _
              m_CInterface.WSL868Interface.WSL868_GetDeviceVersion(fwMajor, fwMinor, fwReview, boardVersion, dtfFamily, dtfType, dtfModel, CWSL868CommPort.COMMAND_TIMEOUT_MSEC) = False Then
                CloseConnection()
                m_Status = e_ConnectionStatus.BUSY
                Return False
            End If
            m_AllowConnection = True
            ' Example: firmware 1, 4, 2 on board 3 gives "1.4.2 (3)".
            m_Version = fwMajor.ToString & "." & fwMinor.ToString & "." & fwReview.ToString & " (" & boardVersion.ToString & ")"
            m_Model = CDevice.GetModelNameFromDTF(dtfFamily, dtfType, dtfModel, CDevice.brand.SAVE_ENERGY)
            m_SerialNumber = serial
            m_Status = e_ConnectionStatus.CLOSED
            CloseConnection()
            Return True
        Catch ex As Exception
            CloseConnection()
            m_AllowConnection = False
            Return False

        End Try
    End Function
    ''' <summary>
    ''' Status is CONNECTING during the attempt and stays so if the open returns False; only an
    ''' exception sets FAILED. Handlers are added on every success, so CloseConnection must run
    ''' before opening again, or each packet would be handled twice.
    ''' </summary>
    Public Function OpenConnetion(ByVal ComEntry As CInterfaces.t_PORT_LIST_ENTRY) As Boolean
        Try
            m_Status = e_ConnectionStatus.CONNECTING
            m_CommPort = ComEntry
            If m_CInterface.Execute_OpenConnection(m_CommPort, m_ShowMessages, True) Then
                AddHandler m_CInterface.onRxDataPacket, AddressOf onRxDataPacketFunction_Marshal
                AddHandler m_CInterface.ExecutedNewTC, AddressOf OnEventsRefreshReadProgressBar
                m_Status = e_ConnectionStatus.CONNECTED
            Else
                Return False
            End If
            Return True
        Catch ex As Exception
            m_Status = e_ConnectionStatus.FAILED
            MessageBox.Show(ex.Message, m_ApplicationName)
            Return False
        End Try

    End Function

    ''' <summary>
    '''  Abilita il WSL a misurare segnali RSSI 
    ''' </summary>
    Public Function EnableForRSSI() As Boolean
        ' Requires a link that is not BUSY and whose current interface is WSL868; a device
        ' rejecting the logger command is marked NOT_SUPPORTED, otherwise status becomes
        ' CONNECTED.
        If m_Status = e_ConnectionStatus.BUSY Then Return False
        If m_CInterface.CurrentInterface <> t_INTERFACE_PORT.WSL868 Then Return False

        If m_CInterface.WSL868Interface.WSL868_RssiLogger() = False Then
            m_Status = e_ConnectionStatus.NOT_SUPPORTED
            Return False
        End If
        m_Status = e_ConnectionStatus.CONNECTED
        Return True
    End Function
    ''' <summary>
    ''' Leaves logging by resetting the device with the same 2000 timeout used in GetConnectionInfo;
    ''' a failed reset sets FAILED, while success leaves status unchanged.
    ''' </summary>
    Public Function StopForRSSI() As Boolean
        If m_CInterface.WSL868Interface.WSL868_ResetDevice(2000) = False Then
            m_Status = e_ConnectionStatus.FAILED
            Return False
        End If

        Return True
    End Function

    ''' <summary>
    ''' Status becomes CLOSED only when the interface reports a successful close; the Finally
    ''' detaches both handlers in every case, and removing a handler that was never added does
    ''' nothing in .NET.
    ''' </summary>
    Public Function CloseConnection() As Boolean
        Try
            If m_CInterface.CloseConnection Then
                m_Status = e_ConnectionStatus.CLOSED
            End If
            Return True
        Catch ex As Exception
            Return False
        Finally
            RemoveHandler m_CInterface.onRxDataPacket, AddressOf onRxDataPacketFunction_Marshal
            RemoveHandler m_CInterface.ExecutedNewTC, AddressOf OnEventsRefreshReadProgressBar
        End Try
    End Function

    ''' <summary>
    ''' Matches the ExecutedNewTC signature so it can be attached and detached together with the
    ''' packet handler.
    ''' </summary>
    Private Sub OnEventsRefreshReadProgressBar(ByVal numTc As Integer)
    End Sub


End Class
