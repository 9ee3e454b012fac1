' Maps device family, type and model byte triplets to model names and back, builds firmware
' version strings and config-table file names from a product descriptor, and fills that descriptor
' from text fields. GetModelNameFromDTF and GetDTFFromModelName are inverse lookups that both read
' the shared name strings and the shared triplet fields for the N2 variants. Changing one of those
' shared values therefore changes both directions at once. GetModelNameFromProdDescription only
' forwards the descriptor's three identity bytes to GetModelNameFromDTF. CInternalStatus is a
' serializable holder of a device's reported status whose public fields are exposed again through
' read-only properties. ConvertBytesToTimeStamp is the only function that needs a CDevice
' instance; the other functions are Shared.
Imports SEUTILS
Imports SEUTILS.CUtils
Imports System.Windows.Forms


Public Class CDevice

#Region "costanti"
    ''' <summary>
    ''' Only PELREVAN changes the names returned. TORLATRA is the default for every name lookup.
    ''' </summary>
    Public Enum brand As Integer
        ''' <summary>
        ''' An Integer cast to brand outside 0 to 2 still gives a name, since every lookup only
        ''' tests for PELREVAN.
        ''' </summary>
        TORLATRA = 0
        PELREVAN = 1
        SAVE_ENERGY = 2
    End Enum
    ''' <summary>
    ''' These name strings are Public Shared but not ReadOnly, so reassigning one at run time
    ''' changes both what GetModelNameFromDTF returns and what GetDTFFromModelName accepts. Each
    ''' non-PELREVAN name is paired with the PELREVAN name on the same triplet, e.g. GIUSTO-100R
    ''' with CONTO-100R for 1.1.3.
    ''' </summary>
    Public Shared GIUSTO100R_DEVICE_STRING As String = "GIUSTO-100R"
    Public Shared GIUSTO100RE_DEVICE_STRING As String = "GIUSTO-100RE"
    Public Shared GIUSTO100N_DEVICE_STRING As String = "GIUSTO-100N"
    Public Shared GIUSTO100NE_DEVICE_STRING As String = "GIUSTO-100NE"

    Public Shared CONTO100R_DEVICE_STRING As String = "CONTO-100R"
    Public Shared CONTO100RE_DEVICE_STRING As String = "CONTO-100RE"
    Public Shared CONTO100N_DEVICE_STRING As String = "CONTO-100N"
    Public Shared CONTO100NE_DEVICE_STRING As String = "CONTO-100NE"

    Public Shared CONTA_302R_DEVICE_STRING As String = "CONTA-302R"
    Public Shared DIRETTO_302R_DEVICE_STRING As String = "DIRETTO-302R"

    Public Shared GRADO_200R_DEVICE_STRING As String = "GRADO-200R"
    Public Shared PAGODINA_400R_DEVICE_STRING As String = "PAGODA-400R"
    Public Shared CALDO_200R_DEVICE_STRING As String = "CALDO-200R"

    ''' <summary>
    ''' These two names are returned for every brand value and have no paired name.
    ''' </summary>
    Public Shared MBUS_BMT_DEVICE_STRING As String = "BMETERS"
    Public Shared MBUS_MADD_DEVICE_STRING As String = "MBUS_RADIO"

    Public Shared NODO_1000RG_DEVICE_STRING As String = "NODO-1000RG"
    Public Shared NODO_1000R_DEVICE_STRING As String = "NODO-1000R"
    Public Shared OPENWSL_DEVICE_STRING As String = "OPENWSL-USB"

    Public Shared RETE_1000RG_DEVICE_STRING As String = "RETE-1000RG"
    Public Shared RETE_1000R_DEVICE_STRING As String = "RETE-1000R"

    ''' <summary>
    ''' The N2 names sit on family 1, type 1, models 11 and 12, which both lookups take from the
    ''' fields below rather than from literals.
    ''' </summary>
    Public Shared GIUSTO100NOMSWMBUS_DEVICE_STRING As String = "GIUSTO-100N2"
    Public Shared GIUSTO100NEOMSWMBUS_DEVICE_STRING As String = "GIUSTO-100N2E"
    Public Shared CONTO100NOMSWMBUS_DEVICE_STRING As String = "CONTO-100N2"
    Public Shared CONTO100NEOMSWMBUS_DEVICE_STRING As String = "CONTO-100N2E"
    ''' <summary>
    ''' GetModelNameFromDTF compares against these four fields and GetDTFFromModelName returns them.
    ''' </summary>
    Public Shared GIUSTO100NOMSWMBUS_FAMILY As Byte = 1
    Public Shared GIUSTO100NOMSWMBUS_TYPE As Byte = 1
    Public Shared GIUSTO100NOMSWMBUS_MODEL As Byte = 11
    ''' <summary>
    ''' The NE variant shares family and type with the N variant; only the model byte differs.
    ''' </summary>
    Public Shared GIUSTO100NEOMSWMBUS_MODEL As Byte = 12


    ''' <summary>
    ''' Rebuilt on every read from the application title, a CRLF, then the ChangeLog resource text;
    ''' nothing is cached.
    ''' </summary>
    Public Shared ReadOnly Property ChangeLog() As String
        Get
            ChangeLog = My.Application.Info.Title.ToString
            ChangeLog = ChangeLog & vbCrLf
            ChangeLog = ChangeLog & My.Resources.ChangeLog
        End Get
    End Property
#End Region

    Private m_DeviceInfo As t_PRODUCT_DESCRIPTOR


    'struttura usata per nascondere le failure utente nell'SPID ed evitare la comparsa della simbologia di allarme
    <Serializable()> _
    Public Structure t_FAILURE
        ''' <summary>
        ''' CInternalStatus decodes stTime to a DateTime through ConvertTMTCTimeStampToDate2;
        ''' ErrorCode is passed through unchanged.
        ''' </summary>
        Dim stTime As t_TIMESTAMP
        Dim ErrorCode As UInt16
    End Structure

    ''' <summary>
    ''' A New instance has zero bytes and Nothing strings, which is what GetProductInfoFromPannel
    ''' leaves in the caller's descriptor when parsing fails.
    ''' </summary>
    <Serializable()> _
    Public Structure t_PRODUCT_DESCRIPTOR
        ''' <summary>
        ''' Family, type and model together form the identity triplet used by every name lookup and
        ''' by the config-table file name.
        ''' </summary>
        Dim DeviceFamily As Byte 'family scheda
        Dim DeviceType As Byte 'tipo funzionalità scheda
        Dim DeviceModel As Byte 'sottotipo....modello
        Dim FirmwareCode As String
        Dim FW_Ver As Byte
        Dim FW_Rev As Byte
        Dim FW_Pacth As Byte
        ''' <summary>
        ''' Held as Integer though filled from a UInt16; 65535 is what GetProductInfoFromPannel
        ''' stores when the checksum text does not parse.
        ''' </summary>
        Dim FWCheckSum As Integer
        Dim BoardVersion As Byte
        Dim SerialNumber As String
        ''' <summary>
        ''' Set to 0 by GetProductInfoFromPannel when the address text does not parse.
        ''' </summary>
        Dim Xbee64BitAddr As ULong
    End Structure

    ''' <summary>
    ''' Its fields are public, so they can be written directly. The properties below only return
    ''' them, except the two dates, which are converted again on every read.
    ''' </summary>
    <Serializable()> _
    Public Class CInternalStatus
        Public m_SerialNumber As String
        Public m_u8DeviceFamily As Byte
        Public m_u8DeviceType As Byte
        Public m_u8DeviceModel As Byte
        Public m_u8FwMajor As Byte
        Public m_u8FwMinor As Byte
        Public m_u8FwPatch As Byte
        Public m_u8NumberOfReset As Byte
        Public m_u8ApplicationState As Byte
        Public m_u16CBIT As UInt16
        Public m_stUserFailures As t_FAILURE
        Public m_stDebugFailures As t_FAILURE
        Public m_u16FailureMask As UInt16
        Public m_u16FailureMaskUI As UInt16
        Public m_u8Buttons As Byte
        Public m_u16BatteryCapacity As UInt16
        Public m_u8PORreg As Byte
        Public m_u8StackPtrReg As Byte
        Public m_RX_RSSI As Single
        Public m_RX_LQI As Single
        Public m_Measure1 As Single
        Public m_Measure2 As Single
        Public m_Measure3 As Single
        Public m_Measure4 As Single

        Public ReadOnly Property SerialNumber() As String
            Get
                Return Me.m_SerialNumber
            End Get
        End Property

        Public ReadOnly Property FTM_DeviceFamily() As Byte
            Get
                Return m_u8DeviceFamily
            End Get
        End Property

        Public ReadOnly Property FTM_DeviceType() As Byte
            Get
                Return m_u8DeviceType
            End Get
        End Property

        Public ReadOnly Property FTM_DeviceModel() As Byte
            Get
                Return m_u8DeviceModel
            End Get
        End Property

        Public ReadOnly Property FwMajor() As Byte
            Get
                Return Me.m_u8FwMajor
            End Get
        End Property

        Public ReadOnly Property FwMinor() As Byte
            Get
                Return Me.m_u8FwMinor
            End Get
        End Property

        Public ReadOnly Property FwPatch() As Byte
            Get
                Return Me.m_u8FwPatch
            End Get
        End Property

        Public ReadOnly Property NumOfReset() As Byte
            Get
                Return Me.m_u8NumberOfReset
            End Get
        End Property

        Public ReadOnly Property ApplicationState() As Byte
            Get
                Return Me.m_u8ApplicationState
            End Get
        End Property

        Public ReadOnly Property CBIT() As UInt16
            Get
                Return Me.m_u16CBIT
            End Get
        End Property

        Public ReadOnly Property UserFailuresErrorCode() As UInt16
            Get
                Return Me.m_stUserFailures.ErrorCode
            End Get
        End Property

        Public ReadOnly Property UserFailuresDate() As DateTime
            Get
                ' dt starts at the DateTime default, so that value is returned unless
                ' ConvertTMTCTimeStampToDate2 writes into it.
                Dim dt As DateTime
                'converto la time stamp in data
                ConvertTMTCTimeStampToDate2(m_stUserFailures.stTime, dt)
                Return dt
            End Get
        End Property

        Public ReadOnly Property DebugFailuresErrorCode() As UInt16
            Get
                Return Me.m_stDebugFailures.ErrorCode
            End Get
        End Property

        Public ReadOnly Property DebugFailuresDate() As DateTime
            Get
                ' Same conversion as UserFailuresDate, applied to the debug failure timestamp
                ' instead.
                Dim dt As DateTime
                'converto la time stamp in data
                ConvertTMTCTimeStampToDate2(m_stDebugFailures.stTime, dt)
                Return dt
            End Get
        End Property

        Public ReadOnly Property FailureMask() As UInt16
            Get
                Return Me.m_u16FailureMask
            End Get
        End Property

        Public ReadOnly Property FailureMaskUI() As UInt16
            Get
                Return Me.m_u16FailureMaskUI
            End Get
        End Property

        Public ReadOnly Property Buttons() As Byte
            Get
                Return Me.m_u8Buttons
            End Get
        End Property

        Public ReadOnly Property BatteryCapacity() As UInt16
            Get
                Return Me.m_u16BatteryCapacity
            End Get
        End Property

        Public ReadOnly Property PORreg() As Byte
            Get
                Return Me.m_u8PORreg
            End Get
        End Property


        Public ReadOnly Property STKReg() As Byte
            Get
                Return Me.m_u8StackPtrReg
            End Get
        End Property


        Public ReadOnly Property RX_RSSI() As Single
            Get
                Return Me.m_RX_RSSI
            End Get
        End Property

        Public ReadOnly Property RX_LQI() As Single
            Get
                Return Me.m_RX_LQI
            End Get
        End Property

        Public ReadOnly Property Measure1() As Single
            Get
                Return Me.m_Measure1
            End Get
        End Property

        Public ReadOnly Property Measure2() As Single
            Get
                Return Me.m_Measure2
            End Get
        End Property

        Public ReadOnly Property Measure3() As Single
            Get
                Return Me.m_Measure3
            End Get
        End Property

        Public ReadOnly Property Measure4() As Single
            Get
                Return Me.m_Measure4
            End Get
        End Property

    End Class

    ''' <summary>
    ''' ottengo la stinga relativa al nome del modello da uno dei brand forniti
    ''' </summary>
    Public Shared Function GetModelNameFromDTF( _
                                                    ByVal DeviceFamily As Byte, _
                                                    ByVal DeviceType As Byte, _
                                                    ByVal DeviceModel As Byte, Optional ByVal brand As CDevice.brand = CDevice.brand.TORLATRA _
                                               ) As String

        ' Branches are tested in order, and the first full family-type-model match wins. The N2
        ' branches read shared fields, so if those were reassigned to collide with an earlier
        ' triplet, the earlier branch would shadow them.
        Dim string_model As String


        If (DeviceFamily = 2 And DeviceType = 6 And DeviceModel = 2) Then
            ' The AWARE, OFFSTAGE and REPEATER names end with a space, while GetDTFFromModelName
            ' compares against them without it, so they map back only once trimmed.
            string_model = "AWARE "
        ElseIf (DeviceFamily = 2 And DeviceType = 6 And DeviceModel = 1) Then
            string_model = "OFFSTAGE "
        ElseIf (DeviceFamily = 2 And DeviceType = 6 And DeviceModel = 3) Then
            string_model = "AWARE+ "
        ElseIf (DeviceFamily = 2 And DeviceType = 6 And DeviceModel = 4) Then
            string_model = "OFFSTAGE+ "
        ElseIf (DeviceFamily = 1 And DeviceType = 1 And DeviceModel = 3) Then
            'GIUSTO-100R
            If (brand = CDevice.brand.PELREVAN) Then
                string_model = CDevice.CONTO100R_DEVICE_STRING
            Else
                string_model = CDevice.GIUSTO100R_DEVICE_STRING
            End If

        ElseIf (DeviceFamily = 1 And DeviceType = 1 And DeviceModel = 7) Then
            'GIUSTO-100N
            If (brand = CDevice.brand.PELREVAN) Then
                string_model = CDevice.CONTO100N_DEVICE_STRING
            Else
                string_model = CDevice.GIUSTO100N_DEVICE_STRING
            End If
        ElseIf (DeviceFamily = 1 And DeviceType = 1 And DeviceModel = 4) Then
            'GIUSTO-100RE
            If (brand = CDevice.brand.PELREVAN) Then
                string_model = CDevice.CONTO100RE_DEVICE_STRING
            Else
                string_model = CDevice.GIUSTO100RE_DEVICE_STRING
            End If

        ElseIf (DeviceFamily = 1 And DeviceType = 1 And DeviceModel = 8) Then
            'GIUSTO-100NE
            If (brand = CDevice.brand.PELREVAN) Then
                string_model = CDevice.CONTO100NE_DEVICE_STRING
            Else
                string_model = CDevice.GIUSTO100NE_DEVICE_STRING
            End If
        ElseIf (DeviceFamily = 1 And DeviceType = 2 And DeviceModel = 7) Then
            ' Both M-BUS names are returned whatever brand is passed.
            string_model = MBUS_BMT_DEVICE_STRING 'CONTA e DIRETTO M-BUS
        ElseIf (DeviceFamily = 1 And DeviceType = 2 And DeviceModel = 9) Then
            string_model = MBUS_MADD_DEVICE_STRING 'M-BUS RADIO

        ElseIf (DeviceFamily = 3 And DeviceType = 0 And DeviceModel = 0) Then
            string_model = "WSL868"
        ElseIf (DeviceFamily = 3 And DeviceType = 0 And DeviceModel = 1) Then
            ' This name round-trips through GetDTFFromModelName because that function compares
            ' against its upper-cased form.
            string_model = "WSL868-SU (TorlaTra)"
        ElseIf (DeviceFamily = 1 And DeviceType = 2 And DeviceModel = 2) Then
            'CONTA-302R/DIRETTO-302R
            If (brand = CDevice.brand.PELREVAN) Then
                string_model = CDevice.DIRETTO_302R_DEVICE_STRING
            Else
                string_model = CDevice.CONTA_302R_DEVICE_STRING
            End If
        ElseIf (DeviceFamily = 1 And DeviceType = 3 And DeviceModel = 1) Then
            'GRADO-200R/CALDO-200R
            If (brand = CDevice.brand.PELREVAN) Then
                string_model = CDevice.CALDO_200R_DEVICE_STRING
            Else
                string_model = CDevice.GRADO_200R_DEVICE_STRING
            End If
        ElseIf (DeviceFamily = 1 And DeviceType = 3 And DeviceModel = 2) Then
            'PAGODINA-400R
            string_model = CDevice.PAGODINA_400R_DEVICE_STRING
        ElseIf (DeviceFamily = 4 And DeviceType = 0 And DeviceModel = 1) Then
            string_model = "REPEATER "
            'NODO-1000RG/RETE-1000RG
        ElseIf (DeviceFamily = 5 And DeviceType = 6 And DeviceModel = 2) Then

            If (brand = CDevice.brand.PELREVAN) Then
                string_model = CDevice.RETE_1000RG_DEVICE_STRING
            Else
                string_model = CDevice.NODO_1000RG_DEVICE_STRING
            End If
            'NODO-1000R/RETE-1000R
        ElseIf (DeviceFamily = 5 And DeviceType = 6 And DeviceModel = 3) Then
            If (brand = CDevice.brand.PELREVAN) Then
                string_model = CDevice.RETE_1000R_DEVICE_STRING
            Else
                string_model = CDevice.NODO_1000R_DEVICE_STRING
            End If
        ElseIf (DeviceFamily = 5 And DeviceType = 6 And DeviceModel = 1) Then
            string_model = CDevice.OPENWSL_DEVICE_STRING
        ElseIf (DeviceFamily = GIUSTO100NOMSWMBUS_FAMILY And DeviceType = GIUSTO100NOMSWMBUS_TYPE And DeviceModel = GIUSTO100NOMSWMBUS_MODEL) Then
            'GIUSTO-100N-M-SWBUS/CONTO-100N-M-SWBUS
            If (brand = CDevice.brand.PELREVAN) Then
                string_model = CDevice.CONTO100NOMSWMBUS_DEVICE_STRING
            Else
                string_model = CDevice.GIUSTO100NOMSWMBUS_DEVICE_STRING
            End If
        ElseIf (DeviceFamily = GIUSTO100NOMSWMBUS_FAMILY And DeviceType = GIUSTO100NOMSWMBUS_TYPE And DeviceModel = GIUSTO100NEOMSWMBUS_MODEL) Then
            'GIUSTO-100NE-M-SWBUS/CONTO-100NE-M-SWBUS
            If (brand = CDevice.brand.PELREVAN) Then
                string_model = CDevice.CONTO100NEOMSWMBUS_DEVICE_STRING
            Else
                string_model = CDevice.GIUSTO100NEOMSWMBUS_DEVICE_STRING
            End If
        Else
            ' Example: family 1, type 4, model 1 has no branch here and gives UNKNOWN (1.4.1),
            ' although GetDTFFromModelName maps TIDE to that triplet.
            string_model = "UNKNOWN (" & DeviceFamily.ToString() & "." & DeviceType.ToString() & "." & DeviceModel.ToString() & ")"
        End If


        Return string_model

    End Function

    ''' <summary>
    ''' fornisce il nome del modello in uno dei brand forniti
    ''' </summary>
    Public Shared Function GetModelNameFromProdDescription( _
                                                               ByVal stDeviceDescription As t_PRODUCT_DESCRIPTOR, _
                                                               Optional ByVal brand As CDevice.brand = CDevice.brand.TORLATRA _
                                                          ) As String
        ' Only the three identity bytes are read; firmware, serial and address fields play no part
        ' in the name.
        Return GetModelNameFromDTF(stDeviceDescription.DeviceFamily, stDeviceDescription.DeviceType, stDeviceDescription.DeviceModel, brand)

    End Function

    ''' <summary>
    ''' ottengo Device Type Family dal nome del modello
    ''' </summary>
    Public Shared Function GetDTFFromModelName(ByVal modelName As String) As Byte()
        Dim ret() As Byte


        ' An upper bound of 2 gives three elements: index 0 family, 1 type, 2 model.
        ReDim ret(2)

        ' The input is upper-cased once and each Case compares against upper-cased names, so the
        ' match ignores case. A Nothing name throws here because ToUpper is called on it.
        Select Case modelName.ToUpper
            Case "OFFSTAGE+"
                ret(0) = 2
                ret(1) = 6
                ret(2) = 4
            Case "OFFSTAGE"
                ret(0) = 2
                ret(1) = 6
                ret(2) = 1
            Case "AWARE+"
                ret(0) = 2
                ret(1) = 6
                ret(2) = 3
            Case "AWARE"
                ret(0) = 2
                ret(1) = 6
                ret(2) = 2
            Case "REPEATER"
                ret(0) = 4
                ret(1) = 0
                ret(2) = 1
            Case "TIDE"
                ret(0) = 1
                ret(1) = 4
                ret(2) = 1
            ' Both brand names of a product map to the same triplet, so the brand cannot be
            ' recovered from the result.
            Case GIUSTO100R_DEVICE_STRING.ToUpper, CONTO100R_DEVICE_STRING.ToUpper
                ret(0) = 1
                ret(1) = 1
                ret(2) = 3
            Case GIUSTO100N_DEVICE_STRING.ToUpper, CONTO100N_DEVICE_STRING.ToUpper
                ret(0) = 1
                ret(1) = 1
                ret(2) = 7
            Case GIUSTO100RE_DEVICE_STRING.ToUpper, CONTO100RE_DEVICE_STRING.ToUpper
                ret(0) = 1
                ret(1) = 1
                ret(2) = 4
            Case GIUSTO100NE_DEVICE_STRING.ToUpper, CONTO100NE_DEVICE_STRING.ToUpper
                ret(0) = 1
                ret(1) = 1
                ret(2) = 8
            Case "WSL868".ToUpper
                ret(0) = 3
                ret(1) = 0
                ret(2) = 0
            Case "WSL868-SU (TorlaTra)".ToUpper
                ret(0) = 3
                ret(1) = 0
                ret(2) = 1
            Case CONTA_302R_DEVICE_STRING.ToUpper, DIRETTO_302R_DEVICE_STRING.ToUpper
                ret(0) = 1
                ret(1) = 2
                ret(2) = 2
            Case GRADO_200R_DEVICE_STRING.ToUpper, CALDO_200R_DEVICE_STRING.ToUpper
                ret(0) = 1
                ret(1) = 3
                ret(2) = 1
            Case PAGODINA_400R_DEVICE_STRING.ToUpper
                ret(0) = 1
                ret(1) = 3
                ret(2) = 2
            Case NODO_1000RG_DEVICE_STRING.ToUpper, RETE_1000RG_DEVICE_STRING.ToUpper
                ret(0) = 5
                ret(1) = 6
                ret(2) = 2
            Case NODO_1000R_DEVICE_STRING.ToUpper, RETE_1000R_DEVICE_STRING.ToUpper
                ret(0) = 5
                ret(1) = 6
                ret(2) = 3
            Case OPENWSL_DEVICE_STRING.ToUpper
                ret(0) = 5
                ret(1) = 6
                ret(2) = 1
            ' This case and the N2 cases below are not upper-cased. They match only because the
            ' stored strings are all capitals, and only while they stay so.
            Case MBUS_BMT_DEVICE_STRING
                ret(0) = 1
                ret(1) = 2
                ret(2) = 7
            Case MBUS_MADD_DEVICE_STRING
                ret(0) = 1
                ret(1) = 2
                ret(2) = 9
            Case GIUSTO100NOMSWMBUS_DEVICE_STRING, CONTO100NOMSWMBUS_DEVICE_STRING
                ret(0) = GIUSTO100NOMSWMBUS_FAMILY
                ret(1) = GIUSTO100NOMSWMBUS_TYPE
                ret(2) = GIUSTO100NOMSWMBUS_MODEL
            Case GIUSTO100NEOMSWMBUS_DEVICE_STRING, CONTO100NEOMSWMBUS_DEVICE_STRING
                ret(0) = GIUSTO100NOMSWMBUS_FAMILY
                ret(1) = GIUSTO100NOMSWMBUS_TYPE
                ret(2) = GIUSTO100NEOMSWMBUS_MODEL
            Case Else
                ' All three bytes set to 0xFF mark an unrecognised name. No fixed case here uses
                ' 255, so testing ret(0) = &HFF is enough.
                ret(0) = &HFF
                ret(1) = &HFF
                ret(2) = &HFF
        End Select

        Return ret

    End Function


    ''' <summary>
    ''' ritorna la stringa della versione firmwre a partire dalla struttura .Version
    ''' </summary>
    Public Shared Function GetDeviceFirmwareVersionString(ByVal stDeviceDescriptor As t_PRODUCT_DESCRIPTOR) As String

        ' If building the text throws, the caller gets an empty string rather than an exception.
        Try
            'V 3.30.1
            ' Example: FW_Ver 3, FW_Rev 30, FW_Pacth 1 and BoardVersion 2 give "3.30.1 (2)".
            ' Unlike the config table file name, the parts are not zero-padded.
            Return stDeviceDescriptor.FW_Ver.ToString & "." & stDeviceDescriptor.FW_Rev.ToString & "." & stDeviceDescriptor.FW_Pacth.ToString & " (" & stDeviceDescriptor.BoardVersion.ToString & ")"
        Catch ex As Exception
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Copies the six bytes into the t_TIMESTAMP fields unchanged, with no range check, so e.g.
    ''' Month 13 is stored as given.
    ''' </summary>
    Public Function ConvertBytesToTimeStamp(ByVal Year As Byte, ByVal Month As Byte, ByVal Day As Byte, ByVal Hour As Byte, ByVal Minute As Byte, ByVal Second As Byte) As t_TIMESTAMP
        Dim stTime As t_TIMESTAMP


        Try
            stTime.Year = Year
            stTime.Month = Month
            stTime.Day = Day
            stTime.Hour = Hour
            stTime.Minute = Minute
            stTime.Second = Second

        Catch Ex As Exception
            ' On an exception the message is shown and the partly filled stTime is still returned.
            MessageBox.Show(Ex.Message)
        End Try

        Return stTime

    End Function

    ''' <summary>
    ''' ritorna il nome del file Tavola Configurazione associato al prodotto
    ''' </summary>
    Public Shared Function GetConfigTableFilenameFromDeviceDescriptor(ByVal ProductInfo As t_PRODUCT_DESCRIPTOR, ByRef filename As String, ByVal estensione As String) As Boolean

        ' Example: family 1, type 1, model 3, FirmwareCode AB-1, FW_Ver 3, FW_Rev 30 and extension
        ' .xml give CONFIGTABLE_F01T01M03_AB-1_FW0330XX.xml. The replaces below then turn this
        ' into CONFIGTABLE_F01T01M03_AB_1_FW0330XX.xml.
        Try
            ' Each byte is padded to two digits, but a value of 100 or more prints three, so the
            ' name loses its fixed width. The patch number is not part of the name and XX is
            ' literal, so all patches of one version share a file.
            filename = "CONFIGTABLE_F" + Format(ProductInfo.DeviceFamily, "00") + "T" + Format(ProductInfo.DeviceType, "00") + "M" + Format(ProductInfo.DeviceModel, "00") + "_" + ProductInfo.FirmwareCode + "_FW" + Format(ProductInfo.FW_Ver, "00") + Format(ProductInfo.FW_Rev, "00") + "XX" + estensione
            'nella filename tolgo spazi e -
            filename = filename.Replace(" ", "_")
            ' Replacing runs over the whole name, extension included, so any spaces or dashes
            ' passed in estensione are changed too.
            filename = filename.Replace("-", "_")
            Return True
        Catch ex As Exception
            Return False
        End Try

    End Function


    ''' <summary>
    ''' Fills the ByRef descriptor from panel text one field at a time and returns True once every
    ''' field is set. On any exception the whole descriptor is replaced, so no partial values
    ''' survive.
    ''' </summary>
    Public Shared Function GetProductInfoFromPannel(ByRef stDeviceDescriptor As t_PRODUCT_DESCRIPTOR, _
                                          ByVal txtDeviceFamily As String, ByVal txtDeviceType As String, ByVal txtDeviceModel As String, ByVal txtFirmwareCode As String, _
                                          ByVal txtFirmwareVersion As String, ByVal txtFirmwareChecksum As String, _
                                          ByVal txtBoardVersion As String, ByVal txtSerialNumber As String, ByVal txtXbee64BitAddr As String) As Boolean

        Dim u16Checksum As UInt16
        Dim addr64 As UInt64
        Dim au8Version() As Byte
        Dim astrVersionParts() As String
        Dim u8Value As Byte

        Try

            'DEVICE FAMILY
            CUtils.ConvertStringToByteValue(Trim(txtDeviceFamily), u8Value)
            ' u8Value is shared by family, type and model, and the conversion result is not checked.
            ' Each field takes whatever u8Value holds after its own call.
            stDeviceDescriptor.DeviceFamily = u8Value

            'DEVICE TYPE
            CUtils.ConvertStringToByteValue(Trim(txtDeviceType), u8Value)
            stDeviceDescriptor.DeviceType = u8Value

            'DEVICE MODEL
            CUtils.ConvertStringToByteValue(Trim(txtDeviceModel), u8Value)
            stDeviceDescriptor.DeviceModel = u8Value

            ' FirmwareCode is stored as given, untrimmed, unlike the serial number and the numeric
            ' fields.
            stDeviceDescriptor.FirmwareCode = txtFirmwareCode

            'FIRMWARE VERSION
            ReDim au8Version(2)
            ' The version text needs at least three dot-separated parts; with fewer, indexing the
            ' array throws and the Catch resets the whole descriptor. Parts beyond the third are
            ' ignored, and the parts are not trimmed. Example: 3.30.1 gives FW_Ver 3, FW_Rev 30,
            ' FW_Pacth 1.
            astrVersionParts = Split(txtFirmwareVersion, ".")
            CUtils.ConvertStringToByteValue(astrVersionParts(0), au8Version(0))
            CUtils.ConvertStringToByteValue(astrVersionParts(1), au8Version(1))
            CUtils.ConvertStringToByteValue(astrVersionParts(2), au8Version(2))
            stDeviceDescriptor.FW_Pacth = au8Version(2)
            stDeviceDescriptor.FW_Rev = au8Version(1)
            stDeviceDescriptor.FW_Ver = au8Version(0)

            'CHECK SUM
            If CUtils.ConvertString2Uint16("0x" + Trim(txtFirmwareChecksum), u16Checksum) Then
                stDeviceDescriptor.FWCheckSum = u16Checksum
            Else
                stDeviceDescriptor.FWCheckSum = &HFFFF
            End If

            'BOARD VERSION
            If CUtils.ConvertStringToByteValue(Trim(txtBoardVersion), u8Value) Then
                stDeviceDescriptor.BoardVersion = u8Value
            Else
                stDeviceDescriptor.BoardVersion = 0
            End If

            'SERIAL NUMBER
            stDeviceDescriptor.SerialNumber = Trim(txtSerialNumber)

            'XBEE64BITADDRESS
            If CUtils.ConvertString2DestAddr(Trim(txtXbee64BitAddr), addr64) Then
                stDeviceDescriptor.Xbee64BitAddr = addr64
            Else
                stDeviceDescriptor.Xbee64BitAddr = &H0
            End If

            Return True

        Catch Ex As Exception
            ' The descriptor is ByRef, so this reset reaches the caller and discards the fields
            ' already written before the failure.
            stDeviceDescriptor = New t_PRODUCT_DESCRIPTOR
            MessageBox.Show(Ex.Message)
            Return False
        End Try

    End Function

End Class
