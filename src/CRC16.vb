''' <summary>
''' cm_reg is Shared, so calls must not overlap. Concurrent calls would mix their intermediate
''' states.
''' </summary>
Public Class CRC16

    ' CRC Algorithms
    ' Name: "CRC-16" CRC width: 16 Poly: 0x1021 Init: 0x0000 RefIn: False RefOut: False XorOut: 0x0000
    Private Shared cm_reg As UInteger

    Private Shared cm_width As UShort = 16
    Private Shared cm_poly As UInteger = &H1021


    Private Shared cm_refin As Boolean = False 'reflection of input byte

    Private Shared Function reflect(ByVal v As UShort, ByVal b As UShort) As UInteger
        Dim t As UInteger = v
        For i As Integer = 0 To b - 1
            If (t And &H1) = 1 Then
                v = v Or CUShort(1 << (b - 1 - i))
            Else
                v = v And CUShort(Not (1 << (b - 1 - i)))
            End If
            t = t >> 1
        Next
        Return v
    End Function
    ''' <summary>
    ''' Feeds one byte most significant bit first. The byte is XORed into the top 8 bits of the
    ''' register, then there are 8 shift steps that XOR in 0x1021 whenever bit 15 was set.
    ''' </summary>
    Private Shared Sub cm_nxt(ByVal ch As Byte)

        Dim i As UShort
        Dim uch As UInteger = ch
        Dim topbit As UInteger = 1 << (cm_width - 1)

        If cm_refin Then
            uch = reflect(uch, 8)
        End If
        cm_reg = cm_reg Xor (uch << (cm_width - 8))
        i = 0
        While True

            If (cm_reg And topbit) = topbit Then
                cm_reg = (cm_reg << 1) Xor cm_poly
            Else
                cm_reg = cm_reg << 1
            End If
            ' The mask is 0xFFFF, keeping the register to 16 bits after each shift.
            cm_reg = cm_reg And CUShort((((1L << (cm_width - 1)) - 1) << 1) Or 1) 'Result of previous command needs to be cast into a ushort type (obviously its max value cannot exceed 65535 even in longest like 'ushort | ushort') (It would have been anyway required had a 32-bit register model was our goal.)

            i += 1

            If i > (8 - 1) Then
                Exit While
            End If

        End While


    End Sub

    ''' <summary>
    ''' p_pdwordCMInit is both the start value and the result. Passing the same variable again
    ''' continues the CRC over the next chunk of data. crc_datalen must not exceed the length of
    ''' crc_data and must fit the UShort loop index.
    ''' </summary>
    Public Shared Function crc16(ByVal crc_data() As Byte, ByVal crc_datalen As UInteger, ByRef p_pdwordCMInit As UInteger) As UShort

        cm_reg = p_pdwordCMInit

        If (crc_datalen > 0) Then
            Dim i As UShort
            For i = 0 To (crc_datalen - 1)
                cm_nxt(crc_data(i))
            Next
        End If
        p_pdwordCMInit = cm_reg

        crc16 = cm_reg

    End Function
End Class
