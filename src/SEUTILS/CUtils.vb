Imports System.Text

Namespace Global.SEUTILS

    ''' <summary>
    ''' Text and byte conversions shared by the drivers and the window. Numbers in text are "0x"/"0X"
    ''' hex or decimal, after trimming; a bad text or a value out of range gives False and 0.
    ''' </summary>
    Public Class CUtils

        Private Shared Function ConvertString2Number(ByVal strValue As String, ByVal u64Max As UInt64, ByRef u64Value As UInt64) As Boolean
            Try
                strValue = Trim(strValue)
                If strValue.Length > 2 AndAlso (strValue(1) = "x" Or strValue(1) = "X") And strValue(0) = "0" Then
                    u64Value = Convert.ToUInt64(strValue.Remove(0, 2), 16)
                Else
                    u64Value = Convert.ToUInt64(strValue, 10)
                End If
                If u64Value <= u64Max Then Return True
            Catch ex As Exception
            End Try
            u64Value = 0
            Return False
        End Function

        Public Shared Function ConvertString2Uint16(ByVal strValue As String, ByRef u16Value As UInt16) As Boolean
            Dim u64Value As UInt64
            ConvertString2Uint16 = ConvertString2Number(strValue, UInt16.MaxValue, u64Value)
            u16Value = CUShort(u64Value)
        End Function

        Public Shared Function ConvertStringToByteValue(ByVal strValue As String, ByRef u8Value As Byte) As Boolean
            Dim u64Value As UInt64
            ConvertStringToByteValue = ConvertString2Number(strValue, Byte.MaxValue, u64Value)
            u8Value = CByte(u64Value)
        End Function

        Public Shared Function ConvertString2NodeId(ByVal strValue As String, ByRef u16NodeId As UInt16) As Boolean
            Return ConvertString2Uint16(strValue, u16NodeId)
        End Function

        Public Shared Function ConvertString2DestAddr(ByVal strValue As String, ByRef u64Addr As UInt64) As Boolean
            Return ConvertString2Number(strValue, UInt64.MaxValue, u64Addr)
        End Function

        ''' <summary>
        ''' Hex text to bytes, two digits a byte: "08 01 0A", "08010A" and "0x08,0x01" all give 08 01 0A.
        ''' </summary>
        Public Shared Function ConvertStringToByteArray(ByVal strHex As String, ByRef au8Data() As Byte) As Boolean
            Dim i As Integer
            Try
                strHex = strHex.Replace("0x", "").Replace("0X", "")
                For Each c As Char In " ,-:;" & vbTab
                    strHex = strHex.Replace(c, "")
                Next
                If strHex.Length = 0 Or strHex.Length Mod 2 <> 0 Then Return False
                Dim au8Result(strHex.Length \ 2 - 1) As Byte
                For i = 0 To au8Result.Length - 1
                    au8Result(i) = Convert.ToByte(strHex.Substring(2 * i, 2), 16)
                Next
                au8Data = au8Result
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

        Public Shared Function ByteArrayToHexString(ByVal au8Data() As Byte) As String
            If IsNothing(au8Data) Then Return ""
            Return BitConverter.ToString(au8Data).Replace("-", "")
        End Function

        ''' <summary>
        ''' Bytes iStart to iEnd (inclusive) as lines of "XX XX ...", u8BytesPerLine bytes a line;
        ''' Nothing when there is nothing to show. boIsTM is accepted as the callers pass it.
        ''' </summary>
        Public Shared Function ByteArrayToHexStrings(ByVal au8Data() As Byte, ByVal iStart As Integer, ByVal iEnd As Integer, ByVal iBytesPerLine As Integer, ByVal boIsTM As Boolean) As String()
            If IsNothing(au8Data) Then Return Nothing
            iEnd = Math.Min(iEnd, au8Data.Length - 1)
            If iStart > iEnd Or iStart < 0 Or iBytesPerLine <= 0 Then Return Nothing
            Dim lstLines As New List(Of String)
            For i = iStart To iEnd Step iBytesPerLine
                lstLines.Add(BitConverter.ToString(au8Data, i, Math.Min(iBytesPerLine, iEnd - i + 1)).Replace("-", " "))
            Next
            Return lstLines.ToArray
        End Function

        Public Shared Function ConvertBytesToUint16(ByVal u8Hi As Byte, ByVal u8Lo As Byte) As UInt16
            Return CUShort(u8Hi) << 8 Or u8Lo
        End Function

        Public Shared Function BytesToInt16(ByVal u8Hi As Byte, ByVal u8Lo As Byte) As UInt16
            Return ConvertBytesToUint16(u8Hi, u8Lo)
        End Function

        Public Shared Function ConvertBytesToUint32(ByVal u8B3 As Byte, ByVal u8B2 As Byte, ByVal u8B1 As Byte, ByVal u8B0 As Byte) As UInt32
            Return CUInt(u8B3) << 24 Or CUInt(u8B2) << 16 Or CUInt(u8B1) << 8 Or u8B0
        End Function

        Public Shared Sub ConvertUint16ToBytes(ByVal u16Value As UInt16, ByRef u8Hi As Byte, ByRef u8Lo As Byte)
            u8Hi = CByte(u16Value >> 8)
            u8Lo = CByte(u16Value And &HFF)
        End Sub

        Public Shared Sub Int16ToBytes(ByVal u16Value As UInt16, ByRef u8Hi As Byte, ByRef u8Lo As Byte)
            ConvertUint16ToBytes(u16Value, u8Hi, u8Lo)
        End Sub

        ''' <summary>
        ''' ASCII bytes iStart to iEnd (inclusive) into strText.
        ''' </summary>
        Public Shared Sub ConvertBytesToString(ByVal au8Data() As Byte, ByVal iStart As Integer, ByVal iEnd As Integer, ByRef strText As String)
            strText = Encoding.ASCII.GetString(au8Data, iStart, iEnd - iStart + 1)
        End Sub

        ''' <summary>
        ''' A TM/TC time stamp (year after 2000) to a Date; dt is left as it is when the stamp is no date.
        ''' </summary>
        Public Shared Function ConvertTMTCTimeStampToDate2(ByVal stTime As t_TIMESTAMP, ByRef dt As DateTime) As Boolean
            Try
                dt = New DateTime(2000 + stTime.Year, stTime.Month, stTime.Day, stTime.Hour, stTime.Minute, stTime.Second)
                Return True
            Catch ex As Exception
                Return False
            End Try
        End Function

    End Class

    ''' <summary>
    ''' Date and time of a TM/TC packet or a meter reading; Year counts the years after 2000.
    ''' </summary>
    <Serializable()>
    Public Structure t_TIMESTAMP
        Public Year As Byte
        Public Month As Byte
        Public Day As Byte
        Public Hour As Byte
        Public Minute As Byte
        Public Second As Byte
    End Structure

End Namespace
