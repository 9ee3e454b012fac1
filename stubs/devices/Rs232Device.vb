' Stands in for a device wired to a plain RS232 port as CRS232CommPort talks to it, in the mode
' given by the third argument:
'   Tmtc (default): each TC (first byte 08, length in byte 3) is answered with its matching TM;
'   Hdlc: each frame 7E esc(addr ctrl info crc) 7F with a good CRC-16/CCITT-FALSE (init FFFF) is
'         answered with a frame from the device's own address, the same ctrl, and as info the
'         device's serial number (LE32) followed by the request's info.
' Run: mono Devices.exe Rs232 /tmp/ttyS1.dev [Tmtc|Hdlc]
Public Class Rs232Device
    Private Shared m_Cable As Cable
    Private Shared m_TmCounter As UShort = &H300
    Private Shared m_Address As UShort = &H10
    Private Shared m_SerialNumber As UInteger = 800

    Public Shared Sub Run(path As String, args() As String)
        Dim hdlc = args.Length > 2 AndAlso args(2).ToUpper() = "HDLC"
        m_Cable = New Cable(path)
        Do
            Dim b = m_Cable.ReadByte()
            If hdlc Then
                If b = &H7E Then AnswerFrame()
            ElseIf b = &H8 Then
                m_Cable.AnswerRawTC(m_TmCounter)
            End If
        Loop
    End Sub

    ''' <summary>Reads the rest of an HDLC frame after its 7E flag, checks it and answers it.</summary>
    Private Shared Sub AnswerFrame()
        Dim raw As New List(Of Byte)
        Dim b = m_Cable.ReadByte(1000)
        Do While b >= 0 AndAlso b <> &H7F AndAlso b <> &H7E
            If b = &H7D Then b = m_Cable.ReadByte(1000) Xor &H20
            raw.Add(CByte(b And &HFF))
            b = m_Cable.ReadByte(1000)
        Loop
        If b <> &H7F OrElse raw.Count < 6 Then Return
        Dim n = raw.Count - 6
        If Crc16(raw, raw.Count - 2) <> raw(4 + n) + 256 * raw(5 + n) Then Return
        Dim reply As New List(Of Byte)
        reply.AddRange(BitConverter.GetBytes(m_Address))
        reply.Add(raw(2)) : reply.Add(raw(3))
        reply.AddRange(BitConverter.GetBytes(m_SerialNumber))
        reply.AddRange(raw.GetRange(4, n))
        Dim crc = Crc16(reply, reply.Count)
        reply.Add(CByte(crc And &HFF)) : reply.Add(CByte(crc >> 8))
        Dim frame As New List(Of Byte) From {&H7E}
        For Each c In reply
            If c = &H7E OrElse c = &H7F OrElse c = &H7D Then
                frame.Add(&H7D) : frame.Add(CByte(c Xor &H20))
            Else
                frame.Add(c)
            End If
        Next
        frame.Add(&H7F)
        m_Cable.Write(frame.ToArray())
    End Sub

    ''' <summary>CRC-16/CCITT-FALSE: poly 1021, init FFFF, no reflection, no final xor.</summary>
    Private Shared Function Crc16(data As List(Of Byte), count As Integer) As Integer
        Dim crc = &HFFFF
        For i = 0 To count - 1
            crc = crc Xor (CInt(data(i)) << 8)
            For bit = 1 To 8
                crc = If((crc And &H8000) <> 0, ((crc << 1) Xor &H1021) And &HFFFF, (crc << 1) And &HFFFF)
            Next
        Next
        Return crc
    End Function
End Class
