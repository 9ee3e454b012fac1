' Stands in for a Digi XBee 802.15.4 module as CXBEECommPort talks to it.
' AP=0 (transparent, the factory setting): what the PC sends would go out over the air and is dropped,
' except "+++" between two guard times (GT), which answers "OK" and enters command mode: lines
' "ATxx[ value]" ending in CR, values in hex, answered "OK", the value, or "ERROR"; ATCN, or CT
' (10 s) of silence, leaves it. AP=1 (API mode, no escaping): frames 7E, length, payload, checksum;
' an AT command (08) is answered by one 88 frame with the frame id and letters echoed, values
' big-endian. ND answers one frame per neighbour node, then an empty one after NT x 100 ms.
' Values written are read back; WR keeps them as the saved ones, FR goes back to them. A command it
' does not know gets status 2 (invalid command), a bad value status 3 (invalid parameter).
' Settings after the cable path, as KEY=VALUE in hex like ATxx takes them (e.g. AP=1 NT=0A), NI=text,
' and NODE=MY,SH,SL,DB,NI once per neighbour node (replacing the two below).
' Run: mono Devices.exe XBee /tmp/ttyUSB3.dev [KEY=VALUE...]
Public Class XBeeDevice
    Private Shared m_Cable As Cable
    ' Factory values; the byte width of each is its width on the wire.
    Private Shared ReadOnly m_Width As New Dictionary(Of String, Integer) From {
        {"AP", 1}, {"ID", 2}, {"CH", 1}, {"MY", 2}, {"SC", 2}, {"A1", 1}, {"A2", 1}, {"CE", 1}, {"AI", 1},
        {"DH", 4}, {"DL", 4}, {"NT", 1}, {"GT", 2}, {"CT", 2}}
    Private Shared m_Values As New Dictionary(Of String, ULong) From {
        {"AP", 0}, {"ID", &H3332}, {"CH", &HC}, {"MY", 0}, {"SC", &H1FFE}, {"A1", 0}, {"A2", 0}, {"CE", 0}, {"AI", 0},
        {"DH", 0}, {"DL", 0}, {"NT", &H19}, {"GT", &H3E8}, {"CT", &H64}}
    Private Shared m_NI As String = "XBEE"
    Private Shared m_Saved As Dictionary(Of String, ULong)
    Private Shared m_SavedNI As String
    Private Shared m_Nodes As New List(Of String) From {"0001,0013A200,40522BAA,28,ROUTER1", "0002,0013A200,40522BBB,3C,SENSOR2"}
    Private Shared m_LastRx As DateTime = DateTime.MinValue

    Public Shared Sub Run(path As String, args() As String)
        Dim nodes As New List(Of String)
        For Each arg In args.Skip(2)
            Dim key = arg.Substring(0, arg.IndexOf("="c)).ToUpper()
            Dim value = arg.Substring(arg.IndexOf("="c) + 1)
            If key = "NODE" Then
                nodes.Add(value)
            ElseIf key = "NI" Then
                m_NI = value
            Else
                m_Values(key) = Convert.ToUInt64(value, 16)
            End If
        Next
        If nodes.Count > 0 Then m_Nodes = nodes
        m_Saved = New Dictionary(Of String, ULong)(m_Values)
        m_SavedNI = m_NI
        m_Cable = New Cable(path)
        Do
            If m_Values("AP") = 0 Then Transparent() Else ApiFrame()
        Loop
    End Sub

    Private Shared Sub Transparent()
        Dim gt = CInt(m_Values("GT"))
        Dim b = m_Cable.ReadByte()
        Dim quiet = (DateTime.Now - m_LastRx).TotalMilliseconds >= gt
        m_LastRx = DateTime.Now
        If b <> AscW("+"c) OrElse Not quiet Then Return
        For i = 1 To 3
            b = m_Cable.ReadByte(gt)
            ' Two more "+", then a guard time of silence.
            If (i < 3 And b <> AscW("+"c)) Or (i = 3 And b >= 0) Then
                m_LastRx = DateTime.Now
                Return
            End If
        Next
        m_Cable.Write("OK" & vbCr)
        CommandMode()
    End Sub

    Private Shared Sub CommandMode()
        Dim line As String = ""
        Do
            Dim b = m_Cable.ReadByte(CInt(m_Values("CT")) * 100)
            If b < 0 Then Exit Do
            If b <> 13 Then
                If b <> 10 Then line &= Chr(b)
                Continue Do
            End If
            line = line.Trim().ToUpper()
            If line = "ATCN" Then
                m_Cable.Write("OK" & vbCr)
                Exit Do
            End If
            m_Cable.Write(TextAnswer(line) & vbCr)
            line = ""
        Loop
        m_LastRx = DateTime.Now
    End Sub

    Private Shared Function TextAnswer(line As String) As String
        If Not line.StartsWith("AT") OrElse line.Length < 4 Then Return "ERROR"
        Dim cmd = line.Substring(2, 2)
        Dim text = line.Substring(4).Trim()
        Dim param() As Byte = {}
        Dim data() As Byte = Nothing
        Dim value As ULong
        If cmd = "NI" Then
            param = System.Text.Encoding.ASCII.GetBytes(text)
        ElseIf text <> "" Then
            Try
                value = Convert.ToUInt64(text, 16)
            Catch ex As Exception
                Return "ERROR"
            End Try
            param = BigEndian(value, 8)
        End If
        If AtCommand(cmd, param, data) <> 0 Then Return "ERROR"
        If text <> "" OrElse data.Length = 0 Then Return "OK"
        If cmd = "NI" Then Return m_NI
        Return Hex(m_Values(cmd))
    End Function

    Private Shared Sub ApiFrame()
        If m_Cable.ReadByte() <> &H7E Then Return
        Dim header = m_Cable.ReadBytes(2, 500)
        If header Is Nothing Then Return
        Dim length = header(0) * 256 + header(1)
        Dim frame = m_Cable.ReadBytes(length + 1, 500)
        ' Frames with a bad checksum, and any but AT commands, are dropped.
        If frame Is Nothing OrElse (frame.Sum(Function(x) CInt(x)) And &HFF) <> &HFF Then Return
        If length < 4 OrElse frame(0) <> &H8 Then Return
        Dim fid = frame(1)
        Dim cmd = Chr(frame(2)) & Chr(frame(3))
        Dim param = frame.Skip(4).Take(length - 4).ToArray()
        Dim data() As Byte = Nothing
        Dim header88() As Byte = {&H88, fid, frame(2), frame(3), 0}
        If cmd = "ND" And param.Length = 0 Then
            For Each node In m_Nodes
                Dim f = node.Split(","c)
                SendFrame(header88.Concat(BigEndian(Convert.ToUInt64(f(0), 16), 2)).Concat(BigEndian(Convert.ToUInt64(f(1), 16), 4)) _
                          .Concat(BigEndian(Convert.ToUInt64(f(2), 16), 4)).Concat({Convert.ToByte(f(3), 16)}) _
                          .Concat(System.Text.Encoding.ASCII.GetBytes(f(4))).Concat({CByte(0)}).ToArray())
            Next
            Threading.Thread.Sleep(CInt(m_Values("NT")) * 100)
            SendFrame(header88)
            Return
        End If
        header88(4) = AtCommand(cmd, param, data)
        If fid <> 0 Then SendFrame(header88.Concat(data).ToArray())
    End Sub

    ''' <summary>Status 0 OK, 2 invalid command, 3 invalid parameter; data is what a read answers.</summary>
    Private Shared Function AtCommand(cmd As String, param() As Byte, ByRef data() As Byte) As Byte
        data = New Byte() {}
        Select Case cmd
            Case "WR"
                m_Saved = New Dictionary(Of String, ULong)(m_Values)
                m_SavedNI = m_NI
                Return 0
            Case "FR"
                m_Values = New Dictionary(Of String, ULong)(m_Saved)
                m_NI = m_SavedNI
                Return 0
            Case "NI"
                If param.Length = 0 Then
                    data = System.Text.Encoding.ASCII.GetBytes(m_NI)
                ElseIf param.Length > 20 Then
                    Return 3
                Else
                    m_NI = System.Text.Encoding.ASCII.GetString(param)
                End If
                Return 0
        End Select
        If Not m_Values.ContainsKey(cmd) Then Return 2
        Dim width = m_Width(cmd)
        If param.Length = 0 Then
            data = BigEndian(m_Values(cmd), width)
            Return 0
        End If
        Dim value As ULong = 0
        For Each b In param
            If value > &HFFFFFFFFFFFFFFUL Then Return 3
            value = value * 256UL + b
        Next
        If cmd = "AI" OrElse (width < 8 AndAlso value >> (8 * width) <> 0) Then Return 3
        If (cmd = "CH" And (value < &HB Or value > &H1A)) Or ((cmd = "AP" Or cmd = "CE") And value > 1) Then Return 3
        m_Values(cmd) = value
        Return 0
    End Function

    Private Shared Function BigEndian(value As ULong, width As Integer) As Byte()
        Dim data(width - 1) As Byte
        For i = width - 1 To 0 Step -1
            data(i) = CByte(value And &HFFUL)
            value >>= 8
        Next
        Return data
    End Function

    Private Shared Sub SendFrame(payload() As Byte)
        Dim sum = payload.Sum(Function(x) CInt(x))
        m_Cable.Write(New Byte() {&H7E, CByte(payload.Length >> 8), CByte(payload.Length And &HFF)}.Concat(payload).Concat({CByte(&HFF - (sum And &HFF))}).ToArray())
    End Sub
End Class
