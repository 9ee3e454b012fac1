''' <summary>
''' 868 MHz counterpart of CDevice: builds the wake-up-from-WOR telecommand (TC 1C) for the radio
''' devices behind a WSL868 dongle, sends it on the channel the CInterfaces caller prepared
''' (m_stChannel: destination and next hop &amp;HFFFF, timeout = dongle wake-up time + 2 s) and
''' unpacks the TM of the device that woke up.
''' </summary>
''' <remarks>
''' TC 1C data (after byte 8 of the TC; 16-bit values low byte first, as the rest of the TM/TC packet):
'''   off size field
'''    0   1   WakeUpMode (e_TC_WAKEUP_FROM_WOR_TYPE): 0 serial, 1 node id, 2 synch delay on an address
'''            range, 3 synch delay on a list of serial numbers
'''    1   1   ResponseRadioPL: power level the woken device answers with
'''    2   2   option flags: b0 ActivateTamperProtection, b1 WriteBuildingPassword, b2 ClearFailure,
'''            b3 ResetBatteryCharge, b4 InvalidFailureMask, b5 InvalidFailureMaskOnDisplay,
'''            b6 UpdateRadioConfig, b7 UpdateRTCC, b8 UpdateRTCC_SyncHistoryCalendar
'''    4   2   u16InvalidFailureMaskValue
'''    6   8   au8BuildingPassword, ASCII, padded with 00
'''   14   1   u8NewNA
'''   15   1   u8NewCH
'''   16   8   stNewPassword, ASCII, padded with 00
'''   24   6   daUpdateRTCC_NewDateValue: year-2000, month, day, hour, minute, second (all 0 when
'''            UpdateRTCC is off)
'''   30   1   TmType: the TM the device adds to its answer (0 = none)
'''   31   3   TmParam1, TmParam2, TmParam3
'''   34   ..  addressing, by WakeUpMode:
'''            USE_SERIAL         8  serial number, ASCII
'''            USE_NODEID         2  node id
'''            USE_SYNCH_DELAY    2  delay between devices (ms), 2 start offset, 2 end offset: every
'''                                  device whose address offset (node id And &amp;H7FF) lies in the
'''                                  range answers (offset - start) x delay ms after the wake-up
'''            USE_SYNCH_DELAY_SN 2  delay between devices (ms), 1 count n, n x 8 serial numbers:
'''                                  the device at index i answers i x delay ms after the wake-up
''' A WSL868 TX frame carries at most 92 bytes, so at most 5 serial numbers fit.
''' TM 1C data (after byte 17 of the TM, whose byte 8 is 1C too):
'''    0   8   serial number of the device, ASCII
'''    8   1   result: 0 = woken and options applied, anything else = refused (e.g. wrong password)
'''    9   ..  the TM asked for with TmType (may be empty)
''' </remarks>
Public Class CDevice868

    Private Const WOR_SERIAL_NUMBER_LEN As Integer = 8
    Private Const WOR_PASSWORD_LEN As Integer = 8
    Private Const WOR_TC_MAX_DATA As Integer = 82 ' 92 bytes of a WSL868 TX frame - 10 of TC header

    Private m_CInterface As CInterfaces

    Public Enum e_TC_WAKEUP_FROM_WOR_TYPE As Byte
        USE_SERIAL = 0
        USE_NODEID = 1
        USE_SYNCH_DELAY = 2
        USE_SYNCH_DELAY_SN = 3
    End Enum

    Public Structure st_TC_WAKEUP_FROM_WOR_OPTIONS
        Public boActivateTamperProtection As Boolean
        Public boWriteBuildingPassword As Boolean
        Public au8BuildingPassword As String
        Public boClearFailure As Boolean
        Public boResetBatteryCharge As Boolean
        Public boInvalidFailureMask As Boolean
        Public u16InvalidFailureMaskValue As UInt16
        Public boInvalidFailureMaskOnDisplay As Boolean
        Public boUpdateRadioConfig As Boolean
        Public u8NewNA As Byte
        Public u8NewCH As Byte
        Public stNewPassword As String
        Public boUpdateRTCC As Boolean
        Public boUpdateRTCC_SyncHistoryCalendar As Boolean
        Public daUpdateRTCC_NewDateValue As Date
    End Structure

    Public Structure st_TC_WAKEUP_FROM_WOR
        Public WakeUpMode As e_TC_WAKEUP_FROM_WOR_TYPE
        Public SerialNumber As String
        Public SerialNumbers As List(Of String)
        Public u16NodeId As UInt16
        Public ResponseRadioPL As Byte
        Public TcDelayBetweenDevices As Integer
        Public TcDeviceAddressStartOffset As UInt16
        Public TcDeviceAddressEndOffset As UInt16
        Public TmType As Byte
        Public TmParam1 As Byte
        Public TmParam2 As Byte
        Public TmParam3 As Byte
        Public Options As st_TC_WAKEUP_FROM_WOR_OPTIONS
    End Structure

    ''' <summary>
    ''' Answer of the device that woke up (empty when the TC was only sent).
    ''' </summary>
    Public Structure st_TM_WAKEUP_FROM_WOR
        Public u16NodeId As UInt16
        Public SerialNumber As String
        Public daDeviceTime As Date
        Public u8Result As Byte
        Public au8TmData() As Byte
        Public RX_RSSI As Integer
    End Structure

    Public WriteOnly Property SetCurrentInterface As CInterfaces
        Set(ByVal value As CInterfaces)
            m_CInterface = value
        End Set
    End Property

    ''' <summary>
    ''' Sends the wake-up TC built from tc. With boWaitTM it waits on the prepared channel for the
    ''' woken device's TM and fills tm; without it only the dongle's TX status is awaited.
    ''' boWorFrame sends it with the dongle's long WOR preamble (APPL_WOR_FRAME), otherwise as a
    ''' normal frame for a device already awake. Returns True on success; errorCode tells why not.
    ''' </summary>
    Public Function Execute_WakeUpFromWOR(ByVal tc As st_TC_WAKEUP_FROM_WOR, ByRef tm As st_TM_WAKEUP_FROM_WOR, ByVal boWaitTM As Boolean,
                                          ByRef errorCode As CTMTC.e_TMTC_ERRORCODES, ByVal boWorFrame As Boolean) As Boolean
        Dim TxData() As Byte = Nothing
        Dim RxData() As Byte = Nothing
        Dim TmData() As Byte = Nothing
        Dim SavedFrameMode As CWSL868CommPort.e_WSL868_FRAME_MODE

        tm = Nothing
        If IsNothing(m_CInterface) OrElse IsNothing(m_CInterface.WSL868Interface) Then
            errorCode = CTMTC.e_TMTC_ERRORCODES.NO_ACTIVE_CONNECTIONS
            Return False
        End If
        If BuildWakeUpTC(tc, TxData) = False Then
            errorCode = CTMTC.e_TMTC_ERRORCODES.TMTC_DATA_PACKETSIZE_ERROR
            Return False
        End If

        SavedFrameMode = m_CInterface.WSL868Interface.FrameMode
        Try
            If boWorFrame Then
                m_CInterface.WSL868Interface.FrameMode = CWSL868CommPort.e_WSL868_FRAME_MODE.WOR_FRAME
            Else
                m_CInterface.WSL868Interface.FrameMode = CWSL868CommPort.e_WSL868_FRAME_MODE.NORMAL
            End If
            m_CInterface.TraceLogger.TraceLogMessage(Now, "WSL868 WAKEUP", "Wakeup " & tc.WakeUpMode.ToString, Color.Gray, True, Color.White, 1, False, Nothing)

            If boWaitTM = False Then
                If m_CInterface.Send_WOR_Frame(CTMTC.t_TMTC_TC_TypeSubType.TC_TYPE_1C_WAKEUP_FROM_WOR, TxData, RxData, errorCode) = False Then Return False
                errorCode = CTMTC.e_TMTC_ERRORCODES.OK
                Return True
            End If

            errorCode = m_CInterface.SendTCWaitTM(m_CInterface.m_stChannel, CTMTC.t_TMTC_TC_TypeSubType.TC_TYPE_1C_WAKEUP_FROM_WOR, TxData, RxData, "", tm.RX_RSSI)
            If errorCode <> CTMTC.e_TMTC_ERRORCODES.OK Then Return False

            errorCode = CTMTC.TMTC_ValidateProcessTM(CTMTC.t_TMTC_TC_TypeSubType.TC_TYPE_1C_WAKEUP_FROM_WOR, RxData, TmData)
            If errorCode <> CTMTC.e_TMTC_ERRORCODES.OK Then Return False
            If TmData.Length < WOR_SERIAL_NUMBER_LEN + 1 Then
                errorCode = CTMTC.e_TMTC_ERRORCODES.TMTC_RECEIVED_BAD_TM_RESPONSE
                Return False
            End If

            tm.u16NodeId = CUShort(RxData(4) + RxData(5) * 256)
            tm.daDeviceTime = New Date(2000 + RxData(9), RxData(10), RxData(11), RxData(12), RxData(13), RxData(14))
            tm.SerialNumber = System.Text.Encoding.ASCII.GetString(TmData, 0, WOR_SERIAL_NUMBER_LEN).TrimEnd(Chr(0))
            tm.u8Result = TmData(WOR_SERIAL_NUMBER_LEN)
            tm.au8TmData = TmData.Skip(WOR_SERIAL_NUMBER_LEN + 1).ToArray()

            ' A woken device that refused the options, or a device other than the one asked for,
            ' does not count as a successful wake-up.
            If tm.u8Result <> 0 OrElse (tc.WakeUpMode = e_TC_WAKEUP_FROM_WOR_TYPE.USE_SERIAL AndAlso tm.SerialNumber <> Trim(tc.SerialNumber)) _
               OrElse (tc.WakeUpMode = e_TC_WAKEUP_FROM_WOR_TYPE.USE_NODEID AndAlso tm.u16NodeId <> tc.u16NodeId) Then
                errorCode = CTMTC.e_TMTC_ERRORCODES.TMTC_RECEIVED_BAD_TM_RESPONSE
                Return False
            End If
            m_CInterface.TraceLogger.TraceLogMessage(Now, "WSL868 WAKEUP", "Woken device " & tm.SerialNumber & " (0x" & tm.u16NodeId.ToString("X4") & ")", Color.Gray, True, Color.White, 1, False, Nothing)
            Return True

        Catch ex As Exception
            m_CInterface.TraceLogger.TraceException(ex, False)
            errorCode = CTMTC.e_TMTC_ERRORCODES.GENERIC_ERROR
            Return False
        Finally
            m_CInterface.WSL868Interface.FrameMode = SavedFrameMode
        End Try
    End Function

    ''' <summary>
    ''' Builds the TC 1C data of the layout above. False when it does not fit in one TX frame.
    ''' </summary>
    Private Function BuildWakeUpTC(ByVal tc As st_TC_WAKEUP_FROM_WOR, ByRef TxData() As Byte) As Boolean
        Dim data As New List(Of Byte)
        Dim flags As UInt16 = 0

        With tc.Options
            If .boActivateTamperProtection Then flags = flags Or &H1US
            If .boWriteBuildingPassword Then flags = flags Or &H2US
            If .boClearFailure Then flags = flags Or &H4US
            If .boResetBatteryCharge Then flags = flags Or &H8US
            If .boInvalidFailureMask Then flags = flags Or &H10US
            If .boInvalidFailureMaskOnDisplay Then flags = flags Or &H20US
            If .boUpdateRadioConfig Then flags = flags Or &H40US
            If .boUpdateRTCC Then flags = flags Or &H80US
            If .boUpdateRTCC_SyncHistoryCalendar Then flags = flags Or &H100US

            data.Add(tc.WakeUpMode)
            data.Add(tc.ResponseRadioPL)
            AddUInt16(data, flags)
            AddUInt16(data, .u16InvalidFailureMaskValue)
            AddText(data, .au8BuildingPassword, WOR_PASSWORD_LEN)
            data.Add(.u8NewNA)
            data.Add(.u8NewCH)
            AddText(data, .stNewPassword, WOR_PASSWORD_LEN)
            If .boUpdateRTCC Then
                Dim d As Date = .daUpdateRTCC_NewDateValue
                data.AddRange(New Byte() {CByte(d.Year - 2000), CByte(d.Month), CByte(d.Day), CByte(d.Hour), CByte(d.Minute), CByte(d.Second)})
            Else
                data.AddRange(New Byte(5) {})
            End If
        End With
        data.AddRange(New Byte() {tc.TmType, tc.TmParam1, tc.TmParam2, tc.TmParam3})

        Select Case tc.WakeUpMode
            Case e_TC_WAKEUP_FROM_WOR_TYPE.USE_SERIAL
                AddText(data, tc.SerialNumber, WOR_SERIAL_NUMBER_LEN)
            Case e_TC_WAKEUP_FROM_WOR_TYPE.USE_NODEID
                AddUInt16(data, tc.u16NodeId)
            Case e_TC_WAKEUP_FROM_WOR_TYPE.USE_SYNCH_DELAY
                AddUInt16(data, CUShort(tc.TcDelayBetweenDevices))
                AddUInt16(data, tc.TcDeviceAddressStartOffset)
                AddUInt16(data, tc.TcDeviceAddressEndOffset)
            Case e_TC_WAKEUP_FROM_WOR_TYPE.USE_SYNCH_DELAY_SN
                If IsNothing(tc.SerialNumbers) Then Return False
                AddUInt16(data, CUShort(tc.TcDelayBetweenDevices))
                data.Add(CByte(tc.SerialNumbers.Count))
                For Each sn As String In tc.SerialNumbers
                    AddText(data, sn, WOR_SERIAL_NUMBER_LEN)
                Next
        End Select

        If data.Count > WOR_TC_MAX_DATA Then Return False
        TxData = data.ToArray()
        Return True
    End Function

    Private Shared Sub AddUInt16(ByVal data As List(Of Byte), ByVal value As UInt16)
        data.Add(CByte(value And &HFF))
        data.Add(CByte(value >> 8))
    End Sub

    ''' <summary>
    ''' Adds text as exactly len ASCII bytes: cut when longer, padded with 00 when shorter or Nothing.
    ''' </summary>
    Private Shared Sub AddText(ByVal data As List(Of Byte), ByVal text As String, ByVal len As Integer)
        Dim field(len - 1) As Byte
        If Not IsNothing(text) Then
            Dim ascii() As Byte = System.Text.Encoding.ASCII.GetBytes(Trim(text))
            Array.Copy(ascii, field, Math.Min(len, ascii.Length))
        End If
        data.AddRange(field)
    End Sub

End Class
