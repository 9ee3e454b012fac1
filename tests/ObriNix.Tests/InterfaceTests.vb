''' <summary>
''' Opening, receiving and the TM/HDLC waits of CInterfaces, and CWSL868's dongle jobs, against the
''' stand-ins (DeviceFixture) or, where a device must send what no stand-in sends, against this
''' class playing the device at the far end of a cable of its own, /dev/ttyS4.
''' </summary>
<Collection("Devices")>
Public Class InterfaceTests
    Implements IDisposable

    Private Const OwnPort As String = "/dev/ttyS4"
    Private ReadOnly m_CI As New CInterfaces(False, False, "SAVE_ENERGY", False)
    Private ReadOnly m_Boxes As New List(Of String)

    Public Sub Dispose() Implements IDisposable.Dispose
        If m_CI.IsConnetted Then m_CI.CloseConnection()
    End Sub

    ''' <summary>Plays the device on OwnPort: drops what earlier runs left on the cable, then on a
    ''' background thread waits for the program's request (unless request is False) and writes reply.</summary>
    Private Shared Sub Answer(reply() As Byte, request As Boolean)
        DeviceFixture.Shell("stubs/cable.sh S4 && (timeout 0.3 cat /tmp/ttyS4.dev >/dev/null || true)")
        Threading.Tasks.Task.Run(
            Sub()
                Using device As New IO.FileStream("/tmp/ttyS4.dev", IO.FileMode.Open, IO.FileAccess.ReadWrite, IO.FileShare.ReadWrite, 1)
                    If request Then device.Read(New Byte(255) {}, 0, 256)
                    Threading.Thread.Sleep(300)
                    device.Write(reply, 0, reply.Length)
                    Threading.Thread.Sleep(500)
                End Using
            End Sub)
    End Sub

    ''' <summary>A TM of the given length: type 0C, length in byte 3, checksum last.</summary>
    Private Shared Function TmFrame(length As Integer) As Byte()
        Dim frame(length - 1) As Byte
        frame(0) = &HC : frame(1) = 1 : frame(3) = CByte(length)
        frame(4) = &HFE : frame(5) = &HFF : frame(6) = &HFD : frame(7) = &HFF : frame(8) = &H13
        frame(length - 1) = CTMTC.CalculateCRC(frame, length)
        Return frame
    End Function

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
        Assert.Equal(CTMTC.e_TMTC_ERRORCODES.OK, m_CI.SendTCWaitTM(DeviceFixture.Rs232Channel, &H13, New Byte() {&H41}, tm))
    End Sub

    <Fact>
    Public Sub Rs232_TMOf17Bytes_IsSkippedAsTooShort()
        Dim tm() As Byte = Nothing
        Answer(TmFrame(17), True)
        Assert.True(DeviceFixture.OpenConnection(m_CI, CInterfaces.t_INTERFACE_PORT.RS232, OwnPort, 9600, IO.Ports.Handshake.None, m_Boxes))
        Assert.Equal(CTMTC.e_TMTC_ERRORCODES.TMTC_TM_NOT_RECEIVED, m_CI.SendTCWaitTM(DeviceFixture.Rs232Channel, &H13, New Byte() {&H41}, tm))
    End Sub

    <Fact>
    Public Sub Bitxxrm_ReceivedTM_IsDelivered()
        Dim received As New List(Of Byte())
        AddHandler m_CI.onRxDataPacket, Sub(channel, packet, msg) received.Add(packet.stPackage.RFdata)
        Assert.True(DeviceFixture.OpenConnection(m_CI, CInterfaces.t_INTERFACE_PORT.BITxxRM, OwnPort, 9600, IO.Ports.Handshake.None, m_Boxes))
        Answer(TmFrame(19), False)
        Dim watch = Stopwatch.StartNew()
        Do While received.Count = 0 AndAlso watch.ElapsedMilliseconds < 3000
            Application.DoEvents()
        Loop
        Assert.Equal(TmFrame(19), Assert.Single(received))
        Assert.Equal(0, m_CI.PacketCounterStatistic.NumPacketReceivedBadTMTC)
    End Sub

    <Fact>
    Public Sub Hdlc_EmptyInfoIsSent_AndAMultiReplyWithASerialOutOfRangeIsRejected()
        Dim reply() As HDLC = Nothing
        m_CI.ProtocolType = CInterfaces.e_PROTOCOL_TYPE.HDLC
        ' The stand-in answers with its serial number 800 alone as info.
        Assert.True(DeviceFixture.OpenConnection(m_CI, CInterfaces.t_INTERFACE_PORT.RS232, "/dev/ttyS2", 230400, IO.Ports.Handshake.None, m_Boxes))
        Assert.Equal(CTMTC.e_TMTC_ERRORCODES.OK, m_CI.SendTCWaitTMHDLC(DeviceFixture.Rs232Channel, &H200US, New Byte() {}, reply, "", 0, True))
        Assert.Equal(4, reply(0).ushortLenInfo)
        m_CI.CloseConnection()

        ' Serial numbers run from 771 to 921; 1000 is not one of them.
        Dim frame() As Byte = Nothing
        m_CI.HDLCBuildFrame(&H10US, frame, &H200US, BitConverter.GetBytes(1000UI))
        Answer(frame, True)
        Assert.True(DeviceFixture.OpenConnection(m_CI, CInterfaces.t_INTERFACE_PORT.RS232, OwnPort, 230400, IO.Ports.Handshake.None, m_Boxes))
        Assert.Equal(CTMTC.e_TMTC_ERRORCODES.GENERIC_ERROR, m_CI.SendTCWaitTMHDLC(DeviceFixture.Rs232Channel, &H200US, New Byte() {1}, reply, "", 0, True))
    End Sub

    <Fact>
    Public Sub Wsl868_InfoThenOpen_LogsEachSampleOnce_WithTheFilterSizeSet()
        ' Eleven samples make one whole swing of the stand-in's levels, -65 to -75 dBm.
        Dim dongle As New CWSL868 With {.AcquisitionMode = CWSL868.e_ACQUISITION_MODE.MEAN, .FilterSizeMax = 11}
        Dim entry As New CInterfaces.t_PORT_LIST_ENTRY With {.Number = "/dev/ttyUSB0", .InterfaceType = CInterfaces.t_INTERFACE_PORT.WSL868}
        Try
            Assert.True(DeviceFixture.ClosingMessageBoxes(Function() dongle.GetConnectionInfo(entry, True) AndAlso dongle.OpenConnetion(entry), m_Boxes), String.Join("|", m_Boxes))
            Dim start = Now
            Assert.True(dongle.EnableForRSSI())
            Dim watch = Stopwatch.StartNew()
            Do Until dongle.GetDataUntilTime(start).Length >= 30 OrElse watch.ElapsedMilliseconds > 4000
                Application.DoEvents()
            Loop
            Dim samples = dongle.GetDataUntilTime(start)
            Assert.True(samples.Length >= 30, "samples: " & samples.Length)
            ' The first window still has the size the logger started with.
            Assert.All(samples.Skip(1), Sub(s) Assert.Equal(-70.0, s.value, 6))
            Assert.True(dongle.StopForRSSI())
        Finally
            dongle.CloseConnection()
        End Try
    End Sub

    <Fact>
    Public Sub Wsl868_InfoOfAPortThatCannotOpen_SaysBusy()
        Dim dongle As New CWSL868
        Dim entry As New CInterfaces.t_PORT_LIST_ENTRY With {.Number = "/dev/ttyNONE", .InterfaceType = CInterfaces.t_INTERFACE_PORT.WSL868}
        Assert.False(DeviceFixture.ClosingMessageBoxes(Function() dongle.GetConnectionInfo(entry, True), m_Boxes))
        Assert.Equal(CWSL868.e_ConnectionStatus.BUSY, dongle.Status)
        Assert.False(dongle.AllowConnection)
    End Sub
End Class
