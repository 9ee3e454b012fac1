''' <summary>
''' Builds a raw packet byte array from header fields and an optional payload, filling the array
''' passed by reference in a fixed layout: ID, sequence counter, length, source node, destination
''' node, type/subtype, data, then CRC. The length and CRC are either computed and written back
''' through their ByRef arguments, or taken from those arguments as given. Any exception is shown in
''' a message box and reported by returning False.
''' </summary>
Public Class CFunctions
    Public Shared Function CreateRawTMTCPacket(ByRef tcPacket() As Byte, ByVal u8ID As Byte, ByVal u16SeqCntr As UInt16, ByVal SrcNodeId As UInt16, ByVal DestNodeId As UInt16, ByVal TCtypeSubType As Byte, ByRef u8PacketLen As Byte, ByVal databuff() As Byte, ByRef u8Crc As Byte, ByVal boCalcLen As Boolean, ByVal boCalcCRC As Boolean) As Boolean
        Dim iDataLen As Integer = 0
        Try
            If (IsNothing(databuff) = True) Then
                iDataLen = 0
            Else
                iDataLen = databuff.Length
            End If
            ' Payload starts at index 9 and the CRC follows it; with 3 data bytes the CRC goes at
            ' index 12.
            ReDim tcPacket(9 + iDataLen + 1)

            tcPacket(0) = u8ID
            SEUTILS.CUtils.ConvertUint16ToBytes(u16SeqCntr, tcPacket(2), tcPacket(1))
            If (boCalcLen = True) Then
                tcPacket(3) = CTMTC.TC_HEADERSIZE + iDataLen
                u8PacketLen = tcPacket(3)
            Else
                tcPacket(3) = u8PacketLen
            End If

            SEUTILS.CUtils.ConvertUint16ToBytes(SrcNodeId, tcPacket(5), tcPacket(4))
            SEUTILS.CUtils.ConvertUint16ToBytes(DestNodeId, tcPacket(7), tcPacket(6))
            tcPacket(8) = TCtypeSubType
            If (iDataLen > 0) Then
                For i = 0 To databuff.GetUpperBound(0)
                    tcPacket(9 + i) = databuff(i)
                Next
            End If

            If (boCalcCRC = True) Then
                ' The CRC is computed after every other byte is filled.
                tcPacket(9 + iDataLen) = CTMTC.CalculateCRC(tcPacket, tcPacket.Length)
                u8Crc = tcPacket(9 + iDataLen)
            Else
                tcPacket(9 + iDataLen) = u8Crc
            End If
            Return True
        Catch ex As Exception
            System.Windows.Forms.MessageBox.Show(ex.Message)
            Return False
        End Try
    End Function
End Class
