' Shared by the device stand-ins (Wsl868Device, Wsl868RadioDevice, GsmDevice, BitxxrmDevice,
' Rs232Device, XBeeDevice): the device end of a virtual serial cable, i.e. the pty that
' stubs/cable.sh links at /tmp/ttyNAME.dev, opened as two FileStreams, one for the reader and one
' for the writer, so that each reply goes out once. It stands in for the device's UART: a reader
' thread queues what the PC sends so a device can wait for a byte with a timeout, and each reply
' goes out in one write.
Public Class Cable
    Private m_Reader As System.IO.FileStream
    Private m_Writer As System.IO.FileStream
    Private m_Rx As New System.Collections.Concurrent.BlockingCollection(Of Byte)

    Public Sub New(path As String)
        m_Reader = New System.IO.FileStream(path, System.IO.FileMode.Open, System.IO.FileAccess.Read, System.IO.FileShare.ReadWrite, 1)
        m_Writer = New System.IO.FileStream(path, System.IO.FileMode.Open, System.IO.FileAccess.Write, System.IO.FileShare.ReadWrite, 1)
        Dim reader As New System.Threading.Thread(AddressOf ReadLoop)
        reader.IsBackground = True
        reader.Start()
    End Sub

    Private Sub ReadLoop()
        Dim buffer(255) As Byte
        Dim n As Integer
        Try
            Do
                n = m_Reader.Read(buffer, 0, buffer.Length)
                For i = 0 To n - 1
                    m_Rx.Add(buffer(i))
                Next
            Loop While n > 0
        Catch ex As Exception
            Console.Error.WriteLine("cable: " & ex.Message)
        End Try
        m_Rx.CompleteAdding()
    End Sub

    ''' <summary>Next byte from the PC, or -1 when none came within timeoutMs (-1 waits for ever).
    ''' Throws EndOfStreamException when the cable is gone.</summary>
    Public Function ReadByte(Optional timeoutMs As Integer = -1) As Integer
        Dim b As Byte
        If m_Rx.TryTake(b, timeoutMs) Then Return b
        If m_Rx.IsCompleted Then Throw New System.IO.EndOfStreamException("cable closed")
        Return -1
    End Function

    ''' <summary>Reads count bytes, each within timeoutMs of the one before; Nothing on a gap.</summary>
    Public Function ReadBytes(count As Integer, timeoutMs As Integer) As Byte()
        Dim data(count - 1) As Byte
        For i = 0 To count - 1
            Dim b = ReadByte(timeoutMs)
            If b < 0 Then Return Nothing
            data(i) = CByte(b)
        Next
        Return data
    End Function

    Public Function Pending() As Boolean
        Return m_Rx.Count > 0
    End Function

    Public Sub Write(data() As Byte)
        m_Writer.Write(data, 0, data.Length)
        m_Writer.Flush()
    End Sub

    Public Sub Write(text As String)
        Write(System.Text.Encoding.ASCII.GetBytes(text))
    End Sub

    ''' <summary>A raw TC whose first byte (08) was just read: reads the rest by its length byte and
    ''' writes back the matching TM; a short or broken TC gets nothing.</summary>
    Public Sub AnswerRawTC(ByRef tmCounter As UShort)
        Dim head = ReadBytes(3, 1000)
        If head Is Nothing OrElse head(2) < 10 Then Return
        Dim rest = ReadBytes(head(2) - 4, 1000)
        If rest Is Nothing Then Return
        Dim tc(head(2) - 1) As Byte
        tc(0) = &H8
        head.CopyTo(tc, 1)
        rest.CopyTo(tc, 4)
        Dim tm = AnswerTC(tc, tmCounter)
        If tm IsNot Nothing Then Write(tm)
    End Sub

    ''' <summary>The TM answering a valid TC, or Nothing when tc is not one:
    ''' addresses swapped, type/subtype and counter of the TC echoed at [15..17], the TC data as
    ''' the TM data, dated now, numbered by the device's own counter.</summary>
    Public Shared Function AnswerTC(tc() As Byte, ByRef tmCounter As UShort) As Byte()
        If tc Is Nothing OrElse tc.Length < 10 OrElse tc(0) <> &H8 OrElse tc(3) <> tc.Length Then Return Nothing
        Dim cs As Byte = &HFF
        For Each b In tc
            cs = cs Xor b
        Next
        If cs <> 0 Then Return Nothing
        Dim n = tc.Length - 10
        Dim tm(19 + n - 1) As Byte
        tmCounter = CUShort((tmCounter + 1) And &HFFFF)
        Dim t = DateTime.Now
        tm(0) = &HC
        tm(1) = CByte(tmCounter And &HFF)
        tm(2) = CByte(tmCounter >> 8)
        tm(3) = CByte(tm.Length)
        tm(4) = tc(6) : tm(5) = tc(7) : tm(6) = tc(4) : tm(7) = tc(5)
        tm(8) = tc(8)
        tm(9) = CByte(t.Year - 2000) : tm(10) = CByte(t.Month) : tm(11) = CByte(t.Day)
        tm(12) = CByte(t.Hour) : tm(13) = CByte(t.Minute) : tm(14) = CByte(t.Second)
        tm(15) = tc(8) : tm(16) = tc(1) : tm(17) = tc(2)
        Array.Copy(tc, 9, tm, 18, n)
        cs = &HFF
        For i = 0 To tm.Length - 2
            cs = cs Xor tm(i)
        Next
        tm(tm.Length - 1) = cs
        Return tm
    End Function
End Class
