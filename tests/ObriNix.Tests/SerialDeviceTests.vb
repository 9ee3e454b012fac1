''' <summary>
''' The serial jobs of the window and of CWSL868 against the device stand-ins on virtual cables
''' (stubs/start-devices.sh, started by DeviceFixture): ports /dev/ttyUSB0 WSL868, /dev/ttyUSB1 GSM,
''' /dev/ttyS1 RS232 TM/TC, /dev/ttyS2 RS232 HDLC.
''' </summary>
<Collection("Devices")>
Public Class SerialDeviceTests

    Private Shared Function Rs232Channel() As CInterfaces.t_CHANNEL
        Dim ch As New CInterfaces.t_CHANNEL
        ch.Port = CInterfaces.t_INTERFACE_PORT.RS232
        ch.Mode = CInterfaces.t_INTERFACE_MODE.MODE_TX
        ch.SrcNodeId = 65533
        ch.DestNodeId = 65534
        ch.NextHopNodeId = 65534
        ch.TimeoutMillisec = 2000
        ch.NumOfRetry = 1
        Return ch
    End Function

    <Fact>
    Public Sub Wsl868_OpenReadsTheDongle_ThenNetworkInfoWrittenIsReadBack()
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
            Assert.True(ci.GET_NetworkInfo(pan, ch, myAddr, 5000))
            Assert.Equal({&H21US, 7US, &H4321US}, {pan, CUShort(ch), myAddr})
        Finally
            ci.CloseConnection()
        End Try
    End Sub
End Class
