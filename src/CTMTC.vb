Imports ObriNix.CInterfaces
Imports SEUTILS
Imports System.Windows.Forms

''' <summary>
''' This class builds and unpacks TC and TM frames. Every frame built here draws from a single
''' shared sequence counter.
''' </summary>
Public Class CTMTC

#Region "CLASS TYPES"

#Region "ENUM"
    Public Enum e_APID_TYPE As Byte
        WSL = &H0
        CONC = &H1
        RTU = &H2
        REPEATER = &H3
    End Enum

    <Serializable()> Public Enum e_MEMMAP_TYPE As Byte
        INFO_TABLE = &H1
        CONFIG_TABLE = &H2
        DATA_TABLE = &H3
    End Enum

    <Serializable()> Public Enum e_MEMMAP_ACTION As Byte
        MEMMAP_READ = &H1
        MEMMAP_WRITE = &H2
        MEMMAP_ERASE = &H3
    End Enum

    Public Enum e_TMTC_COMMAND_ID As Byte
        UNKNOWN = &H0
        TC = &H8
        TC_INIT = &H9
        TC_END = &HA
        TC_MIDDLE = &HB
        TM = &HC
        TM_INIT = &HD
        TM_END = &HE
        TM_MIDDLE = &HF

        ''' <summary>
        ''' These two IDs are tested against byte 1 of a packet, not byte 0.
        ''' </summary>
        TM_MBUS_COMPLETE = &H44
        TM_MBUS_COMPLETE_2 = &H46
        TM_LOST_ACTIONS = &H10

    End Enum

    ''' <summary>
    ''' The members after OK take implicit values 1 to 13. Inserting a member shifts every code
    ''' after it; GENERIC_ERROR stays fixed at 99.
    ''' </summary>
    Public Enum e_TMTC_ERRORCODES As UShort
        OK = 0
        TMTC_BAD_POINTER
        TMTC_BAD_CRC
        TMTC_BAD_LENGHT
        TMTC_CANNOT_CREATE_TC
        TMTC_CANNOT_SEND_TC
        TMTC_SEND_TC_FAILED
        TMTC_TM_NOT_RECEIVED
        TMTC_DATA_PACKETSIZE_ERROR
        TMTC_INVALID_TMTC_CHANNEL_PORT
        TMTC_RECEIVED_BAD_TM_RESPONSE
        NO_ACTIVE_CONNECTIONS
        TMTC_BAD_TYPE_SUBTYPE
        TMTC_INVALID_ID
        GENERIC_ERROR = 99
    End Enum

    Public Enum t_TMTC_TC_TypeSubType As Byte
        TC_TYPE_10_PASSWORD = &H10
        TC_TYPE_11_ACK = &H11
        TC_TYPE_12_NACK = &H12
        TC_TYPE_13_GET_PROD_INFO = &H13

        TC_TYPE_19_ERASE_FLASH = &H19

        TC_TYPE_1C_WAKEUP_FROM_WOR = &H1C
        TC_TYPE_1D_PRODUCTION_TEST = &H1D
        TC_TYPE_1E_GO_MAIN = &H1E
        TC_TYPE_1F_EXIT_MAINT = &H1F

        ' CSE_iREMOTE DONT OVERLAP WITH THE FOLLOWING SECTION

        'TC 10_1
        TC_TYPE_50_READ_MEASURE_STATUS = &H50
        TC_TYPE_51_READ_STATUS_MESSAGE = &H51
        TC_TYPE_52_READ_MEASURE_YEAR_MONTHY = &H52
        TC_TYPE_53_READ_MEASURE_DAY = &H53
        TC_TYPE_54_WRITE_PERIOD_DAY = &H54
        TC_TYPE_55_WRITE_MEASURE_DAY = &H55

        TC_READ_FAILURES_5_6 = &H56

        TC_ERASE_6_0 = &H60
        TC_WRITE_RTU_DATA_6_1 = &H61
        TC_READ_RTU_DATA_6_2 = &H62
        TC_ONE_SHOT_READ_6_3 = &H63
        TC_SELECT_FILE_TO_DOWNLOAD_6_4 = &H64
        TC_DOWNLOAD_FILE_6_5 = &H65

        TC_WRITE_CONFIG_13_1 = &HD1
        TC_READ_CONFIG_13_2 = &HD2
        TC_UPDATE_KT_INPUT_13_3 = &HD3

        TC_SET_TIME_10_10 = &HAA

        'TC 15_3
        TC_SEND_NOTIFICATION_15_1 = &HF1
        TC_FORCE_STATUS_15_2 = &HF2
        TC_MEMMAP_15_3 = &HF3
        TC_MODEDISCOVERY_15_4 = &HF4
        TC_BRIDGE_COMMAND_15_6 = &HF6
        TC_SET_ROUTE_ENTRY_15_7 = &HF7
        TC_TYPSUB_GET_SYSTIME_15_8 = &HF8
        TC_SET_ACCESS_LEVEL_15_9 = &HF9


        ''' <summary>
        ''' Both names have the value &amp;HFE, so a value converted back to this enum cannot tell
        ''' which of the two was meant.
        ''' </summary>
        TC_TYPE_BTL_15_4 = &HFE
        TC_GOTO_BOOTLOADER_15_14 = &HFE


        TC_TYPE_51B_READ_STATUS_MESSAGE = &H59

    End Enum

    <Serializable()> Public Structure t_RTU_Raw_Data
        Public InfoTable() As Byte
        Public ConfigTable() As Byte
        Public DataTable() As Byte
    End Structure

    <Serializable()> Public Structure t_TMTC_DailyMeasureMsg

        'month 1...12
        Public mese As Byte
        'each element of this array stores measure for that day, ex element 0 -> day 1, element 1 -> day 2...elemento 30 -> day 31.
        Public measuresDay() As Integer

    End Structure


    Public Enum t_TMTC_TC15_7_Action As Byte

        TC15_7_PRECURSOR_ADD = &H1
        TC15_7_PRECURSOR_REMOVE = &H2
        TC15_7_EEPROM_ADD = &H3
        TC15_7_EEPROM_REMOVE = &H4

    End Enum

    Public Enum t_TMTC_TM_TypeSubType As Byte
        TM_TYPE_11_ACK = &H11
        TM_TYPE_12_NACK = &H12
        TM_TYPE_13_SEND_PROD_INFO = &H13
        TM_TYPE_1D_PRODUCTION_TEST = &H1D

        TM_TYPE_50_READ_MEASURE_STATUS = &H50
        TM_TYPE_51_STATUS_MESSAGE = &H51
        TM_TYPE_52_READ_MEASURE = &H52
        TM_TYPE_53_READ_MEASURE_DAY = &H53
        TM_TYPE_56_READ_FAILURES = &H56

        TM_TYPE_60_ERASE = &H60
        TM_TYPE_61_WRITE_RTUS = &H61
        TM_TYPE_62_READ_RTUS = &H62
        TM_TYPE_63_ONE_SHOT_READ = &H63
        TM_TYPE_64_FILE_TO_DOWNLOAD = &H64
        TM_TYPE_65_DOWNLOAD_FILE = &H65

        TM_DELTA_TIME_10_10 = &HAA

        TM_TYPE_READ_MEASURE_13_2 = &HD2
        TM_UPDATE_KT_INPUT_13_3 = &HD3

        ' Send notification to concerator TM 15_3
        TM_SEND_NOTIFICATION_15_1 = &HF1

        TM_MEMMAP_15_3 = &HF3

        ' Bridge command 15_6
        TM_BRIDGE_COMMAND_15_6 = &HF6

        TM_TYPE_BTL_15_4 = &HFE

        TM_MBUS_TYPE_READ_MEASURE = &H44
        TM_MBUS_TYPE_READ_MEASURE_2 = &H46

        ''' <summary>
        ''' This shares &amp;H60 with TM_TYPE_60_ERASE.
        ''' </summary>
        TM_TYPE_60_READ_UNPARA = &H60

    End Enum


    ''' <summary>
    ''' Struttura dati contentente il messaggio TM 60 del tipo di telemetria
    ''' </summary>
    ''' <remarks>Struttura sviluppata per il RTU</remarks>
    ''' <history>- </history>

    Public Structure t_TMTC_TM_60

        Dim SerialNUmber() As Char
        Public SN As String
        Public u8DeviceFamily As UShort
        Public u8DeviceType As UShort
        Public u8DeviceModel As UShort
        Public u8FirmwareVersion As UShort
        Public u8FirmwareRelease As UShort
        Public u8FirmwarePatch As UShort
        Public u8BoardVersion As UShort
        Public RX_RSSI As Integer
        Public u16HeatConsumption As UShort
        Public u8BatteryResidual As UShort
        Public u16BatteryBudget As UShort
        Public u16NumberOfWakeUpFromWOR As UShort
        Public u16NumberOfInvalidWakeUpFromWOR As UShort
        Public u8NumberOfReset As UShort
        Public u8DigIN As UShort
        Public u8ApplicationState As UShort
        Public u16IBIT As UShort
        Public u16CBIT As UShort
        Public t_ST_DB_FAILURE As CDevice.t_FAILURE
        Public u16AmbientTemp As UShort
        Public u16RadiatorTemp As UShort
    End Structure

    Public Structure t_TMTC_TC_15_6_pkt
        Public stChannelInfo As t_TMTC15_6_Channel
        Public u16TimeoutMS As UShort
        Public u16DestNodeID As UShort
        Public SendType As Byte
        Public u8PayloadLen As Byte
        Public au8Payload() As Byte
    End Structure


    Public Structure t_TMTC_TC_15_1_pkt
        Public EventType As Byte
        Public u16NodeID As UShort
        Public u16SubNodeID As UShort
        Public u16FailureCode As UShort
        Public stFailureDate As Date
        Public u8NumOfRetry As Byte
    End Structure

    Public Structure t_TMTC15_6_Channel
        Public u16XbeeAddr16 As UShort
        Public au8XbeeAddr64 As ULong
        Public u8Port As t_INTERFACE_PORT
        Public u8Mode As t_INTERFACE_MODE
    End Structure

#End Region
    ''' <summary>
    ''' TC_HEADERSIZE is bytes 0 to 8 plus the checksum; TM_HEADERSIZE is bytes 0 to 17 plus the
    ''' checksum. The payload offsets 9 and 18 used below depend on these values.
    ''' </summary>
    Public Const TC_HEADERSIZE As Byte = &HA
    Public Const TM_HEADERSIZE As Byte = 19

    Private Shared m_TMTC_GlobalSeqCounter As UShort = 0

    ''' <summary>
    ''' Struttura dati di utilita x comporre le informazioni contenute nella testata di ogni Telemetria
    ''' </summary>
    ''' <remarks></remarks>
    Public Structure t_TM_HEADER_INFO
        ''' <summary>
        ''' GetTelemetryInfo leaves u16SrcSeqCntr untouched, so it keeps whatever value the caller
        ''' had.
        ''' </summary>
        Public u8PktId As Byte
        Public u16SeqCntr As UShort
        Public u16SrcSeqCntr As UShort
        Public u8PktLen As Byte
        Public u16SrcNodeId As UShort
        Public u16DestNodeId As UShort
        Public u8TmType As Byte
    End Structure


#End Region

#Region "INTERFACE METHODS AND FUNCTIONS"

    ''' <summary>
    ''' Recupera i byte con l'indirizzo
    ''' nuovo metodo 04/06/2019
    ''' </summary>
    ''' <param name="u16NodeID"></param>
    ''' <returns></returns>
    ''' 
    Public Function GetAPIDType(ByVal u16NodeID As UShort) As CTMTC.e_APID_TYPE
        ''''''''' FORMATO dell'Address '''''''''''''''
        'Version (3 bit): The TSL shall be set to '000'
        'Type (1 bit): The TSL shall be set to '1' to indicate a telecommand packet
        'Sec Header flag (1 bit): The TSL shall be set to '1' as the packet contains secondary header
        'APID Category (2 bit): See Table A.8
        'Node ID (12 bit): see clause A.2.2.2

        Dim cat As UShort = (u16NodeID And &H1800) >> 11

        ' Bits 11 and 12 of the node ID select the category, so cat is always 0 to 3. For example,
        ' &H1005 And &H1800 = &H1000, and shifted right by 11 that gives 2, which is RTU.
        Select Case cat
            Case 0
                Return CTMTC.e_APID_TYPE.WSL
            Case 1
                Return CTMTC.e_APID_TYPE.CONC
            Case 2
                Return CTMTC.e_APID_TYPE.RTU
            Case 3
                Return CTMTC.e_APID_TYPE.REPEATER
            ' This branch is never taken, because the mask and shift leave only 0 to 3.
            Case Else
                Return CTMTC.e_APID_TYPE.WSL
        End Select

    End Function

    Public Function TMTC_BytesToInt32(ByVal u8msb3 As Byte, ByVal u8mid2 As Byte, ByVal u8mid1 As Byte, ByVal u8lsb As Byte) As Int32
        'u8msb3: Most significant byte (leftmost)
        'u8mid2: 2nd most significan byte
        'u8mid1: 3rd most significan byte
        'u8lsb: Least significan byte (rightmost)

        ' The first argument is the highest byte. For example, bytes 1, 2, 3, 4 give 16909060.
        Return CInt(u8msb3) << 24 Or CInt(u8mid2) << 16 Or CInt(u8mid1) << 8 Or u8lsb
    End Function

    ''' <summary>
    ''' Converts Ulong data type into byte array.
    ''' Bytes are reordered following Little Endian convention
    ''' </summary>
    ''' <param name="u64addr">Address to convert</param>
    ''' <param name="au8ArrayByte">Output with 8 elements array of byte</param>
    ''' <remarks></remarks>
    ''' <history></history>
    Public Function TMTC_ConvertULongToByteArray(ByVal u64addr As ULong, ByRef au8ArrayByte() As Byte) As Boolean

        ReDim au8ArrayByte(7)

        Dim au8Buffer As Byte()

        'Byte reversal to transmit in Little Endian format
        au8Buffer = (BitConverter.GetBytes(u64addr))

        ' BitConverter gives the host byte order, which is least significant first on Windows.
        ' Reversing it puts the most significant byte at index 0. For example, &H0102030405060708
        ' becomes {1, 2, 3, 4, 5, 6, 7, 8}.
        For Index As Integer = 0 To au8Buffer.GetUpperBound(0)
            au8ArrayByte(Index) = au8Buffer(au8Buffer.GetUpperBound(0) - Index)
        Next

        Return True
    End Function

    Public Function TMTC_ConvertBytesToTimeStamp(ByVal Year As Byte,
                                                   ByVal Month As Byte,
                                                   ByVal Day As Byte,
                                                   ByVal Hour As Byte,
                                                   ByVal Minute As Byte,
                                                   ByVal Second As Byte) As t_TIMESTAMP

        Dim stTimeStamp As t_TIMESTAMP

        Try
            stTimeStamp.Year = Year
            stTimeStamp.Month = Month
            stTimeStamp.Day = Day
            stTimeStamp.Hour = Hour
            stTimeStamp.Minute = Minute
            stTimeStamp.Second = Second
        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

        Return stTimeStamp

    End Function

    ''' <summary>
    ''' Calcola il Checksum di un pacchetto Tm o Tc
    ''' </summary>
    ''' <param name="tmtcPacket">buffer contenente il pacchetto</param>
    ''' <param name="lenght"></param>
    ''' <returns></returns>
    ''' <remarks> Checksum non calcolato sull'ultimo Byte che è il già il Check Sum x definizione</remarks>
    ''' <history></history>
    Public Shared Function CalculateCRC(ByVal tmtcPacket() As Byte, ByVal lenght As Int32) As Byte

        Dim pos As Integer
        Dim u8CheckSum As Byte
        Try
            u8CheckSum = 255

            ' The lenght argument does not limit the loop; every byte of the array is XORed,
            ' starting from 255. For example, {&H08, &H01, &H00} gives &HFF Xor &H08 Xor &H01 =
            ' &HF6. A Nothing array ends in the Catch and returns 255.
            For pos = 0 To tmtcPacket.GetUpperBound(0)
                u8CheckSum = u8CheckSum Xor tmtcPacket(pos)
            Next pos

            CalculateCRC = u8CheckSum

        Catch ex As Exception
            CalculateCRC = 255
        End Try

        Return CalculateCRC
    End Function

    ''' <summary>
    ''' Verify packet CRC
    ''' </summary>
    ''' <param name="rxBuffer">Received packet</param>
    ''' <param name="numOfByte">Number of rx byte</param>
    ''' <returns></returns>
    ''' <remarks>Accepts also TM unparsed packet</remarks>
    Public Shared Function TMTC_VerifyChecksum(ByVal rxBuffer() As Byte, ByVal numOfByte As Integer) As Boolean

        Dim pos As Integer
        Dim u8CheckSum As Byte

        Try

            ' An M-Bus telemetry is recognised by byte 1 when byte 0 is no TC or TM id. Such a
            ' packet is accepted before any XOR is done. A buffer shorter than 2 bytes, or a
            ' numOfByte larger than the buffer, ends in the Catch and returns False.
            If (rxBuffer(1) = e_TMTC_COMMAND_ID.TM_MBUS_COMPLETE OrElse rxBuffer(1) = e_TMTC_COMMAND_ID.TM_MBUS_COMPLETE_2) AndAlso
               rxBuffer(0) <> e_TMTC_COMMAND_ID.TC AndAlso (rxBuffer(0) < e_TMTC_COMMAND_ID.TM OrElse rxBuffer(0) > e_TMTC_COMMAND_ID.TM_MIDDLE) Then Return True

            u8CheckSum = 255

            For pos = 0 To numOfByte - 1
                u8CheckSum = u8CheckSum Xor rxBuffer(pos)
            Next pos

            If u8CheckSum = 0 Then
                Return True
            Else
                Return False
            End If

        Catch ex As Exception
            Return False
        End Try


    End Function

    ''' <summary>
    ''' Valida il pacchetto di tipo TM 
    ''' </summary>
    ''' <param name="TCtypeSubType"></param>
    ''' <param name="tmtcPacket"></param>
    ''' <param name="DataPacket"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' <history></history>
    Public Shared Function TMTC_ValidateProcessTM(ByVal TCtypeSubType As Byte,
                                                          ByVal tmtcPacket() As Byte, ByRef DataPacket() As Byte, Optional boCheckCRC As Boolean = True) As e_TMTC_ERRORCODES


        Dim pos As Integer
        Dim PacketSize As Byte
        Try
            If IsNothing(tmtcPacket) Then Return e_TMTC_ERRORCODES.TMTC_BAD_POINTER

            'verifica preliminari sulla validita del pacchetto
            If (tmtcPacket(0) <> e_TMTC_COMMAND_ID.TM) Then Return e_TMTC_ERRORCODES.TMTC_INVALID_ID

            'TM_SEND_NOTIFICATION_15_1 -> TM_BRIDGE_COMMAND_15_6 verificare il campo 18 per i sottotipi
            If tmtcPacket(8) <> TCtypeSubType Then Return e_TMTC_ERRORCODES.TMTC_BAD_TYPE_SUBTYPE

            ' se la lunghezza del frame ricevuta non e' consistente con i dati ricevuti non è valido
            If tmtcPacket.Length <> tmtcPacket(3) Then Return e_TMTC_ERRORCODES.TMTC_BAD_LENGHT

            ' check di integrita del Pacchetto
            If boCheckCRC Then
                ' check di integrita del Pacchetto
                If TMTC_VerifyChecksum(tmtcPacket, tmtcPacket.Length) = False Then Return e_TMTC_ERRORCODES.TMTC_BAD_CRC
            End If

            ' The checks run in this order: ID, type/subtype at byte 8, the length byte against
            ' the real length, then the optional checksum. A mismatch therefore reports the first
            ' failing rule, not BAD_CRC.
            PacketSize = tmtcPacket(3)

            ' The payload is bytes 18 up to the byte before the checksum. For example, a length of
            ' 25 gives 6 payload bytes, bytes 18 to 23, with the checksum at byte 24. A length of
            ' exactly 19 gives an empty array.
            ReDim DataPacket((PacketSize - CInt(TM_HEADERSIZE) - 1)) ' 3 fixed bytes + 6 extra wsl+checksum

            For pos = 0 To DataPacket.GetUpperBound(0)
                DataPacket(pos) = tmtcPacket(pos + 18)
            Next

            Return e_TMTC_ERRORCODES.OK

        Catch ex As Exception
            ' Any index past the end of a short packet lands here. The message box is shown before
            ' GENERIC_ERROR is returned.
            MessageBox.Show(ex.Message)
            Return e_TMTC_ERRORCODES.GENERIC_ERROR
        End Try

    End Function


    Public Function ValidateProcessTC(ByVal TCtypeSubType As t_TMTC_TC_TypeSubType,
                                      ByVal tcPacket() As Byte, ByRef DataPacket() As Byte) As Boolean

        Dim pos As Integer
        Dim sizePayload As Byte
        Try

            If IsNothing(tcPacket) Then Return False

            'verifica preliminari sulla validita del pacchetto
            If tcPacket(0) <> e_TMTC_COMMAND_ID.TC Then Return False

            ' se la lunghezza del frame ricevuta non e' consistente con i dati ricevuti non è valido
            If tcPacket.Length <> tcPacket(3) Then Return False

            ' check di integrita del Pacchetto
            If TMTC_VerifyChecksum(tcPacket, tcPacket.Length) = False Then Return False

            ' The TC header is bytes 0 to 8 plus the trailing checksum. A length of 14 yields 4
            ' payload bytes, bytes 9 to 12.
            sizePayload = tcPacket(3)
            ' 3 fixed bytes + 6 extra wsl+checksumm
            ReDim DataPacket(sizePayload - TC_HEADERSIZE - 1)

            For pos = 0 To DataPacket.GetUpperBound(0)

                DataPacket(pos) = tcPacket(pos + 9)
            Next

            Return True

        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Function to create a TM packet
    ''' </summary>
    ''' <param name="SrcNodeId"></param>
    ''' <param name="DestNodeId"></param>
    ''' <param name="databuff"></param>
    ''' <param name="TCtypeSubType"></param>
    ''' <param name="tmPacket"></param>
    ''' <param name="u16SrcSeqCounter"></param>
    ''' <param name="CurrentDateTime"></param>
    ''' <returns></returns>
    ''' <remarks>Used latest in WSL only</remarks>
    ''' <history></history>
    Public Shared Function CreateTM(ByRef tmPacket As Byte(),
                                    ByVal SrcNodeId As UShort, ByVal DestNodeId As UShort, ByVal TCtypeSubType As Byte,
                                    ByVal CurrentDateTime As Date,
                                    Optional ByVal u16SrcSeqCounter As UShort = 0,
                                    Optional ByVal SrcTypeSubtype As Byte = 0,
                                    Optional ByVal databuff As Byte() = Nothing) As Boolean
        Try

            Dim pos As Integer

            Dim lenghtDatabuff As Integer

            If IsNothing(databuff) = True Then
                lenghtDatabuff = 0
            Else
                lenghtDatabuff = databuff.Length
            End If


            ReDim tmPacket((TM_HEADERSIZE - 1) + lenghtDatabuff)

            tmPacket(0) = e_TMTC_COMMAND_ID.TM  ' Address: Command ID
            ' The shared counter is advanced before any later step. A build that fails afterwards
            ' still uses up a sequence number.
            CUtils.Int16ToBytes(TMTC_GetGlobalSeqCounter(), tmPacket(2), tmPacket(1)) ' Sequence counter
            ' The length must fit in a byte. A payload over 236 bytes overflows this assignment
            ' and the function returns False.
            tmPacket(3) = TM_HEADERSIZE + lenghtDatabuff 'Length
            CUtils.Int16ToBytes(SrcNodeId, tmPacket(5), tmPacket(4)) 'Source address
            CUtils.Int16ToBytes(DestNodeId, tmPacket(7), tmPacket(6)) 'Destination address
            tmPacket(8) = TCtypeSubType '(8-18) Type & subtype
            ' Only the years 2000 to 2255 fit in the byte. Other dates throw, and the function
            ' returns False.
            tmPacket(9) = CByte(Year(CurrentDateTime) - 2000)
            tmPacket(10) = CByte(Month(CurrentDateTime))
            tmPacket(11) = CByte(DateAndTime.Day(CurrentDateTime))
            tmPacket(12) = CByte(Hour(CurrentDateTime))
            tmPacket(13) = CByte(Minute(CurrentDateTime))
            tmPacket(14) = CByte(Second(CurrentDateTime))
            tmPacket(15) = SrcTypeSubtype
            CUtils.Int16ToBytes(u16SrcSeqCounter, tmPacket(17), tmPacket(16))


            If lenghtDatabuff > 0 Then
                For pos = 0 To databuff.GetUpperBound(0)
                    tmPacket(18 + pos) = databuff(pos)
                Next
            End If

            ' CalculateCRC folds the whole array, including this last slot. The slot must still be
            ' zero here, so the checksum must be written last, after every other byte. The result
            ' makes 255 Xor every byte of the finished packet equal 0, which is what
            ' TMTC_VerifyChecksum tests.
            tmPacket((18 + lenghtDatabuff)) = CTMTC.CalculateCRC(tmPacket, tmPacket.Length)

            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' This returns the last number issued, without consuming a new one.
    ''' </summary>
    Public Function GetSeqCntr() As UShort
        Return m_TMTC_GlobalSeqCounter
    End Function

    ''' <summary>
    ''' The counter is shared by every instance and by both TM and TC building. It is incremented
    ''' before it is returned, so the first number issued is 1; after 65535 it starts again at 0.
    ''' </summary>
    Public Shared Function TMTC_GetGlobalSeqCounter() As UShort
        m_TMTC_GlobalSeqCounter = CUShort((m_TMTC_GlobalSeqCounter + 1) And &HFFFF)
        Return m_TMTC_GlobalSeqCounter
    End Function

    Public Function TMTC_CreateTC(ByRef tcPacket() As Byte,
                                  SrcNodeId As UShort,
                                  DestNodeId As UShort,
                                  TCtypeSubType As Byte,
                                  Optional ByVal databuff() As Byte = Nothing) As Boolean

        Dim pos As Integer
        Dim lenghtDatabuff As Integer
        Try


            If IsNothing(databuff) = True Then
                lenghtDatabuff = 0
            Else
                lenghtDatabuff = databuff.Length
            End If


            ReDim tcPacket((TC_HEADERSIZE - 1) + lenghtDatabuff)

            tcPacket(0) = e_TMTC_COMMAND_ID.TC  ' Address: Command ID
            CUtils.Int16ToBytes(TMTC_GetGlobalSeqCounter(), tcPacket(2), tcPacket(1)) ' Sequence counter
            ' The same one-byte limit applies here, so a TC payload may be at most 245 bytes.
            tcPacket(3) = TC_HEADERSIZE + lenghtDatabuff 'Length
            CUtils.Int16ToBytes(SrcNodeId, tcPacket(5), tcPacket(4)) 'Source address
            CUtils.Int16ToBytes(DestNodeId, tcPacket(7), tcPacket(6)) 'Destination address
            tcPacket(8) = TCtypeSubType '(8-18) Type & subtype


            If lenghtDatabuff > 0 Then
                For pos = 0 To databuff.GetUpperBound(0)
                    tcPacket(9 + pos) = databuff(pos)
                Next
            End If

            ' The checksum goes into the last slot, which is still zero, so it must come after the
            ' payload copy.
            tcPacket(9 + lenghtDatabuff) = CalculateCRC(tcPacket, tcPacket.Length)

            Return True
        Catch ex As Exception
            MessageBox.Show(ex.Message)
            Return False
        End Try

    End Function

    Public Function TMTC_GetMessage(ByVal tmtcPacket() As Byte,
                                    ByRef TMTC_Command As e_TMTC_COMMAND_ID,
                                    ByRef TMTC_TypeSubtype As Byte) As Boolean
        Try

            If IsNothing(tmtcPacket) Then Return False

            ' Byte 8 is read, so at least 9 bytes are needed.
            If tmtcPacket.Length > 8 Then
                TMTC_Command = tmtcPacket(0)
                TMTC_TypeSubtype = tmtcPacket(8)

                Return True
            Else
                TMTC_Command = e_TMTC_COMMAND_ID.UNKNOWN
                TMTC_TypeSubtype = 0

                Return False
            End If

        Catch ex As Exception
            Return False
        End Try

    End Function

    ''' <summary>
    ''' The TC type/subtype name, or its hex value (e.g. an HDLC control word) when it has none.
    ''' </summary>
    Public Shared Function ConvertTypeSubTypeToString(ByVal u16TypeSubtype As UInt16) As String
        If u16TypeSubtype <= Byte.MaxValue AndAlso [Enum].IsDefined(GetType(t_TMTC_TC_TypeSubType), CByte(u16TypeSubtype)) Then
            Return CType(CByte(u16TypeSubtype), t_TMTC_TC_TypeSubType).ToString
        End If
        Return "0x" & u16TypeSubtype.ToString("X4")
    End Function

    ''' <summary>
    ''' Ottiene le informazioni relative all’origine di una Telemetria
    ''' </summary>
    ''' <param name="tmtcPacket">Oggetto contenente il pacchetto</param>
    ''' <param name="u16SrcSeqCntr">Numero di Sequenza della trasmissione di origine</param>
    ''' <param name="TypeSubtype">Type Subtype della trasmissione di origine </param>
    ''' <returns>ritorna true se operazione andata a buon fine</returns>
    ''' <remarks>Non riguarda le TM Fragmentate</remarks>
    ''' <history>
    ''' 25/02/2019 Creata x gestione Telemetrie in Out à Coda con ordine Fifo
    ''' </history>
    Public Shared Function GetTM_SrcTCInfo(ByVal tmtcPacket As Byte(),
                                           ByRef u16SrcSeqCntr As UShort,
                                           ByRef TypeSubtype As Byte) As Boolean

        Try

            If IsNothing(tmtcPacket) Then Return False

            'TypeSubTC 17 OR > is the TypeSub of answer from a RTU
            'TypeSubTC < 17 is the TypeSub of answer from a WSL
            TypeSubtype = tmtcPacket(8)
            u16SrcSeqCntr = CUtils.BytesToInt16(tmtcPacket(2), tmtcPacket(1))

            Return True
        Catch ex As Exception
            Return False
        End Try


    End Function

    'verifica l'integrita di un pacchetto TMTC
    Public Shared Function TMTC_ValidatePacket(ByVal au8TMTCPacket() As Byte) As Boolean

        Try

            If IsNothing(au8TMTCPacket) Then Return False

            ' A packet is rejected only when byte 0 is none of TC, TM, TM_INIT, TM_MIDDLE or
            ' TM_END and byte 1 is not an M-Bus ID as well. TC_INIT, TC_MIDDLE and TC_END fail
            ' here. And does not short-circuit, so bytes 0 and 1 are both always read.
            If (au8TMTCPacket(0) <> e_TMTC_COMMAND_ID.TC) And
               (au8TMTCPacket(0) <> e_TMTC_COMMAND_ID.TM) And
               (au8TMTCPacket(0) <> e_TMTC_COMMAND_ID.TM_INIT) And
               (au8TMTCPacket(0) <> e_TMTC_COMMAND_ID.TM_MIDDLE) And
               (au8TMTCPacket(0) <> e_TMTC_COMMAND_ID.TM_END) And
               ((au8TMTCPacket(1) <> e_TMTC_COMMAND_ID.TM_MBUS_COMPLETE) And
               (au8TMTCPacket(1) <> e_TMTC_COMMAND_ID.TM_MBUS_COMPLETE_2)) Then Return False


            ' The length is accepted when it equals byte 3, or when it equals byte 0 plus one. A
            ' packet shorter than 4 bytes throws on the index and returns False.
            If (au8TMTCPacket.Length <> au8TMTCPacket(3)) And (au8TMTCPacket.Length <> (au8TMTCPacket(0) + 1)) Then Return False

            If TMTC_VerifyChecksum(au8TMTCPacket, au8TMTCPacket.Length) = False Then Return False

            Return True

        Catch ex As Exception

            Return False

        End Try

    End Function


    ''' Create a switch containing a TMTC packet
    Public Function TMTC_BuildSwitch(ByVal TMTCswicth As t_INTERFACE_PACKET,
                                     ByVal Port As t_INTERFACE_PORT,
                                     ByVal Mode As t_INTERFACE_MODE,
                                     ByRef TMTC_Channel As t_CHANNEL) As Boolean

        ' Port and Mode are set even when the function later returns False, which leaves the
        ' channel partly filled.
        TMTC_Channel.Port = Port
        TMTC_Channel.Mode = Mode

        ' TMTC_GetMessage runs first because it rejects Nothing and anything of 8 bytes or fewer
        ' before bytes 4 to 7 are indexed. The type/subtype it reads is discarded.
        If Me.TMTC_GetMessage(TMTCswicth.RFdata, TMTC_Channel.TMTC_Command, Nothing) = False Then Return False

        If TMTC_ValidatePacket(TMTCswicth.RFdata) = False Then Return False

        ' The high index goes first, mirroring how CreateTM and TMTC_CreateTC write the node IDs.
        TMTC_Channel.SrcNodeId = CUtils.BytesToInt16(TMTCswicth.RFdata(5), TMTCswicth.RFdata(4))
        TMTC_Channel.DestNodeId = CUtils.BytesToInt16(TMTCswicth.RFdata(7), TMTCswicth.RFdata(6))

        'copy of the API frame
        TMTC_Channel.stAPIframe = TMTCswicth

        Return True

    End Function
    ''' <summary>
    ''' Estrae stringa di byte da un pacchetto dato
    ''' </summary>
    ''' <param name="DataPacket">Packet to get part</param>
    ''' <param name="StartOffset">Offset from wich get the part</param>
    ''' <param name="RetSizeByte">Requested size part</param>
    ''' <param name="ReturnPacket">Returned part</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
   Public Function GetBytesFromPacket(ByVal DataPacket() As Byte,
                                      ByVal StartOffset As Integer,
                                      ByVal RetSizeByte As Byte,
                                      ByRef ReturnPacket() As Byte) As Boolean


        Try
            Dim pos As Integer

            'Numero di byte da recuperare
            If RetSizeByte = 0 Then Return False

            If IsNothing(DataPacket) Then Return False

            If DataPacket.Length < RetSizeByte Then Return False

            ' verifica coerenza versus lunghezza del pacchetto
            If (StartOffset + RetSizeByte > DataPacket.Length) Then Return False

            ReDim ReturnPacket(RetSizeByte - 1)

            For pos = 0 To RetSizeByte - 1
                ReturnPacket(pos) = DataPacket(StartOffset + pos)
            Next

            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function
    ''' <summary>
    ''' Modifies bytes into a given packet
    ''' </summary>
    ''' <param name="DataPacket">Packet to modify parts of</param>
    ''' <param name="StartOffset">Offset from wich get the parts</param>
    ''' <param name="RetSizeByte">Requested size part</param>
    ''' <param name="WritePacket">Packet to write</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function SetBytesFromPacket(ByRef DataPacket() As Byte,
                                        ByVal StartOffset As Integer,
                                        ByVal RetSizeByte As Integer,
                                        ByVal WritePacket() As Byte) As Boolean
        Try
            Dim pos As Integer

            If RetSizeByte = 0 Then Return False

            If IsNothing(DataPacket) Then Return False

            If IsNothing(WritePacket) Then Return False

            ' The buffer is grown up to StartOffset + RetSizeByte. A WritePacket shorter than
            ' RetSizeByte throws partway through the loop, leaving the earlier bytes already written.
            If DataPacket.Length < StartOffset + RetSizeByte Then ReDim Preserve DataPacket(StartOffset + RetSizeByte - 1)

            ' verifica coerenza versus lunghezza del pacchetto
            If (StartOffset + RetSizeByte > DataPacket.Length) Then Return False

            For pos = 0 To RetSizeByte - 1
                DataPacket(StartOffset + pos) = WritePacket(pos)
            Next

            Return True

        Catch ex As Exception
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Deconcatena il buffer passato come parametro recuperando le informazioni dell'header all'interno di CTM_HEADERINFO
    ''' </summary>
    ''' <param name="au8RxBuffer">byte array che contiene la API Frame solo il campo Data</param>
    ''' <param name="stTMheaderInfo"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' <history></history>
    Public Shared Function GetTelemetryInfo(ByVal au8RxBuffer() As Byte,
                                     ByRef stTMheaderInfo As t_TM_HEADER_INFO) As Boolean

        Try

            ' At least 9 bytes are needed, for bytes 0 to 8. A Nothing buffer throws on .Length
            ' and returns False.
            If au8RxBuffer.Length < 9 Then Return False


            With stTMheaderInfo
                .u8PktId = au8RxBuffer(0) 'Byte 0
                .u16SeqCntr = CUtils.ConvertBytesToUint16(au8RxBuffer(2), au8RxBuffer(1))
                .u8PktLen = au8RxBuffer(3) 'Byte 3

                .u16SrcNodeId = CUtils.ConvertBytesToUint16(au8RxBuffer(5), au8RxBuffer(4))
                .u16DestNodeId = CUtils.ConvertBytesToUint16(au8RxBuffer(7), au8RxBuffer(6))
                .u8TmType = au8RxBuffer(8)

            End With

            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function


#End Region


End Class
