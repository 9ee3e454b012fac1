''' <summary>
''' Frames an HDLC-style packet inside one byte buffer. The buffer holds the address at bytes 0-1
''' and the control field at bytes 2-3. These are followed by ushortLenInfo bytes of information
''' starting at byte 4, then a two-byte CRC. BitConverter reads and writes these fields in the
''' machine's byte order. ushortLenInfo starts at zero and must be set before abyteInformation or
''' ushortCRC16 is read, because both use it to find their bytes. For example, with four information
''' bytes the CRC is read from bytes 8-9.
''' </summary>
Public Structure HDLC

    Public Const HDLC_HEADER_SIZE As Byte = 7
    Public Const HDLC_FOOTER_SIZE As Byte = 3
    Public Const HDLC_CEO As Byte = &H7D
    Public Const HDLC_START_FLAG As Byte = &H7E
    Public Const HDLC_STOP_FLAG As Byte = &H7F

    Public Const HDLC_BROADCAST_ADDRESS As UInt16 = &HFFFF
    ' Control field

    Public Const HDLC_REQUEST As Byte = 0
    Public Const HDLC_RESPONSE As Byte = 1

    Public raw() As Byte
    Public ushortLenInfo As UShort
    Public ushortCRC16Calc As UShort
    Public hctType As Byte

    Public Sub New(ByVal p_ushortBufferLen As UInt16)

        Me.raw = New Byte(p_ushortBufferLen - 1) {}
        Me.ushortLenInfo = 0
        Me.ushortCRC16Calc = 0
        Me.hctType = 0

    End Sub

    Public Property ushortAddress() As UInt16
        Get
            Return (BitConverter.ToUInt16(Me.raw, 0))
        End Get
        Set(ByVal Value As UInt16)
            Dim bytearValue As Byte() = BitConverter.GetBytes(Value)
            Me.raw(0) = bytearValue(0)
            Me.raw(1) = bytearValue(1)
        End Set
    End Property

    Public Property ushortControl() As UInt16
        Get
            Return (BitConverter.ToUInt16(Me.raw, 2))
        End Get
        Set(ByVal Value As UInt16)
            Dim bytearValue As Byte() = BitConverter.GetBytes(Value)
            Me.raw(2) = bytearValue(0)
            Me.raw(3) = bytearValue(1)
        End Set
    End Property

    Public ReadOnly Property abyteInformation() As Byte()
        Get
            Dim bytearInformation As Byte() = New Byte(Me.ushortLenInfo - 1) {}

            Array.Copy(Me.raw, 4, bytearInformation, 0, Me.ushortLenInfo)
            Return bytearInformation
        End Get
    End Property

    Public ReadOnly Property ushortCRC16() As UInt16
        Get
            Return (BitConverter.ToUInt16(Me.raw, (Me.ushortLenInfo + 4)))
        End Get
    End Property
End Structure
