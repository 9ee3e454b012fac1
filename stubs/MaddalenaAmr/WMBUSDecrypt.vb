' Stands in for MaddalenaAmr.WMBUSDecrypt of the meter maker's library MaddalenaAmr.dll, which no
' registry serves. decryptBlock does the wireless M-Bus decryption of EN 13757-4 (security mode 5,
' AES-128-CBC) with the keys the caller passes; it holds no keys of its own.
Namespace MaddalenaAmr

    Public Class WMBUSDecrypt

        Private Const DECRYPTION_CHECK_CODE As Byte = &H2F

        ''' <summary>
        ''' Decrypts an encrypted wireless M-Bus block with each key in turn and returns the first
        ''' plain block that begins 2F 2F, or Nothing when no key (or no key list) decrypts it.
        ''' aField is the meter ID as the callers hold it, most significant byte first (telegram
        ''' bytes 7, 6, 5, 4); mField is the manufacturer field as on the wire (low byte first).
        ''' The initial vector is M (2) + ID (4, low byte first) + version + medium + 8 x access number.
        ''' </summary>
        Public Shared Function decryptBlock(ByVal aField() As Byte, ByVal mField() As Byte, ByVal generation As Byte, ByVal medium As Byte, ByVal count As Byte, ByVal encrypted() As Byte, Optional ByVal keys As List(Of Byte()) = Nothing) As Byte()
            If keys Is Nothing OrElse encrypted Is Nothing OrElse encrypted.Length = 0 OrElse (encrypted.Length Mod 16) <> 0 Then Return Nothing
            If aField Is Nothing OrElse aField.Length <> 4 OrElse mField Is Nothing OrElse mField.Length <> 2 Then Return Nothing

            Dim iv(15) As Byte
            iv(0) = mField(0)
            iv(1) = mField(1)
            For i As Integer = 0 To 3
                iv(2 + i) = aField(3 - i)
            Next
            iv(6) = generation
            iv(7) = medium
            For i As Integer = 8 To 15
                iv(i) = count
            Next

            For Each key As Byte() In keys
                If key Is Nothing OrElse key.Length <> 16 Then Continue For
                Using aes As System.Security.Cryptography.Aes = System.Security.Cryptography.Aes.Create()
                    aes.Mode = System.Security.Cryptography.CipherMode.CBC
                    aes.Padding = System.Security.Cryptography.PaddingMode.None
                    Using dec = aes.CreateDecryptor(key, iv)
                        Dim plain() As Byte = dec.TransformFinalBlock(encrypted, 0, encrypted.Length)
                        If plain(0) = DECRYPTION_CHECK_CODE AndAlso plain(1) = DECRYPTION_CHECK_CODE Then Return plain
                    End Using
                End Using
            Next
            Return Nothing
        End Function

    End Class

End Namespace
