' Stands in for the BITxxRM radio modem as CBITxxRMCommPort talks to it:
' commands "AT+xx=..." (or the remote form "AT+RCxx=...") ending in CR. A read "AT+xx=???" answers
' the setting's value in decimal, a write "AT+xx=ddd" stores it and answers "Ok"; "AT+CF=SET" keeps
' the settings as the saved ones, "AT+CF=RST" goes back to them, "AT+CF=???" lists the settings;
' anything else answers "Error".
' Run: mono Devices.exe Bitxxrm /tmp/ttyUSB2.dev
Public Class BitxxrmDevice
    Private Shared m_Cable As Cable
    Private Shared m_Settings As New Dictionary(Of String, Integer) From {
        {"NA", 1}, {"MA", 10}, {"DA", 20}, {"CH", 3}, {"CS", 0}, {"RF", 0}, {"TO", 50}, {"PA", 10}, {"PL", 32}}
    Private Shared m_Saved As New Dictionary(Of String, Integer)(m_Settings)

    Public Shared Sub Run(path As String, args() As String)
        m_Cable = New Cable(path)
        Dim line As String = ""
        Do
            Dim b = m_Cable.ReadByte()
            If b = 13 Then
                If line.Trim() <> "" Then m_Cable.Write(vbCrLf & Answer(line.Trim().ToUpper()) & vbCrLf)
                line = ""
            ElseIf b <> 10 Then
                line &= Chr(b)
            End If
        Loop
    End Sub

    Private Shared Function Answer(cmd As String) As String
        If Not cmd.StartsWith("AT+") OrElse cmd.IndexOf("="c) < 0 Then Return "Error"
        Dim name = cmd.Substring(3, cmd.IndexOf("="c) - 3)
        Dim value = cmd.Substring(cmd.IndexOf("="c) + 1)
        If name.StartsWith("RC") Then name = name.Substring(2)
        Dim number As Integer
        If name = "CF" Then
            Select Case value
                Case "SET"
                    m_Saved = New Dictionary(Of String, Integer)(m_Settings)
                    Return "Ok"
                Case "RST"
                    m_Settings = New Dictionary(Of String, Integer)(m_Saved)
                    Return "Ok"
                Case Else
                    If value.Trim("?"c) <> "" Then Return "Error"
                    Return String.Join(" ", m_Settings.Select(Function(kv) kv.Key & "=" & kv.Value))
            End Select
        ElseIf Not m_Settings.ContainsKey(name) OrElse value = "" Then
            Return "Error"
        ElseIf value.Trim("?"c) = "" Then
            Return m_Settings(name).ToString()
        ElseIf value.All(AddressOf Char.IsDigit) AndAlso Integer.TryParse(value, number) AndAlso number <= If(value.Length > 3, 65535, 255) Then
            m_Settings(name) = number
            Return "Ok"
        Else
            Return "Error"
        End If
    End Function
End Class
