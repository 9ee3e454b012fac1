''' <summary>
''' The XBee and BITxxRM tabs' jobs through CInterfaces and the drivers as the window calls them,
''' against the stand-ins (stubs/devices/XBeeDevice.vb, BitxxrmDevice.vb) on a virtual cable of their
''' own, /dev/ttyUSB5. Each test starts a fresh stand-in with its own settings. Needs
''' LD_PRELOAD=stubs/ptyserial.so (README).
''' </summary>
<Collection("Devices")>
Public Class XBeeAndBitxxrmTests
    Implements IDisposable

    Private Const PortName As String = "/dev/ttyUSB5"
    Private m_Device As Process
    Private ReadOnly m_CI As New CInterfaces(False, False, "SAVE_ENERGY", False)
    Private ReadOnly m_Boxes As New List(Of String)

    ''' <summary>
    ''' Starts the XBee stand-in (or the BITxxRM one) with the given settings and opens it as the window
    ''' does for that radio button (RTS handshake, 9600 8N1).
    ''' </summary>
    Private Function Open(ParamArray settings() As String) As Boolean
        Return Open(CInterfaces.t_INTERFACE_PORT.XBEE, settings)
    End Function

    Private Function Open(port As CInterfaces.t_INTERFACE_PORT, ParamArray settings() As String) As Boolean
        Dim kind = If(port = CInterfaces.t_INTERFACE_PORT.XBEE, "XBee", "Bitxxrm")
        DeviceFixture.Shell("stubs/cable.sh USB5")
        m_Device = Process.Start(New ProcessStartInfo("mono", "stubs/devices/bin/Debug/net48/Devices.exe " & kind & " /tmp/ttyUSB5.dev " & String.Join(" ", settings)) With {.WorkingDirectory = DeviceFixture.Root, .UseShellExecute = False})
        Threading.Thread.Sleep(1500)
        Return DeviceFixture.OpenConnection(m_CI, port, PortName, 9600, IO.Ports.Handshake.RequestToSend, m_Boxes)
    End Function

    Public Sub Dispose() Implements IDisposable.Dispose
        ' The connection is closed only if one of the two interfaces was opened, since an open may
        ' have failed.
        If m_CI.XBEEInterface IsNot Nothing Or m_CI.BITxxRMInterface IsNot Nothing Then m_CI.CloseConnection()
        ' The next test's stand-in reads the same cable, so this one must be gone first.
        If m_Device IsNot Nothing AndAlso Not m_Device.HasExited Then
            m_Device.Kill()
            m_Device.WaitForExit()
        End If
    End Sub

    <Fact>
    Public Sub Open_EntersApiModeFromCommandMode_AndReadsTheNetworkInfo()
        Assert.True(Open("ID=1234", "CH=0E", "MY=00AB"), String.Join("|", m_Boxes))
        Assert.Equal(CInterfaces.t_CINTERFACE_CONNECTION_STATUS.XBEE_CONNECTED, m_CI.ConnectionStatus)
        ' CurrentChannel is converted to UShort so the three values form one array of the same
        ' type.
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
        ' Each NODE setting gives one neighbour: address, serial high, serial low, signal level
        ' and name, in the order the assertions read them.
        Assert.True(Open("AP=1", "NT=05", "NODE=1234,0013A200,40522BAA,28,NODE1", "NODE=0002,0013A200,4052AAAA,3C,NODE2"))
        Assert.True(m_CI.XBEEInterface.XBEE_NodeDiscovery(5000))
        Dim nodes = m_CI.XBEEInterface.GetNodeList
        Assert.Equal({"NODE1", "NODE2"}, nodes.Select(Function(n) n.NI).ToArray())
        Assert.Equal({&H1234UI, &H13A200UI, &H40522BAAUI}, {nodes(0).MySourceAddress, nodes(0).SerialNumberHi, nodes(0).SerialNumberLow})
        ' The signal field 28h = 40 is reported as -40.
        Assert.Equal(-40, nodes(0).DB)
    End Sub

    <Fact>
    Public Sub AllowedChannels_SetAreReadBack()
        Assert.True(Open("AP=1"))
        Dim mask As UInteger
        ' The mask 8001h sets only bits 0 and 15, so a read-back that dropped either end bit would
        ' fail.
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
        Assert.False(DeviceFixture.ClosingMessageBoxes(Function() m_CI.XBEEInterface.XBEE_WRITE_NetworkIdentifier("A NAME OF TWENTY-ONE!", 1000), m_Boxes))
        Assert.True(DeviceFixture.ClosingMessageBoxes(Function() m_CI.XBEEInterface.XBEE_READ_NetworkIdentifier(ni, 1000), m_Boxes))
        Assert.Equal("XBEE", ni)
        ' The refusal also raises a message box, whose text ClosingMessageBoxes adds to m_Boxes.
        Assert.Contains(m_Boxes, Function(b) b.Contains("AT_NI_NodeIdentifier Failed"))
    End Sub

    <Fact>
    Public Sub Bitxxrm_Open_ThenPowerLevelWrittenIsReadBack()
        Assert.True(Open(CInterfaces.t_INTERFACE_PORT.BITxxRM), String.Join("|", m_Boxes))
        Dim level As Byte
        Assert.True(m_CI.BITxxRMInterface.Write_PowerLevel(12, False, 1000))
        Assert.True(m_CI.BITxxRMInterface.Read_PowerLevel(level, False, 1000))
        Assert.Equal(CByte(12), level)
    End Sub

    <Fact>
    Public Sub Bitxxrm_ATCommandGetsItsReply()
        Assert.True(Open(CInterfaces.t_INTERFACE_PORT.BITxxRM))
        Dim reply As String = ""
        ' The reply arrives with surrounding whitespace, so it is trimmed before the comparison.
        Assert.True(m_CI.SendATcmdWaitResponse("AT+CH=???", reply, 1000, False, ""))
        Assert.Equal("3", reply.Trim())
    End Sub
End Class
