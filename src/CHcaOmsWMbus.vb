' Extracts heat cost allocator readings from a wireless M-Bus telegram and returns them as a list
' keyed by date. ReadMeasures picks a path from the inherited Signature: it takes the plain block
' directly, or decrypts the AES block with the key given to the constructor. Either way, the
' resulting bytes go to GetInfoAndHcaMeasureValuesFromFieldPacket, which walks a fixed byte layout
' with a running index. That parser also writes the inherited Status field. CHCAMeasures holds one
' reading, and READING_TYPE records which part of the telegram it came from.
Partial Public Class CHcaOmsWMbus : Inherits CMBusPacket


    Public Sub New(ByVal payload() As Byte, ByVal AESKeyMBUS As String)
        MyBase.New(payload, AESKeyMBUS)
    End Sub

#Region " Member variables "
    Private m_NID As UInt16
    Private m_PAN As Byte
    Private m_TypeN_NE As Byte
    Private m_DeviceFamily As Byte
    Private m_DeviceType As Byte
    Private m_DeviceModel As Byte
    Private m_Installationdate As Date
#End Region


#Region " Properties "
    Public ReadOnly Property DeviceFamily() As Byte
        Get
            Return m_DeviceFamily
        End Get
    End Property
    Public ReadOnly Property DeviceType() As Byte
        Get
            Return m_DeviceType
        End Get
    End Property
    Public ReadOnly Property DeviceModel() As Byte
        Get
            Return m_DeviceModel
        End Get
    End Property
    Public Property InstallationDate() As Date
        Get
            Return m_Installationdate
        End Get
        Set(ByVal Value As Date)
            m_Installationdate = Value
        End Set
    End Property
#End Region

#Region " Class data "
    ''' <summary>
    ''' One reading for one date; the parser in this file fills Battery and Failure only on the
    ''' entry with the latest date key, so other entries keep the defaults left by the constructor.
    ''' </summary>
    Public Class CHCAMeasures
        Private m_UR As UInt16
        Private m_Battery As Byte
        Private m_Failure As CDevice.t_FAILURE

        Private m_ReadingType As READING_TYPE
        Public Sub New(ByVal value As UInt16, _
                       ByVal readingType As READING_TYPE)
            m_UR = value
            m_ReadingType = readingType
        End Sub
        Public Property UR() As UInt16
            Get
                Return m_UR
            End Get
            Set(ByVal Value As UInt16)
                m_UR = Value
            End Set
        End Property
        Public Property Battery() As Byte
            Get
                Return m_Battery
            End Get
            Set(ByVal Value As Byte)
                m_Battery = Value
            End Set
        End Property
        Public Property Failure() As CDevice.t_FAILURE
            Get
                Return m_Failure
            End Get
            Set(ByVal Value As CDevice.t_FAILURE)
                m_Failure = Value
            End Set
        End Property
        Public Property ReadingType() As READING_TYPE
            Get
                Return m_ReadingType
            End Get
            Set(ByVal Value As READING_TYPE)
                m_ReadingType = Value
            End Set
        End Property
    End Class
#End Region
    ''' <summary>
    ''' Each value tags the telegram field that produced a list entry; for example, LAST_MONTH_VALUE
    ''' marks the value stored at the telegram's own date, and LAST_SIX_DAY_VALUE marks values
    ''' rebuilt from daily differences.
    ''' </summary>
    Public Enum READING_TYPE As Integer
        CURRENT_DAY_VALUE = 0
        PREV_DAY_VALUE = 1
        LAST_SIX_DAY_VALUE = 2
        LAST_MONTH_VALUE = 3
        PREV_TWELVE_MONTH_VALUE = 4
        PREV_YEAR_VALUE = 5
    End Enum

#Region " View models applied for WMBus encapsulation  "


    ''' <summary>
    ''' ListOfConsumptions is replaced with a fresh list rather than appended to, and OK is returned
    ''' only when that list has at least one entry; any exception inside the Try blocks, such as a
    ''' payload too short for the fixed layout, becomes EXCEPTION.
    ''' </summary>
    Public Overloads Function ReadMeasures(ByRef ListOfConsumptions As SortedList(Of Date, CHcaOmsWMbus.CHCAMeasures)) As READ_MEASURE_RESULT
        If Me.Signature = ENCRIPTION_TYPE.NO_ENCRIPTION Then
            Try
                ' The extracted block is kept in a member field, so later code on this packet
                ' object sees the same bytes.
                m_NotEncryptBlock = GetNotEncryptBlock()
                If m_NotEncryptBlock Is Nothing Then Return READ_MEASURE_RESULT.ERROR_FORMAT_TELEGRAM
                ListOfConsumptions = GetInfoAndHcaMeasureValuesFromFieldPacket(m_NotEncryptBlock)
                If (ListOfConsumptions.Count = 0) Then Return READ_MEASURE_RESULT.ERROR_FORMAT_TELEGRAM
                Return READ_MEASURE_RESULT.OK
            Catch ex As Exception
                Return READ_MEASURE_RESULT.EXCEPTION
            End Try

        ElseIf Me.Signature = ENCRIPTION_TYPE.AES_128 Then
            m_AES_BlockToDecrypt = GetAESBlockToDecrypt()
            If m_AES_BlockToDecrypt Is Nothing Then Return READ_MEASURE_RESULT.ERROR_FORMAT_TELEGRAM
            Dim decryptedData() As Byte = New Byte() {}
            Try
                'INSERT FAKE M FIELD IF IT IS HCAONETIME


                Dim MbusKeyList As New List(Of Byte())
                ' decryptBlock receives M_Field, so the overwrite with packet bytes 15 and 16 must
                ' happen before the call when the offset displacement is 8.
                If Me.GetOffsetDisplacement() = 8 Then
                    Me.M_Field(0) = Me.m_PacketMBUSAsByteArray(15)
                    Me.M_Field(1) = Me.m_PacketMBUSAsByteArray(16)
                End If
                ' The key string is parsed as hexadecimal, so a string with non-hex characters or
                ' an odd length throws and ends as EXCEPTION; the list passed to the decrypter
                ' holds exactly one key.
                MbusKeyList.Add(System.Runtime.Remoting.Metadata.W3cXsd2001.SoapHexBinary.Parse(Me.m_AESKeyMBUS).Value)
                decryptedData = MaddalenaAmr.WMBUSDecrypt.decryptBlock(Me.A_Field, Me.M_Field, _
                                                                              Me.GenerationField, Me.MediumField, Me.Count, m_AES_BlockToDecrypt, MbusKeyList)
                ' A Nothing result is reported as INVALID_KEY, while a result whose first two
                ' bytes fail the check is reported as ERROR_DECRYPT; those two bytes are the same
                ' ones the parser checks again.
                If decryptedData IsNot Nothing Then
                    If decryptedData(0) = MADDALENA_CORRECT_DECRYPTION_CODE AndAlso decryptedData(1) = MADDALENA_CORRECT_DECRYPTION_CODE Then
                        ListOfConsumptions = GetInfoAndHcaMeasureValuesFromFieldPacket(decryptedData)
                        If (ListOfConsumptions.Count = 0) Then Return READ_MEASURE_RESULT.ERROR_FORMAT_TELEGRAM
                        Return READ_MEASURE_RESULT.OK
                    Else
                        Return READ_MEASURE_RESULT.ERROR_DECRYPT
                    End If
                Else
                    Return READ_MEASURE_RESULT.INVALID_KEY
                End If
            Catch ex As Exception
                Return READ_MEASURE_RESULT.EXCEPTION
            End Try
        Else
            ' CBC-PSK (mode 6): decryptBlock decrypts AES-128 (mode 5) only.
            Return READ_MEASURE_RESULT.ERROR_DECRYPT
        End If
    End Function
    ''' <summary>
    ''' The walk uses fixed offsets: byte 3 is the unit, bytes 4-5 today's value, 8-9 the telegram
    ''' date, 12-13 the value at that date, 15-18 the last measure's date and time, 19-20 that
    ''' measure, 21-26 six daily differences, 27-28 the previous year value, 31-52 eleven monthly
    ''' values, 58-59 the error code, 60 the battery and 63 the status. A decrypted block needs at
    ''' least 64 bytes.
    ''' </summary>
    Private Function GetInfoAndHcaMeasureValuesFromFieldPacket(ByRef result() As Byte) As SortedList(Of Date, CHCAMeasures)
        Dim ListOfConsumptions As New SortedList(Of Date, CHCAMeasures)
        Dim MeasureForInsertIntoList As CHCAMeasures
        Dim valueAsString As String = ""
        Dim indexField As Integer = 0
        Dim readValue As UInt16

        ' The payload must start 2F 2F and then a byte 2. Otherwise an empty list is returned and
        ' the caller reports ERROR_FORMAT_TELEGRAM.
        If result(0) = MADDALENA_CORRECT_DECRYPTION_CODE AndAlso result(1) = MADDALENA_CORRECT_DECRYPTION_CODE Then
            indexField = indexField + 2
            If result(indexField) = 2 Then
                indexField = indexField + 1
                Dim unitMeasure As MBUS_VIF_EUM = result(indexField)
                indexField = indexField + 1
                ' Each pair is little-endian, so the bytes are swapped to build the hex text; for
                ' example, bytes 34 12 give "1234". The text "FFFF" marks an empty slot.
                valueAsString = SEUTILS.CUtils.ByteArrayToHexString(New Byte() {result(indexField + 1), result(indexField)})
                ' The key is the current local date, not a date taken from the telegram.
                If valueAsString <> "FFFF" Then ListOfConsumptions.Add(Now().Date, New CHCAMeasures(MeasureAsStringToUShort(valueAsString, unitMeasure), READING_TYPE.CURRENT_DAY_VALUE))
                ' Skips the two value bytes plus two more bytes that are not read.
                indexField = indexField + 4
                Dim CurrentDatePacket As Date = GetCurrentDateTime(New Byte() {result(indexField), result(indexField + 1)})
                indexField = indexField + 4
                valueAsString = SEUTILS.CUtils.ByteArrayToHexString(New Byte() {result(indexField + 1), result(indexField)})
                ' If CurrentDatePacket equals today's date, today's reading above is kept.
                If valueAsString <> "FFFF" AndAlso ListOfConsumptions.ContainsKey(CurrentDatePacket) = False Then ListOfConsumptions.Add(CurrentDatePacket, New CHCAMeasures(MeasureAsStringToUShort(valueAsString, unitMeasure), READING_TYPE.LAST_MONTH_VALUE))
                indexField = indexField + 2
                Dim NumberOfMeasuresSaved As Byte = result(indexField)
                indexField = indexField + 1
                'DATE OF LAST MEASURE
                Dim CurrentDateTime As Date = GetCurrentDateTime(New Byte() {result(indexField), result(indexField + 1), result(indexField + 2), result(indexField + 3)})
                indexField = indexField + 4
                valueAsString = SEUTILS.CUtils.ByteArrayToHexString(New Byte() {result(indexField + 1), result(indexField)})
                Dim actualMeasure As UInt16 = MeasureAsStringToUShort(valueAsString, unitMeasure)
                Dim prevDayDate As Date = CurrentDateTime.AddDays(-1)
                ' Entries are added only when the date is not yet present, so a value added
                ' earlier for the same date wins over this one.
                If actualMeasure <> UInt16.MaxValue AndAlso ListOfConsumptions.ContainsKey(prevDayDate) = False Then
                    MeasureForInsertIntoList = New CHCAMeasures(actualMeasure, READING_TYPE.PREV_DAY_VALUE)
                    MeasureForInsertIntoList.UR = actualMeasure
                    ListOfConsumptions.Add(prevDayDate, MeasureForInsertIntoList)
                End If

                indexField = indexField + 2
                ' The six bytes are differences from the last measure, counting back from the
                ' previous day; for example, if the measure is 500 and the byte at i=1 is 20, then
                ' 480 is stored one day before prevDayDate. A byte of 255, or one larger than the
                ' measure, is skipped, which keeps the UInt16 subtraction from going below zero.
                For i As Integer = 1 To 6
                    readValue = result(indexField + i - 1)
                    If readValue <> Byte.MaxValue AndAlso actualMeasure >= readValue Then
                        Dim dayDate As Date = prevDayDate.AddDays(-i)
                        If ListOfConsumptions.ContainsKey(dayDate) = False Then
                            ListOfConsumptions.Add(dayDate, New CHCAMeasures(actualMeasure - readValue, READING_TYPE.LAST_SIX_DAY_VALUE))
                        End If
                    End If
                Next
                indexField = indexField + 6
                valueAsString = SEUTILS.CUtils.ByteArrayToHexString(New Byte() {result(indexField + 1), result(indexField)})
                readValue = MeasureAsStringToUShort(valueAsString, unitMeasure)
                If readValue <> UInt16.MaxValue Then
                    MeasureForInsertIntoList = New CHCAMeasures(readValue, READING_TYPE.PREV_YEAR_VALUE)
                    ' The key is the current moment one year back, with the time of day included,
                    ' and this insert does not check ContainsKey first.
                    ListOfConsumptions.Add(Now().AddYears(-1), MeasureForInsertIntoList)
                End If

                indexField = indexField + 2
                'R(0)
                valueAsString = SEUTILS.CUtils.ByteArrayToHexString(New Byte() {result(indexField + 1), result(indexField)})
                readValue = MeasureAsStringToUShort(valueAsString, unitMeasure)
                ' Eleven monthly values follow, two bytes each, and the index moves by two on
                ' every pass, whether or not the slot is empty.
                indexField = indexField + 2
                For i As Integer = 1 To 11
                    valueAsString = SEUTILS.CUtils.ByteArrayToHexString(New Byte() {result(indexField + 1), result(indexField)})
                    If valueAsString <> "FFFF" Then
                        MeasureForInsertIntoList = New CHCAMeasures(MeasureAsStringToUShort(valueAsString, unitMeasure), READING_TYPE.PREV_TWELVE_MONTH_VALUE)
                        ' The i-th value is stored on the last day of the month i months before
                        ' the telegram date's month; for a telegram in March, i=1 gives the last
                        ' day of February and i=2 the last day of January.
                        Dim monthEndDate As Date = New Date(CurrentDatePacket.AddMonths(1 - i).Year, CurrentDatePacket.AddMonths(1 - i).Month, 1).AddDays(-1)

                        If ListOfConsumptions.ContainsKey(monthEndDate) = False Then
                            ListOfConsumptions.Add(monthEndDate, MeasureForInsertIntoList)
                        End If

                    End If
                    indexField = indexField + 2
                Next


                Dim auxIndex As Byte() = New Byte() {Byte.MaxValue, _
                                                      Byte.MaxValue, _
                                                      Byte.MaxValue, _
                                                      Byte.MaxValue}
                auxIndex(0) = result(indexField)
                indexField = indexField + 1
                auxIndex(1) = result(indexField)
                indexField = indexField + 1
                auxIndex(2) = result(indexField)
                indexField = indexField + 1
                auxIndex(3) = result(indexField)
                indexField = indexField + 1
                Dim numberOfincrement As Byte = result(indexField)
                indexField = indexField + 1
                ' The error code is converted with the same unit conversion that is applied to the
                ' measures.
                Dim StrErrorCode As String = SEUTILS.CUtils.ByteArrayToHexString(New Byte() {result(indexField + 1), result(indexField)})
                Dim ErrorCode As UInt16 = MeasureAsStringToUShort(StrErrorCode, unitMeasure)
                Dim MeasureFailure As New CDevice.t_FAILURE
                MeasureFailure.ErrorCode = ErrorCode
                ' The year is stored as its offset from 2000 in a byte, so a year outside
                ' 2000-2255 makes CByte throw, and ReadMeasures then returns EXCEPTION.
                MeasureFailure.stTime.Year = CByte(CurrentDateTime.Year - 2000)
                MeasureFailure.stTime.Month = CByte(CurrentDateTime.Month)
                MeasureFailure.stTime.Day = CByte(CurrentDateTime.Day)
                MeasureFailure.stTime.Hour = CByte(CurrentDateTime.Hour)
                MeasureFailure.stTime.Minute = CByte(CurrentDateTime.Minute)
                MeasureFailure.stTime.Second = CByte(CurrentDateTime.Second)
                ' Last is the entry with the latest date key, whichever telegram field supplied
                ' it. If nothing was added, Last throws, which ReadMeasures turns into EXCEPTION.
                ListOfConsumptions.Last.Value.Failure = MeasureFailure
                indexField = indexField + 2
                ListOfConsumptions.Last.Value.Battery = result(indexField)
                indexField = indexField + 1
                Dim ct As Byte = result(indexField)
                indexField = indexField + 1
                Dim cf As Byte = result(indexField)
                indexField = indexField + 1
                ' The parser writes the inherited Status field from the final byte, offset 63.
                Me.Status = result(indexField)
            End If
        End If
        Return ListOfConsumptions
    End Function


#End Region

End Class
