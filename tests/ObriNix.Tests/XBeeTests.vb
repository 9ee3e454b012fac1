''' <summary>
''' The XBee tab's jobs through CInterfaces and CXBEECommPort as the window calls them, against the
''' XBee stand-in (stubs/devices/XBeeDevice.vb) on its own virtual cable /dev/ttyUSB5. Each test
''' starts a fresh stand-in with its own settings. Needs LD_PRELOAD=stubs/ptyserial.so (README).
''' </summary>
<Collection("Devices")>
Public Class XBeeTests
    Implements IDisposable

    Private Const PortName As String = "/dev/ttyUSB5"
    Private Shared ReadOnly m_Root As String = FindRoot()
    Private m_Device As Process
    Private ReadOnly m_CI As New CInterfaces(False, False, "SAVE_ENERGY", False)
    Private ReadOnly m_Boxes As New List(Of String)

    ''' <summary>
    ''' Starts the stand-in with the given settings and opens it as the window does for the XBee
    ''' radio button (RTS handshake, 9600 8N1).
    ''' </summary>
    Private Function Open(ParamArray settings() As String) As Boolean
        Run("stubs/cable.sh USB5")
        Run("[ -f stubs/devices/bin/Debug/net48/Devices.exe ] || dotnet build -nologo -v q stubs/devices/Devices.vbproj")
        m_Device = Process.Start(New ProcessStartInfo("mono", "stubs/devices/bin/Debug/net48/Devices.exe XBee /tmp/ttyUSB5.dev " & String.Join(" ", settings)) With {.WorkingDirectory = m_Root, .UseShellExecute = False})
        Threading.Thread.Sleep(1500)
        m_CI.CurrentInterface = CInterfaces.t_INTERFACE_PORT.XBEE
        m_CI.CurrentMode = CInterfaces.t_INTERFACE_MODE.XBEE_TX64
        m_CI.CommPortName = PortName
        m_CI.CommBaudRate = 9600
        m_CI.CommParityBit = IO.Ports.Parity.None
        m_CI.CommDataBits = 8
        m_CI.CommStopBit = IO.Ports.StopBits.One
        m_CI.CommHandshake = IO.Ports.Handshake.RequestToSend
        Return ClosingMessageBoxes(Function() m_CI.OpenConnection(True, True))
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        If m_CI.XBEEInterface IsNot Nothing Then m_CI.CloseConnection()
        If m_Device IsNot Nothing AndAlso Not m_Device.HasExited Then m_Device.Kill()
    End Sub

    ''' <summary>Runs job, closing each message box shown meanwhile (on any thread); their texts go
    ''' to m_Boxes.</summary>
    Private Function ClosingMessageBoxes(Of T)(job As Func(Of T)) As T
        Dim closer As New Timer With {.Interval = 100}
        AddHandler closer.Tick,
            Sub()
                For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal).ToList()
                    Dim text = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
                    m_Boxes.Add(f.Text & ": " & If(text Is Nothing, "", CStr(text.GetValue(f))))
                    f.BeginInvoke(New MethodInvoker(AddressOf f.Close))
                Next
            End Sub
        closer.Start()
        Try
            Return job()
        Finally
            closer.Stop()
            closer.Dispose()
        End Try
    End Function

    Private Shared Sub Run(command As String)
        Process.Start(New ProcessStartInfo("bash", "-c """ & command & """") With {.WorkingDirectory = m_Root, .UseShellExecute = False}).WaitForExit()
    End Sub

    Private Shared Function FindRoot() As String
        Dim dir = AppDomain.CurrentDomain.BaseDirectory
        Do Until IO.File.Exists(IO.Path.Combine(dir, "stubs", "cable.sh"))
            dir = IO.Path.GetDirectoryName(dir.TrimEnd("/"c))
        Loop
        Return dir
    End Function

    <Fact>
    Public Sub Open_EntersApiModeFromCommandMode_AndReadsTheNetworkInfo()
        Assert.True(Open("ID=1234", "CH=0E", "MY=00AB"), String.Join("|", m_Boxes))
        Assert.Equal(CInterfaces.t_CINTERFACE_CONNECTION_STATUS.XBEE_CONNECTED, m_CI.ConnectionStatus)
        Assert.Equal({&H1234US, &HEUS, &HABUS}, {m_CI.CurrentPanID, CUShort(m_CI.CurrentChannel), m_CI.SourceAddr})
    End Sub

    <Fact>
    Public Sub NodeIdentifier_WrittenIsReadBack()
        Assert.True(Open("AP=1"))
        Dim ni As String = ""
        Assert.True(m_CI.XBEEInterface.XBEE_WRITE_NetworkIdentifier("KITCHEN", 1000))
        Assert.True(m_CI.XBEEInterface.XBEE_READ_NetworkIdentifier(ni, 1000))
        Assert.Equal("KITCHEN", ni)
    End Sub

    <Fact>
    Public Sub NodeDiscovery_ListsTheNeighbourNodes()
        Assert.True(Open("AP=1", "NT=05", "NODE=1234,0013A200,40522BAA,28,NODE1", "NODE=0002,0013A200,4052AAAA,3C,NODE2"))
        Assert.True(m_CI.XBEEInterface.XBEE_NodeDiscovery(5000))
        Dim nodes = m_CI.XBEEInterface.GetNodeList
        Assert.Equal({"NODE1", "NODE2"}, nodes.Select(Function(n) n.NI).ToArray())
        Assert.Equal({&H1234UI, &H13A200UI, &H40522BAAUI}, {nodes(0).MySourceAddress, nodes(0).SerialNumberHi, nodes(0).SerialNumberLow})
        Assert.Equal(-40, nodes(0).DB)
    End Sub

    <Fact>
    Public Sub AllowedChannels_SetAreReadBack()
        Assert.True(Open("AP=1"))
        Dim mask As UInteger
        Assert.True(m_CI.XBEEInterface.XBEE_Set_ValidChannels(&H8001UI, 1000))
        Assert.True(m_CI.XBEEInterface.XBEE_Get_ValidChannels(mask, 1000))
        Assert.Equal(&H8001UI, mask)
    End Sub

    <Fact>
    Public Sub EndDeviceAssociation_SetIsReadBack()
        Assert.True(Open("AP=1"))
        Dim a1 As Byte
        Assert.True(m_CI.XBEEInterface.XBEE_SET_EndDeviceNetworkAssociation(False, True, False, True, True, 1000))
        Assert.True(m_CI.XBEEInterface.XBEE_GET_EndDeviceNetworkAssociation(a1, 1000))
        Assert.Equal(CByte(&HD), a1)
    End Sub

    <Fact>
    Public Sub Role_SetToCoordinatorIsReadBack()
        Assert.True(Open("AP=1"))
        Dim role As CWSL868CommPort.t_CoordinatorEnable
        Assert.True(m_CI.XBEEInterface.XBEE_Set_CoordinatorEnabledStatus(CWSL868CommPort.t_CoordinatorEnable.Set_Coordinator, 1000))
        Assert.True(m_CI.XBEEInterface.XBEE_Get_CoordinatorEnabledStatus(role, 1000))
        Assert.Equal(CWSL868CommPort.t_CoordinatorEnable.Set_Coordinator, role)
    End Sub

    <Fact>
    Public Sub DestinationAddress_WrittenIsReadBack()
        Assert.True(Open("AP=1"))
        Dim addr As ULong
        Assert.True(m_CI.XBEEInterface.XBEE_SetDestinationLongAddress(&H13A20040522BAAUL, 1000))
        Assert.True(m_CI.XBEEInterface.XBEE_GetDestinationLongAddress(addr, 1000))
        Assert.Equal(&H13A20040522BAAUL, addr)
    End Sub

    <Fact>
    Public Sub NodeIdentifierTooLong_IsRejected_AndTheWindowIsTold()
        Assert.True(Open("AP=1"))
        Dim ni As String = ""
        Assert.False(ClosingMessageBoxes(Function() m_CI.XBEEInterface.XBEE_WRITE_NetworkIdentifier("A NAME OF TWENTY-ONE!", 1000)))
        Assert.True(ClosingMessageBoxes(Function() m_CI.XBEEInterface.XBEE_READ_NetworkIdentifier(ni, 1000)))
        Assert.Equal("XBEE", ni)
        Assert.Contains(m_Boxes, Function(b) b.Contains("AT_NI_NodeIdentifier Failed"))
    End Sub
End Class
