Imports SEUTILS.CUtils
Imports MaddalenaAmr

''' <summary>
''' Holds the parsed state of a single telegram; the constructor fills every header field, and
''' ReadMeasures plus the parsers it calls later change m_M_Field, m_Error_Field, m_TotalVolume and
''' the cached payload blocks.
''' </summary>
Public Class CMBusPacket

#Region " Variabili private "
    ''' <summary>
    ''' Read only by GetPacketLenght, which treats it as a hex string with two characters per byte.
    ''' </summary>
    Private m_PacketPayload As String
    Private m_PacketMBUSLenght As UInt16
    ''' <summary>
    ''' Kept apart from m_M_Field although both start as bytes 2 and 3: ReadMeasures may overwrite
    ''' m_M_Field with the long-header bytes 15 and 16, while this copy keeps the link-layer pair
    ''' that GetMBusH_2_O_ModelType and the EVO checks read.
    ''' </summary>
    Private m_Header_M_Field As Byte()
    Private m_L_Field As Byte
    Private m_C_Field As Byte
    Private m_M_Field As Byte()
    ''' <summary>
    ''' Held in reverse byte order and passed to decryptBlock as the address part.
    ''' </summary>
    Private m_A_Field As Byte()
    Private m_CI_Field As CI_FIELD_TYPE
    Private m_GenerationField As Byte
    Private m_MediumField As DEVICE_TYPE_IDENTIFICATION
    Private m_Count As Byte
    Private m_Status As Byte
    ''' <summary>
    ''' Filled by the parsers as a side result: ErrorCode comes from the telegram's error byte, and
    ''' stTime is set from the reading date (or the clock) only when that code is non-zero,
    ''' otherwise it keeps whatever an earlier parse left there.
    ''' </summary>
    Private m_Error_Field As CDevice.t_FAILURE
    Private m_Signature As ENCRIPTION_TYPE
    ''' <summary>
    ''' Count of encrypted payload bytes, always a multiple of 16 because it is the high nibble of
    ''' the configuration byte kept in place; zero when no encryption is signalled.
    ''' </summary>
    Private m_NumberOfBlockOfBytesToDecrypt As UInt16
#End Region

#Region " Variabili protected "
    Private m_PacketMBUSAsStringArray() As String
    ''' <summary>
    ''' The caller's array is kept by reference, not copied, so every offset used below indexes the
    ''' telegram exactly as received, starting with the L-field at index 0.
    ''' </summary>
    Protected m_PacketMBUSAsByteArray() As Byte
    ''' <summary>
    ''' Both blocks are cut from the same start index (offset + 15), so index 0 of the plain block
    ''' and index 0 of the decrypted output line up and can go through the same parsers.
    ''' </summary>
    Protected m_AES_BlockToDecrypt() As Byte
    Protected m_NotEncryptBlock() As Byte
    ''' <summary>
    ''' Hex string of the AES key; when null or empty, ReadMeasures calls decryptBlock without a key
    ''' list.
    ''' </summary>
    Protected m_AESKeyMBUS As String
#End Region

#Region " Costanti "
    Public Shared MBUS_BMT_IDENTIFICATOR_BYTES() As Byte = {&HB4, &H9}
    Public Shared MBUS_MAD_IDENTIFICATOR_BYTES() As Byte = {&HC5, &H14}
    Public Shared MBUS_MAD_EVO_IDENTIFICATOR_BYTE() As Byte = {&H34, &H24}
    Public Shared MBUS_MADDALENA_TELEGRAM_COMPACT As Byte = &H73
    Public Shared MBUS_MADDALENA_TELEGRAM_COMPLETE As Byte = &H72
    Public MADDALENA_ENCRYPTION_CODE As Byte = &H5
    ''' <summary>
    ''' ReadMeasures accepts decrypted data only when its first two bytes both equal this value, and
    ''' the EVO parsers check the first byte again.
    ''' </summary>
    Public MADDALENA_CORRECT_DECRYPTION_CODE As Byte = &H2F
    ''' <summary>
    ''' 0x17 is 23, the same start index GetAESBlockToDecrypt computes for a long header (8 + 15);
    ''' these three values are instance fields, not Shared.
    ''' </summary>
    Public MADDALENA_INDEX_STARTING_PACKET_ENCRYPTED As UInt16 = &H17
    ''' <summary>
    ''' Set only by the SS2 parsers from a volume record; stays 0 for other telegrams and is not
    ''' reset between calls.
    ''' </summary>
    Private m_TotalVolume As Double = 0
#End Region

#Region " CLasse per memorizzare le misure SS2 "
    ''' <summary>
    ''' Per-date holder for the SS2 parsers: each entry sets only the fields its record carries
    ''' (heat or cold energy, sometimes total volume), and fields never set read as 0.
    ''' </summary>
    Public Class CMaddalenaSS2Measures
        Private m_HeatEnergy As Double
        Private m_ColdEnergy As Double
        Private m_InpulsCounter1 As Double
        Private m_InpulsCounter2 As Double
        Private m_TotalVolume As Double

        Public Property HeatEnergy As Double
            Get
                Return m_HeatEnergy
            End Get
            Set(value As Double)
                m_HeatEnergy = value
            End Set
        End Property

        Public Property ColdEnergy As Double
            Get
                Return m_ColdEnergy
            End Get
            Set(value As Double)
                m_ColdEnergy = value
            End Set
        End Property

        Public Property InpulsCounter1 As Double
            Get
                Return m_InpulsCounter1
            End Get
            Set(value As Double)
                m_InpulsCounter1 = value
            End Set
        End Property

        Public Property InpulsCounter2 As Double
            Get
                Return m_InpulsCounter2
            End Get
            Set(value As Double)
                m_InpulsCounter2 = value
            End Set
        End Property

        Public Property TotalVolume As Double
            Get
                Return m_TotalVolume
            End Get
            Set(value As Double)
                m_TotalVolume = value
            End Set
        End Property
    End Class
#End Region

#Region " Proprietà "

    ''' <summary>
    ''' Classifies the meter from the link-layer manufacturer bytes, which ReadMeasures never
    ''' changes, so the result is the same before and after decryption.
    ''' </summary>
    Public ReadOnly Property GetMBusH_2_O_ModelType As MBUS_H_2_O_MODEL_TYPE
        Get
            If m_Header_M_Field(1) = MBUS_MAD_IDENTIFICATOR_BYTES(1) And m_Header_M_Field(0) = MBUS_MAD_IDENTIFICATOR_BYTES(0) Then Return MBUS_H_2_O_MODEL_TYPE.MBUS_FAW
            ' The EVO constant is compared with its bytes swapped while the MAD constant is
            ' compared in order: header bytes {&H24, &H34} give MBUS_RADIOEVO and {&HC5, &H14}
            ' give MBUS_FAW.
            If m_Header_M_Field(1) = MBUS_MAD_EVO_IDENTIFICATOR_BYTE(0) And m_Header_M_Field(0) = MBUS_MAD_EVO_IDENTIFICATOR_BYTE(1) Then Return MBUS_H_2_O_MODEL_TYPE.MBUS_RADIOEVO
            Return MBUS_H_2_O_MODEL_TYPE.MBUS_UNKNOWN
        End Get
    End Property

    Private m_ReadingDate As Date
    Public ReadOnly Property ReadingDate() As Date
        Get
            Return m_ReadingDate
        End Get
    End Property

    Private m_FawCurrentReadingDate As Date

    Private m_ShortTelegram As Boolean
    Public ReadOnly Property IsShortTelegram As Boolean
        Get
            Return m_ShortTelegram
        End Get
    End Property

    ''' <summary>
    ''' Fifteen plays three roles: the number of monthly values in FAW long telegrams, the status
    ''' threshold above which a telegram is short, and the fixed gap added to the header offset to
    ''' reach the payload start.
    ''' </summary>
    Private Const NUMBER_of_END_MONTHS = 15

    ''' <summary>
    ''' Only writes the shared READING_MBUS flag from the imported modules; there is no getter.
    ''' </summary>
    Public Shared WriteOnly Property Set_GLOBAL_MBUS_READINGS_VARIABLE As Boolean
        Set(value As Boolean)
            READING_MBUS = value
        End Set
    End Property

    ''' <summary>
    ''' Turns a result code into a localised message through ml_string, with the Italian text as the
    ''' fallback.
    ''' </summary>
    Public Shared Function ReadMeasureResultAsString(ByVal e As READ_MEASURE_RESULT) As String
        Select Case e
            Case READ_MEASURE_RESULT.INVALID_KEY : Return ml_string(278, "Valore criptato. Chiave AES specificata non valida!")
            Case READ_MEASURE_RESULT.ERROR_FORMAT_TELEGRAM : Return ml_string(279, "Formato del telegramma non valido!")
            Case READ_MEASURE_RESULT.ERROR_DECRYPT : Return ml_string(280, "Errore di decriptazione!")
            ' OK and EXCEPTION both land here and get the generic-exception text.
            Case Else : Return ml_string(281, "Eccezione generica!")
        End Select
    End Function

    ''' <summary>
    ''' Values of the device-type byte at index 9; the constructor casts that byte directly, so
    ''' codes not listed here are still stored.
    ''' </summary>
    Enum DEVICE_TYPE_IDENTIFICATION As Byte
        HEAT_METER = &H4
        WARM_WATER_METER = &H6
        WATER_METER = &H7
        OIL_METER = &H1
        ELECTRICITY_METER = &H2
        STEAM_METER = &H5
        HEAT_COST_ALLOCATOR = &H8
        OTHER = &H0
        COMPRESSED_AIR = &H9
        COOLING_METER_OUTLET = &HA
        COOLING_METER_INLET = &HB
        HEAT_METER_INLET = &HC
        COMBINED_HEAT_COOLING_METER = &HD
    End Enum

    ''' <summary>
    ''' CI values the code knows: 6B, 72 and 73 get the 8-byte long transport header in
    ''' GetOffsetDisplacement, while 6A, 7A and 7B get the short one.
    ''' </summary>
    Enum CI_FIELD_TYPE As Byte
        CI_6B = &H6B
        CI_72 = &H72
        CI_73 = &H73
        CI_6A = &H6A
        CI_7A = &H7A
        CI_7B = &H7B
    End Enum

    ''' <summary>
    ''' Matched against the low nibble of the configuration byte by GetEncriptionType; any nibble
    ''' other than 5 or 6 counts as no encryption.
    ''' </summary>
    Enum ENCRIPTION_TYPE As Byte
        AES_128 = &H5
        CBC_PSK = &H6
        NO_ENCRIPTION = &H0
    End Enum

    ''' <summary>
    ''' OK is 0 and every failure is negative.
    ''' </summary>
    Enum READ_MEASURE_RESULT As Int32
        OK = &H0
        INVALID_KEY = -10
        ERROR_DECRYPT = -20
        ERROR_FORMAT_TELEGRAM = -40
        EXCEPTION = -30
    End Enum

    Public Enum MBUS_H_2_O_MODEL_TYPE As Integer
        MBUS_FAW = 0
        MBUS_RADIOEVO = 1
        MBUS_UNKNOWN = -1
    End Enum

    ''' <summary>
    ''' VIF bytes as MeasureAsStringToDouble interprets them; the parsers skip an &amp;HFB extension
    ''' byte before reading the VIF, and unlisted codes are returned as raw counts.
    ''' </summary>
    Public Enum MBUS_VIF_EUM As Byte
        MQ = &H1 ' volume in litri
        L = &H13 ' Volume in litri
        DL = &H14
        HL = &H15
        KWH_0_1 = &H5 ' 0.1kwh
        MWH_0_001 = &H6 ' 0.001 MWh
        MWH_0_01 = &H7 ' 0.01 MWh
        MWH_0_1 = &H0 ' 0.1 MWH
        GJ_0_001 = &HE ' 0.001 GJ
        GJ_0_01 = &HF ' 0.01 GJ
        GJ_0_1 = &H8 ' 0.1 GJ
        UR = &H6E
    End Enum

    ''' <summary>
    ''' Taken from the low nibble of the last byte of the SS RR S3 block; only HEAT and COLD steer
    ''' the SS2 parser.
    ''' </summary>
    Public Enum SS_RR_S3_TELEGRAM_TYPOLOGY As Integer
        HEAT = 1
        COLD = 2
        IE1 = 3
        IE2 = 4
        IE3 = 5
    End Enum

    Public Property L_Field As Byte
        Get
            Return m_L_Field
        End Get
        Set(value As Byte)
            m_L_Field = value
        End Set
    End Property

    Public Property C_Field As Byte
        Get
            Return m_C_Field
        End Get
        Set(value As Byte)
            m_C_Field = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the live array, which ReadMeasures may overwrite for long headers, so callers can
    ''' see bytes 15 and 16 instead of bytes 2 and 3.
    ''' </summary>
    Public ReadOnly Property M_Field() As Byte()
        Get
            Return m_M_Field
        End Get
    End Property

    Public ReadOnly Property A_Field() As Byte()
        Get
            Return m_A_Field
        End Get
    End Property

    ''' <summary>
    ''' Byte 8 of the header, replaced by the version byte of the SS RR S3 block when the
    ''' constructor finds that block; the FAW parser needs it to be 3 or more to read the reading
    ''' date.
    ''' </summary>
    Public ReadOnly Property GenerationField As Byte
        Get
            Return m_GenerationField
        End Get
    End Property

    Public ReadOnly Property MediumField As DEVICE_TYPE_IDENTIFICATION
        Get
            Return m_MediumField
        End Get
    End Property

    ''' <summary>
    ''' Changing this after construction changes what GetOffsetDisplacement returns, and so where
    ''' ReadMeasures cuts the payload.
    ''' </summary>
    Public Property CI_Field() As CI_FIELD_TYPE
        Get
            Return m_CI_Field
        End Get
        Set(value As CI_FIELD_TYPE)
            m_CI_Field = value
        End Set
    End Property

    ''' <summary>
    ''' Passed to decryptBlock together with the address, manufacturer, generation and medium
    ''' fields.
    ''' </summary>
    Public Property Count() As Byte
        Get
            Return m_Count
        End Get
        Set(value As Byte)
            m_Count = value
        End Set
    End Property

    ''' <summary>
    ''' The SS2 parser branches on the low two bits of this value, so setting it before ReadMeasures
    ''' changes which records are expected.
    ''' </summary>
    Public Property Status() As Byte
        Get
            Return m_Status
        End Get
        Set(value As Byte)
            m_Status = value
        End Set
    End Property

    Public ReadOnly Property Error_Field() As CDevice.t_FAILURE
        Get
            Return m_Error_Field
        End Get
    End Property

    ''' <summary>
    ''' Setting this before ReadMeasures changes which path it takes; the encrypted byte count is
    ''' not recomputed.
    ''' </summary>
    Public Property Signature() As ENCRIPTION_TYPE
        Get
            Return m_Signature
        End Get
        Set(value As ENCRIPTION_TYPE)
            m_Signature = value
        End Set
    End Property

    Public Property NumberOfBlockOfBytesToDecription() As UInt16
        Get
            Return m_NumberOfBlockOfBytesToDecrypt
        End Get
        Set(value As UInt16)
            m_NumberOfBlockOfBytesToDecrypt = value
        End Set
    End Property

    Public ReadOnly Property TotalVolume() As Double
        Get
            Return m_TotalVolume
        End Get
    End Property

    Public ReadOnly Property SS_RR_S3_TelegramTypology As SS_RR_S3_TELEGRAM_TYPOLOGY
        Get
            Return m_SS_RR_S3_TelegramTypology
        End Get
    End Property

    ''' <summary>
    ''' 0 unless the constructor found the SS RR S3 marker, in which case it is 5; the SS2 parser
    ''' branches on exactly these two values.
    ''' </summary>
    Public ReadOnly Property SS_RR_S3_Type As Integer
        Get
            Return m_SS_RR_S3_Type
        End Get
    End Property

    Public ReadOnly Property SS_RR_S3_TotalAmountOfTelegrams As Integer
        Get
            Return m_SS_RR_S3_TotalAmountOfTelegrams
        End Get
    End Property

#End Region

#Region " Costruttori "

    ''' <summary>
    ''' Positions are read without length checks, so an IndexOutOfRangeException escapes the
    ''' constructor: a CI of 7A needs at least 15 bytes, other short-header CIs 21, and the
    ''' long-header CIs (6B, 72, 73) 23.
    ''' </summary>
    Public Sub New(ByVal payload() As Byte, ByVal AESKeyMBUS As String)
        m_PacketMBUSAsByteArray = payload
        m_Header_M_Field = New Byte() {m_PacketMBUSAsByteArray(2), m_PacketMBUSAsByteArray(3)}
        m_L_Field = m_PacketMBUSAsByteArray(0)
        m_C_Field = m_PacketMBUSAsByteArray(1)
        m_M_Field = New Byte() {m_PacketMBUSAsByteArray(2), m_PacketMBUSAsByteArray(3)}
        ' Example: bytes 4 to 7 = 78 56 34 12 become {&H12, &H34, &H56, &H78}, most significant
        ' byte first.
        m_A_Field = New Byte() {m_PacketMBUSAsByteArray(7), m_PacketMBUSAsByteArray(6), m_PacketMBUSAsByteArray(5), m_PacketMBUSAsByteArray(4)}
        m_GenerationField = m_PacketMBUSAsByteArray(8)
        m_MediumField = m_PacketMBUSAsByteArray(9)
        m_CI_Field = m_PacketMBUSAsByteArray(10)

        ' 8 for long transport headers, whose count, status and configuration bytes sit 8 places
        ' later; 0 for short headers and for any CI value not listed in GetOffsetDisplacement.
        Dim offsetDisplacement As UInt16 = GetOffsetDisplacement()

        ' With offset 0 both branches read the same indexes (count 0x0B, status 0x0C,
        ' configuration 0x0D and 0x0E); with offset 8 they move to 0x13 to 0x16.
        If (offsetDisplacement = 0) Then
            m_Count = m_PacketMBUSAsByteArray(&HB)
            m_Status = m_PacketMBUSAsByteArray(&HC)
            ' Signature must be set before the next line, because GetNumberOfBlockOfBytesToDecrypt
            ' returns 0 when m_Signature is NO_ENCRIPTION.
            m_Signature = GetEncriptionType(&HE, True)
            m_NumberOfBlockOfBytesToDecrypt = GetNumberOfBlockOfBytesToDecrypt(&HD)
        Else
            m_Count = m_PacketMBUSAsByteArray(&HB + offsetDisplacement)
            m_Status = m_PacketMBUSAsByteArray(&HC + offsetDisplacement)
            m_Signature = GetEncriptionType(&HE + offsetDisplacement, True)
            m_NumberOfBlockOfBytesToDecrypt = GetNumberOfBlockOfBytesToDecrypt(&HD + offsetDisplacement)
        End If

        ' CALCOLO IL TIPO DI PACCHETTO
        ' controllo prima se è una versione catsate dell'mbus
        Dim expectedTelegramType As Byte
        ' The byte read here is at the status position: 0x0C for CI 7A, and otherwise 0x14, which
        ' is 0x0C + 8, the status position of a long header.
        If (CI_Field = CI_FIELD_TYPE.CI_7A) Then
            expectedTelegramType = m_PacketMBUSAsByteArray(&HC)
        Else
            expectedTelegramType = m_PacketMBUSAsByteArray(&H14)
        End If

        ' A value above 15 marks a short telegram and 15 or less a long one: 0x20 gives short,
        ' 0x00 gives long; the ElseIf is simply the complement.
        If (expectedTelegramType > NUMBER_of_END_MONTHS) Then
            m_ShortTelegram = True
        ElseIf (expectedTelegramType <= NUMBER_of_END_MONTHS) Then
            m_ShortTelegram = False
        End If

        ' The block is read only for combined heat/cooling meters whose L-field is at least 10 and
        ' still a valid index, so the 11 bytes from L - 10 to L all exist.
        If (m_MediumField = DEVICE_TYPE_IDENTIFICATION.COMBINED_HEAT_COOLING_METER AndAlso
            m_L_Field >= 10 AndAlso m_L_Field < m_PacketMBUSAsByteArray.Length) Then
            Dim ss_rr_s3_specific_block As Byte() = New Byte(10) {}
            Dim idx As Integer = m_L_Field - 10
            Dim j As Integer = 0
            ' Copies 11 bytes inclusive: with L = 46 it reads indexes 36 to 46 into positions 0 to
            ' 10.
            For i = idx To m_L_Field
                ss_rr_s3_specific_block(j) = m_PacketMBUSAsByteArray(i)
                j += 1
            Next i

            ' Only a block starting with 03 FD 0C 05 is treated as the SS RR S3 layout; otherwise
            ' every value set above stays as it was.
            If (ss_rr_s3_specific_block(0) = &H3 AndAlso
                ss_rr_s3_specific_block(1) = &HFD AndAlso
                ss_rr_s3_specific_block(2) = &HC AndAlso
                ss_rr_s3_specific_block(3) = &H5) Then
                ' Overrides the status-based flag: the telegram is short when the low nibble of
                ' block byte 9 is 0.
                m_ShortTelegram = (ss_rr_s3_specific_block(9) And &HF) <= 0

                ' Block byte 3 was just checked to be 5, so the type is always 5 here.
                m_SS_RR_S3_Type = ss_rr_s3_specific_block(3)
                m_SS_RR_S3_Variant = ss_rr_s3_specific_block(4)
                m_SS_RR_S3_Version = ss_rr_s3_specific_block(5)

                ' Forcing status to 0 makes the SS2 parser treat the telegram as heat data and
                ' expect the error record after the energy value.
                m_Status = 0
                m_GenerationField = ss_rr_s3_specific_block(5)

                ' The low nibble gives the typology and the high nibble the telegram total: 0x31
                ' gives HEAT and 3 telegrams.
                m_SS_RR_S3_TelegramTypology = CType(ss_rr_s3_specific_block(10) And &HF, SS_RR_S3_TELEGRAM_TYPOLOGY)
                m_SS_RR_S3_TotalAmountOfTelegrams = ss_rr_s3_specific_block(10) >> 4
            End If
        End If

        ' The key is only stored here; ReadMeasures parses it as hex.
        m_AESKeyMBUS = AESKeyMBUS
    End Sub

#End Region

#Region " Metodi Pubblici "

    Public Function GetPacketLenght() As UInt16
        ' Two hex characters per byte, so a 40-character payload gives 20; CInt rounds the
        ' division result.
        Return CInt(m_PacketPayload.Length / 2)
    End Function

    ''' <summary>
    ''' Returns the mode from the second hex digit of the configuration byte; the verbose path keeps
    ''' only the low nibble, so 0x25 becomes "05" and gives AES_128.
    ''' </summary>
    Private Function GetEncriptionType(ByVal index As UInt16, ByVal verbose As Boolean) As ENCRIPTION_TYPE
        Dim aToCompare() As Char = Nothing
        If Not verbose Then
            aToCompare = m_PacketMBUSAsStringArray(index).ToCharArray
        Else
            aToCompare = (m_PacketMBUSAsByteArray(index) And &HF).ToString("X2").ToCharArray
        End If
        If (aToCompare(1) = "5") Then Return ENCRIPTION_TYPE.AES_128
        If (aToCompare(1) = "6") Then Return ENCRIPTION_TYPE.CBC_PSK
        Return ENCRIPTION_TYPE.NO_ENCRIPTION
    End Function

    ''' <summary>
    ''' Long transport headers (CI 6B, 72, 73) add 8 bytes before count, status and configuration;
    ''' other CI values fall off the end and get the UInt16 default of 0.
    ''' </summary>
    Protected Function GetOffsetDisplacement() As UInt16
        If (m_CI_Field = CI_FIELD_TYPE.CI_6B Or m_CI_Field = CI_FIELD_TYPE.CI_72 Or
        m_CI_Field = CI_FIELD_TYPE.CI_73) Then Return 8
        If (m_CI_Field = CI_FIELD_TYPE.CI_6A Or m_CI_Field = CI_FIELD_TYPE.CI_7A Or
            m_CI_Field = CI_FIELD_TYPE.CI_7B) Then Return 0
    End Function

    ''' <summary>
    ''' Keeps the high nibble in place, so the result is that nibble times 16: 0x25 gives 32 bytes,
    ''' two AES blocks; a non-encrypted signature gives 0.
    ''' </summary>
    Protected Function GetNumberOfBlockOfBytesToDecrypt(ByVal index As UInt16) As UInt16
        If (m_Signature = ENCRIPTION_TYPE.NO_ENCRIPTION) Then Return 0
        Return m_PacketMBUSAsByteArray(index) And &HF0
    End Function

    ''' <summary>
    ''' Start is offset + 15, so 15 for CI 7A and 23 for CI 72; Nothing is returned when the packet
    ''' is too short, e.g. a CI 72 packet with 32 bytes to decrypt needs at least 55 bytes.
    ''' </summary>
    Protected Function GetAESBlockToDecrypt() As Byte()
        Dim tmpAESBlockToDecrypt() As Byte = _
           New Byte(m_NumberOfBlockOfBytesToDecrypt) {}
        Dim startingPacketEncrypted As UInt16 = _
            GetOffsetDisplacement() + NUMBER_of_END_MONTHS
        If CInt(startingPacketEncrypted) + CInt(m_NumberOfBlockOfBytesToDecrypt) > m_PacketMBUSAsByteArray.Length Then
            Return Nothing
        End If
        ' Estrapola il blocco criptato
        For i As Integer = 0 To m_NumberOfBlockOfBytesToDecrypt - 1
            tmpAESBlockToDecrypt(i) = _
                m_PacketMBUSAsByteArray(startingPacketEncrypted + i)
        Next
        ' The array was created with upper bound N, which holds N + 1 elements in VB, so it is
        ' trimmed to exactly the byte count.
        ReDim Preserve tmpAESBlockToDecrypt(m_NumberOfBlockOfBytesToDecrypt - 1)
        Return tmpAESBlockToDecrypt
    End Function

    ''' <summary>
    ''' Copies everything from the payload start (offset + 15) to the end of the telegram: for CI 7A
    ''' and a 40-byte telegram that is indexes 15 to 39.
    ''' </summary>
    Protected Function GetNotEncryptBlock() As Byte()
        ' Estrapola il blocco non criptato
        Dim startingPacketNotEncrypted As Integer = _
           NUMBER_of_END_MONTHS + GetOffsetDisplacement()
        Dim tmpNotEncryptBlock() As Byte = Nothing
        ReDim tmpNotEncryptBlock(m_PacketMBUSAsByteArray.Length - _
           startingPacketNotEncrypted)
        Dim j As Integer = 0
        Dim i As Integer = 0
        ' i always holds the next source index, so the loop stops after copying the last byte of
        ' the telegram.
        While i < m_PacketMBUSAsByteArray.Length
            tmpNotEncryptBlock(j) = _
               m_PacketMBUSAsByteArray(startingPacketNotEncrypted + j)
            j += 1
            i = startingPacketNotEncrypted + j
        End While

        Return tmpNotEncryptBlock
    End Function

    ''' <summary>
    ''' Fills ListOfConsumptions with a new list, replacing the caller's list instead of appending
    ''' to it. The path follows the signature read by the constructor: plain payload, AES-128
    ''' decryption, or an immediate ERROR_DECRYPT for CBC-PSK.
    ''' </summary>
    Public Overridable Function ReadMeasures( _
            ByRef ListOfConsumptions As SortedList(Of Date, Double)) As READ_MEASURE_RESULT
        If (m_Signature = ENCRIPTION_TYPE.NO_ENCRIPTION) Then
            Try
                m_NotEncryptBlock = GetNotEncryptBlock()
                If m_NotEncryptBlock Is Nothing Then
                    Return READ_MEASURE_RESULT.ERROR_FORMAT_TELEGRAM
                End If
                ' The converter chooses the parser from the short/long flag and the manufacturer
                ' bytes; an empty list means no parser produced a value.
                ListOfConsumptions = ConvertValueOfMeasureFromFAWorRadioEVO_FieldPacket(m_NotEncryptBlock)
                If (ListOfConsumptions.Count = 0) Then Return READ_MEASURE_RESULT.ERROR_FORMAT_TELEGRAM
                Return READ_MEASURE_RESULT.OK
            Catch ex As Exception
                ' Any exception, including index errors from a short payload or an invalid date,
                ' becomes EXCEPTION; if the converter throws, the caller's list is left as passed.
                Return READ_MEASURE_RESULT.EXCEPTION
            End Try
        ElseIf (m_Signature = ENCRIPTION_TYPE.AES_128) Then
            ' Nothing here means the packet is shorter than its own configuration byte says, which
            ' is reported as a format error before any decryption is tried.
            m_AES_BlockToDecrypt = GetAESBlockToDecrypt()
            If m_AES_BlockToDecrypt Is Nothing Then
                Return READ_MEASURE_RESULT.ERROR_FORMAT_TELEGRAM
            End If
            Dim outData() As Byte = New Byte() {}
            Try
                If String.IsNullOrEmpty(m_AESKeyMBUS) Then
                    ' For long headers the M field passed to decryptBlock is replaced by bytes 15
                    ' and 16, the manufacturer bytes of the transport header; this changes
                    ' m_M_Field for the rest of the object's life, while m_Header_M_Field keeps
                    ' the link-layer pair.
                    If GetOffsetDisplacement() = &H8 Then
                        m_M_Field(0) = m_PacketMBUSAsByteArray(15)
                        m_M_Field(1) = m_PacketMBUSAsByteArray(16)
                    End If
                    ' Without a key, decryptBlock gets only the header fields and the encrypted
                    ' bytes.
                    outData = WMBUSDecrypt.decryptBlock(A_Field, M_Field, GenerationField, MediumField, Count, m_AES_BlockToDecrypt)
                Else
                    Dim listkey As New List(Of Byte())
                    If GetOffsetDisplacement() = &H8 Then
                        m_M_Field(0) = m_PacketMBUSAsByteArray(15)
                        m_M_Field(1) = m_PacketMBUSAsByteArray(16)
                    End If
                    ' Aggiunge il parametro relativo alla chiave attualmente in uso.
                    listkey.Add(System.Runtime.Remoting.Metadata.W3cXsd2001.SoapHexBinary.Parse(m_AESKeyMBUS).Value)
                    ' With a key, the hex string is turned into bytes by SoapHexBinary.Parse and
                    ' passed as a one-entry list; a malformed string makes the parse throw, which
                    ' the Catch below turns into EXCEPTION.
                    outData = WMBUSDecrypt.decryptBlock(A_Field, M_Field, GenerationField, MediumField, Count, m_AES_BlockToDecrypt, listkey)
                End If

                If Not outData Is Nothing Then
                    ' Both leading bytes must equal 0x2F; any other start gives ERROR_DECRYPT.
                    If outData(0) = MADDALENA_CORRECT_DECRYPTION_CODE AndAlso outData(1) = MADDALENA_CORRECT_DECRYPTION_CODE Then
                        ListOfConsumptions = ConvertValueOfMeasureFromFAWorRadioEVO_FieldPacket(outData)
                        ' Besides an empty list, a last value of exactly -40 is also reported as
                        ' ERROR_FORMAT_TELEGRAM.
                        If (ListOfConsumptions.Count = 0) OrElse (ListOfConsumptions.Last.Value = -40) Then Return READ_MEASURE_RESULT.ERROR_FORMAT_TELEGRAM
                    Else
                        Return READ_MEASURE_RESULT.ERROR_DECRYPT
                    End If
                Else
                    ' A Nothing result from decryptBlock is reported as INVALID_KEY.
                    Return READ_MEASURE_RESULT.INVALID_KEY
                End If
            Catch ex As Exception
                Return READ_MEASURE_RESULT.EXCEPTION
            End Try
            Return READ_MEASURE_RESULT.OK
        Else
            ' CBC-PSK (mode 6): decryptBlock decrypts AES-128 (mode 5) only.
            Return READ_MEASURE_RESULT.ERROR_DECRYPT
        End If
    End Function

    ' Legge le misurazioni per i campi SS2
    Public Function ReadMeasures(ByRef ListOfConsumptions As SortedList(Of Date, CMaddalenaSS2Measures)) As READ_MEASURE_RESULT
        ' Same flow as the Double overload, but the bytes go to the SS2 converter and the entries
        ' carry heat, cold and volume fields.
        If (m_Signature = ENCRIPTION_TYPE.NO_ENCRIPTION) Then
            Try
                m_NotEncryptBlock = GetNotEncryptBlock()
                If m_NotEncryptBlock Is Nothing Then
                    Return READ_MEASURE_RESULT.ERROR_FORMAT_TELEGRAM
                End If
                ListOfConsumptions = ConvertValueOfMeasureFromSS2WMBUSFieldPacket(m_NotEncryptBlock)
                If (ListOfConsumptions.Count = 0) Then Return READ_MEASURE_RESULT.ERROR_FORMAT_TELEGRAM
                Return READ_MEASURE_RESULT.OK
            Catch ex As Exception
                Return READ_MEASURE_RESULT.EXCEPTION
            End Try
        ElseIf (m_Signature = ENCRIPTION_TYPE.AES_128) Then
            m_AES_BlockToDecrypt = GetAESBlockToDecrypt()
            If m_AES_BlockToDecrypt Is Nothing Then
                Return READ_MEASURE_RESULT.ERROR_FORMAT_TELEGRAM
            End If
            Dim outData() As Byte = New Byte() {}
            Try
                If String.IsNullOrEmpty(m_AESKeyMBUS) Then
                    If GetOffsetDisplacement() = &H8 Then
                        m_M_Field(0) = m_PacketMBUSAsByteArray(15)
                        m_M_Field(1) = m_PacketMBUSAsByteArray(16)
                    End If
                    outData = WMBUSDecrypt.decryptBlock(A_Field, M_Field, GenerationField, MediumField, Count, m_AES_BlockToDecrypt)
                Else
                    Dim listkey As New List(Of Byte())
                    If GetOffsetDisplacement() = &H8 Then
                        m_M_Field(0) = m_PacketMBUSAsByteArray(15)
                        m_M_Field(1) = m_PacketMBUSAsByteArray(16)
                    End If
                    ' Aggiunge il parametro relativo alla chiave attualmente in uso.
                    listkey.Add(System.Runtime.Remoting.Metadata.W3cXsd2001.SoapHexBinary.Parse(m_AESKeyMBUS).Value)
                    outData = WMBUSDecrypt.decryptBlock(A_Field, M_Field, GenerationField, MediumField, Count, m_AES_BlockToDecrypt, listkey)
                End If

                If Not outData Is Nothing Then
                    If outData(0) = MADDALENA_CORRECT_DECRYPTION_CODE AndAlso outData(1) = MADDALENA_CORRECT_DECRYPTION_CODE Then
                        ' Unlike the plain path and the Double overload, no Count check follows,
                        ' so an empty list still ends in OK.
                        ListOfConsumptions = ConvertValueOfMeasureFromSS2WMBUSFieldPacket(outData)
                    Else
                        Return READ_MEASURE_RESULT.ERROR_DECRYPT
                    End If
                Else
                    Return READ_MEASURE_RESULT.INVALID_KEY
                End If
            Catch ex As Exception
                Return READ_MEASURE_RESULT.EXCEPTION
            End Try
            Return READ_MEASURE_RESULT.OK
        Else
            ' CBC-PSK (mode 6): decryptBlock decrypts AES-128 (mode 5) only.
            Return READ_MEASURE_RESULT.ERROR_DECRYPT
        End If
    End Function

    ' Legge le misure per pacchetti con mbus fiel SS2
    Private Function ConvertValueOfMeasureFromSS2WMBUSFieldPacket(ByRef result() As Byte) As SortedList(Of Date, CMaddalenaSS2Measures)
        ' Builds SS2 entries: long telegrams go to the month-history parser, short ones yield at
        ' most one entry for the current reading.
        Dim listOfConsumptions As New SortedList(Of Date, CMaddalenaSS2Measures)

        Dim unitMeasure As MBUS_VIF_EUM
        Dim measureAsString As String = ""
        Dim value As Double = 0.0
        Dim coldEnergy As Double = 0.0

        ' The month-history parser's result code is ignored, so whatever entries it added before
        ' stopping are returned.
        If Not m_ShortTelegram Then
            ' Estrae gli ultimi 15 mesi
            ExtractLastFifteenMonthsFromSS2HotMeterLongTelegram(result, listOfConsumptions)

        Else

            ' Estrae il mese corrente!

            Dim periodLabel As Date = Today
            Dim currentMeasures As New CMaddalenaSS2Measures

            ' Only CI 7A is decoded in a short telegram; for any other CI the list stays empty,
            ' and the plain ReadMeasures path reports a format error.
            If (CI_Field = CI_FIELD_TYPE.CI_7A) Then

                Dim index As Integer = 0
                ' Estrae la data di lettura
                periodLabel = GetCurrentDateTime(New Byte() {0, result(2), _
                                                        result(3), result(4), _
                                                        result(5), result(6), _
                                                        result(7)})

                ' GetCurrentDateTime returns Date.MinValue, which is what Nothing means for a
                ' Date, when bytes 2 and 3 are not 04 6D; then nothing is added and the list stays
                ' empty.
                If periodLabel <> Nothing Then

                    ' Skips the two leading bytes and the six-byte date record, so index 8 is the
                    ' first energy record's DIF.
                    index += 8

                    ' A DIF of 04 is followed by the VIF, or by 0xFB and then the VIF; the four
                    ' value bytes follow the VIF.
                    If (result(index) = &H4) Then

                        index += 1

                        value = 0

                        If (result(index) <> &HFB) Then ' NON VENGONO CONSIDERATI GLI 8 BIT DI EXTRA_CODIFICA

                            unitMeasure = result(index)
                        Else

                            index += 1
                            unitMeasure = result(index)

                        End If

                    End If

                    ' The four value bytes arrive least significant first and are reversed into a
                    ' big-endian hex string: 10 27 00 00 becomes "00002710", i.e. 10000 before VIF
                    ' scaling.
                    measureAsString = ByteArrayToHexString(New Byte() {result(index + 4), _
                                                                       result(index + 3), _
                                                                       result(index + 2), _
                                                                       result(index + 1)})

                    value = MeasureAsStringToDouble(measureAsString, unitMeasure)
                    ' Moves past the VIF and the four value bytes onto the next record's DIF.
                    index += 5

                    ' Estrapola l'energia erogata
                    If (result(index) = &H84 And result(index + 1) = &H10) Then

                        ' A record starting 84 10 carries the cold energy; it is optional, and
                        ' when absent index stays on the same byte for the error check.
                        index += 2

                        If (result(index) <> &HFB) Then ' NON VENGONO CONSIDERATI GLI 8 BIT DI EXTRA_CODIFICA

                            unitMeasure = result(index)
                        Else

                            index += 1
                            unitMeasure = result(index)

                        End If

                        measureAsString = ByteArrayToHexString(New Byte() {result(index + 4), _
                                                                           result(index + 3), _
                                                                           result(index + 2), _
                                                                           result(index + 1)})
                        coldEnergy = MeasureAsStringToDouble(measureAsString, unitMeasure)
                        currentMeasures.ColdEnergy = coldEnergy

                        index += 5

                    End If

                    ' Verifica se è presente l'errore (ERR_TIME)
                    If (result(index) = &H1) Then

                        ' An error record is 01 FD 17 followed by one error byte; ErrorCode is set
                        ' only when that full pattern is present.
                        index += 1

                        If (result(index) = &HFD And result(index + 1) = &H17) Then

                            index += 2
                            m_Error_Field.ErrorCode = result(index)

                            If (m_Error_Field.ErrorCode <> 0) Then

                                ' stTime keeps a two-digit year (2024 stores 24); hours, minutes
                                ' and seconds come out 0 because GetCurrentDateTime builds a date
                                ' with no time part.
                                m_Error_Field.stTime.Year = CByte(periodLabel.Year - 2000)
                                m_Error_Field.stTime.Month = periodLabel.Month
                                m_Error_Field.stTime.Day = periodLabel.Day
                                m_Error_Field.stTime.Hour = periodLabel.Hour
                                m_Error_Field.stTime.Minute = periodLabel.Minute
                                m_Error_Field.stTime.Second = periodLabel.Second

                            End If

                        End If

                    End If

                    ' The value from the first record is always stored as heat energy.
                    currentMeasures.HeatEnergy = value

                End If

                ' Estrae il volume totale
                index += 1

                ' After the error record, the increment above moves past the error byte onto the
                ' volume DIF, which must be 04.
                If (result(index) = &H4) Then

                    index += 1
                    unitMeasure = result(index)
                    measureAsString = ByteArrayToHexString(New Byte() {result(index + 4), _
                                                                      result(index + 3), _
                                                                      result(index + 2), _
                                                                      result(index + 1)})

                    ' Also stored in m_TotalVolume, so the TotalVolume property reflects the last
                    ' SS2 telegram read.
                    m_TotalVolume = MeasureAsStringToDouble(measureAsString, unitMeasure)
                    currentMeasures.TotalVolume = m_TotalVolume

                End If

                ' The single entry is keyed by the telegram's reading date.
                listOfConsumptions.Add(periodLabel, currentMeasures)

            End If

        End If

        Return listOfConsumptions
    End Function

    ' Legge le misure per pacchetti con mbus fiel FAW o EVORadio
    Private Function ConvertValueOfMeasureFromFAWorRadioEVO_FieldPacket(ByRef result() As Byte) As SortedList(Of Date, Double)
        ' Chooses one of four parsers: EVO long, FAW long, EVO short, or an inline decode of the
        ' current value for other short telegrams.
        Dim listOfConsumptions As New SortedList(Of Date, Double)

        Dim unitMeasure As MBUS_VIF_EUM
        Dim measureAsString As String = ""
        Dim value As Double = 0.0

        ' Test del nuovo campo apparso con l'MBUS MADDALENA
        If Not m_ShortTelegram Then

            ' A telegram counts as EVO only when both m_M_Field and the link-layer manufacturer
            ' bytes match the EVO identifier with its bytes swapped; since m_M_Field may hold
            ' long-header bytes 15 and 16 by now, both sources must agree.
            If M_Field(0) = CWSL868CommPort.WSL868_MBUS_MAD_EVO_IDENTIFICATOR_BYTE(1) And _
                M_Field(1) = CWSL868CommPort.WSL868_MBUS_MAD_EVO_IDENTIFICATOR_BYTE(0) And _
                (m_Header_M_Field(0) = CWSL868CommPort.WSL868_MBUS_MAD_EVO_IDENTIFICATOR_BYTE(1) And _
                  m_Header_M_Field(1) = CWSL868CommPort.WSL868_MBUS_MAD_EVO_IDENTIFICATOR_BYTE(0)) Then
                ExtractMeasuresFromMadRadioEVOLongTelegram(result, listOfConsumptions)
            Else
                ' A failed FAW parse clears the list instead of keeping the months read before the
                ' failure, so ReadMeasures then reports a format error.
                If ExtractLastFifteenMonthsFromFAWLongTelegram(result, True, _
                                                            listOfConsumptions) <> READ_MEASURE_RESULT.OK Then listOfConsumptions.Clear()
            End If

        ElseIf M_Field(0) = CWSL868CommPort.WSL868_MBUS_MAD_EVO_IDENTIFICATOR_BYTE(1) And _
                M_Field(1) = CWSL868CommPort.WSL868_MBUS_MAD_EVO_IDENTIFICATOR_BYTE(0) And _
                (m_Header_M_Field(0) = CWSL868CommPort.WSL868_MBUS_MAD_EVO_IDENTIFICATOR_BYTE(1) And _
                  m_Header_M_Field(1) = CWSL868CommPort.WSL868_MBUS_MAD_EVO_IDENTIFICATOR_BYTE(0)) Then

            ' The EVO parsers' Boolean result is not used; if index 0 is not 0x2F they add
            ' nothing, and the empty list becomes a format error.
            ExtractMeasureFromMadRadioEVOShortTelegram(result, listOfConsumptions)

        Else

            ' Estrae il mese corrente!

            Dim periodLabel As Date = Today
            ' The date record is expected at indexes 2 to 7 (04 6D plus four bytes); without it
            ' the value is labelled with today's date.
            Dim currentDate As Date = GetCurrentDateTime(New Byte() {0, result(2), _
                                                    result(3), result(4), _
                                                    result(5), result(6), _
                                                    result(7)})
            If (currentDate <> Nothing AndAlso _
                currentDate <> DateTime.MaxValue) Then
                periodLabel = currentDate
            End If

            ' VIF at 9 and the four value bytes at 10 to 13, least significant first; the DIF at
            ' index 8 is not checked.
            unitMeasure = result(9)

            measureAsString = ByteArrayToHexString(New Byte() {result(13), _
                                                               result(12), _
                                                               result(11), _
                                                               result(10)
                                                               })
            value = MeasureAsStringToDouble(measureAsString, unitMeasure)

            ' The error byte sits at fixed index 0x11 (17), right after the value.
            m_Error_Field.ErrorCode = result(&H11)

            If (m_Error_Field.ErrorCode <> 0) Then
                ' Keeps the last two digits of the year: 2024 gives "24", then 24.
                m_Error_Field.stTime.Year = CInt(periodLabel.Year().ToString.Substring(2, 2))
                m_Error_Field.stTime.Month = periodLabel.Month
                m_Error_Field.stTime.Day = periodLabel.Day
                m_Error_Field.stTime.Hour = periodLabel.Hour
                m_Error_Field.stTime.Minute = periodLabel.Minute
                m_Error_Field.stTime.Second = periodLabel.Second
            End If
            listOfConsumptions.Add(periodLabel, value)

        End If

        Return listOfConsumptions
    End Function

    ''' <summary>
    ''' Reads the current value and its date from the start of the EVO long payload, then walks
    ''' 7-byte monthly records from index 0x4D, each labelled with the last day of one more month
    ''' back from the reading date.
    ''' </summary>
    Private Function ExtractMeasuresFromMadRadioEVOLongTelegram( _
                ByRef result() As Byte, _
                ByRef LastPeriodConsumptions As SortedList(Of Date, Double)) As Boolean
        ' Returns without adding entries unless index 0 holds 0x2F.
        If Not (result(0) = MADDALENA_CORRECT_DECRYPTION_CODE) Then Return False

        Dim measureAsString As String = ""
        Dim i As Integer
        Dim value As Double = 0
        Dim monthNumeric As Integer
        Dim current_date As Date = Today

        ' VIF at 3 and the current value at 4 to 7; the date record that follows must begin 04 6D
        ' at indexes 8 and 9.
        Dim unitMeasure As MBUS_VIF_EUM = result(3)
        measureAsString = ByteArrayToHexString(New Byte() {result(7), _
                                                           result(6), _
                                                           result(5), _
                                                           result(4)
                                                           })
        value = MeasureAsStringToDouble(measureAsString, unitMeasure)
        Dim current_measurement_date As Date = _
            GetCurrentDateTime(New Byte() {0, result(&H8), result(&H9), _
                                           result(&HA), result(&HB), _
                                           result(&HC), result(&HD)})

        ' MinValue (no date record) and MaxValue both fall back to today.
        If (current_measurement_date <> Nothing AndAlso _
            current_measurement_date <> DateTime.MaxValue) Then
            current_date = current_measurement_date
        End If

        LastPeriodConsumptions.Add(current_date, value)

        ' Legge la misurazione corrente
        unitMeasure = result(&H1E) ' 30
        measureAsString = ByteArrayToHexString(New Byte() {result(&H22), _
                                                           result(33), _
                                                           result(&H20), _
                                                           result(&H1F)
                                                           })
        value = MeasureAsStringToDouble(measureAsString, unitMeasure)

        ' Legge la misurazione corrente
        unitMeasure = result(41)
        measureAsString = ByteArrayToHexString(New Byte() {result(45), _
                                                           result(44), _
                                                           result(43), _
                                                           result(42)
                                                           })
        value = MeasureAsStringToDouble(measureAsString, unitMeasure)

        Dim monthLastIndex As Integer
        monthNumeric = 1
        ' The monthly loop scales with the VIF read at index 41, the last one assigned above; the
        ' bound stops two bytes before the end, and each record takes four value bytes from i to i
        ' + 3.
        For i = &H4D To result.Length - 1 - 1 Step 7

            ' Estrae la data del fine del periodo
            measureAsString = ByteArrayToHexString(New Byte() {result(i + 3), _
                                                               result(i + 2), _
                                                               result(i + 1), _
                                                               result(i)
                                                               })

            value = MeasureAsStringToDouble(measureAsString, unitMeasure)

            Dim newdate As Date
            ' Month labels step back from the reading date: with a reading on 2024-03-15 the first
            ' record is 2024-02-29 and the next 2024-01-31.
            newdate = current_date.AddMonths(monthNumeric * -1)
            ' Estrae il dato di consumo
            monthLastIndex = 0
            ' February's length comes from DaysInMonth, so leap years give 29.
            Select Case newdate.Month()
                Case 1, 3, 5, 7, 8, 10, 12
                    monthLastIndex = 31
                Case 2
                    monthLastIndex = Date.DaysInMonth(newdate.Year, 2)
                Case 4, 6, 9, 11
                    monthLastIndex = 30
            End Select


            LastPeriodConsumptions.Add(New Date(newdate.Year, _
                                                newdate.Month, _
                                                monthLastIndex), _
                                                value)
            monthNumeric = monthNumeric + 1
        Next

    End Function

    ''' <summary>
    ''' Decodes the current value and its date, then one previous-month value, and finally the error
    ''' byte at 0x11.
    ''' </summary>
    Private Function ExtractMeasureFromMadRadioEVOShortTelegram( _
               ByRef result() As Byte, _
               ByRef LastPeriodConsumptions As SortedList(Of Date, Double)) As Boolean
        If Not (result(0) = MADDALENA_CORRECT_DECRYPTION_CODE) Then Return False

        Dim measureAsString As String = ""
        Dim value As Double = 0
        Dim current_date As Date = Today

        Dim unitMeasure As MBUS_VIF_EUM = result(3)
        measureAsString = ByteArrayToHexString(New Byte() {result(7), _
                                                           result(6), _
                                                           result(5), _
                                                           result(4)
                                                           })
        value = MeasureAsStringToDouble(measureAsString, unitMeasure)


        Dim current_measurement_date As Date = _
            GetCurrentDateTime(New Byte() {0, result(&H8), result(&H9), _
                                           result(&HA), result(&HB), _
                                           result(&HC), result(&HD)})

        If (current_measurement_date <> Nothing AndAlso _
            current_measurement_date <> DateTime.MaxValue) Then
            current_date = current_measurement_date
        End If

        LastPeriodConsumptions.Add(current_date, value)

        ' The second entry is labelled with the last day of the month before the reading date,
        ' e.g. 2024-03-15 gives 2024-02-29.
        Dim previousMonth As Date = current_date.AddMonths(-1)

        Dim monthLastIndex As Integer = 0
        Select Case previousMonth.Month()
            Case 1, 3, 5, 7, 8, 10, 12
                monthLastIndex = 31
            Case 2
                monthLastIndex = Date.DaysInMonth(previousMonth.Year, 2)
            Case 4, 6, 9, 11
                monthLastIndex = 30
        End Select

        ' Estrae la data del fine del periodo
        measureAsString = ByteArrayToHexString(New Byte() {result(&H2D), _
                                                           result(&H2C), _
                                                           result(&H2B), _
                                                           result(&H2A)
                                                           })

        ' The previous-month value uses the VIF at 0x1E and the four value bytes at 0x2A to 0x2D,
        ' read in reverse.
        unitMeasure = result(&H1E) ' 30
        value = MeasureAsStringToDouble(measureAsString, unitMeasure)
        LastPeriodConsumptions.Add(New Date(previousMonth.Year, _
                                                previousMonth.Month, _
                                                monthLastIndex), _
                                                value)

        ' stTime is written only when the code is non-zero, and then from the reading date.
        m_Error_Field.ErrorCode = result(&H11)

        If (m_Error_Field.ErrorCode <> 0) Then
            m_Error_Field.stTime.Year = CInt(current_date.Year().ToString.Substring(2, 2))
            m_Error_Field.stTime.Month = current_date.Month
            m_Error_Field.stTime.Day = current_date.Day
            m_Error_Field.stTime.Hour = current_date.Hour
            m_Error_Field.stTime.Minute = current_date.Minute
            m_Error_Field.stTime.Second = current_date.Second
        End If

    End Function

    ''' <summary>
    ''' Parses the hex string as an unsigned 16-bit value and ignores the VIF; a string above FFFF
    ''' makes Convert.ToUInt16 throw OverflowException.
    ''' </summary>
    Protected Function MeasureAsStringToUShort(ByVal valueOfMeasureAsString As String, _
                                               ByVal VIFByte As MBUS_VIF_EUM) As UInt16
        Return Convert.ToUInt16(valueOfMeasureAsString, 16)
    End Function

    ''' <summary>
    ''' Scales a hex count by its VIF: volume cases move the decimal point, the MWh and kWh cases
    ''' scale each count to kWh (0.1 MWh per count becomes 100), GJ cases convert with 277.7777 kWh
    ''' per GJ, and other VIFs return the raw count.
    ''' </summary>
    Protected Function MeasureAsStringToDouble(ByVal valueOfMeasureAsString As String, _
                                               ByVal VIFByte As MBUS_VIF_EUM) As Double
        Dim value As Double = 0.0

        Select Case VIFByte
            Case MBUS_VIF_EUM.L
                ' Example: count 12345 with VIF L gives 12.345; with DL it gives 123.45 and with
                ' HL 1234.5.
                value = Convert.ToUInt64(valueOfMeasureAsString, 16) / 1000
            Case MBUS_VIF_EUM.DL
                value = Convert.ToUInt64(valueOfMeasureAsString, 16) / 100
            Case MBUS_VIF_EUM.HL
                value = Convert.ToUInt64(valueOfMeasureAsString, 16) / 10
            Case MBUS_VIF_EUM.MWH_0_001
                value = Convert.ToUInt32(valueOfMeasureAsString, 16)
            Case MBUS_VIF_EUM.MWH_0_01
                value = Convert.ToUInt32(valueOfMeasureAsString, 16) * 10
            Case MBUS_VIF_EUM.MWH_0_1
                value = Convert.ToUInt32(valueOfMeasureAsString, 16) * 100 ' viene restituito in Mwh
            Case MBUS_VIF_EUM.KWH_0_1
                value = Convert.ToUInt64(valueOfMeasureAsString, 16) * 0.1
            Case MBUS_VIF_EUM.GJ_0_1
                ' Example: count 100 with GJ_0_1 is 10 GJ and gives 100 * 277.7777 / 10 =
                ' 2777.777.
                value = Convert.ToUInt64(valueOfMeasureAsString, 16) * 277.7777 / 10
            Case MBUS_VIF_EUM.GJ_0_01
                value = Convert.ToUInt64(valueOfMeasureAsString, 16) * 277.7777 / 100
            Case MBUS_VIF_EUM.GJ_0_001
                value = Convert.ToUInt64(valueOfMeasureAsString, 16) * 277.7777 / 1000
            Case Else
                ' Covers MQ, UR and every other byte: the count is returned unscaled.
                value = Convert.ToUInt64(valueOfMeasureAsString, 16)
        End Select
        Return value
    End Function

    ''' <summary>
    ''' Reads a FAW long payload laid out at fixed offsets: an error byte at 0x0F, fifteen 7-byte
    ''' monthly records starting at 16, and, when GenerationField is 3 or more, a reading date and
    ''' current value after them.
    ''' </summary>
    Public Function ExtractLastFifteenMonthsFromFAWLongTelegram( _
        ByRef result() As Byte, _
        ByVal verbose As Boolean, _
        ByRef LastPeriodConsumptions As SortedList(Of Date, Double)) As READ_MEASURE_RESULT

        Try

            ' Estrae informazioni su errori!
            m_Error_Field.ErrorCode = result(&HF)

            ' Until a reading date is found, stTime is stamped with the clock time; it is
            ' overwritten below for generation 3 or more.
            If (m_Error_Field.ErrorCode <> 0) Then
                m_Error_Field.stTime.Year = CInt(Now.Year().ToString.Substring(2, 2))
                m_Error_Field.stTime.Month = Now.Month
                m_Error_Field.stTime.Day = Now.Day
                m_Error_Field.stTime.Hour = Now.Hour
                m_Error_Field.stTime.Minute = Now.Minute
                m_Error_Field.stTime.Second = Now.Second
            End If

            Dim periodLabel As Date
            Dim currentMonth_periodLabel As Date = Today

            ' Estrae la data di lettura
            If (GenerationField >= 3) Then

                ' 0x79 (121) is where the fifteen 7-byte monthly records end, 16 + 15 * 7 = 121,
                ' the same index the loop below leaves in startingRawMonthlyMeasures.
                Dim index As Integer = &H79


                Dim readingDate As Date = GetCurrentDateTime(New Byte() {0, _
                                                                          result(index), _
                                                                          result(index + 1), _
                                                                          result(index + 2), _
                                                                          result(index + 3), _
                                                                          result(index + 4), _
                                                                          result(index + 5)})
                ' Without its 04 6D marker no date is found, and the months count back from today.
                If readingDate <> Nothing Then currentMonth_periodLabel = readingDate

            End If


            Dim valueOfMeasureAsString As String
            Dim valueOfMeasure As Double
            Dim startingRawMonthlyMeasures As Integer = 16
            Dim unitMeasure As MBUS_VIF_EUM

            ' Each pass labels one month back from the reading date with that month's last day: a
            ' reading on 2024-03-10 gives 2024-02-29 for i = 1 and 2022-12-31 for i = 15.
            For i As Int32 = 1 To NUMBER_of_END_MONTHS ' 1 To 15
                ' Calcola la label del mese
                Dim periodLabelMonth As Integer = currentMonth_periodLabel.AddMonths(-i).Month
                Dim periodLabelYear As Integer = currentMonth_periodLabel.AddMonths(-i).Year
                Dim monthLastIndex As Integer = 1
                Select Case periodLabelMonth
                    Case 1, 3, 5, 7, 8, 10, 12
                        monthLastIndex = 31
                    Case 2
                        monthLastIndex = Date.DaysInMonth(periodLabelYear, 2)
                    Case 4, 6, 9, 11
                        monthLastIndex = 30
                End Select

                periodLabel = New Date(periodLabelYear, periodLabelMonth, monthLastIndex)

                ' Each monthly record is 7 bytes: two skipped header bytes, the VIF, then four
                ' value bytes. For i = 1 the VIF is at 18 and the value at 19 to 22, leaving the
                ' pointer at 23.
                startingRawMonthlyMeasures += 2
                ' Estrapola l'unita di misura
                unitMeasure = result(startingRawMonthlyMeasures)

                ' Estrae le informazioni relative alla misura totale
                startingRawMonthlyMeasures += 1
                Dim endMonthUnitMeasureStartingPosition As Integer = startingRawMonthlyMeasures
                startingRawMonthlyMeasures += 1
                Dim endMonthUnitMeasureEndingPosition As Integer = startingRawMonthlyMeasures
                startingRawMonthlyMeasures += 1
                Dim beginMonthUnitMeasureEndingPosition As Integer = startingRawMonthlyMeasures
                startingRawMonthlyMeasures += 1
                Dim beginMonthUnitMeasureStartingPosition As Integer = startingRawMonthlyMeasures
                startingRawMonthlyMeasures += 1

                ' The four positions are combined from the last byte to the first, so a
                ' little-endian 10 27 00 00 reads as "00002710".
                valueOfMeasureAsString = ByteArrayToHexString(New Byte() {result(beginMonthUnitMeasureStartingPosition), _
                                                                          result(beginMonthUnitMeasureEndingPosition), _
                                                                          result(endMonthUnitMeasureEndingPosition), _
                                                                          result(endMonthUnitMeasureStartingPosition)
                                                                         })
                valueOfMeasure = MeasureAsStringToDouble(valueOfMeasureAsString, unitMeasure)
                ' Labels are distinct month ends, so Add meets no duplicate key here; any
                ' exception ends the method with EXCEPTION and the caller clears the list.
                LastPeriodConsumptions.Add(periodLabel, valueOfMeasure)
            Next

            ' Re-reads the date at the pointer, which is 0x79 again, into m_FawCurrentReadingDate;
            ' the current-value record is then expected 6 bytes later, at 127.
            If (GenerationField >= 3) Then

                ' Estrae la data del fine del periodo prendendo dall'ultimo mese estratto
                m_FawCurrentReadingDate = GetCurrentDateTime(New Byte() {0, result(startingRawMonthlyMeasures), _
                                                                        result(startingRawMonthlyMeasures + 1), _
                                                                        result(startingRawMonthlyMeasures + 2), _
                                                                        result(startingRawMonthlyMeasures + 3), _
                                                                        result(startingRawMonthlyMeasures + 4), _
                                                                        result(startingRawMonthlyMeasures + 5)})

                startingRawMonthlyMeasures += 6

                ' Estrapola l'unita di misura
                If (result(startingRawMonthlyMeasures) = &H4) Then

                    ' In this layout the VIF is at 128 and the value at 129 to 132; the entry is
                    ' keyed by the reading date, so it sorts after all fifteen month ends.
                    startingRawMonthlyMeasures += 1
                    unitMeasure = result(startingRawMonthlyMeasures)

                    valueOfMeasureAsString = ByteArrayToHexString(New Byte() {result(startingRawMonthlyMeasures + 4), _
                                                                                  result(startingRawMonthlyMeasures + 3), _
                                                                                  result(startingRawMonthlyMeasures + 2), _
                                                                                  result(startingRawMonthlyMeasures + 1)})

                    valueOfMeasure = MeasureAsStringToDouble(valueOfMeasureAsString, unitMeasure)
                    LastPeriodConsumptions.Add(m_FawCurrentReadingDate, valueOfMeasure)

                End If

                ' Replaces the clock-time stamp set at the start with the reading date, whose time
                ' part is 0.
                If m_Error_Field.ErrorCode <> 0 Then
                    m_Error_Field.stTime.Year = CInt(m_FawCurrentReadingDate.Year().ToString.Substring(2, 2))
                    m_Error_Field.stTime.Month = m_FawCurrentReadingDate.Month
                    m_Error_Field.stTime.Day = m_FawCurrentReadingDate.Day
                    m_Error_Field.stTime.Hour = m_FawCurrentReadingDate.Hour
                    m_Error_Field.stTime.Minute = m_FawCurrentReadingDate.Minute
                    m_Error_Field.stTime.Second = m_FawCurrentReadingDate.Second
                End If

            End If

            Return READ_MEASURE_RESULT.OK

        Catch ex As Exception
            Return READ_MEASURE_RESULT.EXCEPTION
        End Try

    End Function

    ''' <summary>
    ''' Decodes a date from three layouts chosen by array shape: 2 bytes as a packed date, 4 bytes
    ''' as a packed date and time, and otherwise an array whose bytes 1 and 2 are 04 6D (callers
    ''' pass a leading 0 plus six telegram bytes). An invalid day or month makes the Date
    ''' constructor throw.
    ''' </summary>
    Protected Function GetCurrentDateTime(ByRef dateBytes() As Byte) As Date

        Dim Day As UInt16
        Dim YearPart1, YearPart2, YearPart3 As UInt16
        Dim minutes As Integer
        Dim hours As Integer
        Dim month As Integer
        Dim packedDateTime As UInt32
        Dim seconds As Integer
        Dim yearSince2000 As Integer
        Dim monthOfYear As Integer
        Dim dayOfMonth As Integer

        If (dateBytes.Length = 2) Then ' Mbus DMS

            'd, 2 byte (Type G), calibration date: Day
            Day = dateBytes(0) And 31
            'm, 2 byte (Type G), calibration date: Month
            month = dateBytes(1) And 15
            'y, 2 byte (Type G), calibration date: Year
            YearPart1 = dateBytes(0) And 224
            ' Example: bytes 0F 36 give day 15 and month 6; the year is bits 000 from byte 0 or'ed
            ' with (0x30 >> 1) = 24 from byte 1, so the date is 2024-06-15.
            YearPart1 >>= 5
            YearPart2 = dateBytes(1) And 240
            YearPart2 >>= 1
            YearPart3 = YearPart2 Or YearPart1

            Return New Date(2000 + YearPart3, month, Day)

        End If

        ' The four bytes form a big-endian 32-bit word with the year in bits 26-31, month 22-25,
        ' day 17-21, hour 12-16, minutes 6-11 and seconds 0-5. Example: 60 DE A7 80 decodes to
        ' 2024-03-15 10:30:00.
        If (dateBytes.Length = 4) Then ' M-BUS FAW

            'unsigned int year:6, month:4, day:5, hour:5, minutes:6, seconds:6;
            packedDateTime = dateBytes(0)
            packedDateTime <<= &H8
            packedDateTime = packedDateTime Or dateBytes(1)
            packedDateTime <<= &H8
            packedDateTime = packedDateTime Or dateBytes(2)
            packedDateTime <<= &H8
            packedDateTime = packedDateTime Or dateBytes(3)

            yearSince2000 = CType(packedDateTime >> &H1A, Integer)
            monthOfYear = CType(packedDateTime >> &H16, Integer)
            monthOfYear = monthOfYear And 15
            dayOfMonth = CType(packedDateTime >> &H11, Integer)
            dayOfMonth = dayOfMonth And 31
            hours = CType(packedDateTime >> &HC, Integer)
            hours = hours And 31
            minutes = CType(packedDateTime >> 6, Integer)
            minutes = minutes And 63
            seconds = CType(packedDateTime And &H3F, Int32)
            Return New Date(2000 + yearSince2000, monthOfYear, dayOfMonth, hours, minutes, seconds)

        End If

        ' The day comes from the low 5 bits of the third data byte and the month from the low 4
        ' bits of the fourth; the hour and minute bytes are not used, so the result always has a
        ' zero time of day.
        If (dateBytes(1) = &H4 And dateBytes(2) = &H6D) Then

            Dim date0 As Date = Date.MinValue
            'd, 1 byte (Type G), calibration date: Day
            Dim calibrationDay As Integer = dateBytes(5) And 31
            'm, 1 byte (Type G), calibration date: Month
            Dim calibrationMonth As Integer = dateBytes(6) And 15
            'y, 1 byte (Type G), calibration date: Year
            Dim year1 As Integer = CType((dateBytes(4) And 96) / 32, Integer)
            Dim year2 As Integer = CType((dateBytes(5) And 224) / 31, Integer)
            Dim year3 As Integer = CType((dateBytes(6) And 240) / 16, Integer)
            Dim year0 As Integer = 1900 + year1 * 100 + year3 * 8 + year2

            Return New Date(year0, calibrationMonth, calibrationDay)

        End If

        ' Date.MinValue equals Nothing for a Date, which is what callers compare against.
        Return Date.MinValue

    End Function

#End Region

#Region " Metodi Privati "

    ''' <summary>
    ''' SS RR S3 block values set by the constructor; m_SS_RR_S3_Type stays 0 when no block was
    ''' found, and Variant and Version are only stored.
    ''' </summary>
    Private m_SS_RR_S3_Type As Byte = 0
    Private m_SS_RR_S3_Variant As Byte
    Private m_SS_RR_S3_Version As Byte
    Private m_SS_RR_S3_TelegramTypology As SS_RR_S3_TELEGRAM_TYPOLOGY
    Private m_SS_RR_S3_TotalAmountOfTelegrams As Integer

    ' Legge le misurazioni dell'acqua calda corrente (funzino solo gli echidna, gli altri fanno solo congelamento mensile)
    Private Function ExtractLastFifteenMonthsFromSS2HotMeterLongTelegram(ByRef result() As Byte, _
                ByRef LastPeriodConsumptions As SortedList(Of Date, CMaddalenaSS2Measures)) As READ_MEASURE_RESULT

        ' Reads an SS2 long payload into dated entries: first the current energy (and, for heat
        ' data, the error and volume records), then a loop of monthly records, each labelled with
        ' one more previous month end. A mismatch in the expected record bytes returns EXCEPTION,
        ' and the entries added so far stay in the list.
        Try

            ' Estrae la data del fine del periodo prendendo dall'ultimo mese estratto
            Dim idx As Integer = 8
            Dim valueOfMeasureAsString As String
            Dim unitMeasure As MBUS_VIF_EUM

            Dim periodLabel As Date, currentMeasures As CMaddalenaSS2Measures, value As Double

            ' Status low bits 01 mean no date record: the clock time is used and parsing starts at
            ' index 2; otherwise the date record at 2 to 7 must be present and parsing starts at
            ' 8.
            If ((m_Status And &H3) = 1) Then
                periodLabel = Now
                idx = 2
            Else
                periodLabel = GetCurrentDateTime(New Byte() {0, result(2), _
                                                             result(3), result(4), _
                                                             result(5), result(6), _
                                                             result(7)})
                ' A missing date record makes the whole parse fail before any entry is added.
                If periodLabel = Nothing Then
                    Return READ_MEASURE_RESULT.EXCEPTION
                End If
            End If

            ' Type 0 is the plain SS2 layout; type 5 is the SS RR S3 layout found by the
            ' constructor.
            If m_SS_RR_S3_Type = 0 Then

                ' verifica che sia presente il vif
                If (result(idx) <> &H4) Then
                    Return READ_MEASURE_RESULT.EXCEPTION
                End If

                idx += 1
                value = 0
                ' An 0xFB byte is an extension VIF; it is skipped and the following byte is taken
                ' as the VIF.
                If (result(idx) <> &HFB) Then
                    unitMeasure = result(idx)
                Else
                    idx += 1
                    unitMeasure = result(idx)
                End If

                valueOfMeasureAsString = ByteArrayToHexString(New Byte() {result(idx + 4), _
                                                       result(idx + 3), _
                                                       result(idx + 2), _
                                                       result(idx + 1)})

                value = MeasureAsStringToDouble(valueOfMeasureAsString, unitMeasure)

                currentMeasures = New CMaddalenaSS2Measures
                ' Status low bits 00 store heat energy and 01 cold energy; with 10 or 11 the entry
                ' is added with both at 0.
                If (m_Status And &H3) = 0 Then
                    currentMeasures.HeatEnergy = value
                ElseIf (m_Status And &H3) = 1 Then
                    currentMeasures.ColdEnergy = value
                End If
                ' The current entry is added before the heat-only records are checked, so it stays
                ' in the list even if a later check returns EXCEPTION.
                LastPeriodConsumptions.Add(periodLabel, currentMeasures)

                idx += 5

                ' Only heat data (status bits 00) carries the error record and the total volume
                ' before the monthly records.
                If ((m_Status And &H3) = 0) Then

                    ' Verifico che ci sia l'errore
                    If (result(idx) <> &H1) Then
                        Return READ_MEASURE_RESULT.EXCEPTION
                    Else
                        idx += 1
                        ' The error record must be 01 FD 17 plus one byte; otherwise the parse
                        ' stops with EXCEPTION.
                        If result(idx) = &HFD And result(idx + 1) = &H17 Then
                            idx += 2
                            m_Error_Field.ErrorCode = result(idx)
                            If (m_Error_Field.ErrorCode <> 0) Then
                                m_Error_Field.stTime.Year = CByte(periodLabel.Year - 2000)
                                m_Error_Field.stTime.Month = periodLabel.Month
                                m_Error_Field.stTime.Day = periodLabel.Day
                                m_Error_Field.stTime.Hour = periodLabel.Hour
                                m_Error_Field.stTime.Minute = periodLabel.Minute
                                m_Error_Field.stTime.Second = periodLabel.Second
                            End If
                            idx += 1
                        Else
                            Return READ_MEASURE_RESULT.EXCEPTION
                        End If
                    End If

                    ' verifica che sia presente il vif
                    If (result(idx) <> &H4) Then
                        Return READ_MEASURE_RESULT.EXCEPTION
                    End If

                    idx += 1

                    ' With a plain VIF the volume is read into m_TotalVolume; with 0xFB the record
                    ' is skipped by 6 bytes (extension byte, VIF and value) without being read.
                    If (result(idx) <> &HFB) Then ' VIF
                        unitMeasure = result(idx)

                        valueOfMeasureAsString = ByteArrayToHexString(New Byte() {result(idx + 4), _
                                                              result(idx + 3), _
                                                              result(idx + 2), _
                                                              result(idx + 1)})

                        m_TotalVolume = MeasureAsStringToDouble(valueOfMeasureAsString, unitMeasure)
                        idx += 5
                    Else
                        idx += 6
                    End If

                End If

                ' Ciclo sui mesi
                Do While idx < result.Length - 1

                    ' GetEndMonth returns 0 for an unknown header, which ends the loop; otherwise
                    ' the number only decides whether the header is one byte (DIF 0x44) or two.
                    Dim endMonth As Integer = GetEndMonth(result(idx), result(idx + 1))

                    If endMonth = 0 Then
                        Exit Do
                    End If

                    If endMonth = 1 Then
                        idx += 1
                    Else
                        idx += 2
                    End If

                    If (result(idx) <> &HFB) Then ' NON VENGONO CONSIDERATI GLI 8 BIT DI EXTRA_CODIFICA
                        unitMeasure = result(idx)
                    Else
                        idx += 1
                        unitMeasure = result(idx)
                    End If

                    valueOfMeasureAsString = ByteArrayToHexString(New Byte() {result(idx + 4), _
                                                                              result(idx + 3), _
                                                                              result(idx + 2), _
                                                                              result(idx + 1)})

                    value = MeasureAsStringToDouble(valueOfMeasureAsString, unitMeasure)

                    Dim monthMeasures As CMaddalenaSS2Measures
                    monthMeasures = New CMaddalenaSS2Measures

                    ' Subtracting the day count moves to the last day of the previous month:
                    ' 2024-03-10 gives 2024-02-29, then 2024-01-31 on the next record.
                    periodLabel = periodLabel.AddDays(-periodLabel.Day)

                    ' Any status other than 00 is stored as cold energy here.
                    If (m_Status And &H3) = 0 Then
                        monthMeasures.HeatEnergy = value
                    Else
                        monthMeasures.ColdEnergy = value
                    End If

                    LastPeriodConsumptions.Add(periodLabel, monthMeasures)

                    ' Moves past the VIF and the four value bytes to the next record header.
                    idx += 5

                Loop

            ElseIf (m_SS_RR_S3_Type = 5) Then


                ' leggo il br che altrimenti non lo facciamo più
                If (m_SS_RR_S3_TelegramTypology = SS_RR_S3_TELEGRAM_TYPOLOGY.HEAT And Not result(idx) = &H4) _
                            OrElse (m_SS_RR_S3_TelegramTypology = SS_RR_S3_TELEGRAM_TYPOLOGY.COLD And Not result(idx) = &H84) Then
                    ' Heat telegrams must start the record with DIF 04 and cold telegrams with 84;
                    ' a cold header is one byte longer, hence the extra step below.
                    Return READ_MEASURE_RESULT.EXCEPTION
                End If

                idx += 1

                If (m_SS_RR_S3_TelegramTypology = SS_RR_S3_TELEGRAM_TYPOLOGY.COLD) Then
                    idx += 1
                End If

                value = 0

                If (result(idx) <> &HFB) Then ' NON VENGONO CONSIDERATI GLI 8 BIT DI EXTRA_CODIFICA

                    unitMeasure = result(idx)
                Else

                    idx += 1
                    unitMeasure = result(idx)

                End If

                valueOfMeasureAsString = ByteArrayToHexString(New Byte() {result(idx + 4), _
                                                                          result(idx + 3), _
                                                                          result(idx + 2), _
                                                                          result(idx + 1)})

                value = MeasureAsStringToDouble(valueOfMeasureAsString, unitMeasure)

                Dim objSS3_meas As CMaddalenaSS2Measures = Nothing
                objSS3_meas = New CMaddalenaSS2Measures

                If (m_SS_RR_S3_TelegramTypology = SS_RR_S3_TELEGRAM_TYPOLOGY.HEAT) Then

                    objSS3_meas.HeatEnergy = value

                ElseIf (m_SS_RR_S3_TelegramTypology = SS_RR_S3_TELEGRAM_TYPOLOGY.COLD) Then
                    objSS3_meas.ColdEnergy = value
                End If

                If (Not objSS3_meas Is Nothing) Then
                    LastPeriodConsumptions.Add(periodLabel, objSS3_meas)
                End If

                ' Verifico che sia presente il volume totale
                If (m_SS_RR_S3_TelegramTypology = SS_RR_S3_TELEGRAM_TYPOLOGY.HEAT) Then

                    ' Steps past the heat value (5 bytes), then skips the next 6-byte record
                    ' unread before looking for the error record.
                    idx += 5

                    ' verifica che sia presente il VIF

                    idx += 6

                    ' The constructor set m_Status to 0 for this layout, so heat telegrams always
                    ' go through the error check.
                    If (m_Status And &H3) = 0 Then

                        ' Verifico che ci sia l'errore
                        If (result(idx) <> &H1) Then
                            Return READ_MEASURE_RESULT.EXCEPTION
                        Else
                            idx += 1
                            If result(idx) = &HFD And result(idx + 1) = &H17 Then
                                idx += 2
                                m_Error_Field.ErrorCode = result(idx)
                                If (m_Error_Field.ErrorCode <> 0) Then
                                    m_Error_Field.stTime.Year = CByte(periodLabel.Year - 2000)
                                    m_Error_Field.stTime.Month = periodLabel.Month
                                    m_Error_Field.stTime.Day = periodLabel.Day
                                    m_Error_Field.stTime.Hour = periodLabel.Hour
                                    m_Error_Field.stTime.Minute = periodLabel.Minute
                                    m_Error_Field.stTime.Second = periodLabel.Second
                                End If
                                idx += 1
                            Else
                                Return READ_MEASURE_RESULT.EXCEPTION
                            End If
                        End If

                    End If

                End If


                ' Iniziamo il ciclo sui mesi (il flusso riprende quello dell'ss2)
                If (m_SS_RR_S3_TelegramTypology = SS_RR_S3_TELEGRAM_TYPOLOGY.HEAT) Then

                    ' Qui salta gli ultimi record gli ultimi due byte del precedente vidb e i primi 8 byte che sono sempre gli stessi: 04 6D DC 2A 12 88 0A 06
                    idx = 34

                ElseIf (m_SS_RR_S3_TelegramTypology = SS_RR_S3_TELEGRAM_TYPOLOGY.COLD) Then

                    ' Cold telegrams restart at fixed index 26, as heat ones restart at 34.
                    idx = 26

                End If

                ' mesure_index caps the loop at 15 monthly records.
                Dim mesure_index As Integer = 0
                Do While idx < result.Length

                    ' GetEndMonthSS3 gives 0 for an unknown header, which stops the loop; every
                    ' header here is taken as two bytes.
                    Dim endMonth As Integer = GetEndMonthSS3(result(idx), result(idx + 1))

                    mesure_index += 1
                    If endMonth = 0 Or mesure_index > 15 Then
                        Exit Do
                    End If
                    idx += 2

                    If (result(idx) <> &HFB) Then ' NON VENGONO CONSIDERATI GLI 8 BIT DI EXTRA_CODIFICA

                        unitMeasure = result(idx)
                    Else

                        idx += 1
                        unitMeasure = result(idx)

                    End If

                    valueOfMeasureAsString = ByteArrayToHexString(New Byte() {result(idx + 4), _
                                                                              result(idx + 3), _
                                                                              result(idx + 2), _
                                                                              result(idx + 1)})

                    value = MeasureAsStringToDouble(valueOfMeasureAsString, unitMeasure)

                    Dim objSS3_measures As CMaddalenaSS2Measures = Nothing
                    objSS3_measures = New CMaddalenaSS2Measures

                    ' Same month-end step as the SS2 loop: each record is labelled one month
                    ' earlier than the one before it.
                    periodLabel = periodLabel.AddDays(-periodLabel.Day)

                    If (m_SS_RR_S3_TelegramTypology = SS_RR_S3_TELEGRAM_TYPOLOGY.HEAT) Then
                        objSS3_measures.HeatEnergy = value
                    ElseIf (m_SS_RR_S3_TelegramTypology = SS_RR_S3_TELEGRAM_TYPOLOGY.COLD) Then
                        objSS3_measures.ColdEnergy = value
                    End If

                    If (Not objSS3_measures Is Nothing) Then
                        LastPeriodConsumptions.Add(periodLabel, objSS3_measures)
                    End If

                    idx += 5

                Loop

            End If

            Return READ_MEASURE_RESULT.OK
        Catch ex As Exception
            Return READ_MEASURE_RESULT.EXCEPTION
        End Try

    End Function

    ''' <summary>
    ''' Maps a monthly record header to its month number: 0x44 is month 1, and a second byte n (1 to
    ''' 7) gives 2n after 0x84 or 2n + 1 after 0xC4, so 84 03 is 6 and C4 03 is 7. Anything else
    ''' gives 0.
    ''' </summary>
    Private Function GetEndMonth(ByVal DIF1 As Byte, ByVal DIF2 As Byte) As Integer

        If (DIF1 = &H44) Then ' primo dif del mese corrente
            Return 1
        ElseIf (DIF1 = &H84) Then
            Select Case DIF2
                Case &H1
                    Return 2
                Case &H2
                    Return 4
                Case &H3
                    Return 6
                Case &H4
                    Return 8
                Case &H5
                    Return 10
                Case &H6
                    Return 12
                Case &H7
                    Return 14
            End Select
        ElseIf (DIF1 = &HC4) Then
            Select Case DIF2
                Case &H1
                    Return 3
                Case &H2
                    Return 5
                Case &H3
                    Return 7
                Case &H4
                    Return 9
                Case &H5
                    Return 11
                Case &H6
                    Return 13
                Case &H7
                    Return NUMBER_of_END_MONTHS ' 15
            End Select
        End If

        ' Also reached for 0x84 or 0xC4 with a second byte outside 1 to 7.
        Return 0

    End Function

    ''' <summary>
    ''' Like GetEndMonth, but for 0x84 and 0xC4 it returns the second byte unchanged, so a second
    ''' byte of 0 also gives 0 and ends the loop.
    ''' </summary>
    Private Function GetEndMonthSS3(ByVal DIF1 As Byte, ByVal DIF2 As Byte) As Integer
        If (DIF1 = &H44) Then ' primo dif del mese corrente
            Return 1
        ElseIf (DIF1 = &H84 Or DIF1 = &HC4) Then
            Return DIF2
        End If

        Return 0

    End Function

#End Region

End Class
