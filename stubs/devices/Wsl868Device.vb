' Stands in for the WSL868 868 MHz USB radio dongle (a plain WSL868: DTF 3,0,0, FW 1.2.0) as
' CWSL868CommPort talks to it: API frames 7E LEN payload cs. Every AT
' command answers from the dongle's own settings (a value written is read back, KC write increments
' one key counter, unknown command -> status 2); a TX request gets its TX status, and a TC inside it
' gets the matching TM back in an RX frame from the addressed node; RS streams RSSI samples until
' the PC sends anything. A wake-up TC (1C, in a WOR frame) is answered by the radio device that
' sleeps behind the dongle (Wsl868RadioDevice). With mbus=HEX[,HEX...] the dongle is in M-Bus mode
' and sends those meter telegrams, one after each quiet second.
' Run: mono Devices.exe Wsl868 /tmp/ttyUSB0.dev [mbus=HEX[,HEX...]]
Public Class Wsl868Device
    Private Shared m_Cable As Cable
    Private Shared m_Settings As New Dictionary(Of String, Byte())
    Private Shared m_KeyCounters(10) As UShort
    Private Shared m_Password As String = ""
    Private Shared m_TmCounter As UShort = &H100
    Private Shared m_Rssi As Integer = 70                      ' received level, -70 dBm

    Public Shared Sub Run(path As String, args() As String)
        m_Settings("VR") = New Byte() {1, 2, 0, 2, 3, 0, 0}   ' FW 1.2.0, board 2, DTF 3.0.0 = "WSL868"
        m_Settings("SN") = System.Text.Encoding.ASCII.GetBytes("WS000042")
        m_Settings("SF") = {0}
        m_Settings("ID") = {1}
        m_Settings("CH") = {5}
        m_Settings("MY") = {&H34, &H12}
        m_Settings("PA") = {7}
        m_Settings("PL") = {64}
        m_Settings("RF") = {0}
        m_Settings("CS") = {0}
        m_Settings("WT") = {&H7C, &H15}                       ' 5500 ms
        m_Settings("PX") = {0}
        m_Cable = New Cable(path)
        ' M-Bus mode (argument mbus=HEX[,HEX...]): after each quiet second the next meter telegram goes
        ' out raw (L C M A ..., no 7E framing), as the dongle passes on what it hears in that mode.
        Dim telegrams = args.Where(Function(a) a.StartsWith("mbus=")).SelectMany(Function(a) a.Substring(5).Split(","c)) _
                            .Select(Function(h) Enumerable.Range(0, h.Length \ 2).Select(Function(i) Convert.ToByte(h.Substring(2 * i, 2), 16)).ToArray()).ToList()
        Dim nextTelegram = 0
        Do
            Dim first = m_Cable.ReadByte(If(telegrams.Count > 0, 1000, -1))
            If first < 0 Then
                m_Cable.Write(telegrams(nextTelegram Mod telegrams.Count))
                nextTelegram += 1
            Else
                Dim payload() As Byte = ReadFrame(first)
                If payload IsNot Nothing Then Answer(payload)
            End If
        Loop
    End Sub

    ''' <summary>Reads one API frame starting with the byte given, returns its payload, or Nothing
    ''' for a stray byte (such as the "0" the PC writes on close), a gap or a bad checksum.</summary>
    Private Shared Function ReadFrame(first As Integer) As Byte()
        If first <> &H7E Then Return Nothing
        Dim len = m_Cable.ReadBytes(2, 1000)
        If len Is Nothing Then Return Nothing
        Dim payload = m_Cable.ReadBytes(len(0) * 256 + len(1) + 1, 1000)
        If payload Is Nothing Then Return Nothing
        Dim sum = 0
        For Each b In payload
            sum += b
        Next
        If (sum And &HFF) <> &HFF Then Return Nothing
        ReDim Preserve payload(payload.Length - 2)
        Return payload
    End Function

    Private Shared Sub SendFrame(ParamArray payload() As Byte)
        Dim frame(payload.Length + 3) As Byte
        Dim sum = 0
        frame(0) = &H7E
        frame(1) = CByte(payload.Length >> 8)
        frame(2) = CByte(payload.Length And &HFF)
        payload.CopyTo(frame, 3)
        For Each b In payload
            sum += b
        Next
        frame(frame.Length - 1) = CByte(255 - (sum And &HFF))
        m_Cable.Write(frame)
    End Sub

    Private Shared Sub Answer(payload() As Byte)
        Select Case payload(0)
            Case &H8
                If payload.Length >= 4 Then AnswerATCommand(payload)
            Case &H2, &H3, &H4
                If payload.Length >= 5 Then AnswerTX(payload)
        End Select
    End Sub

    ''' <summary>08 fid c1 c2 param -> 88 fid c1 c2 status data.</summary>
    Private Shared Sub AnswerATCommand(payload() As Byte)
        Dim fid = payload(1)
        Dim cmd = Chr(payload(2)) & Chr(payload(3))
        Dim param(payload.Length - 5) As Byte
        Array.Copy(payload, 4, param, 0, param.Length)
        Dim status As Byte = 0
        Dim data() As Byte = {}
        Select Case cmd
            Case "VR"
                data = m_Settings(cmd)
            Case "SN", "SF", "ID", "CH", "MY", "PA", "PL", "RF", "CS", "WT", "PX"
                If param.Length = 0 Then
                    data = m_Settings(cmd)
                ElseIf cmd = "SN" AndAlso param.Length <> 8 OrElse cmd <> "SN" AndAlso param.Length <> m_Settings(cmd).Length Then
                    status = 3
                ElseIf Not (cmd = "CH" AndAlso param(0) = &H63) Then   ' CH 63h halts transmission, no new channel
                    m_Settings(cmd) = param
                End If
            Case "KC"
                If param.Length = 0 Then
                    data = New Byte(m_KeyCounters.Length * 2 - 1) {}
                    For i = 0 To m_KeyCounters.Length - 1
                        data(2 * i) = CByte(m_KeyCounters(i) And &HFF)
                        data(2 * i + 1) = CByte(m_KeyCounters(i) >> 8)
                    Next
                ElseIf param(0) < m_KeyCounters.Length Then
                    m_KeyCounters(param(0)) = CUShort((m_KeyCounters(param(0)) + 1) And &HFFFF)
                Else
                    status = 3
                End If
            Case "WU"
                m_Password = System.Text.Encoding.ASCII.GetString(param)
            Case "RU"
                data = {If(System.Text.Encoding.ASCII.GetString(param) = m_Password, CByte(1), CByte(0))}
            Case "WR", "FR"
            Case "RS"
                SendFrame(&H88, fid, payload(2), payload(3), 0)
                StreamRssi()
                Return
            Case Else
                status = 2
        End Select
        Dim response(4 + data.Length) As Byte
        response(0) = &H88 : response(1) = fid : response(2) = payload(2) : response(3) = payload(3)
        response(4) = status
        data.CopyTo(response, 5)
        SendFrame(response)
    End Sub

    ''' <summary>RSSI logger: after the RS answer, raw |RSSI| bytes, 16 every 25 ms (the
    ''' PC takes at most 17 per DataReceived), until the PC sends anything; then the line stays quiet a
    ''' while before that command is answered.</summary>
    Private Shared Sub StreamRssi()
        Dim burst(15) As Byte
        Dim n = 0
        Threading.Thread.Sleep(200)
        Do Until m_Cable.Pending()
            For i = 0 To burst.Length - 1
                burst(i) = CByte(m_Rssi - 5 + n Mod 11)    ' swings from -65 to -75 dBm
                n += 1
            Next
            m_Cable.Write(burst)
            Threading.Thread.Sleep(25)
        Loop
        Threading.Thread.Sleep(150)
    End Sub

    ''' <summary>type fid dst_lo dst_hi options data -> TX status 89 fid 00; a TC in data gets its TM
    ''' back from the addressed node in an RX frame 81 src_hi src_lo rssi lqi options TM.</summary>
    Private Shared Sub AnswerTX(payload() As Byte)
        ' A WOR frame (type 04) goes out behind a preamble as long as the wake-up time WT.
        If payload(0) = &H4 Then Threading.Thread.Sleep(m_Settings("WT")(0) + 256 * m_Settings("WT")(1))
        SendFrame(&H89, payload(1), 0)
        Dim tc(payload.Length - 6) As Byte
        Array.Copy(payload, 5, tc, 0, tc.Length)
        Dim delayMs = 0
        Dim tm = If(tc.Length > 8 AndAlso tc(8) = &H1C, Wsl868RadioDevice.AnswerWakeUp(tc, m_TmCounter, delayMs), Cable.AnswerTC(tc, m_TmCounter))
        If tm Is Nothing Then Return
        Threading.Thread.Sleep(50 + delayMs)
        Dim rx(5 + tm.Length) As Byte
        rx(0) = &H81 : rx(1) = tm(5) : rx(2) = tm(4) : rx(3) = 70 : rx(4) = 200 : rx(5) = 0
        tm.CopyTo(rx, 6)
        SendFrame(rx)
    End Sub
End Class
