Imports System.Security.Cryptography
Imports ObriNix

''' <summary>
''' Plain and encrypted meter telegrams are built in memory and passed to CMBusPacket and
''' CHcaOmsWMbus, so no device is needed. The telegram's first byte is the count of the bytes after
''' it. Here 20h = 32 = the 14 header bytes after it plus the 18 bytes of MadData.
''' </summary>
Public Class MBusTelegramTests

    ' MAD water meter, CI 7A short telegram (status 20h), plain: unit 13h (litres), value 1000 L.
    Private Shared ReadOnly MadHeader() As Byte = {&H20, &H44, &HC5, &H14, &H78, &H56, &H34, &H12, &H1, &H7, &H7A, &H2A, &H20, &H0, &H0}
    ''' <summary>
    ''' This data block begins with 2F 2F. The encrypted test relies on that, since its plaintext is
    ''' this block padded out with more 2Fh bytes.
    ''' </summary>
    Private Shared ReadOnly MadData() As Byte = {&H2F, &H2F, 0, 0, 0, 0, 0, 0, &H4, &H13, &HE8, &H3, 0, 0, 0, 0, 0, 0}

    ' HCA telegram, plain: today 500, set day (type G date given) 400, 20.03.2024 10:30, day before 480.
    Private Shared Function HcaTelegram(setDay() As Byte) As CHcaOmsWMbus
        ' The 64-byte block is filled with FFh first, so every byte that no field or copy sets
        ' reads as FFh.
        Dim block(63) As Byte
        For i = 0 To 63 : block(i) = &HFF : Next
        Dim fields As Byte()() = {New Byte() {&H2F, &H2F, &H2, &H6E, &HF4, &H1, 0, 0, setDay(0), setDay(1), 0, 0, &H90, &H1, 3},
                                  New Byte() {&H60, &HE8, &HA7, &H80, &HE0, &H1}}
        ' The second field group starts at offset 15, directly after the 15 bytes of the first
        ' group.
        fields(0).CopyTo(block, 0) : fields(1).CopyTo(block, 15)
        block(58) = 0 : block(59) = 0 : block(60) = 87
        ' The first byte, 4Eh = 78, again counts the rest of the telegram: 14 header bytes plus
        ' the 64-byte block.
        Dim header() As Byte = {&H4E, &H44, &HB2, &H40, &H11, &H22, &H33, &H44, &H1, &H8, &H7A, &H10, &H0, &H0, &H0}
        Return New CHcaOmsWMbus(header.Concat(block).ToArray(), "")
    End Function

    <Fact>
    Public Sub HcaTelegram_PlainIsDecodedToItsReadings()
        Dim values As New SortedList(Of Date, CHcaOmsWMbus.CHCAMeasures)
        Assert.Equal(CMBusPacket.READ_MEASURE_RESULT.OK, HcaTelegram({&HF, &H33}).ReadMeasures(values))      ' 15.03.2024
        Assert.Equal(3, values.Count)
        ' The "today" reading carries no date in the telegram, so it is filed under Today.
        Assert.Equal(500US, values(Today).UR)
        Assert.Equal(400US, values(New Date(2024, 3, 15)).UR)
        ' The day-before reading is keyed one day before the telegram's own time stamp of
        ' 20.03.2024 10:30, and it keeps that time of day.
        Assert.Equal(480US, values(New Date(2024, 3, 19, 10, 30, 0)).UR)
        ' Last is the entry with the latest key in the sorted list.
        Assert.Equal(CByte(87), values.Last.Value.Battery)
        ' A set day that is today: today's reading stays, the telegram is still read.
        Dim year As Integer = Today.Year Mod 100
        Dim setDay() As Byte = {CByte(Today.Day Or (year And 7) << 5), CByte(Today.Month Or (year >> 3) << 4)}
        ' The same values list is reused, so this call meets a set-day key that collides with the
        ' Today entry already in it.
        Assert.Equal(CMBusPacket.READ_MEASURE_RESULT.OK, HcaTelegram(setDay).ReadMeasures(values))
        Assert.Equal(500US, values(Today).UR)
    End Sub

    <Fact>
    Public Sub MadTelegram_IsFiledUnderItsTypeFDate_InWinterAndSummerTime_AndGJIsReadAsKWh()
        ' 04 6D, type F: 10:30 (hundred year 1), 15.01.2024; then 15.06.2024 with the summer-time bit of the hour byte.
        For Each record In {New Byte() {&H4, &H6D, &H1E, &H2A, &HF, &H31}, New Byte() {&H4, &H6D, &H1E, &HAA, &HF, &H36}}
            ' Clone gives each pass its own copy, so the shared MadData is never changed.
            Dim data() As Byte = MadData.Clone()
            record.CopyTo(data, 2)
            Dim values As New SortedList(Of Date, Double)
            Assert.Equal(CMBusPacket.READ_MEASURE_RESULT.OK, New CMBusPacket(MadHeader.Concat(data).ToArray(), "").ReadMeasures(values))
            ' The low nibble of the last record byte is the month: 31h gives 1 and 36h gives 6.
            ' The only key is midnight of that day, so neither the time nor the summer-time bit
            ' appears in the key.
            Assert.Equal(New Date(2024, record(5) And 15, 15), values.Keys.Single())
        Next
        Dim energy() As Byte = MadData.Clone()
        ' Byte 9 is the unit byte, given as 13h in MadData. The value bytes E8 03 read low byte
        ' first, giving 1000.
        energy(9) = &HE                                                 ' 1000 x 0.001 GJ = 277.7777 kWh
        Dim readings As New SortedList(Of Date, Double)
        Assert.Equal(CMBusPacket.READ_MEASURE_RESULT.OK, New CMBusPacket(MadHeader.Concat(energy).ToArray(), "").ReadMeasures(readings))
        ' Compared to four decimal places, because the conversion gives a non-terminating
        ' fraction.
        Assert.Equal(277.7777, readings(Today), 4)
    End Sub

    <Fact>
    Public Sub EncryptedTelegram_InCbcPskMode_IsNotReportedAsRead()
        Dim header() As Byte = MadHeader.Clone()
        header(0) = 46 : header(13) = &H20 : header(14) = &H6        ' 2 blocks of 16, CBC-PSK mode 6
        Dim telegram() As Byte = header.Concat(New Byte(31) {}).ToArray()
        Const key As String = "000102030405060708090A0B0C0D0E0F"
        ' Each of the three ReadMeasures overloads must refuse this mode with ERROR_DECRYPT rather
        ' than return readings.
        Assert.Equal(CMBusPacket.READ_MEASURE_RESULT.ERROR_DECRYPT, New CMBusPacket(telegram, key).ReadMeasures(New SortedList(Of Date, Double)))
        Assert.Equal(CMBusPacket.READ_MEASURE_RESULT.ERROR_DECRYPT, New CMBusPacket(telegram, key).ReadMeasures(New SortedList(Of Date, CMBusPacket.CMaddalenaSS2Measures)))
        Assert.Equal(CMBusPacket.READ_MEASURE_RESULT.ERROR_DECRYPT, New CHcaOmsWMbus(telegram, key).ReadMeasures(New SortedList(Of Date, CHcaOmsWMbus.CHCAMeasures)))
    End Sub

    <Fact>
    Public Sub MadTelegram_EncryptedIsDecodedWithTheRightKey_AndRefusedWithAWrongOne()
        Dim key() As Byte = Enumerable.Range(1, 16).Select(Function(i) CByte(i * 7)).ToArray()
        Dim header() As Byte = MadHeader.Clone()
        header(0) = 46 : header(13) = &H20 : header(14) = &H5        ' 2 blocks of 16, AES-128 mode 5
        Dim plain(31) As Byte
        ' PaddingMode.None needs whole 16-byte blocks. MadData's 18 bytes are therefore padded
        ' with 2Fh to 32 bytes, two full blocks.
        For i = 0 To 31 : plain(i) = &H2F : Next
        MadData.CopyTo(plain, 0)
        ' The IV is header bytes 2 to 9 followed by byte 11 (2Ah) repeated eight times, making 16
        ' bytes, as for the standard mode 5 IV.
        Dim iv() As Byte = header.Skip(2).Take(8).Concat(Enumerable.Repeat(header(11), 8)).ToArray()
        Dim encrypted() As Byte
        Using aes As Aes = Aes.Create()
            aes.Padding = PaddingMode.None
            encrypted = aes.CreateEncryptor(key, iv).TransformFinalBlock(plain, 0, 32)
        End Using
        Dim telegram() As Byte = header.Concat(encrypted).ToArray()
        Dim values As New SortedList(Of Date, Double)

        Dim packet As New CMBusPacket(telegram, BitConverter.ToString(key).Replace("-", ""))
        Assert.Equal(CMBusPacket.READ_MEASURE_RESULT.OK, packet.ReadMeasures(values))
        ' The 1000 L plain reading comes back as 1.0, so the value is given in thousands of
        ' litres.
        Assert.Equal(1.0, values(Today))
        packet = New CMBusPacket(telegram, "000102030405060708090A0B0C0D0E0F")
        ' The same telegram with another key must give INVALID_KEY, not garbage readings.
        Assert.Equal(CMBusPacket.READ_MEASURE_RESULT.INVALID_KEY, packet.ReadMeasures(values))
    End Sub

End Class

''' <summary>
''' Wake-up telecommands through the WSL868 stand-in on /dev/ttyUSB0 (DeviceFixture), answered by the
''' radio device RD000001, node 1005h, that sleeps behind it (stubs/devices/Wsl868RadioDevice.vb), and
''' a meter telegram received from the stand-in in M-Bus mode on /dev/ttyUSB4.
''' </summary>
<Collection("Devices")>
Public Class WakeUpTests

    ''' <summary>
    ''' Friend Shared, so WindowTests can open the same dongle. Message boxes raised while opening
    ''' are collected and shown in the assertion text.
    ''' </summary>
    Friend Shared Function OpenDongle(Optional port As String = "/dev/ttyUSB0") As CInterfaces
        Dim ci As New CInterfaces(False, False, "SAVE_ENERGY", False)
        Dim boxes As New List(Of String)
        Assert.True(DeviceFixture.OpenConnection(ci, CInterfaces.t_INTERFACE_PORT.WSL868, port, 9600, IO.Ports.Handshake.None, boxes), String.Join("|", boxes))
        Assert.True(ci.WSL868Interface.WSL868_SetWakeupFromWor(300, 4000))    ' a short WOR preamble keeps the test quick
        Return ci
    End Function

    <Fact>
    Public Sub MadTelegram_ReceivedInMBusMode_IsDecodedToItsVolume()
        ' /dev/ttyUSB4: the stand-in in M-Bus mode sends the MAD telegram of MBusTelegramTests.
        Dim ci = OpenDongle("/dev/ttyUSB4")
        Dim telegram() As Byte = Nothing
        ' The handler only stores the RF data of the received packet. The wait loop below polls
        ' for it.
        AddHandler ci.onRxDataPacket, Sub(ch, rx, msg) telegram = rx.stPackage.RFdata
        ' The global flag is set only for this test and cleared in Finally, so later tests do not
        ' see it.
        CMBusPacket.Set_GLOBAL_MBUS_READINGS_VARIABLE = True
        Try
            Dim t = Stopwatch.StartNew()
            ' Waits up to 5 s. DoEvents keeps the message loop running so the receive event can be
            ' raised meanwhile.
            Do While telegram Is Nothing AndAlso t.ElapsedMilliseconds < 5000
                Application.DoEvents()
                Threading.Thread.Sleep(10)
            Loop
            Dim values As New SortedList(Of Date, Double)
            Assert.Equal(CMBusPacket.READ_MEASURE_RESULT.OK, New CMBusPacket(telegram, "").ReadMeasures(values))
            Assert.Equal(1.0, values(Today))
        Finally
            CMBusPacket.Set_GLOBAL_MBUS_READINGS_VARIABLE = False
            ci.CloseConnection()
        End Try
    End Sub

    <Fact>
    Public Sub WakeUpViaBroadcast_IsAnsweredByTheDeviceInTheAddressRange()
        Dim ci = OpenDongle()
        Dim lbl As New Label, err As CTMTC.e_TMTC_ERRORCODES
        Try
            ' The label receives the progress text and serves as the failure message. err receives
            ' the TM/TC error code.
            Assert.True(ci.Execute_WakeUpViaBroadcast(0, &H7FF, 50, 0, 0, 0, False, False, False, False, False, 0, False, "",
                                                      1, 5, 7, 7, False, "", 0, 0, False, False, Now, err, lbl), lbl.Text)
            Assert.Equal("Wakeup...OK", lbl.Text)
        Finally
            ci.CloseConnection()
        End Try
    End Sub

    <Fact>
    Public Sub WakeUpFromSerialNumber_WakesThatDevice_WhichRefusesOptionsUnderAnotherBuildingPassword()
        Dim ci = OpenDongle()
        Dim lbl As New Label
        Try
            Assert.True(ci.Execute_WakeUpFromSerialNumber(True, "RD000001", 0, True, True, "BLD00001", False, False, 1, 5, 7, 7, lbl), lbl.Text)
            Assert.Equal("Wakeup...OK", lbl.Text)
            ' This call differs from the one above only in the fifth argument and the building
            ' password. The device must refuse it with a bad TM response.
            Assert.False(ci.Execute_WakeUpFromSerialNumber(True, "RD000001", 0, True, False, "BLD00002", False, False, 1, 5, 7, 7, lbl))
            Assert.Equal("Wakeup...Failed TMTC_RECEIVED_BAD_TM_RESPONSE", lbl.Text)
        Finally
            ci.CloseConnection()
        End Try
    End Sub

End Class
