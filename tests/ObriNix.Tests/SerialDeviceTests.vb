''' <summary>
''' The serial jobs of the window and of CWSL868 against the device stand-ins on virtual cables
''' (stubs/start-devices.sh, started by DeviceFixture): ports /dev/ttyUSB0 WSL868, /dev/ttyUSB1 GSM,
''' /dev/ttyS1 RS232 TM/TC, /dev/ttyS2 RS232 HDLC; on /dev/ttyS3 nothing answers but what a test
''' writes into its device end.
''' </summary>
<Collection("Devices")>
Public Class SerialDeviceTests

    ''' <summary>Bytes a device sends, written into the device end of its cable (stubs/cable.sh).</summary>
    Private Shared Sub DeviceSends(deviceEnd As String, ParamArray data() As Byte)
        Using cable As New IO.FileStream(deviceEnd, IO.FileMode.Open, IO.FileAccess.Write, IO.FileShare.ReadWrite, 1)
            cable.Write(data, 0, data.Length)
        End Using
    End Sub

    <Fact>
    Public Sub Wsl868_OpenReadsTheDongle_ThenNetworkInfoWrittenIsReadBackPastAStrayStartByte()
        Dim ci As New CInterfaces(False, False, "SAVE_ENERGY", False)
        Dim boxes As New List(Of String)
        Try
            Assert.True(DeviceFixture.OpenConnection(ci, CInterfaces.t_INTERFACE_PORT.WSL868, "/dev/ttyUSB0", 9600, IO.Ports.Handshake.None, boxes), String.Join("|", boxes))
            ' What the window's firmware label shows after Open.
            Assert.Equal("Model WSL868 FW 01.02.00 - (2)", "Model " & CDevice.GetModelNameFromDTF(ci.Device.Family, ci.Device.Type, ci.Device.Model, CDevice.brand.SAVE_ENERGY) _
                         & " FW " & ci.CurrentDeviceFirmwareVersion.Major.ToString("00") & "." & ci.CurrentDeviceFirmwareVersion.Minor.ToString("00") _
                         & "." & ci.CurrentDeviceFirmwareVersion.Review.ToString("00") & " - (" & ci.CurrentDeviceBoardVersion.ToString() & ")")

            Dim pan As UShort = 0, ch As Byte = 0, myAddr As UShort = 0
            Assert.True(ci.SET_NetworkInfo(&H21, 7, &H4321, 5000))
            ' A stray start byte with nothing behind it: the frame it began is given up after the
            ' read timeout, not completed from the next reply.
            DeviceSends("/tmp/ttyUSB0.dev", &H7E)
            Threading.Thread.Sleep(1000)
            Assert.True(ci.GET_NetworkInfo(pan, ch, myAddr, 5000))
            Assert.Equal({&H21US, 7US, &H4321US}, {pan, CUShort(ch), myAddr})
        Finally
            ci.CloseConnection()
        End Try
    End Sub

    <Fact>
    Public Sub Wsl868_DeviceErrorStatus_FailsTheCommandAtOnce()
        Dim ci As New CInterfaces(False, False, "SAVE_ENERGY", False)
        Dim boxes As New List(Of String)
        Try
            Assert.True(DeviceFixture.OpenConnection(ci, CInterfaces.t_INTERFACE_PORT.WSL868, "/dev/ttyUSB0", 9600, IO.Ports.Handshake.None, boxes))
            ' The dongle has 11 key counters; it rejects index 20 with a non-zero status.
            Dim watch = Stopwatch.StartNew()
            Assert.Equal(CInterfaces.e_INTERFACE_RESPONSE.COMMAND_NOT_SUPPORTED, ci.WSL868_IncrementCounter(20, True))
            Assert.True(watch.ElapsedMilliseconds < 3000, "answered, not timed out")
            Assert.Equal(CInterfaces.e_INTERFACE_RESPONSE.SUCCESS, ci.WSL868_IncrementCounter(3, True))
        Finally
            ci.CloseConnection()
        End Try
    End Sub

    <Fact>
    Public Sub Wsl868_SilentDevice_OpenTimesOutAndSaysSo()
        Dim ci As New CInterfaces(False, False, "SAVE_ENERGY", False)
        Dim boxes As New List(Of String)
        Try
            Assert.False(DeviceFixture.OpenConnection(ci, CInterfaces.t_INTERFACE_PORT.WSL868, DeviceFixture.SilentPort, 9600, IO.Ports.Handshake.None, boxes))
            Assert.Contains(boxes, Function(b) b.Contains("Impossibile comunicare con la chiavetta WSL868"))
        Finally
            ci.CloseConnection()
        End Try
    End Sub

    <Fact>
    Public Sub Wsl868_RssiLogger_AveragesStreamedSamples()
        Dim dongle As New CWSL868
        Dim entry As New CInterfaces.t_PORT_LIST_ENTRY With {.Number = "/dev/ttyUSB0", .InterfaceType = CInterfaces.t_INTERFACE_PORT.WSL868}
        dongle.AcquisitionMode = CWSL868.e_ACQUISITION_MODE.MEAN
        Try
            Dim boxes As New List(Of String)
            Assert.True(DeviceFixture.ClosingMessageBoxes(Function() dongle.OpenConnetion(entry), boxes), String.Join("|", boxes))
            Dim start = Now
            Assert.True(dongle.EnableForRSSI(), "RS")
            Dim watch = Stopwatch.StartNew()
            Do While dongle.GetDataUntilTime(start).Length < 2 AndAlso watch.ElapsedMilliseconds < 5000
                Application.DoEvents()
            Loop
            Dim samples = dongle.GetDataUntilTime(start)
            Assert.True(samples.Length >= 2, "samples: " & samples.Length)
            ' The stand-in's samples swing between -65 and -75 dBm around -70.
            Assert.All(samples, Sub(s) Assert.InRange(s.value, -71.0, -69.0))
            Assert.True(dongle.StopForRSSI(), "stop")
        Finally
            dongle.CloseConnection()
        End Try
    End Sub

    <Fact>
    Public Sub Gsm_OpenDialsTheModem_TCGetsItsTM_ThenHangsUp()
        Dim ci As New CInterfaces(False, False, "SAVE_ENERGY", False)
        Dim boxes As New List(Of String)
        Dim channel = DeviceFixture.Rs232Channel
        Dim tm() As Byte = Nothing
        channel.Port = CInterfaces.t_INTERFACE_PORT.GSM
        Try
            Assert.True(DeviceFixture.OpenConnection(ci, CInterfaces.t_INTERFACE_PORT.GSM, "/dev/ttyUSB1", 115200, IO.Ports.Handshake.RequestToSend, boxes, "0123456789"), String.Join("|", boxes))
            ' The open shows the dial's reply. In data mode an AT command would go to the remote.
            Assert.Contains(boxes, Function(b) b.Contains("CONNECT 9600"))
            Assert.Equal(CTMTC.e_TMTC_ERRORCODES.OK, ci.SendTCWaitTM(channel, &H13, New Byte() {&H41, &H42}, tm))
            ' Then, in data mode, a TC header cut short after three of its nine bytes; the hang-up's
            ' reply must not be read as its rest.
            DeviceSends("/tmp/ttyUSB1.dev", &H8, 1, 0)
            ' Hang-up: "+++", then ATH, which must be answered within 2000 ms for the status to say closed.
            DeviceFixture.ClosingMessageBoxes(Function() ci.CloseConnection(), boxes)
            Assert.Equal(CInterfaces.t_CINTERFACE_CONNECTION_STATUS.CONNECTION_CLOSED, ci.ConnectionStatus)
        Finally
            ci.CloseConnection()
        End Try
    End Sub

    <Fact>
    Public Sub Rs232_TCGetsItsMatchingTM()
        Dim ci As New CInterfaces(False, False, "SAVE_ENERGY", False)
        Dim boxes As New List(Of String)
        Dim tm() As Byte = Nothing
        Try
            Assert.True(DeviceFixture.OpenConnection(ci, CInterfaces.t_INTERFACE_PORT.RS232, "/dev/ttyS1", 9600, IO.Ports.Handshake.None, boxes))
            Assert.Equal(CTMTC.e_TMTC_ERRORCODES.OK, ci.SendTCWaitTM(DeviceFixture.Rs232Channel, &H13, New Byte() {&H41, &H42}, tm))
            ' The stand-in sends the TC's data back in its TM.
            Assert.Equal(New Byte() {&H41, &H42}, tm.Skip(tm.Length - 3).Take(2).ToArray())
        Finally
            ci.CloseConnection()
        End Try
    End Sub

    <Fact>
    Public Sub Hdlc_RequestGetsItsReplyFrame()
        Dim ci As New CInterfaces(False, False, "SAVE_ENERGY", False)
        Dim boxes As New List(Of String)
        Dim reply() As HDLC = Nothing
        ci.ProtocolType = CInterfaces.e_PROTOCOL_TYPE.HDLC
        Try
            Assert.True(DeviceFixture.OpenConnection(ci, CInterfaces.t_INTERFACE_PORT.RS232, "/dev/ttyS2", 230400, IO.Ports.Handshake.None, boxes))
            Assert.Equal(CTMTC.e_TMTC_ERRORCODES.OK, ci.SendTCWaitTMHDLC(DeviceFixture.Rs232Channel, &H103US, New Byte() {&H7E, 1}, reply))
            ' Reply: the device's serial number 800 (LE32), then the request's info, escapes undone.
            Assert.Equal(6, reply(0).ushortLenInfo)
            Assert.Equal(New Byte() {&H20, 3, 0, 0, &H7E, 1}, reply(0).raw.Skip(4).Take(6).ToArray())
        Finally
            ci.CloseConnection()
        End Try
    End Sub

    <Fact>
    Public Sub Drivers_WithoutALogList_OpenWhileLowLevelLoggingIsOn()
        Dim bitxxrm As New CBITxxRMCommPort(DeviceFixture.SilentPort, Nothing, New SEUTILS.CLogManager)
        Dim wsl868 As New CWSL868CommPort(DeviceFixture.SilentPort, Nothing, New SEUTILS.CLogManager)
        SEUTILS.CLogManager.g_LowLevelEnableLog = True
        Try
            Assert.True(bitxxrm.OpenPort(DeviceFixture.SilentPort, 9600, IO.Ports.Parity.None, 8, IO.Ports.StopBits.One, IO.Ports.Handshake.None))
            Assert.True(bitxxrm.ClosePort())
            Assert.True(wsl868.OpenPort(DeviceFixture.SilentPort, 9600, IO.Ports.Parity.None, 8, IO.Ports.StopBits.One, IO.Ports.Handshake.None, 500, False))
        Finally
            SEUTILS.CLogManager.g_LowLevelEnableLog = False
            bitxxrm.ClosePort()
            wsl868.ClosePort(False)
        End Try
    End Sub

    <Fact>
    Public Sub Gsm_ATCommandOnTheClosedPort_LeavesThePortFreeForTheNext()
        Dim gsm As New CGSMCommPort("/dev/ttyUSB1", SEUTILS.CLogManager.m_aMessageLog)
        Dim reply As String = ""
        Try
            ' The write throws: the port is not open yet.
            Assert.False(gsm.SendATcmdWaitResponse("AT", reply, 1000, False, ""))
            Assert.True(gsm.OpenPort("/dev/ttyUSB1", 115200, IO.Ports.Parity.None, 8, IO.Ports.StopBits.One, IO.Ports.Handshake.RequestToSend))
            Assert.True(gsm.SendATcmdWaitResponse("AT", reply, 2000, True, "OK"), reply)
        Finally
            gsm.ClosePort()
        End Try
    End Sub

    <Fact>
    Public Sub Rs232_PeerTextWithoutCR_IsRaisedAsAReply()
        Dim rs232 As New CRS232CommPort(DeviceFixture.SilentPort, SEUTILS.CLogManager.m_aMessageLog, New SEUTILS.CLogManager)
        Dim replies As New Concurrent.BlockingCollection(Of String)
        AddHandler rs232.onRS232IFEvent, Sub(action As CRS232CommPort.t_RS232IFEvents, ByRef rxdata() As Byte, ByRef rxStr As String)
                                             If action = CRS232CommPort.t_RS232IFEvents.Response_AT Then replies.Add(rxStr)
                                         End Sub
        Dim reply As String = Nothing
        Try
            Assert.True(rs232.OpenPort(DeviceFixture.SilentPort, 9600, IO.Ports.Parity.None, 8, IO.Ports.StopBits.One, IO.Ports.Handshake.None))
            ' In data mode, as opened: a text the peer ends without a CR.
            DeviceSends("/tmp/ttyS3.dev", AscW("O"c), AscW("K"c))
            Assert.True(replies.TryTake(reply, 3000), "text raised")
            Assert.Equal("OK", reply)
        Finally
            rs232.ClosePort()
        End Try
    End Sub
End Class
