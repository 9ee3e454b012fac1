' Stands in for the battery radio device (meter / heat cost allocator radio) that sleeps in
' wake-on-radio behind the WSL868 dongle (Wsl868Device): it answers the wake-up TC 1C of
' CDevice868 (layout in src/CDevice868.vb) when the TC addresses it, from its own state: serial
' number, node id, building password, tamper protection, failure mask, radio settings. Options
' sent with a building password other than the one it holds are refused (result 1).
Public Class Wsl868RadioDevice
    Private Shared m_Serial As String = "RD000001"
    Private Shared m_NodeId As UShort = &H1005
    Private Shared m_BuildingPassword As String = ""
    Private Shared m_Tamper As Boolean
    Private Shared m_FailureMask As UShort = &HFFFF
    Private Shared m_NA As Byte = 1
    Private Shared m_CH As Byte = 5

    ''' <summary>The TM answering a wake-up TC that addresses this device, Nothing otherwise;
    ''' delayMs is how long after the wake-up the device answers (its turn in a synch delay).</summary>
    Public Shared Function AnswerWakeUp(tc() As Byte, ByRef tmCounter As UShort, ByRef delayMs As Integer) As Byte()
        If tc.Length < 10 + 36 OrElse tc(3) <> tc.Length Then Return Nothing
        Dim d(tc.Length - 11) As Byte
        Array.Copy(tc, 9, d, 0, d.Length)
        Dim u16 = Function(i As Integer) CInt(d(i)) + 256 * d(i + 1)
        Dim text = Function(i As Integer) System.Text.Encoding.ASCII.GetString(d, i, 8).TrimEnd(Chr(0))
        delayMs = 0
        If d.Length < {42, 36, 40, 37, 0}(Math.Min(CInt(d(0)), 4)) Then Return Nothing
        Select Case d(0)
            Case 0
                If text(34) <> m_Serial Then Return Nothing
            Case 1
                If u16(34) <> m_NodeId Then Return Nothing
            Case 2
                Dim offset = m_NodeId And &H7FF
                If offset < u16(36) OrElse offset > u16(38) Then Return Nothing
                delayMs = (offset - u16(36)) * u16(34)
            Case 3
                Dim index = -1
                For i = 0 To d(36) - 1
                    If 37 + 8 * i + 8 <= d.Length AndAlso text(37 + 8 * i) = m_Serial Then index = i
                Next
                If index < 0 Then Return Nothing
                delayMs = index * u16(34)
            Case Else
                Return Nothing
        End Select

        Dim flags = u16(2)
        Dim result As Byte = 0
        If flags <> 0 AndAlso m_BuildingPassword <> "" AndAlso text(6) <> m_BuildingPassword Then
            result = 1
        Else
            If (flags And &H1) <> 0 Then m_Tamper = True
            If (flags And &H2) <> 0 Then m_BuildingPassword = text(6)
            If (flags And &H10) <> 0 Then m_FailureMask = CUShort(u16(4))
            If (flags And &H40) <> 0 Then m_NA = d(14) : m_CH = d(15)
        End If

        ' The reply goes through Cable.AnswerTC as a TC addressed to this node carrying the TM data:
        ' serial number (8), result.
        Dim reply(9 + 9) As Byte
        Array.Copy(tc, reply, 9)
        reply(3) = CByte(reply.Length)
        reply(6) = CByte(m_NodeId And &HFF) : reply(7) = CByte(m_NodeId >> 8)
        System.Text.Encoding.ASCII.GetBytes(m_Serial).CopyTo(reply, 9)
        reply(17) = result
        Dim cs As Byte = &HFF
        For i = 0 To reply.Length - 2
            cs = cs Xor reply(i)
        Next
        reply(18) = cs
        Return Cable.AnswerTC(reply, tmCounter)
    End Function
End Class
