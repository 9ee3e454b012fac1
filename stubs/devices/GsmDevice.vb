' Stands in for the GSM modem with its CSD data call as CGSMCommPort and CInterfaces talk to it:
' AT commands ending in CR (LF ignored) answered "\r\nOK\r\n" or
' "\r\nERROR\r\n" in one burst, echo on until ATE0, AT+CSQ from its own signal value, ATD<number>
' connects ("\r\nCONNECT 9600\r\n") to a remote that answers each TC with its matching TM, "+++"
' (no guard time, no reply) returns to command mode and ATH hangs up.
' Run: mono Devices.exe Gsm /tmp/ttyUSB1.dev
Public Class GsmDevice
    Private Shared m_Cable As Cable
    Private Shared m_Echo As Boolean = True
    Private Shared m_DataMode As Boolean = False
    Private Shared m_Signal As Integer = 20
    Private Shared m_TmCounter As UShort = &H200

    Public Shared Sub Run(path As String, args() As String)
        m_Cable = New Cable(path)
        Dim line As String = ""
        Do
            Dim b = m_Cable.ReadByte()
            If m_DataMode Then
                DataByte(b)
            ElseIf b = 13 Then
                CommandLine(line.Trim())
                line = ""
            ElseIf b <> 10 Then
                line &= Chr(b)
            End If
        Loop
    End Sub

    Private Shared Sub CommandLine(cmd As String)
        Dim echo = If(m_Echo, cmd & vbCr, "")
        Dim reply = "OK"
        Select Case True
            Case cmd = "" : Return
            Case cmd.ToUpper() = "AT"
            Case cmd.ToUpper() = "ATE0" : m_Echo = False
            Case cmd.ToUpper() = "ATE1" : m_Echo = True
            Case cmd.ToUpper() = "ATH", cmd.ToUpper() = "ATH0"
            Case cmd.ToUpper() = "AT+CSQ" : reply = "+CSQ: " & m_Signal & ",0" & vbCrLf & vbCrLf & "OK"
            Case cmd.ToUpper().StartsWith("ATD") AndAlso cmd.Length > 3
                m_DataMode = True
                reply = "CONNECT 9600"
            Case Else : reply = "ERROR"
        End Select
        m_Cable.Write(echo & vbCrLf & reply & vbCrLf)
    End Sub

    ''' <summary>Data mode: "+++" leaves it quietly; a TC (first byte 08) read whole by its length
    ''' byte gets the remote's TM; anything else is passed on to the remote and lost.</summary>
    Private Shared Sub DataByte(b As Integer)
        If b = Asc("+") Then
            If m_Cable.ReadByte(1000) = Asc("+") AndAlso m_Cable.ReadByte(1000) = Asc("+") Then m_DataMode = False
        ElseIf b = &H8 Then
            m_Cable.AnswerRawTC(m_TmCounter)
        End If
    End Sub
End Class
