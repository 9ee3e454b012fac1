Imports System.IO
Imports Microsoft.Win32
Imports SEUTILS

Public Class SeutilsTests

    <Fact>
    Public Sub Parsers_TakeHexAndDecimal_AndRefuseBadOrOutOfRangeText()
        Dim u8 As Byte, u16 As UShort, u64 As ULong, au8() As Byte = Nothing
        Assert.True(CUtils.ConvertStringToByteValue(" 0x1F ", u8)) : Assert.Equal(CByte(31), u8)
        Assert.True(CUtils.ConvertString2NodeId("0x00AB", u16)) : Assert.Equal(CUShort(&HAB), u16)
        Assert.True(CUtils.ConvertString2Uint16("5000", u16)) : Assert.Equal(CUShort(5000), u16)
        Assert.True(CUtils.ConvertString2DestAddr("0x0013A20040522BAA", u64)) : Assert.Equal(&H13A20040522BAAUL, u64)
        ' A refused parse resets the out value: u8 held 31 from the line above and is 0
        ' afterwards.
        Assert.False(CUtils.ConvertStringToByteValue("256", u8)) : Assert.Equal(CByte(0), u8)
        Assert.False(CUtils.ConvertString2Uint16("0x10000", u16))
        ' The same digits with the 0x prefix parse (0x00AB above), so bare "12ab" is refused.
        Assert.False(CUtils.ConvertString2NodeId("12ab", u16))
        Assert.False(CUtils.ConvertStringToByteValue("", u8))
        Assert.True(CUtils.ConvertStringToByteArray("08 01 00 0A", au8)) : Assert.Equal(New Byte() {8, 1, 0, &HA}, au8)
        ' One item of a single digit makes the whole list fail, not just that item.
        Assert.False(CUtils.ConvertStringToByteArray("08 1", au8))
        Assert.False(CUtils.ConvertStringToByteArray("zz", au8))
    End Sub

    <Fact>
    Public Sub Conversions_KeepTheHighByteWhereTheCallersPutIt()
        Dim hi, lo As Byte
        CUtils.ConvertUint16ToBytes(&H1234US, hi, lo)
        Assert.Equal(CByte(&H12), hi) : Assert.Equal(CByte(&H34), lo)
        ' The first argument is the high byte: FF, FD gives FFFD.
        Assert.Equal(CUShort(&HFFFD), CUtils.ConvertBytesToUint16(&HFF, &HFD))
        Assert.Equal(&H12345678UI, CUtils.ConvertBytesToUint32(&H12, &H34, &H56, &H78))
        ' From index 1 take 3 bytes (1, 2, 3) at two per string, leaving "03" alone in the last
        ' string.
        Assert.Equal(New String() {"01 02", "03"}, CUtils.ByteArrayToHexStrings(New Byte() {0, 1, 2, 3}, 1, 3, 2, False))
        ' A start index at the array's end gives Nothing, not an empty array.
        Assert.Null(CUtils.ByteArrayToHexStrings(New Byte() {0, 1}, 2, 1, 32, False))
        Dim dt As Date
        ' Year 24 comes back as 2024; an all-default timestamp is refused.
        Assert.True(CUtils.ConvertTMTCTimeStampToDate2(New t_TIMESTAMP With {.Year = 24, .Month = 5, .Day = 6, .Hour = 7, .Minute = 8, .Second = 9}, dt))
        Assert.Equal(New Date(2024, 5, 6, 7, 8, 9), dt)
        Assert.False(CUtils.ConvertTMTCTimeStampToDate2(New t_TIMESTAMP, dt))
    End Sub

    <Fact>
    Public Sub Registry_SeededDefaultsAreReadUnderTheNamesTheWindowUses()
        Registry.CurrentUser.DeleteSubKeyTree("Software\ObriNix", False)
        Assert.Null(CRegistry.GetValue(CRegistry.ERegistry.COMM_ITF))
        CInitRegister.InitRegisters()
        Assert.Equal("COM1", CRegistry.GetValue(CRegistry.ERegistry.COMM_ITF))
        Assert.Equal("9600", CRegistry.GetValue(CRegistry.ERegistry.COMM_BAUDRATE))
        Assert.Equal("N", CRegistry.GetValue(CRegistry.ERegistry.COMM_BIT_PARITY))
        Assert.Equal("1", CRegistry.GetValue(CRegistry.ERegistry.COMM_BIT_STOP))
        Assert.Equal("RequestToSend", CRegistry.GetValue(CRegistry.ERegistry.COMM_HANDSHAKE))
        ' The value written as CommPortName is read back as COM_DEFAULT_PORT, and the next
        ' InitRegisters carries it into COMM_PORT.
        CRegistry.SetValue(CRegistry.ERegistry.CommPortName, "/dev/ttyUSB0")
        Assert.Equal("/dev/ttyUSB0", CRegistry.GetValue(CRegistry.ERegistry.COM_DEFAULT_PORT))
        CInitRegister.InitRegisters()
        Assert.Equal("/dev/ttyUSB0", CRegistry.GetValue(CRegistry.ERegistry.COMM_PORT))
    End Sub

    <Fact>
    Public Sub TraceLog_IsWrittenToItsFileOnlyWhileLogOnFileIsOn()
        Dim strFile = Path.GetTempFileName()
        Dim log As New CLogManager With {.SetLogFilename = strFile, .LogOnFile = True}
        log.TraceLogMessage(Now, "APPL", "first line", Color.Black, True, Color.White, 1, True, New Byte() {&HC, &H1})
        log.TraceException(New InvalidOperationException("port lost"), False)
        log.LogOnFile = False
        ' Written after LogOnFile is off, so the file keeps two lines.
        log.TraceLogMessage(Now, "APPL", "not in the file", Color.Black, True, Color.White, 1)
        Dim lines = File.ReadAllLines(strFile)
        Assert.Equal(2, lines.Length)
        ' The data bytes are appended as hex with no spaces: 0C, 01 gives 0C01.
        Assert.EndsWith("[APPL] first line 0C01", lines(0))
        Assert.Contains("port lost", lines(1))
        File.Delete(strFile)
    End Sub

End Class
