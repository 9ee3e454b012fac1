' Modal dialog for editing the parameters of a wake-up-from-WOR telecommand and the follow-up
' actions that can go with it: radio configuration update, clock update, failure mask, tamper and
' battery options. The caller sets the public properties, shows the form, and reads them back only
' when the result is OK. Load copies every field into its control, with node IDs and masks as
' 0x-prefixed hex and counts as decimal. OK runs UpdateValues, which parses the controls back and
' keeps the dialog open at the first invalid one. Four buttons skip this round trip and talk to
' the WSL868 transceiver at once through the shared CInterfaces object, so their writes stay in
' effect even if the dialog is later cancelled.
Imports SEUTILS.CUtils

Public Class frmConfigureWorTelecommand


    ''' <summary>
    ''' Connection handed in by the constructor. The transceiver buttons send their commands through
    ''' it, and ConsoleMessage logs through its trace logger when one exists.
    ''' </summary>
    Private WithEvents m_CInterface As CInterfaces


    Private m_Caller As Form
    ''' <summary>
    ''' Caption for the validation, unsupported-interface and ConsoleMessage message boxes.
    ''' </summary>
    Private m_strModuleInfo As String = "Wakeup Radio Telecommand - Configuration"

    ' variables for wakeup telecommand and radio configuration update
    Private m_BuildingPassword As String
    Private m_RadioNetworkAddress As Byte
    Private m_RadioChannel As Byte
    Private m_RadioPowerLevel As Integer
    Private m_RadioBaseID As UInt16
    Private m_PreambleDuration As Integer

    Private m_u16TcDestAddr As UInt16
    Private m_TcDelayBetweenDevices As Integer
    Private m_TcDeviceAddressStartOffset As UInt16
    Private m_TcDeviceAddressEndOffset As UInt16

    ''' <summary>
    ''' Defaults to the broadcast choice, so a form whose caller never sets WakeupMode loads with
    ''' rdbWORuseBroadCast selected.
    ''' </summary>
    Private m_WakeupMode As CDevice868.e_TC_WAKEUP_FROM_WOR_TYPE = CDevice868.e_TC_WAKEUP_FROM_WOR_TYPE.USE_SYNCH_DELAY
    Private m_WakeupOnNID As UInt16
    Private m_WakeupOnSN As String

    Private m_boActivateTamperProtection As Boolean = False
    Private m_boWriteBuildingPassword As Boolean = False
    Private m_boClearFailure As Boolean = False
    Private m_boResetBatteryCharge As Boolean = False
    Private m_boInvalidFailureMask As Boolean = False
    Private m_boInvalidFailureMaskOnDisplay As Boolean = False
    ''' <summary>
    ''' Starts with all 16 bits set, so Load shows 0xFFFF unless the caller assigns another mask.
    ''' </summary>
    Private m_u16InvalidFailureMaskValue As UInt16 = &HFFFF
    Private m_u8ResponsePL As Byte

    Private m_boUpdateRadioConfig As Boolean = False
    Private m_NewRadioPassword As String
    Private m_NewRadioNA As Byte
    Private m_NewRadioCH As Byte

    Private m_boUpdateRTCC As Boolean = False
    ''' <summary>
    ''' The only RTCC option that starts enabled.
    ''' </summary>
    Private m_boUpdateRTCC_SyncHistoryCalendar As Boolean = True
    Private m_boUpdateRTCC_ForceUpdateDate As Boolean = False
    ''' <summary>
    ''' Holds the time when the form object is created, not when it is shown. Load splits it into
    ''' six decimal boxes.
    ''' </summary>
    Private m_daUpdateRTCC_ForceTimestamp As DateTime = Now


#Region "Public Properties"

    Public Property RadioNetworkAddress() As Byte
        Get
            Return m_RadioNetworkAddress
        End Get
        Set(ByVal value As Byte)
            m_RadioNetworkAddress = value
        End Set
    End Property

    Public Property RadioChannel() As Byte
        Get
            Return m_RadioChannel
        End Get
        Set(ByVal value As Byte)
            m_RadioChannel = value
        End Set
    End Property

    Public Property RadioBaseID() As UInt16
        Get
            Return m_RadioBaseID
        End Get
        Set(ByVal value As UInt16)
            m_RadioBaseID = value
        End Set
    End Property

    Public Property BuildingPassword() As String
        Get
            Return m_BuildingPassword
        End Get
        Set(ByVal value As String)
            m_BuildingPassword = value
        End Set
    End Property

    ''' <summary>
    ''' Backs the wakeup-time box, which is the same box the transceiver wakeup read and write
    ''' buttons use.
    ''' </summary>
    Public Property RadioPreampleDuration() As Integer
        Get
            Return m_PreambleDuration
        End Get
        Set(ByVal value As Integer)
            m_PreambleDuration = value
        End Set
    End Property

    ''' <summary>
    ''' Declared Integer, but UpdateValues fills it from a Byte, so any value accepted by OK lies
    ''' between 0 and 255.
    ''' </summary>
    Public Property RadioPowerLevel() As Integer
        Get
            Return m_RadioPowerLevel
        End Get
        Set(ByVal value As Integer)
            m_RadioPowerLevel = value
        End Set
    End Property


    Public Property TcDestinastionAddress() As UInt16
        Get
            Return m_u16TcDestAddr
        End Get
        Set(ByVal value As UInt16)
            m_u16TcDestAddr = value
        End Set
    End Property

    Public Property TcDelayBetweenDevices() As Integer
        Get
            Return m_TcDelayBetweenDevices
        End Get
        Set(ByVal value As Integer)
            m_TcDelayBetweenDevices = value
        End Set
    End Property

    Public Property TcDeviceAddressStartOffset() As UInt16
        Get
            Return m_TcDeviceAddressStartOffset
        End Get
        Set(ByVal value As UInt16)
            m_TcDeviceAddressStartOffset = value
        End Set
    End Property

    Public Property TcDeviceAddressEndOffset() As UInt16
        Get
            Return m_TcDeviceAddressEndOffset
        End Get
        Set(ByVal value As UInt16)
            m_TcDeviceAddressEndOffset = value
        End Set
    End Property

    Public Property WakeupMode() As CDevice868.e_TC_WAKEUP_FROM_WOR_TYPE
        Get
            Return m_WakeupMode
        End Get
        Set(ByVal value As CDevice868.e_TC_WAKEUP_FROM_WOR_TYPE)
            m_WakeupMode = value
        End Set
    End Property

    Public Property WakeupSingleDeviceOnNID() As UInt16
        Get
            Return m_WakeupOnNID
        End Get
        Set(ByVal value As UInt16)
            m_WakeupOnNID = value
        End Set
    End Property

    Public Property WakeupSingleDeviceOnSerialNumber() As String
        Get
            Return m_WakeupOnSN
        End Get
        Set(ByVal value As String)
            m_WakeupOnSN = value
        End Set
    End Property

    Public Property boActivateTamperProtection() As Boolean
        Get
            Return m_boActivateTamperProtection
        End Get
        Set(ByVal value As Boolean)
            m_boActivateTamperProtection = value
        End Set
    End Property


    Public Property boWriteBuildingPassword() As Boolean
        Get
            Return m_boWriteBuildingPassword
        End Get
        Set(ByVal value As Boolean)
            m_boWriteBuildingPassword = value
        End Set
    End Property

    Public Property boClearFailure() As Boolean
        Get
            Return m_boClearFailure
        End Get
        Set(ByVal value As Boolean)
            m_boClearFailure = value
        End Set
    End Property

    Public Property boResetBatteryCharge() As Boolean
        Get
            Return m_boResetBatteryCharge
        End Get
        Set(ByVal value As Boolean)
            m_boResetBatteryCharge = value
        End Set
    End Property

    Public Property boInvalidFailureMask() As Boolean
        Get
            Return m_boInvalidFailureMask
        End Get
        Set(ByVal value As Boolean)
            m_boInvalidFailureMask = value
        End Set
    End Property

    Public Property u16InvalidFailureMaskValue() As UInt16
        Get
            Return m_u16InvalidFailureMaskValue
        End Get
        Set(ByVal value As UInt16)
            m_u16InvalidFailureMaskValue = value
        End Set
    End Property

    Public Property boInvalidFailureMaskOnDisplay() As Boolean
        Get
            Return m_boInvalidFailureMaskOnDisplay
        End Get
        Set(ByVal value As Boolean)
            m_boInvalidFailureMaskOnDisplay = value
        End Set
    End Property

    Public Property u8ResponsePL() As Byte
        Get
            Return m_u8ResponsePL
        End Get
        Set(ByVal value As Byte)
            m_u8ResponsePL = value
        End Set
    End Property

    Public Property UpdateRadioConfig() As Boolean
        Get
            Return m_boUpdateRadioConfig
        End Get
        Set(ByVal value As Boolean)
            m_boUpdateRadioConfig = value
        End Set
    End Property

    Public Property u8NewRadioNA() As Byte
        Get
            Return m_NewRadioNA
        End Get
        Set(ByVal value As Byte)
            m_NewRadioNA = value
        End Set
    End Property

    Public Property u8NewRadioCH() As Byte
        Get
            Return m_NewRadioCH
        End Get
        Set(ByVal value As Byte)
            m_NewRadioCH = value
        End Set
    End Property

    Public Property NewRadioPassword() As String
        Get
            Return m_NewRadioPassword
        End Get
        Set(ByVal value As String)
            m_NewRadioPassword = value
        End Set
    End Property

    Public Property UpdateRTCC() As Boolean
        Get
            Return m_boUpdateRTCC
        End Get
        Set(ByVal value As Boolean)
            m_boUpdateRTCC = value
        End Set
    End Property

    Public Property UpdateRTCC_SyncHistoryCalendar() As Boolean
        Get
            Return m_boUpdateRTCC_SyncHistoryCalendar
        End Get
        Set(ByVal value As Boolean)
            m_boUpdateRTCC_SyncHistoryCalendar = value
        End Set
    End Property

    Public Property UpdateRTCC_ForceUpdateDate() As Boolean
        Get
            Return m_boUpdateRTCC_ForceUpdateDate
        End Get
        Set(ByVal value As Boolean)
            m_boUpdateRTCC_ForceUpdateDate = value
        End Set
    End Property

    Public Property UpdateRTCC_ForceDateValue() As DateTime
        Get
            Return m_daUpdateRTCC_ForceTimestamp
        End Get
        Set(ByVal value As DateTime)
            m_daUpdateRTCC_ForceTimestamp = value
        End Set
    End Property


#End Region


#Region "Public Functions"

    ''' <summary>
    ''' Reports one message through up to three channels. The given label, if any, is made visible
    ''' and repainted at once so the text appears without waiting for the message loop. The
    ''' interface trace logger receives the message tagged with port name and interface type. A
    ''' message box is shown when boMsgBox is True. boIsTMTCPacket and au8Payload go straight to the
    ''' logger.
    ''' </summary>
    Private Sub ConsoleMessage(ByVal message As String, ByVal boMsgBox As Boolean, ByRef lbl As Label, Optional ByVal boIsTMTCPacket As Boolean = False, Optional ByVal au8Payload() As Byte = Nothing)
        If Not IsNothing(lbl) Then
            lbl.Visible = True
            lbl.Text = message
            lbl.Refresh()
        End If

        ' Both checks are needed because the form may hold no interface, and an interface may hold
        ' no logger.
        If Not IsNothing(m_CInterface) AndAlso Not IsNothing(m_CInterface.TraceLogger) Then
            m_CInterface.TraceLogger.TraceLogMessage(Now(), m_CInterface.CommPortName & " " & m_CInterface.CurrentInterface.ToString, message, Drawing.Color.Black, False, Drawing.Color.White, 0, boIsTMTCPacket, au8Payload)
        End If

        If boMsgBox Then
            MessageBox.Show(message, m_strModuleInfo)
        End If

    End Sub

    ''' <summary>
    ''' The dialog closes only when every control parses. On failure, UpdateValues has already named
    ''' the bad field, and the form stays open so it can be corrected.
    ''' </summary>
    Private Sub OK_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles OK_Button.Click
        If Me.UpdateValues = True Then
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
            Me.Close()
        End If
    End Sub

    ''' <summary>
    ''' Closes without calling UpdateValues, so nothing typed is parsed. Values already written to
    ''' the transceiver by the buttons are not undone.
    ''' </summary>
    Private Sub Cancel_Button_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Cancel_Button.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Close()
    End Sub

    ''' <summary>
    ''' Mirror of UpdateValues. Node IDs, offsets and the failure mask use X4, so 300 shows as
    ''' 0x012C. Channel and network address use X2, so 10 shows as 0x0A. Durations, delays, power
    ''' levels and date parts are plain decimal.
    ''' </summary>
    Private Sub frmConfigureWorTelecommand_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        txtWSL868_WakeupTime.Text = m_PreambleDuration.ToString
        txtWSL868_PowerAmplitude.Text = m_RadioPowerLevel.ToString

        txtWOR_DestAddr.Text = "0x" & m_u16TcDestAddr.ToString("X4")
        txtWSL868NID.Text = "0x" & m_RadioBaseID.ToString("X4")
        txtWOR_DelayBetweenDevices.Text = m_TcDelayBetweenDevices.ToString
        txtWOR_StartOffset.Text = "0x" & m_TcDeviceAddressStartOffset.ToString("X4")
        txtWOR_EndOffset.Text = "0x" & m_TcDeviceAddressEndOffset.ToString("X4")

        txtCH.Text = "0x" & m_RadioChannel.ToString("X2")
        txtPanID.Text = "0x" & m_RadioNetworkAddress.ToString("X2")
        ' BuildingPassword has no default, so the caller must set it before showing the form,
        ' because ToString on Nothing throws. The serial number and new password below are
        ' assigned directly and accept Nothing.
        txtBuilingPassword.Text = m_BuildingPassword.ToString

        ' A mode other than these three leaves every radio button unchecked.
        Select Case m_WakeupMode
            Case CDevice868.e_TC_WAKEUP_FROM_WOR_TYPE.USE_NODEID
                rdbWORuseNodeID.Checked = True
            Case CDevice868.e_TC_WAKEUP_FROM_WOR_TYPE.USE_SERIAL
                rdbWORuseSerial.Checked = True
            Case CDevice868.e_TC_WAKEUP_FROM_WOR_TYPE.USE_SYNCH_DELAY
                rdbWORuseBroadCast.Checked = True
        End Select
        txtWakeupNID.Text = "0x" & m_WakeupOnNID.ToString("X4")
        txtWakeupSerialNumber.Text = m_WakeupOnSN
        chkActivateAntiTampering.Checked = m_boActivateTamperProtection
        chkWriteBuildingPassword.Checked = m_boWriteBuildingPassword
        chkClearFailure.Checked = m_boClearFailure
        chkResetBatteryChargeLevel.Checked = m_boResetBatteryCharge
        chkSetFailureMask.Checked = m_boInvalidFailureMask
        chkSetFailureMaskOnDisplay.Checked = m_boInvalidFailureMaskOnDisplay
        txtFailureMaskValue.Text = "0x" & m_u16InvalidFailureMaskValue.ToString("X4")
        txtResponsePowerLevel.Text = m_u8ResponsePL.ToString

        txtNewCH.Text = "0x" & m_NewRadioCH.ToString("X2")
        txtNewNA.Text = "0x" & m_NewRadioNA.ToString("X2")
        txtNewPASSOWORD.Text = m_NewRadioPassword

        chkUpdateRadioConfiguration.Checked = m_boUpdateRadioConfig

        chkUpdateRTCC.Checked = m_boUpdateRTCC
        chkUpdateRTCCSyncCalendar.Checked = m_boUpdateRTCC_SyncHistoryCalendar
        chkUpdateRTCC_ForceTimeStamp.Checked = m_boUpdateRTCC_ForceUpdateDate
        ' The forced timestamp is split into separate decimal parts, which UpdateValues joins with
        ' spaces and parses back as one value.
        txtUpdateRTCC_ForceTimeStampYEAR.Text = m_daUpdateRTCC_ForceTimestamp.Year.ToString
        txtUpdateRTCC_ForceTimeStampMONTH.Text = m_daUpdateRTCC_ForceTimestamp.Month.ToString
        txtUpdateRTCC_ForceTimeStampDAY.Text = m_daUpdateRTCC_ForceTimestamp.Day.ToString
        txtUpdateRTCC_ForceTimeStampHOURS.Text = m_daUpdateRTCC_ForceTimestamp.Hour.ToString
        txtUpdateRTCC_ForceTimeStampMINS.Text = m_daUpdateRTCC_ForceTimestamp.Minute.ToString
        txtUpdateRTCC_ForceTimeStampSECS.Text = m_daUpdateRTCC_ForceTimestamp.Second.ToString

    End Sub

    ''' <summary>
    ''' The reverse of Load: every control is parsed back into its property. The first bad value
    ''' gives a message and False, so the dialog stays open.
    ''' </summary>
    Private Function UpdateValues() As Boolean
        ' The Integer properties are parsed through locals of the converters' types.
        Dim u16PreambleDuration, u16DelayBetweenDevices As UInt16
        Dim u8PowerLevel As Byte

        ' Checks run in control order. The first failure returns False through InvalidValue and
        ' skips all later checks and every assignment below.
        If Not ConvertString2Uint16(txtWSL868_WakeupTime.Text, u16PreambleDuration) Then Return InvalidValue("Wakeup Time")
        If Not ConvertStringToByteValue(txtWSL868_PowerAmplitude.Text, u8PowerLevel) Then Return InvalidValue("Power Level")
        ' Address-like fields go through ConvertString2NodeId, counts and the failure mask through
        ' ConvertString2Uint16, and one-byte fields through ConvertStringToByteValue.
        If Not ConvertString2NodeId(txtWOR_DestAddr.Text, m_u16TcDestAddr) Then Return InvalidValue("Destination Address")
        If Not ConvertString2NodeId(txtWSL868NID.Text, m_RadioBaseID) Then Return InvalidValue("Base NodeID")
        If Not ConvertString2Uint16(txtWOR_DelayBetweenDevices.Text, u16DelayBetweenDevices) Then Return InvalidValue("Delay Between Devices")
        If Not ConvertString2NodeId(txtWOR_StartOffset.Text, m_TcDeviceAddressStartOffset) Then Return InvalidValue("Start Offset")
        If Not ConvertString2NodeId(txtWOR_EndOffset.Text, m_TcDeviceAddressEndOffset) Then Return InvalidValue("End Offset")
        If Not ConvertStringToByteValue(txtCH.Text, m_RadioChannel) Then Return InvalidValue("Channel")
        If Not ConvertStringToByteValue(txtPanID.Text, m_RadioNetworkAddress) Then Return InvalidValue("PanID")
        If Not ConvertString2NodeId(txtWakeupNID.Text, m_WakeupOnNID) Then Return InvalidValue("Wakeup NodeID")
        If Not ConvertString2Uint16(txtFailureMaskValue.Text, m_u16InvalidFailureMaskValue) Then Return InvalidValue("Failure Mask")
        If Not ConvertStringToByteValue(txtResponsePowerLevel.Text, m_u8ResponsePL) Then Return InvalidValue("Response Power Level")
        If Not ConvertStringToByteValue(txtNewCH.Text, m_NewRadioCH) Then Return InvalidValue("New Channel")
        If Not ConvertStringToByteValue(txtNewNA.Text, m_NewRadioNA) Then Return InvalidValue("New PanID")
        ' The date parts are decimal, as Load shows them.
        If Not DateTime.TryParseExact(String.Join(" ", txtUpdateRTCC_ForceTimeStampYEAR.Text, txtUpdateRTCC_ForceTimeStampMONTH.Text, txtUpdateRTCC_ForceTimeStampDAY.Text, _
                                                  txtUpdateRTCC_ForceTimeStampHOURS.Text, txtUpdateRTCC_ForceTimeStampMINS.Text, txtUpdateRTCC_ForceTimeStampSECS.Text), _
                                      "yyyy M d H m s", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, m_daUpdateRTCC_ForceTimestamp) Then Return InvalidValue("Date")

        ' Reached only after the date has parsed too. In the pattern, yyyy needs exactly four
        ' digits and the other parts take one or two. An impossible combination such as month 2,
        ' day 30 fails. On failure, TryParseExact leaves the field at DateTime.MinValue even
        ' though the dialog stays open. The locals are widened into the Integer fields only here,
        ' so a failed check leaves those three unchanged.
        m_PreambleDuration = u16PreambleDuration
        m_RadioPowerLevel = u8PowerLevel
        m_TcDelayBetweenDevices = u16DelayBetweenDevices
        ' Text boxes and check boxes cannot fail, so they are copied without checks. The building
        ' password is taken exactly as typed, including an empty string.
        m_BuildingPassword = txtBuilingPassword.Text
        ' Each radio button is tested on its own. If none is checked, the mode keeps the value it
        ' had before.
        If rdbWORuseNodeID.Checked Then m_WakeupMode = CDevice868.e_TC_WAKEUP_FROM_WOR_TYPE.USE_NODEID
        If rdbWORuseSerial.Checked Then m_WakeupMode = CDevice868.e_TC_WAKEUP_FROM_WOR_TYPE.USE_SERIAL
        If rdbWORuseBroadCast.Checked Then m_WakeupMode = CDevice868.e_TC_WAKEUP_FROM_WOR_TYPE.USE_SYNCH_DELAY
        m_WakeupOnSN = txtWakeupSerialNumber.Text
        m_boActivateTamperProtection = chkActivateAntiTampering.Checked
        m_boWriteBuildingPassword = chkWriteBuildingPassword.Checked
        m_boClearFailure = chkClearFailure.Checked
        m_boResetBatteryCharge = chkResetBatteryChargeLevel.Checked
        m_boInvalidFailureMask = chkSetFailureMask.Checked
        m_boInvalidFailureMaskOnDisplay = chkSetFailureMaskOnDisplay.Checked
        m_NewRadioPassword = txtNewPASSOWORD.Text
        m_boUpdateRadioConfig = chkUpdateRadioConfiguration.Checked
        m_boUpdateRTCC = chkUpdateRTCC.Checked
        m_boUpdateRTCC_SyncHistoryCalendar = chkUpdateRTCCSyncCalendar.Checked
        m_boUpdateRTCC_ForceUpdateDate = chkUpdateRTCC_ForceTimeStamp.Checked
        Return True
    End Function

    ''' <summary>
    ''' Names the failed field and returns False so that callers can return its result directly. For
    ''' example, InvalidValue("Channel") shows "Invalid Channel Value".
    ''' </summary>
    Private Function InvalidValue(ByVal name As String) As Boolean
        MessageBox.Show("Invalid " & name & " Value", m_strModuleInfo)
        Return False
    End Function

    ''' <summary>
    ''' Both arguments are stored without being checked. The transceiver buttons dereference the
    ''' interface directly, so it must not be Nothing when they are clicked.
    ''' </summary>
    Public Sub New(ByRef mCinterface As CInterfaces, ByRef caller As System.Windows.Forms.Form)

        ' Chiamata richiesta dalla finestra di progettazione.
        InitializeComponent()

        ' Aggiungere le eventuali istruzioni di inizializzazione dopo la chiamata a InitializeComponent().
        m_CInterface = mCinterface
        m_Caller = caller

    End Sub

    ''' <summary>
    ''' Reads the transceiver's current wakeup-from-WOR value into the wakeup-time box in decimal.
    ''' RadioPreampleDuration changes only if OK is pressed afterwards.
    ''' </summary>
    Private Sub Button14_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button14.Click
        ' Each of the four transceiver buttons refuses to act unless the active interface is
        ' WSL868.
        If Not m_CInterface.CurrentInterface = CInterfaces.t_INTERFACE_PORT.WSL868 Then
            MessageBox.Show("Selected an unsupported interface", m_strModuleInfo, MessageBoxButtons.OK)
            Return
        End If
        Dim u16WakeupFromWorValue As UInt16
        ' All four transceiver calls pass the same WSL868 command timeout.
        If m_CInterface.WSL868Interface.WSL868_GetWakeupFromWor(u16WakeupFromWorValue, CWSL868CommPort.COMMAND_TIMEOUT_MSEC) Then
            txtWSL868_WakeupTime.Text = u16WakeupFromWorValue.ToString
        Else
            MessageBox.Show("Errors during Reading of WSL868 Info")
            Return
        End If

    End Sub

    ''' <summary>
    ''' Sends the wakeup-time box to the transceiver immediately, whatever the later dialog result
    ''' is.
    ''' </summary>
    Private Sub Button12_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button12.Click
        If Not m_CInterface.CurrentInterface = CInterfaces.t_INTERFACE_PORT.WSL868 Then
            MessageBox.Show("Selected an unsupported interface", m_strModuleInfo, MessageBoxButtons.OK)
            Return
        End If
        Dim u16WakeupFromWorValue As UInt16
        ' An invalid value stops here, and nothing is sent to the transceiver.
        If Not ConvertString2Uint16(txtWSL868_WakeupTime.Text, u16WakeupFromWorValue) Then
            MessageBox.Show("Invalid Wakeup Value")
            Return
        End If
        If Not m_CInterface.WSL868Interface.WSL868_SetWakeupFromWor(u16WakeupFromWorValue, CWSL868CommPort.COMMAND_TIMEOUT_MSEC) Then
            MessageBox.Show("Errors during Writing of WSL868 Info")
            Return
        End If

    End Sub

    ''' <summary>
    ''' Parses the power box as a single byte before sending it, the same way UpdateValues parses
    ''' it.
    ''' </summary>
    Private Sub Button39_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button39.Click
        If Not m_CInterface.CurrentInterface = CInterfaces.t_INTERFACE_PORT.WSL868 Then
            MessageBox.Show("Selected an unsupported interface", m_strModuleInfo, MessageBoxButtons.OK)
            Return
        End If
        Dim u8powerLevel As Byte
        If Not ConvertStringToByteValue(txtWSL868_PowerAmplitude.Text, u8powerLevel) Then
            MessageBox.Show("Invalid Power Level")
            Return
        End If

        ' A failed write leaves the box as typed, so it can differ from what the transceiver
        ' holds.
        If Not m_CInterface.WSL868Interface.WSL868_SetPowerLevel(u8powerLevel, CWSL868CommPort.COMMAND_TIMEOUT_MSEC) Then
            MessageBox.Show("Errors during Writing of WSL868 Info")
            Return
        End If

    End Sub

    ''' <summary>
    ''' Reads the transceiver's power level into the power box. As with the wakeup read, only OK
    ''' copies the value into RadioPowerLevel.
    ''' </summary>
    Private Sub Button40_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button40.Click
        If Not m_CInterface.CurrentInterface = CInterfaces.t_INTERFACE_PORT.WSL868 Then
            MessageBox.Show("Selected an unsupported interface", m_strModuleInfo, MessageBoxButtons.OK)
            Return
        End If
        Dim u8powerLevel As Byte
        If m_CInterface.WSL868Interface.WSL868_GetPowerLevel(u8powerLevel, CWSL868CommPort.COMMAND_TIMEOUT_MSEC) Then
            txtWSL868_PowerAmplitude.Text = u8powerLevel.ToString
        Else
            MessageBox.Show("Errors during Reading of WSL868 Info")
            Return
        End If
    End Sub

#End Region

End Class
