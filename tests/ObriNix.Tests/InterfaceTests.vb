''' <summary>
''' Opening, receiving and the TM/HDLC waits of CInterfaces, and CWSL868's dongle jobs, against the
''' stand-ins (DeviceFixture).
''' </summary>
<Collection("Devices")>
Public Class InterfaceTests
    Implements IDisposable

    Private Shared ReadOnly Rs232Channel As New CInterfaces.t_CHANNEL With {.Port = CInterfaces.t_INTERFACE_PORT.RS232,
        .Mode = CInterfaces.t_INTERFACE_MODE.MODE_TX, .SrcNodeId = 65533, .DestNodeId = 65534, .NextHopNodeId = 65534, .TimeoutMillisec = 2000, .NumOfRetry = 1}
    Private ReadOnly m_CI As New CInterfaces(False, False, "SAVE_ENERGY", False)
    Private ReadOnly m_Boxes As New List(Of String)

    Public Sub Dispose() Implements IDisposable.Dispose
        If m_CI.IsConnetted Then m_CI.CloseConnection()
    End Sub

    <Fact>
    Public Sub Rs232_OpensWithSpaceParity_AndKeepsTheLinkWhenAWsl868OpenIsRefused()
        Dim tm() As Byte = Nothing
        ' A WSL868 port object is left from an earlier link on the same interface.
        Assert.True(DeviceFixture.OpenConnection(m_CI, CInterfaces.t_INTERFACE_PORT.WSL868, "/dev/ttyUSB0", 9600, IO.Ports.Handshake.None, m_Boxes))
        m_CI.CloseConnection()
        m_CI.CommParityBit = IO.Ports.Parity.Space
        m_CI.CurrentInterface = CInterfaces.t_INTERFACE_PORT.RS232
        m_CI.CommPortName = "/dev/ttyS1"
        Assert.True(DeviceFixture.ClosingMessageBoxes(Function() m_CI.OpenConnection(True, True), m_Boxes), String.Join("|", m_Boxes))
        Assert.Equal(CInterfaces.t_CINTERFACE_CONNECTION_STATUS.RS232_CONNECTED, m_CI.ConnectionStatus)

        ' A WSL868 open while the RS232 link is up is refused and leaves that link working.
        m_CI.CurrentInterface = CInterfaces.t_INTERFACE_PORT.WSL868
        m_CI.CommPortName = "/dev/ttyUSB0"
        Dim opened = DeviceFixture.ClosingMessageBoxes(Function() m_CI.OpenConnection(False, True), m_Boxes)
        m_CI.CurrentInterface = CInterfaces.t_INTERFACE_PORT.RS232
        Assert.False(opened)
        Assert.Equal(CInterfaces.t_CINTERFACE_CONNECTION_STATUS.RS232_CONNECTED, m_CI.ConnectionStatus)
        Assert.Equal(CTMTC.e_TMTC_ERRORCODES.OK, m_CI.SendTCWaitTM(Rs232Channel, &H13, New Byte() {&H41}, tm))
    End Sub
End Class
