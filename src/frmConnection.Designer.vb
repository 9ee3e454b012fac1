Partial Class frmConnection
    Inherits System.Windows.Forms.Form

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmConnection))
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtGSMnumber = New System.Windows.Forms.TextBox
        Me.GroupBox5 = New System.Windows.Forms.GroupBox
        Me.txtCOMReadTimeout = New System.Windows.Forms.TextBox
        Me.Label24 = New System.Windows.Forms.Label
        Me.cbbCOMPortsHandshake = New System.Windows.Forms.ComboBox
        Me.txtCOMStopBit = New System.Windows.Forms.TextBox
        Me.txtCOMParity = New System.Windows.Forms.TextBox
        Me.txtCOMBaudRate = New System.Windows.Forms.TextBox
        Me.lblChannel = New System.Windows.Forms.Label
        Me.txtCH = New System.Windows.Forms.TextBox
        Me.txtPanID = New System.Windows.Forms.TextBox
        Me.rdbInterfaceGSM = New System.Windows.Forms.RadioButton
        Me.rdbInterfaceXBEE = New System.Windows.Forms.RadioButton
        Me.rdbInterfaceRS232 = New System.Windows.Forms.RadioButton
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtMyAddr = New System.Windows.Forms.TextBox
        Me.grpInterfaceXBEE = New System.Windows.Forms.GroupBox
        Me.rdbXBEE_AddressMode16BIT = New System.Windows.Forms.RadioButton
        Me.rdbXBEE_AddressMode64BIT = New System.Windows.Forms.RadioButton
        Me.lblFwVersion = New System.Windows.Forms.Label
        Me.lblCommandMode = New System.Windows.Forms.Label
        Me.buttReadXbeeNetworkInfo = New System.Windows.Forms.Button
        Me.buttWriteXbeeNetworkInfo = New System.Windows.Forms.Button
        Me.buttWriteCommand = New System.Windows.Forms.Button
        Me.Label14 = New System.Windows.Forms.Label
        Me.buttCSPROD_GSM_Clear = New System.Windows.Forms.Button
        Me.txtCSPROD_GSM_RxStatus = New System.Windows.Forms.TextBox
        Me.GroupBox19 = New System.Windows.Forms.GroupBox
        Me.txtCSPROD_GSM_SendATcmd3 = New System.Windows.Forms.TextBox
        Me.txtCSPROD_GSM_SendATcmd = New System.Windows.Forms.TextBox
        Me.butCSPROD_GSM_SendAT3 = New System.Windows.Forms.Button
        Me.butCSPROD_GSM_SendAT = New System.Windows.Forms.Button
        Me.txtCSPROD_GSM_SendATcmd2 = New System.Windows.Forms.TextBox
        Me.butCSPROD_GSM_SendAT2 = New System.Windows.Forms.Button
        Me.GroupBox18 = New System.Windows.Forms.GroupBox
        Me.txtHexString2 = New System.Windows.Forms.TextBox
        Me.butCSPROD_GSM_SendAT4 = New System.Windows.Forms.Button
        Me.butSendTMTC2 = New System.Windows.Forms.Button
        Me.txtCSPROD_GSM_SendATcmd4 = New System.Windows.Forms.TextBox
        Me.grbGSMTestConnectionTest = New System.Windows.Forms.GroupBox
        Me.buttSendATCmdWaitResponse1 = New System.Windows.Forms.Button
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.GroupBox12 = New System.Windows.Forms.GroupBox
        Me.GroupBox10 = New System.Windows.Forms.GroupBox
        Me.GroupBox8 = New System.Windows.Forms.GroupBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.rdbInterfaceWSL868 = New System.Windows.Forms.RadioButton
        Me.rdbInterfaceBITxxRM = New System.Windows.Forms.RadioButton
        Me.TabPage2 = New System.Windows.Forms.TabPage
        Me.TabControl2 = New System.Windows.Forms.TabControl
        Me.TabPage5 = New System.Windows.Forms.TabPage
        Me.GroupBox9 = New System.Windows.Forms.GroupBox
        Me.buttWriteNI = New System.Windows.Forms.Button
        Me.buttNodeDiscover = New System.Windows.Forms.Button
        Me.lwNodes = New System.Windows.Forms.ListView
        Me.Label3 = New System.Windows.Forms.Label
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtNodeDiscoveryTime = New System.Windows.Forms.TextBox
        Me.buttReadNI = New System.Windows.Forms.Button
        Me.txtNetworkIdentifier = New System.Windows.Forms.TextBox
        Me.TabPage6 = New System.Windows.Forms.TabPage
        Me.grpDestAddress = New System.Windows.Forms.GroupBox
        Me.txtDestinationAddress = New System.Windows.Forms.TextBox
        Me.buttWriteDestAddress = New System.Windows.Forms.Button
        Me.buttReadDestAddress = New System.Windows.Forms.Button
        Me.GroupBox6 = New System.Windows.Forms.GroupBox
        Me.buttAssociationInfo = New System.Windows.Forms.Button
        Me.lblAssociationInfo = New System.Windows.Forms.Label
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.buttReadCoordEnable = New System.Windows.Forms.Button
        Me.buttSetCoordinatorEnabled = New System.Windows.Forms.Button
        Me.rbCoordEnable = New System.Windows.Forms.RadioButton
        Me.rbCoordDisable = New System.Windows.Forms.RadioButton
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.chkInstEDPollCoordOnPinWake = New System.Windows.Forms.CheckBox
        Me.chkInstEDAutoAssociate = New System.Windows.Forms.CheckBox
        Me.chkInstEDReassingChannel = New System.Windows.Forms.CheckBox
        Me.chkInstEDReassingPanID = New System.Windows.Forms.CheckBox
        Me.buttA1EDWriteAssociation = New System.Windows.Forms.Button
        Me.buttReadA1EDAssociation = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.buttWriteCoordinatorAssociation = New System.Windows.Forms.Button
        Me.chkInstCoordAllowAssociate = New System.Windows.Forms.CheckBox
        Me.chkInstCoordReassingChannel = New System.Windows.Forms.CheckBox
        Me.buttReadCoordinatorAssociation = New System.Windows.Forms.Button
        Me.chkInstCoordReassingPanID = New System.Windows.Forms.CheckBox
        Me.grpChannelList = New System.Windows.Forms.GroupBox
        Me.xbeeChannelCh26 = New System.Windows.Forms.CheckBox
        Me.xbeeChannelCh25 = New System.Windows.Forms.CheckBox
        Me.xbeeChannelCh24 = New System.Windows.Forms.CheckBox
        Me.xbeeChannelCh23 = New System.Windows.Forms.CheckBox
        Me.xbeeChannelCh22 = New System.Windows.Forms.CheckBox
        Me.xbeeChannelCh21 = New System.Windows.Forms.CheckBox
        Me.xbeeChannelCh20 = New System.Windows.Forms.CheckBox
        Me.xbeeChannelCh19 = New System.Windows.Forms.CheckBox
        Me.xbeeChannelCh18 = New System.Windows.Forms.CheckBox
        Me.xbeeChannelCh17 = New System.Windows.Forms.CheckBox
        Me.xbeeChannelCh16 = New System.Windows.Forms.CheckBox
        Me.xbeeChannelCh15 = New System.Windows.Forms.CheckBox
        Me.xbeeChannelCh14 = New System.Windows.Forms.CheckBox
        Me.xbeeChannelCh13 = New System.Windows.Forms.CheckBox
        Me.xbeeChannelCh12 = New System.Windows.Forms.CheckBox
        Me.xbeeChannelCh11 = New System.Windows.Forms.CheckBox
        Me.butAllowedChannelSet = New System.Windows.Forms.Button
        Me.butAllowedChannelGet = New System.Windows.Forms.Button
        Me.TabPage3 = New System.Windows.Forms.TabPage
        Me.txtSendATcmd = New System.Windows.Forms.TextBox
        Me.TabPage4 = New System.Windows.Forms.TabPage
        Me.TabPage7 = New System.Windows.Forms.TabPage
        Me.Button24 = New System.Windows.Forms.Button
        Me.Button25 = New System.Windows.Forms.Button
        Me.TextBox16 = New System.Windows.Forms.TextBox
        Me.Label23 = New System.Windows.Forms.Label
        Me.Button22 = New System.Windows.Forms.Button
        Me.Button23 = New System.Windows.Forms.Button
        Me.TextBox15 = New System.Windows.Forms.TextBox
        Me.Label22 = New System.Windows.Forms.Label
        Me.Button20 = New System.Windows.Forms.Button
        Me.Button21 = New System.Windows.Forms.Button
        Me.TextBox14 = New System.Windows.Forms.TextBox
        Me.Label21 = New System.Windows.Forms.Label
        Me.Button18 = New System.Windows.Forms.Button
        Me.Button19 = New System.Windows.Forms.Button
        Me.TextBox13 = New System.Windows.Forms.TextBox
        Me.Label20 = New System.Windows.Forms.Label
        Me.Button16 = New System.Windows.Forms.Button
        Me.Button17 = New System.Windows.Forms.Button
        Me.TextBox12 = New System.Windows.Forms.TextBox
        Me.Label19 = New System.Windows.Forms.Label
        Me.Button7 = New System.Windows.Forms.Button
        Me.Button8 = New System.Windows.Forms.Button
        Me.TextBox6 = New System.Windows.Forms.TextBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.Button6 = New System.Windows.Forms.Button
        Me.Button5 = New System.Windows.Forms.Button
        Me.txtBITxxRMPowerLevel = New System.Windows.Forms.TextBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.SetATCmdDelay = New System.Windows.Forms.Button
        Me.Label10 = New System.Windows.Forms.Label
        Me.txtBITxxRM_CharDelayMS = New System.Windows.Forms.TextBox
        Me.chkBITxxRMEnableATcmdCharDelay = New System.Windows.Forms.CheckBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.TextBox4 = New System.Windows.Forms.TextBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.Button2 = New System.Windows.Forms.Button
        Me.Button4 = New System.Windows.Forms.Button
        Me.TextBox5 = New System.Windows.Forms.TextBox
        Me.TabPage8 = New System.Windows.Forms.TabPage
        Me.grpSuperUser = New System.Windows.Forms.GroupBox
        Me.buttCheckSuperUserPassword = New System.Windows.Forms.Button
        Me.Label49 = New System.Windows.Forms.Label
        Me.Label36 = New System.Windows.Forms.Label
        Me.lblNumOfByteLogin = New System.Windows.Forms.Label
        Me.buttGenerate = New System.Windows.Forms.Button
        Me.txtSuperUserPassword1 = New System.Windows.Forms.TextBox
        Me.txtSuperUserLogin1 = New System.Windows.Forms.TextBox
        Me.Label35 = New System.Windows.Forms.Label
        Me.Button43 = New System.Windows.Forms.Button
        Me.buttWriteSuperUserPassword = New System.Windows.Forms.Button
        Me.txtSuperUserLoginOut = New System.Windows.Forms.TextBox
        Me.Label50 = New System.Windows.Forms.Label
        Me.lblStatus = New System.Windows.Forms.Label
        Me.GroupBox16 = New System.Windows.Forms.GroupBox
        Me.Label48 = New System.Windows.Forms.Label
        Me.txtWriteCntrIdx = New System.Windows.Forms.TextBox
        Me.Label43 = New System.Windows.Forms.Label
        Me.Label44 = New System.Windows.Forms.Label
        Me.Label45 = New System.Windows.Forms.Label
        Me.Label46 = New System.Windows.Forms.Label
        Me.Label47 = New System.Windows.Forms.Label
        Me.txtCounter10 = New System.Windows.Forms.TextBox
        Me.txtCounter09 = New System.Windows.Forms.TextBox
        Me.txtCounter08 = New System.Windows.Forms.TextBox
        Me.txtCounter07 = New System.Windows.Forms.TextBox
        Me.txtCounter06 = New System.Windows.Forms.TextBox
        Me.Label42 = New System.Windows.Forms.Label
        Me.txtCounter05 = New System.Windows.Forms.TextBox
        Me.Label41 = New System.Windows.Forms.Label
        Me.txtCounter04 = New System.Windows.Forms.TextBox
        Me.Label40 = New System.Windows.Forms.Label
        Me.txtCounter03 = New System.Windows.Forms.TextBox
        Me.Label39 = New System.Windows.Forms.Label
        Me.txtCounter02 = New System.Windows.Forms.TextBox
        Me.Label38 = New System.Windows.Forms.Label
        Me.txtCounter01 = New System.Windows.Forms.TextBox
        Me.Label37 = New System.Windows.Forms.Label
        Me.buttWriteCounters = New System.Windows.Forms.Button
        Me.Button47 = New System.Windows.Forms.Button
        Me.GroupBox15 = New System.Windows.Forms.GroupBox
        Me.Button33 = New System.Windows.Forms.Button
        Me.Button28 = New System.Windows.Forms.Button
        Me.Button30 = New System.Windows.Forms.Button
        Me.Label30 = New System.Windows.Forms.Label
        Me.txtWSL868_PanId = New System.Windows.Forms.TextBox
        Me.txtWSL868_Ch = New System.Windows.Forms.TextBox
        Me.Label31 = New System.Windows.Forms.Label
        Me.txtWSL868_MyAddr = New System.Windows.Forms.TextBox
        Me.Label32 = New System.Windows.Forms.Label
        Me.Button29 = New System.Windows.Forms.Button
        Me.Button39 = New System.Windows.Forms.Button
        Me.Button40 = New System.Windows.Forms.Button
        Me.txtWSL868_PowerAmplitude = New System.Windows.Forms.TextBox
        Me.Label29 = New System.Windows.Forms.Label
        Me.Button1 = New System.Windows.Forms.Button
        Me.Button3 = New System.Windows.Forms.Button
        Me.txtWSL868_WakeupTime = New System.Windows.Forms.TextBox
        Me.Label81 = New System.Windows.Forms.Label
        Me.GroupBox11 = New System.Windows.Forms.GroupBox
        Me.Button34 = New System.Windows.Forms.Button
        Me.Button41 = New System.Windows.Forms.Button
        Me.chkWSL868_IsSniffer = New System.Windows.Forms.CheckBox
        Me.buttWriteSerialNumber = New System.Windows.Forms.Button
        Me.Button46 = New System.Windows.Forms.Button
        Me.txtWSL868_SerialNumber = New System.Windows.Forms.TextBox
        Me.Label34 = New System.Windows.Forms.Label
        Me.GroupBox7 = New System.Windows.Forms.GroupBox
        Me.txtDestNodeID = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label26 = New System.Windows.Forms.Label
        Me.Button27 = New System.Windows.Forms.Button
        Me.Label6 = New System.Windows.Forms.Label
        Me.txtWSL868HexString = New System.Windows.Forms.TextBox
        Me.TextBox2 = New System.Windows.Forms.TextBox
        Me.Button26 = New System.Windows.Forms.Button
        Me.Button44 = New System.Windows.Forms.Button
        Me.txtWSL868_DeviceVersion = New System.Windows.Forms.TextBox
        Me.Label33 = New System.Windows.Forms.Label
        Me.Button31 = New System.Windows.Forms.Button
        Me.Button32 = New System.Windows.Forms.Button
        Me.txtWSL868_CCA = New System.Windows.Forms.TextBox
        Me.Label25 = New System.Windows.Forms.Label
        Me.Button35 = New System.Windows.Forms.Button
        Me.Button36 = New System.Windows.Forms.Button
        Me.txtWSL868_RFconfig = New System.Windows.Forms.TextBox
        Me.Label27 = New System.Windows.Forms.Label
        Me.Button37 = New System.Windows.Forms.Button
        Me.Button38 = New System.Windows.Forms.Button
        Me.txtWSL868_PacketLength = New System.Windows.Forms.TextBox
        Me.Label28 = New System.Windows.Forms.Label
        Me.Panel3 = New System.Windows.Forms.Panel
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.ToolStrip1 = New System.Windows.Forms.ToolStrip
        Me.ToolStripLabel1 = New System.Windows.Forms.ToolStripLabel
        Me.cboInterfaceList = New System.Windows.Forms.ToolStripComboBox
        Me.tsbuttRefreshConnections = New System.Windows.Forms.ToolStripButton
        Me.tsbuttOpenConnection = New System.Windows.Forms.ToolStripButton
        Me.tsbuttCloseConnection = New System.Windows.Forms.ToolStripButton
        Me.tsbuttConnectionConfigure = New System.Windows.Forms.ToolStripButton
        Me.ToolStripButton1 = New System.Windows.Forms.ToolStripButton
        Me.ToolStripSeparator4 = New System.Windows.Forms.ToolStripSeparator
        Me.Button9 = New System.Windows.Forms.Button
        Me.Button10 = New System.Windows.Forms.Button
        Me.TextBox7 = New System.Windows.Forms.TextBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.Button11 = New System.Windows.Forms.Button
        Me.Button12 = New System.Windows.Forms.Button
        Me.TextBox8 = New System.Windows.Forms.TextBox
        Me.Label15 = New System.Windows.Forms.Label
        Me.Button13 = New System.Windows.Forms.Button
        Me.Label16 = New System.Windows.Forms.Label
        Me.TextBox9 = New System.Windows.Forms.TextBox
        Me.CheckBox1 = New System.Windows.Forms.CheckBox
        Me.Label17 = New System.Windows.Forms.Label
        Me.TextBox10 = New System.Windows.Forms.TextBox
        Me.Label18 = New System.Windows.Forms.Label
        Me.Button14 = New System.Windows.Forms.Button
        Me.Button15 = New System.Windows.Forms.Button
        Me.TextBox11 = New System.Windows.Forms.TextBox
        Me.StatusStrip = New System.Windows.Forms.StatusStrip
        Me.prbWaitAssociation = New System.Windows.Forms.ToolStripProgressBar
        Me.lblAssociationSecondsLeft = New System.Windows.Forms.ToolStripStatusLabel
        Me.ttssbConnectionStatus = New System.Windows.Forms.ToolStripSplitButton
        Me.ttssbCOMMport = New System.Windows.Forms.ToolStripStatusLabel
        Me.ttssbPAN = New System.Windows.Forms.ToolStripStatusLabel
        Me.ttssbCH = New System.Windows.Forms.ToolStripStatusLabel
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel
        Me.ttssbMYNodeID = New System.Windows.Forms.ToolStripStatusLabel
        Me.ttssbMode = New System.Windows.Forms.ToolStripStatusLabel
        Me.tlslblTimestamp = New System.Windows.Forms.ToolStripStatusLabel
        Me.ttssbPhoneNumber = New System.Windows.Forms.ToolStripStatusLabel
        Me.timerUpdateStatusBar = New System.Windows.Forms.Timer(Me.components)
        Me.GroupBox5.SuspendLayout()
        Me.grpInterfaceXBEE.SuspendLayout()
        Me.GroupBox19.SuspendLayout()
        Me.GroupBox18.SuspendLayout()
        Me.grbGSMTestConnectionTest.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox10.SuspendLayout()
        Me.GroupBox8.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabControl2.SuspendLayout()
        Me.TabPage5.SuspendLayout()
        Me.GroupBox9.SuspendLayout()
        Me.TabPage6.SuspendLayout()
        Me.grpDestAddress.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.grpChannelList.SuspendLayout()
        Me.TabPage3.SuspendLayout()
        Me.TabPage7.SuspendLayout()
        Me.TabPage8.SuspendLayout()
        Me.grpSuperUser.SuspendLayout()
        Me.GroupBox16.SuspendLayout()
        Me.GroupBox15.SuspendLayout()
        Me.GroupBox11.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.Panel3.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.ToolStrip1.SuspendLayout()
        Me.StatusStrip.SuspendLayout()
        Me.SuspendLayout()
        '
        'Label1
        '
        Me.Label1.AccessibleDescription = Nothing
        Me.Label1.AccessibleName = Nothing
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Font = Nothing
        Me.Label1.Name = "Label1"
        '
        'txtGSMnumber
        '
        Me.txtGSMnumber.AccessibleDescription = Nothing
        Me.txtGSMnumber.AccessibleName = Nothing
        resources.ApplyResources(Me.txtGSMnumber, "txtGSMnumber")
        Me.txtGSMnumber.BackgroundImage = Nothing
        Me.txtGSMnumber.Font = Nothing
        Me.txtGSMnumber.Name = "txtGSMnumber"
        '
        'GroupBox5
        '
        Me.GroupBox5.AccessibleDescription = Nothing
        Me.GroupBox5.AccessibleName = Nothing
        resources.ApplyResources(Me.GroupBox5, "GroupBox5")
        Me.GroupBox5.BackgroundImage = Nothing
        Me.GroupBox5.Controls.Add(Me.txtCOMReadTimeout)
        Me.GroupBox5.Controls.Add(Me.Label24)
        Me.GroupBox5.Controls.Add(Me.cbbCOMPortsHandshake)
        Me.GroupBox5.Controls.Add(Me.txtCOMStopBit)
        Me.GroupBox5.Controls.Add(Me.txtCOMParity)
        Me.GroupBox5.Controls.Add(Me.txtCOMBaudRate)
        Me.GroupBox5.Font = Nothing
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.TabStop = False
        '
        'txtCOMReadTimeout
        '
        Me.txtCOMReadTimeout.AccessibleDescription = Nothing
        Me.txtCOMReadTimeout.AccessibleName = Nothing
        resources.ApplyResources(Me.txtCOMReadTimeout, "txtCOMReadTimeout")
        Me.txtCOMReadTimeout.BackgroundImage = Nothing
        Me.txtCOMReadTimeout.Font = Nothing
        Me.txtCOMReadTimeout.Name = "txtCOMReadTimeout"
        '
        'Label24
        '
        Me.Label24.AccessibleDescription = Nothing
        Me.Label24.AccessibleName = Nothing
        resources.ApplyResources(Me.Label24, "Label24")
        Me.Label24.Font = Nothing
        Me.Label24.Name = "Label24"
        '
        'cbbCOMPortsHandshake
        '
        Me.cbbCOMPortsHandshake.AccessibleDescription = Nothing
        Me.cbbCOMPortsHandshake.AccessibleName = Nothing
        resources.ApplyResources(Me.cbbCOMPortsHandshake, "cbbCOMPortsHandshake")
        Me.cbbCOMPortsHandshake.BackgroundImage = Nothing
        Me.cbbCOMPortsHandshake.Font = Nothing
        Me.cbbCOMPortsHandshake.FormattingEnabled = True
        Me.cbbCOMPortsHandshake.Name = "cbbCOMPortsHandshake"
        '
        'txtCOMStopBit
        '
        Me.txtCOMStopBit.AccessibleDescription = Nothing
        Me.txtCOMStopBit.AccessibleName = Nothing
        resources.ApplyResources(Me.txtCOMStopBit, "txtCOMStopBit")
        Me.txtCOMStopBit.BackgroundImage = Nothing
        Me.txtCOMStopBit.Font = Nothing
        Me.txtCOMStopBit.Name = "txtCOMStopBit"
        '
        'txtCOMParity
        '
        Me.txtCOMParity.AccessibleDescription = Nothing
        Me.txtCOMParity.AccessibleName = Nothing
        resources.ApplyResources(Me.txtCOMParity, "txtCOMParity")
        Me.txtCOMParity.BackgroundImage = Nothing
        Me.txtCOMParity.Font = Nothing
        Me.txtCOMParity.Name = "txtCOMParity"
        '
        'txtCOMBaudRate
        '
        Me.txtCOMBaudRate.AccessibleDescription = Nothing
        Me.txtCOMBaudRate.AccessibleName = Nothing
        resources.ApplyResources(Me.txtCOMBaudRate, "txtCOMBaudRate")
        Me.txtCOMBaudRate.BackgroundImage = Nothing
        Me.txtCOMBaudRate.Font = Nothing
        Me.txtCOMBaudRate.Name = "txtCOMBaudRate"
        '
        'lblChannel
        '
        Me.lblChannel.AccessibleDescription = Nothing
        Me.lblChannel.AccessibleName = Nothing
        resources.ApplyResources(Me.lblChannel, "lblChannel")
        Me.lblChannel.Font = Nothing
        Me.lblChannel.Name = "lblChannel"
        '
        'txtCH
        '
        Me.txtCH.AccessibleDescription = Nothing
        Me.txtCH.AccessibleName = Nothing
        resources.ApplyResources(Me.txtCH, "txtCH")
        Me.txtCH.BackgroundImage = Nothing
        Me.txtCH.Font = Nothing
        Me.txtCH.Name = "txtCH"
        '
        'txtPanID
        '
        Me.txtPanID.AccessibleDescription = Nothing
        Me.txtPanID.AccessibleName = Nothing
        resources.ApplyResources(Me.txtPanID, "txtPanID")
        Me.txtPanID.BackgroundImage = Nothing
        Me.txtPanID.Font = Nothing
        Me.txtPanID.Name = "txtPanID"
        '
        'rdbInterfaceGSM
        '
        Me.rdbInterfaceGSM.AccessibleDescription = Nothing
        Me.rdbInterfaceGSM.AccessibleName = Nothing
        resources.ApplyResources(Me.rdbInterfaceGSM, "rdbInterfaceGSM")
        Me.rdbInterfaceGSM.BackgroundImage = Nothing
        Me.rdbInterfaceGSM.Font = Nothing
        Me.rdbInterfaceGSM.Name = "rdbInterfaceGSM"
        Me.rdbInterfaceGSM.UseVisualStyleBackColor = True
        '
        'rdbInterfaceXBEE
        '
        Me.rdbInterfaceXBEE.AccessibleDescription = Nothing
        Me.rdbInterfaceXBEE.AccessibleName = Nothing
        resources.ApplyResources(Me.rdbInterfaceXBEE, "rdbInterfaceXBEE")
        Me.rdbInterfaceXBEE.BackgroundImage = Nothing
        Me.rdbInterfaceXBEE.Font = Nothing
        Me.rdbInterfaceXBEE.Name = "rdbInterfaceXBEE"
        Me.rdbInterfaceXBEE.UseVisualStyleBackColor = True
        '
        'rdbInterfaceRS232
        '
        Me.rdbInterfaceRS232.AccessibleDescription = Nothing
        Me.rdbInterfaceRS232.AccessibleName = Nothing
        resources.ApplyResources(Me.rdbInterfaceRS232, "rdbInterfaceRS232")
        Me.rdbInterfaceRS232.BackgroundImage = Nothing
        Me.rdbInterfaceRS232.Font = Nothing
        Me.rdbInterfaceRS232.Name = "rdbInterfaceRS232"
        Me.rdbInterfaceRS232.UseVisualStyleBackColor = True
        '
        'Label2
        '
        Me.Label2.AccessibleDescription = Nothing
        Me.Label2.AccessibleName = Nothing
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Font = Nothing
        Me.Label2.Name = "Label2"
        '
        'txtMyAddr
        '
        Me.txtMyAddr.AccessibleDescription = Nothing
        Me.txtMyAddr.AccessibleName = Nothing
        resources.ApplyResources(Me.txtMyAddr, "txtMyAddr")
        Me.txtMyAddr.BackgroundImage = Nothing
        Me.txtMyAddr.Font = Nothing
        Me.txtMyAddr.Name = "txtMyAddr"
        '
        'grpInterfaceXBEE
        '
        Me.grpInterfaceXBEE.AccessibleDescription = Nothing
        Me.grpInterfaceXBEE.AccessibleName = Nothing
        resources.ApplyResources(Me.grpInterfaceXBEE, "grpInterfaceXBEE")
        Me.grpInterfaceXBEE.BackgroundImage = Nothing
        Me.grpInterfaceXBEE.Controls.Add(Me.rdbXBEE_AddressMode16BIT)
        Me.grpInterfaceXBEE.Controls.Add(Me.rdbXBEE_AddressMode64BIT)
        Me.grpInterfaceXBEE.Font = Nothing
        Me.grpInterfaceXBEE.Name = "grpInterfaceXBEE"
        Me.grpInterfaceXBEE.TabStop = False
        '
        'rdbXBEE_AddressMode16BIT
        '
        Me.rdbXBEE_AddressMode16BIT.AccessibleDescription = Nothing
        Me.rdbXBEE_AddressMode16BIT.AccessibleName = Nothing
        resources.ApplyResources(Me.rdbXBEE_AddressMode16BIT, "rdbXBEE_AddressMode16BIT")
        Me.rdbXBEE_AddressMode16BIT.BackgroundImage = Nothing
        Me.rdbXBEE_AddressMode16BIT.Checked = True
        Me.rdbXBEE_AddressMode16BIT.Font = Nothing
        Me.rdbXBEE_AddressMode16BIT.Name = "rdbXBEE_AddressMode16BIT"
        Me.rdbXBEE_AddressMode16BIT.TabStop = True
        Me.rdbXBEE_AddressMode16BIT.UseVisualStyleBackColor = True
        '
        'rdbXBEE_AddressMode64BIT
        '
        Me.rdbXBEE_AddressMode64BIT.AccessibleDescription = Nothing
        Me.rdbXBEE_AddressMode64BIT.AccessibleName = Nothing
        resources.ApplyResources(Me.rdbXBEE_AddressMode64BIT, "rdbXBEE_AddressMode64BIT")
        Me.rdbXBEE_AddressMode64BIT.BackgroundImage = Nothing
        Me.rdbXBEE_AddressMode64BIT.Font = Nothing
        Me.rdbXBEE_AddressMode64BIT.Name = "rdbXBEE_AddressMode64BIT"
        Me.rdbXBEE_AddressMode64BIT.UseVisualStyleBackColor = True
        '
        'lblFwVersion
        '
        Me.lblFwVersion.AccessibleDescription = Nothing
        Me.lblFwVersion.AccessibleName = Nothing
        resources.ApplyResources(Me.lblFwVersion, "lblFwVersion")
        Me.lblFwVersion.BackColor = System.Drawing.Color.Transparent
        Me.lblFwVersion.Name = "lblFwVersion"
        '
        'lblCommandMode
        '
        Me.lblCommandMode.AccessibleDescription = Nothing
        Me.lblCommandMode.AccessibleName = Nothing
        resources.ApplyResources(Me.lblCommandMode, "lblCommandMode")
        Me.lblCommandMode.BackColor = System.Drawing.Color.Transparent
        Me.lblCommandMode.Name = "lblCommandMode"
        '
        'buttReadXbeeNetworkInfo
        '
        Me.buttReadXbeeNetworkInfo.AccessibleDescription = Nothing
        Me.buttReadXbeeNetworkInfo.AccessibleName = Nothing
        resources.ApplyResources(Me.buttReadXbeeNetworkInfo, "buttReadXbeeNetworkInfo")
        Me.buttReadXbeeNetworkInfo.BackgroundImage = Nothing
        Me.buttReadXbeeNetworkInfo.Font = Nothing
        Me.buttReadXbeeNetworkInfo.Name = "buttReadXbeeNetworkInfo"
        Me.buttReadXbeeNetworkInfo.UseVisualStyleBackColor = True
        '
        'buttWriteXbeeNetworkInfo
        '
        Me.buttWriteXbeeNetworkInfo.AccessibleDescription = Nothing
        Me.buttWriteXbeeNetworkInfo.AccessibleName = Nothing
        resources.ApplyResources(Me.buttWriteXbeeNetworkInfo, "buttWriteXbeeNetworkInfo")
        Me.buttWriteXbeeNetworkInfo.BackgroundImage = Nothing
        Me.buttWriteXbeeNetworkInfo.Font = Nothing
        Me.buttWriteXbeeNetworkInfo.Name = "buttWriteXbeeNetworkInfo"
        Me.buttWriteXbeeNetworkInfo.UseVisualStyleBackColor = True
        '
        'buttWriteCommand
        '
        Me.buttWriteCommand.AccessibleDescription = Nothing
        Me.buttWriteCommand.AccessibleName = Nothing
        resources.ApplyResources(Me.buttWriteCommand, "buttWriteCommand")
        Me.buttWriteCommand.BackgroundImage = Nothing
        Me.buttWriteCommand.Font = Nothing
        Me.buttWriteCommand.Name = "buttWriteCommand"
        Me.buttWriteCommand.UseVisualStyleBackColor = True
        '
        'Label14
        '
        Me.Label14.AccessibleDescription = Nothing
        Me.Label14.AccessibleName = Nothing
        resources.ApplyResources(Me.Label14, "Label14")
        Me.Label14.Font = Nothing
        Me.Label14.Name = "Label14"
        '
        'buttCSPROD_GSM_Clear
        '
        resources.ApplyResources(Me.buttCSPROD_GSM_Clear, "buttCSPROD_GSM_Clear")
        Me.buttCSPROD_GSM_Clear.BackgroundImage = Nothing
        Me.buttCSPROD_GSM_Clear.Font = Nothing
        Me.buttCSPROD_GSM_Clear.Name = "buttCSPROD_GSM_Clear"
        '
        'txtCSPROD_GSM_RxStatus
        '
        resources.ApplyResources(Me.txtCSPROD_GSM_RxStatus, "txtCSPROD_GSM_RxStatus")
        Me.txtCSPROD_GSM_RxStatus.BackgroundImage = Nothing
        Me.txtCSPROD_GSM_RxStatus.Font = Nothing
        Me.txtCSPROD_GSM_RxStatus.Name = "txtCSPROD_GSM_RxStatus"
        Me.txtCSPROD_GSM_RxStatus.ReadOnly = True
        '
        'GroupBox19
        '
        Me.GroupBox19.AccessibleDescription = Nothing
        Me.GroupBox19.AccessibleName = Nothing
        resources.ApplyResources(Me.GroupBox19, "GroupBox19")
        Me.GroupBox19.BackgroundImage = Nothing
        Me.GroupBox19.Controls.Add(Me.txtCSPROD_GSM_SendATcmd3)
        Me.GroupBox19.Controls.Add(Me.txtCSPROD_GSM_SendATcmd)
        Me.GroupBox19.Controls.Add(Me.butCSPROD_GSM_SendAT3)
        Me.GroupBox19.Controls.Add(Me.butCSPROD_GSM_SendAT)
        Me.GroupBox19.Controls.Add(Me.txtCSPROD_GSM_SendATcmd2)
        Me.GroupBox19.Controls.Add(Me.butCSPROD_GSM_SendAT2)
        Me.GroupBox19.Font = Nothing
        Me.GroupBox19.Name = "GroupBox19"
        Me.GroupBox19.TabStop = False
        '
        'txtCSPROD_GSM_SendATcmd3
        '
        Me.txtCSPROD_GSM_SendATcmd3.AccessibleDescription = Nothing
        Me.txtCSPROD_GSM_SendATcmd3.AccessibleName = Nothing
        resources.ApplyResources(Me.txtCSPROD_GSM_SendATcmd3, "txtCSPROD_GSM_SendATcmd3")
        Me.txtCSPROD_GSM_SendATcmd3.BackgroundImage = Nothing
        Me.txtCSPROD_GSM_SendATcmd3.Font = Nothing
        Me.txtCSPROD_GSM_SendATcmd3.Name = "txtCSPROD_GSM_SendATcmd3"
        '
        'txtCSPROD_GSM_SendATcmd
        '
        Me.txtCSPROD_GSM_SendATcmd.AccessibleDescription = Nothing
        Me.txtCSPROD_GSM_SendATcmd.AccessibleName = Nothing
        resources.ApplyResources(Me.txtCSPROD_GSM_SendATcmd, "txtCSPROD_GSM_SendATcmd")
        Me.txtCSPROD_GSM_SendATcmd.BackgroundImage = Nothing
        Me.txtCSPROD_GSM_SendATcmd.Font = Nothing
        Me.txtCSPROD_GSM_SendATcmd.Name = "txtCSPROD_GSM_SendATcmd"
        '
        'butCSPROD_GSM_SendAT3
        '
        Me.butCSPROD_GSM_SendAT3.AccessibleDescription = Nothing
        Me.butCSPROD_GSM_SendAT3.AccessibleName = Nothing
        resources.ApplyResources(Me.butCSPROD_GSM_SendAT3, "butCSPROD_GSM_SendAT3")
        Me.butCSPROD_GSM_SendAT3.BackgroundImage = Nothing
        Me.butCSPROD_GSM_SendAT3.Font = Nothing
        Me.butCSPROD_GSM_SendAT3.Name = "butCSPROD_GSM_SendAT3"
        Me.butCSPROD_GSM_SendAT3.UseVisualStyleBackColor = True
        '
        'butCSPROD_GSM_SendAT
        '
        Me.butCSPROD_GSM_SendAT.AccessibleDescription = Nothing
        Me.butCSPROD_GSM_SendAT.AccessibleName = Nothing
        resources.ApplyResources(Me.butCSPROD_GSM_SendAT, "butCSPROD_GSM_SendAT")
        Me.butCSPROD_GSM_SendAT.BackgroundImage = Nothing
        Me.butCSPROD_GSM_SendAT.Font = Nothing
        Me.butCSPROD_GSM_SendAT.Name = "butCSPROD_GSM_SendAT"
        Me.butCSPROD_GSM_SendAT.UseVisualStyleBackColor = True
        '
        'txtCSPROD_GSM_SendATcmd2
        '
        Me.txtCSPROD_GSM_SendATcmd2.AccessibleDescription = Nothing
        Me.txtCSPROD_GSM_SendATcmd2.AccessibleName = Nothing
        resources.ApplyResources(Me.txtCSPROD_GSM_SendATcmd2, "txtCSPROD_GSM_SendATcmd2")
        Me.txtCSPROD_GSM_SendATcmd2.BackgroundImage = Nothing
        Me.txtCSPROD_GSM_SendATcmd2.Font = Nothing
        Me.txtCSPROD_GSM_SendATcmd2.Name = "txtCSPROD_GSM_SendATcmd2"
        '
        'butCSPROD_GSM_SendAT2
        '
        Me.butCSPROD_GSM_SendAT2.AccessibleDescription = Nothing
        Me.butCSPROD_GSM_SendAT2.AccessibleName = Nothing
        resources.ApplyResources(Me.butCSPROD_GSM_SendAT2, "butCSPROD_GSM_SendAT2")
        Me.butCSPROD_GSM_SendAT2.BackgroundImage = Nothing
        Me.butCSPROD_GSM_SendAT2.Font = Nothing
        Me.butCSPROD_GSM_SendAT2.Name = "butCSPROD_GSM_SendAT2"
        Me.butCSPROD_GSM_SendAT2.UseVisualStyleBackColor = True
        '
        'GroupBox18
        '
        Me.GroupBox18.AccessibleDescription = Nothing
        Me.GroupBox18.AccessibleName = Nothing
        resources.ApplyResources(Me.GroupBox18, "GroupBox18")
        Me.GroupBox18.BackgroundImage = Nothing
        Me.GroupBox18.Controls.Add(Me.txtHexString2)
        Me.GroupBox18.Controls.Add(Me.butCSPROD_GSM_SendAT4)
        Me.GroupBox18.Controls.Add(Me.butSendTMTC2)
        Me.GroupBox18.Controls.Add(Me.txtCSPROD_GSM_SendATcmd4)
        Me.GroupBox18.Font = Nothing
        Me.GroupBox18.Name = "GroupBox18"
        Me.GroupBox18.TabStop = False
        '
        'txtHexString2
        '
        Me.txtHexString2.AccessibleDescription = Nothing
        Me.txtHexString2.AccessibleName = Nothing
        resources.ApplyResources(Me.txtHexString2, "txtHexString2")
        Me.txtHexString2.BackgroundImage = Nothing
        Me.txtHexString2.Font = Nothing
        Me.txtHexString2.Name = "txtHexString2"
        '
        'butCSPROD_GSM_SendAT4
        '
        Me.butCSPROD_GSM_SendAT4.AccessibleDescription = Nothing
        Me.butCSPROD_GSM_SendAT4.AccessibleName = Nothing
        resources.ApplyResources(Me.butCSPROD_GSM_SendAT4, "butCSPROD_GSM_SendAT4")
        Me.butCSPROD_GSM_SendAT4.BackgroundImage = Nothing
        Me.butCSPROD_GSM_SendAT4.Font = Nothing
        Me.butCSPROD_GSM_SendAT4.Name = "butCSPROD_GSM_SendAT4"
        Me.butCSPROD_GSM_SendAT4.UseVisualStyleBackColor = True
        '
        'butSendTMTC2
        '
        Me.butSendTMTC2.AccessibleDescription = Nothing
        Me.butSendTMTC2.AccessibleName = Nothing
        resources.ApplyResources(Me.butSendTMTC2, "butSendTMTC2")
        Me.butSendTMTC2.BackgroundImage = Nothing
        Me.butSendTMTC2.Font = Nothing
        Me.butSendTMTC2.Name = "butSendTMTC2"
        Me.butSendTMTC2.UseVisualStyleBackColor = True
        '
        'txtCSPROD_GSM_SendATcmd4
        '
        Me.txtCSPROD_GSM_SendATcmd4.AccessibleDescription = Nothing
        Me.txtCSPROD_GSM_SendATcmd4.AccessibleName = Nothing
        resources.ApplyResources(Me.txtCSPROD_GSM_SendATcmd4, "txtCSPROD_GSM_SendATcmd4")
        Me.txtCSPROD_GSM_SendATcmd4.BackgroundImage = Nothing
        Me.txtCSPROD_GSM_SendATcmd4.Font = Nothing
        Me.txtCSPROD_GSM_SendATcmd4.Name = "txtCSPROD_GSM_SendATcmd4"
        '
        'grbGSMTestConnectionTest
        '
        Me.grbGSMTestConnectionTest.AccessibleDescription = Nothing
        Me.grbGSMTestConnectionTest.AccessibleName = Nothing
        resources.ApplyResources(Me.grbGSMTestConnectionTest, "grbGSMTestConnectionTest")
        Me.grbGSMTestConnectionTest.BackgroundImage = Nothing
        Me.grbGSMTestConnectionTest.Controls.Add(Me.GroupBox19)
        Me.grbGSMTestConnectionTest.Controls.Add(Me.Label14)
        Me.grbGSMTestConnectionTest.Controls.Add(Me.GroupBox18)
        Me.grbGSMTestConnectionTest.Controls.Add(Me.buttCSPROD_GSM_Clear)
        Me.grbGSMTestConnectionTest.Controls.Add(Me.txtCSPROD_GSM_RxStatus)
        Me.grbGSMTestConnectionTest.Font = Nothing
        Me.grbGSMTestConnectionTest.Name = "grbGSMTestConnectionTest"
        Me.grbGSMTestConnectionTest.TabStop = False
        '
        'buttSendATCmdWaitResponse1
        '
        Me.buttSendATCmdWaitResponse1.AccessibleDescription = Nothing
        Me.buttSendATCmdWaitResponse1.AccessibleName = Nothing
        resources.ApplyResources(Me.buttSendATCmdWaitResponse1, "buttSendATCmdWaitResponse1")
        Me.buttSendATCmdWaitResponse1.BackgroundImage = Nothing
        Me.buttSendATCmdWaitResponse1.Font = Nothing
        Me.buttSendATCmdWaitResponse1.Name = "buttSendATCmdWaitResponse1"
        Me.buttSendATCmdWaitResponse1.UseVisualStyleBackColor = True
        '
        'TabControl1
        '
        Me.TabControl1.AccessibleDescription = Nothing
        Me.TabControl1.AccessibleName = Nothing
        resources.ApplyResources(Me.TabControl1, "TabControl1")
        Me.TabControl1.BackgroundImage = Nothing
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage3)
        Me.TabControl1.Controls.Add(Me.TabPage4)
        Me.TabControl1.Controls.Add(Me.TabPage7)
        Me.TabControl1.Controls.Add(Me.TabPage8)
        Me.TabControl1.Font = Nothing
        Me.TabControl1.Multiline = True
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        '
        'TabPage1
        '
        Me.TabPage1.AccessibleDescription = Nothing
        Me.TabPage1.AccessibleName = Nothing
        resources.ApplyResources(Me.TabPage1, "TabPage1")
        Me.TabPage1.BackgroundImage = Nothing
        Me.TabPage1.Controls.Add(Me.GroupBox3)
        Me.TabPage1.Font = Nothing
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.AccessibleDescription = Nothing
        Me.GroupBox3.AccessibleName = Nothing
        resources.ApplyResources(Me.GroupBox3, "GroupBox3")
        Me.GroupBox3.BackgroundImage = Nothing
        Me.GroupBox3.Controls.Add(Me.GroupBox12)
        Me.GroupBox3.Controls.Add(Me.GroupBox10)
        Me.GroupBox3.Controls.Add(Me.GroupBox5)
        Me.GroupBox3.Controls.Add(Me.GroupBox8)
        Me.GroupBox3.Controls.Add(Me.rdbInterfaceWSL868)
        Me.GroupBox3.Controls.Add(Me.rdbInterfaceGSM)
        Me.GroupBox3.Controls.Add(Me.rdbInterfaceRS232)
        Me.GroupBox3.Controls.Add(Me.rdbInterfaceXBEE)
        Me.GroupBox3.Controls.Add(Me.rdbInterfaceBITxxRM)
        Me.GroupBox3.Font = Nothing
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.TabStop = False
        '
        'GroupBox12
        '
        Me.GroupBox12.AccessibleDescription = Nothing
        Me.GroupBox12.AccessibleName = Nothing
        resources.ApplyResources(Me.GroupBox12, "GroupBox12")
        Me.GroupBox12.BackgroundImage = Nothing
        Me.GroupBox12.Font = Nothing
        Me.GroupBox12.Name = "GroupBox12"
        Me.GroupBox12.TabStop = False
        '
        'GroupBox10
        '
        Me.GroupBox10.AccessibleDescription = Nothing
        Me.GroupBox10.AccessibleName = Nothing
        resources.ApplyResources(Me.GroupBox10, "GroupBox10")
        Me.GroupBox10.BackgroundImage = Nothing
        Me.GroupBox10.Controls.Add(Me.txtGSMnumber)
        Me.GroupBox10.Controls.Add(Me.Label1)
        Me.GroupBox10.Font = Nothing
        Me.GroupBox10.Name = "GroupBox10"
        Me.GroupBox10.TabStop = False
        '
        'GroupBox8
        '
        Me.GroupBox8.AccessibleDescription = Nothing
        Me.GroupBox8.AccessibleName = Nothing
        resources.ApplyResources(Me.GroupBox8, "GroupBox8")
        Me.GroupBox8.BackgroundImage = Nothing
        Me.GroupBox8.Controls.Add(Me.buttWriteCommand)
        Me.GroupBox8.Controls.Add(Me.buttReadXbeeNetworkInfo)
        Me.GroupBox8.Controls.Add(Me.grpInterfaceXBEE)
        Me.GroupBox8.Controls.Add(Me.buttWriteXbeeNetworkInfo)
        Me.GroupBox8.Controls.Add(Me.Label5)
        Me.GroupBox8.Controls.Add(Me.txtPanID)
        Me.GroupBox8.Controls.Add(Me.txtCH)
        Me.GroupBox8.Controls.Add(Me.lblChannel)
        Me.GroupBox8.Controls.Add(Me.txtMyAddr)
        Me.GroupBox8.Controls.Add(Me.lblCommandMode)
        Me.GroupBox8.Controls.Add(Me.Label2)
        Me.GroupBox8.Controls.Add(Me.lblFwVersion)
        Me.GroupBox8.Font = Nothing
        Me.GroupBox8.Name = "GroupBox8"
        Me.GroupBox8.TabStop = False
        '
        'Label5
        '
        Me.Label5.AccessibleDescription = Nothing
        Me.Label5.AccessibleName = Nothing
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Font = Nothing
        Me.Label5.Name = "Label5"
        '
        'rdbInterfaceWSL868
        '
        Me.rdbInterfaceWSL868.AccessibleDescription = Nothing
        Me.rdbInterfaceWSL868.AccessibleName = Nothing
        resources.ApplyResources(Me.rdbInterfaceWSL868, "rdbInterfaceWSL868")
        Me.rdbInterfaceWSL868.BackgroundImage = Nothing
        Me.rdbInterfaceWSL868.Font = Nothing
        Me.rdbInterfaceWSL868.Name = "rdbInterfaceWSL868"
        Me.rdbInterfaceWSL868.UseVisualStyleBackColor = True
        '
        'rdbInterfaceBITxxRM
        '
        Me.rdbInterfaceBITxxRM.AccessibleDescription = Nothing
        Me.rdbInterfaceBITxxRM.AccessibleName = Nothing
        resources.ApplyResources(Me.rdbInterfaceBITxxRM, "rdbInterfaceBITxxRM")
        Me.rdbInterfaceBITxxRM.BackgroundImage = Nothing
        Me.rdbInterfaceBITxxRM.Font = Nothing
        Me.rdbInterfaceBITxxRM.Name = "rdbInterfaceBITxxRM"
        Me.rdbInterfaceBITxxRM.UseVisualStyleBackColor = True
        '
        'TabPage2
        '
        Me.TabPage2.AccessibleDescription = Nothing
        Me.TabPage2.AccessibleName = Nothing
        resources.ApplyResources(Me.TabPage2, "TabPage2")
        Me.TabPage2.BackgroundImage = Nothing
        Me.TabPage2.Controls.Add(Me.TabControl2)
        Me.TabPage2.Font = Nothing
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'TabControl2
        '
        Me.TabControl2.AccessibleDescription = Nothing
        Me.TabControl2.AccessibleName = Nothing
        resources.ApplyResources(Me.TabControl2, "TabControl2")
        Me.TabControl2.BackgroundImage = Nothing
        Me.TabControl2.Controls.Add(Me.TabPage5)
        Me.TabControl2.Controls.Add(Me.TabPage6)
        Me.TabControl2.Font = Nothing
        Me.TabControl2.Name = "TabControl2"
        Me.TabControl2.SelectedIndex = 0
        '
        'TabPage5
        '
        Me.TabPage5.AccessibleDescription = Nothing
        Me.TabPage5.AccessibleName = Nothing
        resources.ApplyResources(Me.TabPage5, "TabPage5")
        Me.TabPage5.BackgroundImage = Nothing
        Me.TabPage5.Controls.Add(Me.GroupBox9)
        Me.TabPage5.Font = Nothing
        Me.TabPage5.Name = "TabPage5"
        Me.TabPage5.UseVisualStyleBackColor = True
        '
        'GroupBox9
        '
        Me.GroupBox9.AccessibleDescription = Nothing
        Me.GroupBox9.AccessibleName = Nothing
        resources.ApplyResources(Me.GroupBox9, "GroupBox9")
        Me.GroupBox9.BackgroundImage = Nothing
        Me.GroupBox9.Controls.Add(Me.buttWriteNI)
        Me.GroupBox9.Controls.Add(Me.buttNodeDiscover)
        Me.GroupBox9.Controls.Add(Me.lwNodes)
        Me.GroupBox9.Controls.Add(Me.Label3)
        Me.GroupBox9.Controls.Add(Me.Label4)
        Me.GroupBox9.Controls.Add(Me.txtNodeDiscoveryTime)
        Me.GroupBox9.Controls.Add(Me.buttReadNI)
        Me.GroupBox9.Controls.Add(Me.txtNetworkIdentifier)
        Me.GroupBox9.Font = Nothing
        Me.GroupBox9.Name = "GroupBox9"
        Me.GroupBox9.TabStop = False
        '
        'buttWriteNI
        '
        Me.buttWriteNI.AccessibleDescription = Nothing
        Me.buttWriteNI.AccessibleName = Nothing
        resources.ApplyResources(Me.buttWriteNI, "buttWriteNI")
        Me.buttWriteNI.BackgroundImage = Nothing
        Me.buttWriteNI.Font = Nothing
        Me.buttWriteNI.Name = "buttWriteNI"
        Me.buttWriteNI.UseVisualStyleBackColor = True
        '
        'buttNodeDiscover
        '
        Me.buttNodeDiscover.AccessibleDescription = Nothing
        Me.buttNodeDiscover.AccessibleName = Nothing
        Me.buttNodeDiscover.AccessibleRole = System.Windows.Forms.AccessibleRole.ScrollBar
        resources.ApplyResources(Me.buttNodeDiscover, "buttNodeDiscover")
        Me.buttNodeDiscover.BackgroundImage = Nothing
        Me.buttNodeDiscover.Font = Nothing
        Me.buttNodeDiscover.Name = "buttNodeDiscover"
        Me.buttNodeDiscover.UseVisualStyleBackColor = True
        '
        'lwNodes
        '
        Me.lwNodes.AccessibleDescription = Nothing
        Me.lwNodes.AccessibleName = Nothing
        resources.ApplyResources(Me.lwNodes, "lwNodes")
        Me.lwNodes.BackgroundImage = Nothing
        Me.lwNodes.Font = Nothing
        Me.lwNodes.Name = "lwNodes"
        Me.lwNodes.UseCompatibleStateImageBehavior = False
        Me.lwNodes.View = System.Windows.Forms.View.Details
        '
        'Label3
        '
        Me.Label3.AccessibleDescription = Nothing
        Me.Label3.AccessibleName = Nothing
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Font = Nothing
        Me.Label3.Name = "Label3"
        '
        'Label4
        '
        Me.Label4.AccessibleDescription = Nothing
        Me.Label4.AccessibleName = Nothing
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Font = Nothing
        Me.Label4.Name = "Label4"
        '
        'txtNodeDiscoveryTime
        '
        Me.txtNodeDiscoveryTime.AccessibleDescription = Nothing
        Me.txtNodeDiscoveryTime.AccessibleName = Nothing
        resources.ApplyResources(Me.txtNodeDiscoveryTime, "txtNodeDiscoveryTime")
        Me.txtNodeDiscoveryTime.BackgroundImage = Nothing
        Me.txtNodeDiscoveryTime.Font = Nothing
        Me.txtNodeDiscoveryTime.Name = "txtNodeDiscoveryTime"
        '
        'buttReadNI
        '
        Me.buttReadNI.AccessibleDescription = Nothing
        Me.buttReadNI.AccessibleName = Nothing
        resources.ApplyResources(Me.buttReadNI, "buttReadNI")
        Me.buttReadNI.BackgroundImage = Nothing
        Me.buttReadNI.Font = Nothing
        Me.buttReadNI.Name = "buttReadNI"
        Me.buttReadNI.UseVisualStyleBackColor = True
        '
        'txtNetworkIdentifier
        '
        Me.txtNetworkIdentifier.AccessibleDescription = Nothing
        Me.txtNetworkIdentifier.AccessibleName = Nothing
        resources.ApplyResources(Me.txtNetworkIdentifier, "txtNetworkIdentifier")
        Me.txtNetworkIdentifier.BackgroundImage = Nothing
        Me.txtNetworkIdentifier.Font = Nothing
        Me.txtNetworkIdentifier.Name = "txtNetworkIdentifier"
        '
        'TabPage6
        '
        Me.TabPage6.AccessibleDescription = Nothing
        Me.TabPage6.AccessibleName = Nothing
        resources.ApplyResources(Me.TabPage6, "TabPage6")
        Me.TabPage6.BackgroundImage = Nothing
        Me.TabPage6.Controls.Add(Me.grpDestAddress)
        Me.TabPage6.Controls.Add(Me.GroupBox6)
        Me.TabPage6.Controls.Add(Me.GroupBox2)
        Me.TabPage6.Controls.Add(Me.GroupBox4)
        Me.TabPage6.Controls.Add(Me.GroupBox1)
        Me.TabPage6.Controls.Add(Me.grpChannelList)
        Me.TabPage6.Font = Nothing
        Me.TabPage6.Name = "TabPage6"
        Me.TabPage6.UseVisualStyleBackColor = True
        '
        'grpDestAddress
        '
        Me.grpDestAddress.AccessibleDescription = Nothing
        Me.grpDestAddress.AccessibleName = Nothing
        resources.ApplyResources(Me.grpDestAddress, "grpDestAddress")
        Me.grpDestAddress.BackgroundImage = Nothing
        Me.grpDestAddress.Controls.Add(Me.txtDestinationAddress)
        Me.grpDestAddress.Controls.Add(Me.buttWriteDestAddress)
        Me.grpDestAddress.Controls.Add(Me.buttReadDestAddress)
        Me.grpDestAddress.Font = Nothing
        Me.grpDestAddress.Name = "grpDestAddress"
        Me.grpDestAddress.TabStop = False
        '
        'txtDestinationAddress
        '
        Me.txtDestinationAddress.AccessibleDescription = Nothing
        Me.txtDestinationAddress.AccessibleName = Nothing
        resources.ApplyResources(Me.txtDestinationAddress, "txtDestinationAddress")
        Me.txtDestinationAddress.BackgroundImage = Nothing
        Me.txtDestinationAddress.Font = Nothing
        Me.txtDestinationAddress.Name = "txtDestinationAddress"
        '
        'buttWriteDestAddress
        '
        Me.buttWriteDestAddress.AccessibleDescription = Nothing
        Me.buttWriteDestAddress.AccessibleName = Nothing
        resources.ApplyResources(Me.buttWriteDestAddress, "buttWriteDestAddress")
        Me.buttWriteDestAddress.BackgroundImage = Nothing
        Me.buttWriteDestAddress.Font = Nothing
        Me.buttWriteDestAddress.Name = "buttWriteDestAddress"
        Me.buttWriteDestAddress.UseVisualStyleBackColor = True
        '
        'buttReadDestAddress
        '
        Me.buttReadDestAddress.AccessibleDescription = Nothing
        Me.buttReadDestAddress.AccessibleName = Nothing
        resources.ApplyResources(Me.buttReadDestAddress, "buttReadDestAddress")
        Me.buttReadDestAddress.BackgroundImage = Nothing
        Me.buttReadDestAddress.Font = Nothing
        Me.buttReadDestAddress.Name = "buttReadDestAddress"
        Me.buttReadDestAddress.UseVisualStyleBackColor = True
        '
        'GroupBox6
        '
        Me.GroupBox6.AccessibleDescription = Nothing
        Me.GroupBox6.AccessibleName = Nothing
        resources.ApplyResources(Me.GroupBox6, "GroupBox6")
        Me.GroupBox6.BackgroundImage = Nothing
        Me.GroupBox6.Controls.Add(Me.buttAssociationInfo)
        Me.GroupBox6.Controls.Add(Me.lblAssociationInfo)
        Me.GroupBox6.Font = Nothing
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.TabStop = False
        '
        'buttAssociationInfo
        '
        Me.buttAssociationInfo.AccessibleDescription = Nothing
        Me.buttAssociationInfo.AccessibleName = Nothing
        resources.ApplyResources(Me.buttAssociationInfo, "buttAssociationInfo")
        Me.buttAssociationInfo.BackgroundImage = Nothing
        Me.buttAssociationInfo.Font = Nothing
        Me.buttAssociationInfo.Name = "buttAssociationInfo"
        Me.buttAssociationInfo.UseVisualStyleBackColor = True
        '
        'lblAssociationInfo
        '
        Me.lblAssociationInfo.AccessibleDescription = Nothing
        Me.lblAssociationInfo.AccessibleName = Nothing
        resources.ApplyResources(Me.lblAssociationInfo, "lblAssociationInfo")
        Me.lblAssociationInfo.Font = Nothing
        Me.lblAssociationInfo.Name = "lblAssociationInfo"
        '
        'GroupBox2
        '
        Me.GroupBox2.AccessibleDescription = Nothing
        Me.GroupBox2.AccessibleName = Nothing
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.BackgroundImage = Nothing
        Me.GroupBox2.Controls.Add(Me.buttReadCoordEnable)
        Me.GroupBox2.Controls.Add(Me.buttSetCoordinatorEnabled)
        Me.GroupBox2.Controls.Add(Me.rbCoordEnable)
        Me.GroupBox2.Controls.Add(Me.rbCoordDisable)
        Me.GroupBox2.Font = Nothing
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        '
        'buttReadCoordEnable
        '
        Me.buttReadCoordEnable.AccessibleDescription = Nothing
        Me.buttReadCoordEnable.AccessibleName = Nothing
        resources.ApplyResources(Me.buttReadCoordEnable, "buttReadCoordEnable")
        Me.buttReadCoordEnable.BackgroundImage = Nothing
        Me.buttReadCoordEnable.Font = Nothing
        Me.buttReadCoordEnable.Name = "buttReadCoordEnable"
        Me.buttReadCoordEnable.UseVisualStyleBackColor = True
        '
        'buttSetCoordinatorEnabled
        '
        Me.buttSetCoordinatorEnabled.AccessibleDescription = Nothing
        Me.buttSetCoordinatorEnabled.AccessibleName = Nothing
        resources.ApplyResources(Me.buttSetCoordinatorEnabled, "buttSetCoordinatorEnabled")
        Me.buttSetCoordinatorEnabled.BackgroundImage = Nothing
        Me.buttSetCoordinatorEnabled.Font = Nothing
        Me.buttSetCoordinatorEnabled.Name = "buttSetCoordinatorEnabled"
        Me.buttSetCoordinatorEnabled.UseVisualStyleBackColor = True
        '
        'rbCoordEnable
        '
        Me.rbCoordEnable.AccessibleDescription = Nothing
        Me.rbCoordEnable.AccessibleName = Nothing
        resources.ApplyResources(Me.rbCoordEnable, "rbCoordEnable")
        Me.rbCoordEnable.BackgroundImage = Nothing
        Me.rbCoordEnable.Checked = True
        Me.rbCoordEnable.Font = Nothing
        Me.rbCoordEnable.Name = "rbCoordEnable"
        Me.rbCoordEnable.TabStop = True
        Me.rbCoordEnable.UseVisualStyleBackColor = True
        '
        'rbCoordDisable
        '
        Me.rbCoordDisable.AccessibleDescription = Nothing
        Me.rbCoordDisable.AccessibleName = Nothing
        resources.ApplyResources(Me.rbCoordDisable, "rbCoordDisable")
        Me.rbCoordDisable.BackgroundImage = Nothing
        Me.rbCoordDisable.Font = Nothing
        Me.rbCoordDisable.Name = "rbCoordDisable"
        Me.rbCoordDisable.UseVisualStyleBackColor = True
        '
        'GroupBox4
        '
        Me.GroupBox4.AccessibleDescription = Nothing
        Me.GroupBox4.AccessibleName = Nothing
        resources.ApplyResources(Me.GroupBox4, "GroupBox4")
        Me.GroupBox4.BackgroundImage = Nothing
        Me.GroupBox4.Controls.Add(Me.chkInstEDPollCoordOnPinWake)
        Me.GroupBox4.Controls.Add(Me.chkInstEDAutoAssociate)
        Me.GroupBox4.Controls.Add(Me.chkInstEDReassingChannel)
        Me.GroupBox4.Controls.Add(Me.chkInstEDReassingPanID)
        Me.GroupBox4.Controls.Add(Me.buttA1EDWriteAssociation)
        Me.GroupBox4.Controls.Add(Me.buttReadA1EDAssociation)
        Me.GroupBox4.Font = Nothing
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.TabStop = False
        '
        'chkInstEDPollCoordOnPinWake
        '
        Me.chkInstEDPollCoordOnPinWake.AccessibleDescription = Nothing
        Me.chkInstEDPollCoordOnPinWake.AccessibleName = Nothing
        resources.ApplyResources(Me.chkInstEDPollCoordOnPinWake, "chkInstEDPollCoordOnPinWake")
        Me.chkInstEDPollCoordOnPinWake.BackgroundImage = Nothing
        Me.chkInstEDPollCoordOnPinWake.Font = Nothing
        Me.chkInstEDPollCoordOnPinWake.Name = "chkInstEDPollCoordOnPinWake"
        Me.chkInstEDPollCoordOnPinWake.UseVisualStyleBackColor = True
        '
        'chkInstEDAutoAssociate
        '
        Me.chkInstEDAutoAssociate.AccessibleDescription = Nothing
        Me.chkInstEDAutoAssociate.AccessibleName = Nothing
        resources.ApplyResources(Me.chkInstEDAutoAssociate, "chkInstEDAutoAssociate")
        Me.chkInstEDAutoAssociate.BackgroundImage = Nothing
        Me.chkInstEDAutoAssociate.Font = Nothing
        Me.chkInstEDAutoAssociate.Name = "chkInstEDAutoAssociate"
        Me.chkInstEDAutoAssociate.UseVisualStyleBackColor = True
        '
        'chkInstEDReassingChannel
        '
        Me.chkInstEDReassingChannel.AccessibleDescription = Nothing
        Me.chkInstEDReassingChannel.AccessibleName = Nothing
        resources.ApplyResources(Me.chkInstEDReassingChannel, "chkInstEDReassingChannel")
        Me.chkInstEDReassingChannel.BackgroundImage = Nothing
        Me.chkInstEDReassingChannel.Font = Nothing
        Me.chkInstEDReassingChannel.Name = "chkInstEDReassingChannel"
        Me.chkInstEDReassingChannel.UseVisualStyleBackColor = True
        '
        'chkInstEDReassingPanID
        '
        Me.chkInstEDReassingPanID.AccessibleDescription = Nothing
        Me.chkInstEDReassingPanID.AccessibleName = Nothing
        resources.ApplyResources(Me.chkInstEDReassingPanID, "chkInstEDReassingPanID")
        Me.chkInstEDReassingPanID.BackgroundImage = Nothing
        Me.chkInstEDReassingPanID.Font = Nothing
        Me.chkInstEDReassingPanID.Name = "chkInstEDReassingPanID"
        Me.chkInstEDReassingPanID.UseVisualStyleBackColor = True
        '
        'buttA1EDWriteAssociation
        '
        Me.buttA1EDWriteAssociation.AccessibleDescription = Nothing
        Me.buttA1EDWriteAssociation.AccessibleName = Nothing
        resources.ApplyResources(Me.buttA1EDWriteAssociation, "buttA1EDWriteAssociation")
        Me.buttA1EDWriteAssociation.BackgroundImage = Nothing
        Me.buttA1EDWriteAssociation.Font = Nothing
        Me.buttA1EDWriteAssociation.Name = "buttA1EDWriteAssociation"
        Me.buttA1EDWriteAssociation.UseVisualStyleBackColor = True
        '
        'buttReadA1EDAssociation
        '
        Me.buttReadA1EDAssociation.AccessibleDescription = Nothing
        Me.buttReadA1EDAssociation.AccessibleName = Nothing
        resources.ApplyResources(Me.buttReadA1EDAssociation, "buttReadA1EDAssociation")
        Me.buttReadA1EDAssociation.BackgroundImage = Nothing
        Me.buttReadA1EDAssociation.Font = Nothing
        Me.buttReadA1EDAssociation.Name = "buttReadA1EDAssociation"
        Me.buttReadA1EDAssociation.UseVisualStyleBackColor = True
        '
        'GroupBox1
        '
        Me.GroupBox1.AccessibleDescription = Nothing
        Me.GroupBox1.AccessibleName = Nothing
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.BackgroundImage = Nothing
        Me.GroupBox1.Controls.Add(Me.buttWriteCoordinatorAssociation)
        Me.GroupBox1.Controls.Add(Me.chkInstCoordAllowAssociate)
        Me.GroupBox1.Controls.Add(Me.chkInstCoordReassingChannel)
        Me.GroupBox1.Controls.Add(Me.buttReadCoordinatorAssociation)
        Me.GroupBox1.Controls.Add(Me.chkInstCoordReassingPanID)
        Me.GroupBox1.Font = Nothing
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'buttWriteCoordinatorAssociation
        '
        Me.buttWriteCoordinatorAssociation.AccessibleDescription = Nothing
        Me.buttWriteCoordinatorAssociation.AccessibleName = Nothing
        resources.ApplyResources(Me.buttWriteCoordinatorAssociation, "buttWriteCoordinatorAssociation")
        Me.buttWriteCoordinatorAssociation.BackgroundImage = Nothing
        Me.buttWriteCoordinatorAssociation.Font = Nothing
        Me.buttWriteCoordinatorAssociation.Name = "buttWriteCoordinatorAssociation"
        Me.buttWriteCoordinatorAssociation.UseVisualStyleBackColor = True
        '
        'chkInstCoordAllowAssociate
        '
        Me.chkInstCoordAllowAssociate.AccessibleDescription = Nothing
        Me.chkInstCoordAllowAssociate.AccessibleName = Nothing
        resources.ApplyResources(Me.chkInstCoordAllowAssociate, "chkInstCoordAllowAssociate")
        Me.chkInstCoordAllowAssociate.BackgroundImage = Nothing
        Me.chkInstCoordAllowAssociate.Font = Nothing
        Me.chkInstCoordAllowAssociate.Name = "chkInstCoordAllowAssociate"
        Me.chkInstCoordAllowAssociate.UseVisualStyleBackColor = True
        '
        'chkInstCoordReassingChannel
        '
        Me.chkInstCoordReassingChannel.AccessibleDescription = Nothing
        Me.chkInstCoordReassingChannel.AccessibleName = Nothing
        resources.ApplyResources(Me.chkInstCoordReassingChannel, "chkInstCoordReassingChannel")
        Me.chkInstCoordReassingChannel.BackgroundImage = Nothing
        Me.chkInstCoordReassingChannel.Font = Nothing
        Me.chkInstCoordReassingChannel.Name = "chkInstCoordReassingChannel"
        Me.chkInstCoordReassingChannel.UseVisualStyleBackColor = True
        '
        'buttReadCoordinatorAssociation
        '
        Me.buttReadCoordinatorAssociation.AccessibleDescription = Nothing
        Me.buttReadCoordinatorAssociation.AccessibleName = Nothing
        resources.ApplyResources(Me.buttReadCoordinatorAssociation, "buttReadCoordinatorAssociation")
        Me.buttReadCoordinatorAssociation.BackgroundImage = Nothing
        Me.buttReadCoordinatorAssociation.Font = Nothing
        Me.buttReadCoordinatorAssociation.Name = "buttReadCoordinatorAssociation"
        Me.buttReadCoordinatorAssociation.UseVisualStyleBackColor = True
        '
        'chkInstCoordReassingPanID
        '
        Me.chkInstCoordReassingPanID.AccessibleDescription = Nothing
        Me.chkInstCoordReassingPanID.AccessibleName = Nothing
        resources.ApplyResources(Me.chkInstCoordReassingPanID, "chkInstCoordReassingPanID")
        Me.chkInstCoordReassingPanID.BackgroundImage = Nothing
        Me.chkInstCoordReassingPanID.Font = Nothing
        Me.chkInstCoordReassingPanID.Name = "chkInstCoordReassingPanID"
        Me.chkInstCoordReassingPanID.UseVisualStyleBackColor = True
        '
        'grpChannelList
        '
        Me.grpChannelList.AccessibleDescription = Nothing
        Me.grpChannelList.AccessibleName = Nothing
        resources.ApplyResources(Me.grpChannelList, "grpChannelList")
        Me.grpChannelList.BackgroundImage = Nothing
        Me.grpChannelList.Controls.Add(Me.xbeeChannelCh26)
        Me.grpChannelList.Controls.Add(Me.xbeeChannelCh25)
        Me.grpChannelList.Controls.Add(Me.xbeeChannelCh24)
        Me.grpChannelList.Controls.Add(Me.xbeeChannelCh23)
        Me.grpChannelList.Controls.Add(Me.xbeeChannelCh22)
        Me.grpChannelList.Controls.Add(Me.xbeeChannelCh21)
        Me.grpChannelList.Controls.Add(Me.xbeeChannelCh20)
        Me.grpChannelList.Controls.Add(Me.xbeeChannelCh19)
        Me.grpChannelList.Controls.Add(Me.xbeeChannelCh18)
        Me.grpChannelList.Controls.Add(Me.xbeeChannelCh17)
        Me.grpChannelList.Controls.Add(Me.xbeeChannelCh16)
        Me.grpChannelList.Controls.Add(Me.xbeeChannelCh15)
        Me.grpChannelList.Controls.Add(Me.xbeeChannelCh14)
        Me.grpChannelList.Controls.Add(Me.xbeeChannelCh13)
        Me.grpChannelList.Controls.Add(Me.xbeeChannelCh12)
        Me.grpChannelList.Controls.Add(Me.xbeeChannelCh11)
        Me.grpChannelList.Controls.Add(Me.butAllowedChannelSet)
        Me.grpChannelList.Controls.Add(Me.butAllowedChannelGet)
        Me.grpChannelList.Font = Nothing
        Me.grpChannelList.Name = "grpChannelList"
        Me.grpChannelList.TabStop = False
        '
        'xbeeChannelCh26
        '
        Me.xbeeChannelCh26.AccessibleDescription = Nothing
        Me.xbeeChannelCh26.AccessibleName = Nothing
        resources.ApplyResources(Me.xbeeChannelCh26, "xbeeChannelCh26")
        Me.xbeeChannelCh26.BackgroundImage = Nothing
        Me.xbeeChannelCh26.Font = Nothing
        Me.xbeeChannelCh26.Name = "xbeeChannelCh26"
        Me.xbeeChannelCh26.UseVisualStyleBackColor = True
        '
        'xbeeChannelCh25
        '
        Me.xbeeChannelCh25.AccessibleDescription = Nothing
        Me.xbeeChannelCh25.AccessibleName = Nothing
        resources.ApplyResources(Me.xbeeChannelCh25, "xbeeChannelCh25")
        Me.xbeeChannelCh25.BackgroundImage = Nothing
        Me.xbeeChannelCh25.Font = Nothing
        Me.xbeeChannelCh25.Name = "xbeeChannelCh25"
        Me.xbeeChannelCh25.UseVisualStyleBackColor = True
        '
        'xbeeChannelCh24
        '
        Me.xbeeChannelCh24.AccessibleDescription = Nothing
        Me.xbeeChannelCh24.AccessibleName = Nothing
        resources.ApplyResources(Me.xbeeChannelCh24, "xbeeChannelCh24")
        Me.xbeeChannelCh24.BackgroundImage = Nothing
        Me.xbeeChannelCh24.Font = Nothing
        Me.xbeeChannelCh24.Name = "xbeeChannelCh24"
        Me.xbeeChannelCh24.UseVisualStyleBackColor = True
        '
        'xbeeChannelCh23
        '
        Me.xbeeChannelCh23.AccessibleDescription = Nothing
        Me.xbeeChannelCh23.AccessibleName = Nothing
        resources.ApplyResources(Me.xbeeChannelCh23, "xbeeChannelCh23")
        Me.xbeeChannelCh23.BackgroundImage = Nothing
        Me.xbeeChannelCh23.Font = Nothing
        Me.xbeeChannelCh23.Name = "xbeeChannelCh23"
        Me.xbeeChannelCh23.UseVisualStyleBackColor = True
        '
        'xbeeChannelCh22
        '
        Me.xbeeChannelCh22.AccessibleDescription = Nothing
        Me.xbeeChannelCh22.AccessibleName = Nothing
        resources.ApplyResources(Me.xbeeChannelCh22, "xbeeChannelCh22")
        Me.xbeeChannelCh22.BackgroundImage = Nothing
        Me.xbeeChannelCh22.Font = Nothing
        Me.xbeeChannelCh22.Name = "xbeeChannelCh22"
        Me.xbeeChannelCh22.UseVisualStyleBackColor = True
        '
        'xbeeChannelCh21
        '
        Me.xbeeChannelCh21.AccessibleDescription = Nothing
        Me.xbeeChannelCh21.AccessibleName = Nothing
        resources.ApplyResources(Me.xbeeChannelCh21, "xbeeChannelCh21")
        Me.xbeeChannelCh21.BackgroundImage = Nothing
        Me.xbeeChannelCh21.Font = Nothing
        Me.xbeeChannelCh21.Name = "xbeeChannelCh21"
        Me.xbeeChannelCh21.UseVisualStyleBackColor = True
        '
        'xbeeChannelCh20
        '
        Me.xbeeChannelCh20.AccessibleDescription = Nothing
        Me.xbeeChannelCh20.AccessibleName = Nothing
        resources.ApplyResources(Me.xbeeChannelCh20, "xbeeChannelCh20")
        Me.xbeeChannelCh20.BackgroundImage = Nothing
        Me.xbeeChannelCh20.Font = Nothing
        Me.xbeeChannelCh20.Name = "xbeeChannelCh20"
        Me.xbeeChannelCh20.UseVisualStyleBackColor = True
        '
        'xbeeChannelCh19
        '
        Me.xbeeChannelCh19.AccessibleDescription = Nothing
        Me.xbeeChannelCh19.AccessibleName = Nothing
        resources.ApplyResources(Me.xbeeChannelCh19, "xbeeChannelCh19")
        Me.xbeeChannelCh19.BackgroundImage = Nothing
        Me.xbeeChannelCh19.Font = Nothing
        Me.xbeeChannelCh19.Name = "xbeeChannelCh19"
        Me.xbeeChannelCh19.UseVisualStyleBackColor = True
        '
        'xbeeChannelCh18
        '
        Me.xbeeChannelCh18.AccessibleDescription = Nothing
        Me.xbeeChannelCh18.AccessibleName = Nothing
        resources.ApplyResources(Me.xbeeChannelCh18, "xbeeChannelCh18")
        Me.xbeeChannelCh18.BackgroundImage = Nothing
        Me.xbeeChannelCh18.Font = Nothing
        Me.xbeeChannelCh18.Name = "xbeeChannelCh18"
        Me.xbeeChannelCh18.UseVisualStyleBackColor = True
        '
        'xbeeChannelCh17
        '
        Me.xbeeChannelCh17.AccessibleDescription = Nothing
        Me.xbeeChannelCh17.AccessibleName = Nothing
        resources.ApplyResources(Me.xbeeChannelCh17, "xbeeChannelCh17")
        Me.xbeeChannelCh17.BackgroundImage = Nothing
        Me.xbeeChannelCh17.Font = Nothing
        Me.xbeeChannelCh17.Name = "xbeeChannelCh17"
        Me.xbeeChannelCh17.UseVisualStyleBackColor = True
        '
        'xbeeChannelCh16
        '
        Me.xbeeChannelCh16.AccessibleDescription = Nothing
        Me.xbeeChannelCh16.AccessibleName = Nothing
        resources.ApplyResources(Me.xbeeChannelCh16, "xbeeChannelCh16")
        Me.xbeeChannelCh16.BackgroundImage = Nothing
        Me.xbeeChannelCh16.Font = Nothing
        Me.xbeeChannelCh16.Name = "xbeeChannelCh16"
        Me.xbeeChannelCh16.UseVisualStyleBackColor = True
        '
        'xbeeChannelCh15
        '
        Me.xbeeChannelCh15.AccessibleDescription = Nothing
        Me.xbeeChannelCh15.AccessibleName = Nothing
        resources.ApplyResources(Me.xbeeChannelCh15, "xbeeChannelCh15")
        Me.xbeeChannelCh15.BackgroundImage = Nothing
        Me.xbeeChannelCh15.Font = Nothing
        Me.xbeeChannelCh15.Name = "xbeeChannelCh15"
        Me.xbeeChannelCh15.UseVisualStyleBackColor = True
        '
        'xbeeChannelCh14
        '
        Me.xbeeChannelCh14.AccessibleDescription = Nothing
        Me.xbeeChannelCh14.AccessibleName = Nothing
        resources.ApplyResources(Me.xbeeChannelCh14, "xbeeChannelCh14")
        Me.xbeeChannelCh14.BackgroundImage = Nothing
        Me.xbeeChannelCh14.Font = Nothing
        Me.xbeeChannelCh14.Name = "xbeeChannelCh14"
        Me.xbeeChannelCh14.UseVisualStyleBackColor = True
        '
        'xbeeChannelCh13
        '
        Me.xbeeChannelCh13.AccessibleDescription = Nothing
        Me.xbeeChannelCh13.AccessibleName = Nothing
        resources.ApplyResources(Me.xbeeChannelCh13, "xbeeChannelCh13")
        Me.xbeeChannelCh13.BackgroundImage = Nothing
        Me.xbeeChannelCh13.Font = Nothing
        Me.xbeeChannelCh13.Name = "xbeeChannelCh13"
        Me.xbeeChannelCh13.UseVisualStyleBackColor = True
        '
        'xbeeChannelCh12
        '
        Me.xbeeChannelCh12.AccessibleDescription = Nothing
        Me.xbeeChannelCh12.AccessibleName = Nothing
        resources.ApplyResources(Me.xbeeChannelCh12, "xbeeChannelCh12")
        Me.xbeeChannelCh12.BackgroundImage = Nothing
        Me.xbeeChannelCh12.Font = Nothing
        Me.xbeeChannelCh12.Name = "xbeeChannelCh12"
        Me.xbeeChannelCh12.UseVisualStyleBackColor = True
        '
        'xbeeChannelCh11
        '
        Me.xbeeChannelCh11.AccessibleDescription = Nothing
        Me.xbeeChannelCh11.AccessibleName = Nothing
        resources.ApplyResources(Me.xbeeChannelCh11, "xbeeChannelCh11")
        Me.xbeeChannelCh11.BackgroundImage = Nothing
        Me.xbeeChannelCh11.Font = Nothing
        Me.xbeeChannelCh11.Name = "xbeeChannelCh11"
        Me.xbeeChannelCh11.UseVisualStyleBackColor = True
        '
        'butAllowedChannelSet
        '
        Me.butAllowedChannelSet.AccessibleDescription = Nothing
        Me.butAllowedChannelSet.AccessibleName = Nothing
        resources.ApplyResources(Me.butAllowedChannelSet, "butAllowedChannelSet")
        Me.butAllowedChannelSet.BackgroundImage = Nothing
        Me.butAllowedChannelSet.Font = Nothing
        Me.butAllowedChannelSet.Name = "butAllowedChannelSet"
        Me.butAllowedChannelSet.UseVisualStyleBackColor = True
        '
        'butAllowedChannelGet
        '
        Me.butAllowedChannelGet.AccessibleDescription = Nothing
        Me.butAllowedChannelGet.AccessibleName = Nothing
        resources.ApplyResources(Me.butAllowedChannelGet, "butAllowedChannelGet")
        Me.butAllowedChannelGet.BackgroundImage = Nothing
        Me.butAllowedChannelGet.Font = Nothing
        Me.butAllowedChannelGet.Name = "butAllowedChannelGet"
        Me.butAllowedChannelGet.UseVisualStyleBackColor = True
        '
        'TabPage3
        '
        Me.TabPage3.AccessibleDescription = Nothing
        Me.TabPage3.AccessibleName = Nothing
        resources.ApplyResources(Me.TabPage3, "TabPage3")
        Me.TabPage3.BackgroundImage = Nothing
        Me.TabPage3.Controls.Add(Me.txtSendATcmd)
        Me.TabPage3.Controls.Add(Me.grbGSMTestConnectionTest)
        Me.TabPage3.Controls.Add(Me.buttSendATCmdWaitResponse1)
        Me.TabPage3.Font = Nothing
        Me.TabPage3.Name = "TabPage3"
        Me.TabPage3.UseVisualStyleBackColor = True
        '
        'txtSendATcmd
        '
        Me.txtSendATcmd.AccessibleDescription = Nothing
        Me.txtSendATcmd.AccessibleName = Nothing
        resources.ApplyResources(Me.txtSendATcmd, "txtSendATcmd")
        Me.txtSendATcmd.BackgroundImage = Nothing
        Me.txtSendATcmd.Font = Nothing
        Me.txtSendATcmd.Name = "txtSendATcmd"
        '
        'TabPage4
        '
        Me.TabPage4.AccessibleDescription = Nothing
        Me.TabPage4.AccessibleName = Nothing
        resources.ApplyResources(Me.TabPage4, "TabPage4")
        Me.TabPage4.BackgroundImage = Nothing
        Me.TabPage4.Font = Nothing
        Me.TabPage4.Name = "TabPage4"
        Me.TabPage4.UseVisualStyleBackColor = True
        '
        'TabPage7
        '
        Me.TabPage7.AccessibleDescription = Nothing
        Me.TabPage7.AccessibleName = Nothing
        resources.ApplyResources(Me.TabPage7, "TabPage7")
        Me.TabPage7.BackgroundImage = Nothing
        Me.TabPage7.Controls.Add(Me.Button24)
        Me.TabPage7.Controls.Add(Me.Button25)
        Me.TabPage7.Controls.Add(Me.TextBox16)
        Me.TabPage7.Controls.Add(Me.Label23)
        Me.TabPage7.Controls.Add(Me.Button22)
        Me.TabPage7.Controls.Add(Me.Button23)
        Me.TabPage7.Controls.Add(Me.TextBox15)
        Me.TabPage7.Controls.Add(Me.Label22)
        Me.TabPage7.Controls.Add(Me.Button20)
        Me.TabPage7.Controls.Add(Me.Button21)
        Me.TabPage7.Controls.Add(Me.TextBox14)
        Me.TabPage7.Controls.Add(Me.Label21)
        Me.TabPage7.Controls.Add(Me.Button18)
        Me.TabPage7.Controls.Add(Me.Button19)
        Me.TabPage7.Controls.Add(Me.TextBox13)
        Me.TabPage7.Controls.Add(Me.Label20)
        Me.TabPage7.Controls.Add(Me.Button16)
        Me.TabPage7.Controls.Add(Me.Button17)
        Me.TabPage7.Controls.Add(Me.TextBox12)
        Me.TabPage7.Controls.Add(Me.Label19)
        Me.TabPage7.Controls.Add(Me.Button7)
        Me.TabPage7.Controls.Add(Me.Button8)
        Me.TabPage7.Controls.Add(Me.TextBox6)
        Me.TabPage7.Controls.Add(Me.Label12)
        Me.TabPage7.Controls.Add(Me.Button6)
        Me.TabPage7.Controls.Add(Me.Button5)
        Me.TabPage7.Controls.Add(Me.txtBITxxRMPowerLevel)
        Me.TabPage7.Controls.Add(Me.Label11)
        Me.TabPage7.Controls.Add(Me.SetATCmdDelay)
        Me.TabPage7.Controls.Add(Me.Label10)
        Me.TabPage7.Controls.Add(Me.txtBITxxRM_CharDelayMS)
        Me.TabPage7.Controls.Add(Me.chkBITxxRMEnableATcmdCharDelay)
        Me.TabPage7.Controls.Add(Me.Label9)
        Me.TabPage7.Controls.Add(Me.TextBox4)
        Me.TabPage7.Controls.Add(Me.Label8)
        Me.TabPage7.Controls.Add(Me.Button2)
        Me.TabPage7.Controls.Add(Me.Button4)
        Me.TabPage7.Controls.Add(Me.TextBox5)
        Me.TabPage7.Font = Nothing
        Me.TabPage7.Name = "TabPage7"
        Me.TabPage7.UseVisualStyleBackColor = True
        '
        'Button24
        '
        Me.Button24.AccessibleDescription = Nothing
        Me.Button24.AccessibleName = Nothing
        resources.ApplyResources(Me.Button24, "Button24")
        Me.Button24.BackgroundImage = Nothing
        Me.Button24.Font = Nothing
        Me.Button24.Name = "Button24"
        Me.Button24.UseVisualStyleBackColor = True
        '
        'Button25
        '
        Me.Button25.AccessibleDescription = Nothing
        Me.Button25.AccessibleName = Nothing
        resources.ApplyResources(Me.Button25, "Button25")
        Me.Button25.BackgroundImage = Nothing
        Me.Button25.Font = Nothing
        Me.Button25.Name = "Button25"
        Me.Button25.UseVisualStyleBackColor = True
        '
        'TextBox16
        '
        Me.TextBox16.AccessibleDescription = Nothing
        Me.TextBox16.AccessibleName = Nothing
        resources.ApplyResources(Me.TextBox16, "TextBox16")
        Me.TextBox16.BackgroundImage = Nothing
        Me.TextBox16.Font = Nothing
        Me.TextBox16.Name = "TextBox16"
        '
        'Label23
        '
        Me.Label23.AccessibleDescription = Nothing
        Me.Label23.AccessibleName = Nothing
        resources.ApplyResources(Me.Label23, "Label23")
        Me.Label23.Font = Nothing
        Me.Label23.Name = "Label23"
        '
        'Button22
        '
        Me.Button22.AccessibleDescription = Nothing
        Me.Button22.AccessibleName = Nothing
        resources.ApplyResources(Me.Button22, "Button22")
        Me.Button22.BackgroundImage = Nothing
        Me.Button22.Font = Nothing
        Me.Button22.Name = "Button22"
        Me.Button22.UseVisualStyleBackColor = True
        '
        'Button23
        '
        Me.Button23.AccessibleDescription = Nothing
        Me.Button23.AccessibleName = Nothing
        resources.ApplyResources(Me.Button23, "Button23")
        Me.Button23.BackgroundImage = Nothing
        Me.Button23.Font = Nothing
        Me.Button23.Name = "Button23"
        Me.Button23.UseVisualStyleBackColor = True
        '
        'TextBox15
        '
        Me.TextBox15.AccessibleDescription = Nothing
        Me.TextBox15.AccessibleName = Nothing
        resources.ApplyResources(Me.TextBox15, "TextBox15")
        Me.TextBox15.BackgroundImage = Nothing
        Me.TextBox15.Font = Nothing
        Me.TextBox15.Name = "TextBox15"
        '
        'Label22
        '
        Me.Label22.AccessibleDescription = Nothing
        Me.Label22.AccessibleName = Nothing
        resources.ApplyResources(Me.Label22, "Label22")
        Me.Label22.Font = Nothing
        Me.Label22.Name = "Label22"
        '
        'Button20
        '
        Me.Button20.AccessibleDescription = Nothing
        Me.Button20.AccessibleName = Nothing
        resources.ApplyResources(Me.Button20, "Button20")
        Me.Button20.BackgroundImage = Nothing
        Me.Button20.Font = Nothing
        Me.Button20.Name = "Button20"
        Me.Button20.UseVisualStyleBackColor = True
        '
        'Button21
        '
        Me.Button21.AccessibleDescription = Nothing
        Me.Button21.AccessibleName = Nothing
        resources.ApplyResources(Me.Button21, "Button21")
        Me.Button21.BackgroundImage = Nothing
        Me.Button21.Font = Nothing
        Me.Button21.Name = "Button21"
        Me.Button21.UseVisualStyleBackColor = True
        '
        'TextBox14
        '
        Me.TextBox14.AccessibleDescription = Nothing
        Me.TextBox14.AccessibleName = Nothing
        resources.ApplyResources(Me.TextBox14, "TextBox14")
        Me.TextBox14.BackgroundImage = Nothing
        Me.TextBox14.Font = Nothing
        Me.TextBox14.Name = "TextBox14"
        '
        'Label21
        '
        Me.Label21.AccessibleDescription = Nothing
        Me.Label21.AccessibleName = Nothing
        resources.ApplyResources(Me.Label21, "Label21")
        Me.Label21.Font = Nothing
        Me.Label21.Name = "Label21"
        '
        'Button18
        '
        Me.Button18.AccessibleDescription = Nothing
        Me.Button18.AccessibleName = Nothing
        resources.ApplyResources(Me.Button18, "Button18")
        Me.Button18.BackgroundImage = Nothing
        Me.Button18.Font = Nothing
        Me.Button18.Name = "Button18"
        Me.Button18.UseVisualStyleBackColor = True
        '
        'Button19
        '
        Me.Button19.AccessibleDescription = Nothing
        Me.Button19.AccessibleName = Nothing
        resources.ApplyResources(Me.Button19, "Button19")
        Me.Button19.BackgroundImage = Nothing
        Me.Button19.Font = Nothing
        Me.Button19.Name = "Button19"
        Me.Button19.UseVisualStyleBackColor = True
        '
        'TextBox13
        '
        Me.TextBox13.AccessibleDescription = Nothing
        Me.TextBox13.AccessibleName = Nothing
        resources.ApplyResources(Me.TextBox13, "TextBox13")
        Me.TextBox13.BackgroundImage = Nothing
        Me.TextBox13.Font = Nothing
        Me.TextBox13.Name = "TextBox13"
        '
        'Label20
        '
        Me.Label20.AccessibleDescription = Nothing
        Me.Label20.AccessibleName = Nothing
        resources.ApplyResources(Me.Label20, "Label20")
        Me.Label20.Font = Nothing
        Me.Label20.Name = "Label20"
        '
        'Button16
        '
        Me.Button16.AccessibleDescription = Nothing
        Me.Button16.AccessibleName = Nothing
        resources.ApplyResources(Me.Button16, "Button16")
        Me.Button16.BackgroundImage = Nothing
        Me.Button16.Font = Nothing
        Me.Button16.Name = "Button16"
        Me.Button16.UseVisualStyleBackColor = True
        '
        'Button17
        '
        Me.Button17.AccessibleDescription = Nothing
        Me.Button17.AccessibleName = Nothing
        resources.ApplyResources(Me.Button17, "Button17")
        Me.Button17.BackgroundImage = Nothing
        Me.Button17.Font = Nothing
        Me.Button17.Name = "Button17"
        Me.Button17.UseVisualStyleBackColor = True
        '
        'TextBox12
        '
        Me.TextBox12.AccessibleDescription = Nothing
        Me.TextBox12.AccessibleName = Nothing
        resources.ApplyResources(Me.TextBox12, "TextBox12")
        Me.TextBox12.BackgroundImage = Nothing
        Me.TextBox12.Font = Nothing
        Me.TextBox12.Name = "TextBox12"
        '
        'Label19
        '
        Me.Label19.AccessibleDescription = Nothing
        Me.Label19.AccessibleName = Nothing
        resources.ApplyResources(Me.Label19, "Label19")
        Me.Label19.Font = Nothing
        Me.Label19.Name = "Label19"
        '
        'Button7
        '
        Me.Button7.AccessibleDescription = Nothing
        Me.Button7.AccessibleName = Nothing
        resources.ApplyResources(Me.Button7, "Button7")
        Me.Button7.BackgroundImage = Nothing
        Me.Button7.Font = Nothing
        Me.Button7.Name = "Button7"
        Me.Button7.UseVisualStyleBackColor = True
        '
        'Button8
        '
        Me.Button8.AccessibleDescription = Nothing
        Me.Button8.AccessibleName = Nothing
        resources.ApplyResources(Me.Button8, "Button8")
        Me.Button8.BackgroundImage = Nothing
        Me.Button8.Font = Nothing
        Me.Button8.Name = "Button8"
        Me.Button8.UseVisualStyleBackColor = True
        '
        'TextBox6
        '
        Me.TextBox6.AccessibleDescription = Nothing
        Me.TextBox6.AccessibleName = Nothing
        resources.ApplyResources(Me.TextBox6, "TextBox6")
        Me.TextBox6.BackgroundImage = Nothing
        Me.TextBox6.Font = Nothing
        Me.TextBox6.Name = "TextBox6"
        '
        'Label12
        '
        Me.Label12.AccessibleDescription = Nothing
        Me.Label12.AccessibleName = Nothing
        resources.ApplyResources(Me.Label12, "Label12")
        Me.Label12.Font = Nothing
        Me.Label12.Name = "Label12"
        '
        'Button6
        '
        Me.Button6.AccessibleDescription = Nothing
        Me.Button6.AccessibleName = Nothing
        resources.ApplyResources(Me.Button6, "Button6")
        Me.Button6.BackgroundImage = Nothing
        Me.Button6.Font = Nothing
        Me.Button6.Name = "Button6"
        Me.Button6.UseVisualStyleBackColor = True
        '
        'Button5
        '
        Me.Button5.AccessibleDescription = Nothing
        Me.Button5.AccessibleName = Nothing
        resources.ApplyResources(Me.Button5, "Button5")
        Me.Button5.BackgroundImage = Nothing
        Me.Button5.Font = Nothing
        Me.Button5.Name = "Button5"
        Me.Button5.UseVisualStyleBackColor = True
        '
        'txtBITxxRMPowerLevel
        '
        Me.txtBITxxRMPowerLevel.AccessibleDescription = Nothing
        Me.txtBITxxRMPowerLevel.AccessibleName = Nothing
        resources.ApplyResources(Me.txtBITxxRMPowerLevel, "txtBITxxRMPowerLevel")
        Me.txtBITxxRMPowerLevel.BackgroundImage = Nothing
        Me.txtBITxxRMPowerLevel.Font = Nothing
        Me.txtBITxxRMPowerLevel.Name = "txtBITxxRMPowerLevel"
        '
        'Label11
        '
        Me.Label11.AccessibleDescription = Nothing
        Me.Label11.AccessibleName = Nothing
        resources.ApplyResources(Me.Label11, "Label11")
        Me.Label11.Font = Nothing
        Me.Label11.Name = "Label11"
        '
        'SetATCmdDelay
        '
        Me.SetATCmdDelay.AccessibleDescription = Nothing
        Me.SetATCmdDelay.AccessibleName = Nothing
        resources.ApplyResources(Me.SetATCmdDelay, "SetATCmdDelay")
        Me.SetATCmdDelay.BackgroundImage = Nothing
        Me.SetATCmdDelay.Font = Nothing
        Me.SetATCmdDelay.Name = "SetATCmdDelay"
        Me.SetATCmdDelay.UseVisualStyleBackColor = True
        '
        'Label10
        '
        Me.Label10.AccessibleDescription = Nothing
        Me.Label10.AccessibleName = Nothing
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.Font = Nothing
        Me.Label10.Name = "Label10"
        '
        'txtBITxxRM_CharDelayMS
        '
        Me.txtBITxxRM_CharDelayMS.AccessibleDescription = Nothing
        Me.txtBITxxRM_CharDelayMS.AccessibleName = Nothing
        resources.ApplyResources(Me.txtBITxxRM_CharDelayMS, "txtBITxxRM_CharDelayMS")
        Me.txtBITxxRM_CharDelayMS.BackgroundImage = Nothing
        Me.txtBITxxRM_CharDelayMS.Font = Nothing
        Me.txtBITxxRM_CharDelayMS.Name = "txtBITxxRM_CharDelayMS"
        '
        'chkBITxxRMEnableATcmdCharDelay
        '
        Me.chkBITxxRMEnableATcmdCharDelay.AccessibleDescription = Nothing
        Me.chkBITxxRMEnableATcmdCharDelay.AccessibleName = Nothing
        resources.ApplyResources(Me.chkBITxxRMEnableATcmdCharDelay, "chkBITxxRMEnableATcmdCharDelay")
        Me.chkBITxxRMEnableATcmdCharDelay.BackgroundImage = Nothing
        Me.chkBITxxRMEnableATcmdCharDelay.Checked = True
        Me.chkBITxxRMEnableATcmdCharDelay.CheckState = System.Windows.Forms.CheckState.Checked
        Me.chkBITxxRMEnableATcmdCharDelay.Font = Nothing
        Me.chkBITxxRMEnableATcmdCharDelay.Name = "chkBITxxRMEnableATcmdCharDelay"
        Me.chkBITxxRMEnableATcmdCharDelay.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.AccessibleDescription = Nothing
        Me.Label9.AccessibleName = Nothing
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.Font = Nothing
        Me.Label9.Name = "Label9"
        '
        'TextBox4
        '
        Me.TextBox4.AccessibleDescription = Nothing
        Me.TextBox4.AccessibleName = Nothing
        resources.ApplyResources(Me.TextBox4, "TextBox4")
        Me.TextBox4.BackgroundImage = Nothing
        Me.TextBox4.Font = Nothing
        Me.TextBox4.Name = "TextBox4"
        '
        'Label8
        '
        Me.Label8.AccessibleDescription = Nothing
        Me.Label8.AccessibleName = Nothing
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Font = Nothing
        Me.Label8.Name = "Label8"
        '
        'Button2
        '
        resources.ApplyResources(Me.Button2, "Button2")
        Me.Button2.BackgroundImage = Nothing
        Me.Button2.Font = Nothing
        Me.Button2.Name = "Button2"
        '
        'Button4
        '
        Me.Button4.AccessibleDescription = Nothing
        Me.Button4.AccessibleName = Nothing
        resources.ApplyResources(Me.Button4, "Button4")
        Me.Button4.BackgroundImage = Nothing
        Me.Button4.Font = Nothing
        Me.Button4.Name = "Button4"
        Me.Button4.UseVisualStyleBackColor = True
        '
        'TextBox5
        '
        resources.ApplyResources(Me.TextBox5, "TextBox5")
        Me.TextBox5.BackgroundImage = Nothing
        Me.TextBox5.Font = Nothing
        Me.TextBox5.Name = "TextBox5"
        Me.TextBox5.ReadOnly = True
        '
        'TabPage8
        '
        Me.TabPage8.AccessibleDescription = Nothing
        Me.TabPage8.AccessibleName = Nothing
        resources.ApplyResources(Me.TabPage8, "TabPage8")
        Me.TabPage8.BackgroundImage = Nothing
        Me.TabPage8.Controls.Add(Me.grpSuperUser)
        Me.TabPage8.Controls.Add(Me.lblStatus)
        Me.TabPage8.Controls.Add(Me.GroupBox16)
        Me.TabPage8.Controls.Add(Me.GroupBox15)
        Me.TabPage8.Controls.Add(Me.Button1)
        Me.TabPage8.Controls.Add(Me.Button3)
        Me.TabPage8.Controls.Add(Me.txtWSL868_WakeupTime)
        Me.TabPage8.Controls.Add(Me.Label81)
        Me.TabPage8.Controls.Add(Me.GroupBox11)
        Me.TabPage8.Controls.Add(Me.buttWriteSerialNumber)
        Me.TabPage8.Controls.Add(Me.Button46)
        Me.TabPage8.Controls.Add(Me.txtWSL868_SerialNumber)
        Me.TabPage8.Controls.Add(Me.Label34)
        Me.TabPage8.Controls.Add(Me.GroupBox7)
        Me.TabPage8.Controls.Add(Me.Button44)
        Me.TabPage8.Controls.Add(Me.txtWSL868_DeviceVersion)
        Me.TabPage8.Controls.Add(Me.Label33)
        Me.TabPage8.Controls.Add(Me.Button31)
        Me.TabPage8.Controls.Add(Me.Button32)
        Me.TabPage8.Controls.Add(Me.txtWSL868_CCA)
        Me.TabPage8.Controls.Add(Me.Label25)
        Me.TabPage8.Controls.Add(Me.Button35)
        Me.TabPage8.Controls.Add(Me.Button36)
        Me.TabPage8.Controls.Add(Me.txtWSL868_RFconfig)
        Me.TabPage8.Controls.Add(Me.Label27)
        Me.TabPage8.Controls.Add(Me.Button37)
        Me.TabPage8.Controls.Add(Me.Button38)
        Me.TabPage8.Controls.Add(Me.txtWSL868_PacketLength)
        Me.TabPage8.Controls.Add(Me.Label28)
        Me.TabPage8.Font = Nothing
        Me.TabPage8.Name = "TabPage8"
        Me.TabPage8.UseVisualStyleBackColor = True
        '
        'grpSuperUser
        '
        Me.grpSuperUser.AccessibleDescription = Nothing
        Me.grpSuperUser.AccessibleName = Nothing
        resources.ApplyResources(Me.grpSuperUser, "grpSuperUser")
        Me.grpSuperUser.BackgroundImage = Nothing
        Me.grpSuperUser.Controls.Add(Me.buttCheckSuperUserPassword)
        Me.grpSuperUser.Controls.Add(Me.Label49)
        Me.grpSuperUser.Controls.Add(Me.Label36)
        Me.grpSuperUser.Controls.Add(Me.lblNumOfByteLogin)
        Me.grpSuperUser.Controls.Add(Me.buttGenerate)
        Me.grpSuperUser.Controls.Add(Me.txtSuperUserPassword1)
        Me.grpSuperUser.Controls.Add(Me.txtSuperUserLogin1)
        Me.grpSuperUser.Controls.Add(Me.Label35)
        Me.grpSuperUser.Controls.Add(Me.Button43)
        Me.grpSuperUser.Controls.Add(Me.buttWriteSuperUserPassword)
        Me.grpSuperUser.Controls.Add(Me.txtSuperUserLoginOut)
        Me.grpSuperUser.Controls.Add(Me.Label50)
        Me.grpSuperUser.Font = Nothing
        Me.grpSuperUser.Name = "grpSuperUser"
        Me.grpSuperUser.TabStop = False
        '
        'buttCheckSuperUserPassword
        '
        Me.buttCheckSuperUserPassword.AccessibleDescription = Nothing
        Me.buttCheckSuperUserPassword.AccessibleName = Nothing
        resources.ApplyResources(Me.buttCheckSuperUserPassword, "buttCheckSuperUserPassword")
        Me.buttCheckSuperUserPassword.BackgroundImage = Nothing
        Me.buttCheckSuperUserPassword.Font = Nothing
        Me.buttCheckSuperUserPassword.Name = "buttCheckSuperUserPassword"
        Me.buttCheckSuperUserPassword.UseVisualStyleBackColor = True
        '
        'Label49
        '
        Me.Label49.AccessibleDescription = Nothing
        Me.Label49.AccessibleName = Nothing
        resources.ApplyResources(Me.Label49, "Label49")
        Me.Label49.Font = Nothing
        Me.Label49.Name = "Label49"
        '
        'Label36
        '
        Me.Label36.AccessibleDescription = Nothing
        Me.Label36.AccessibleName = Nothing
        resources.ApplyResources(Me.Label36, "Label36")
        Me.Label36.Font = Nothing
        Me.Label36.Name = "Label36"
        '
        'lblNumOfByteLogin
        '
        Me.lblNumOfByteLogin.AccessibleDescription = Nothing
        Me.lblNumOfByteLogin.AccessibleName = Nothing
        resources.ApplyResources(Me.lblNumOfByteLogin, "lblNumOfByteLogin")
        Me.lblNumOfByteLogin.Font = Nothing
        Me.lblNumOfByteLogin.Name = "lblNumOfByteLogin"
        '
        'buttGenerate
        '
        Me.buttGenerate.AccessibleDescription = Nothing
        Me.buttGenerate.AccessibleName = Nothing
        resources.ApplyResources(Me.buttGenerate, "buttGenerate")
        Me.buttGenerate.BackgroundImage = Nothing
        Me.buttGenerate.Font = Nothing
        Me.buttGenerate.Name = "buttGenerate"
        Me.buttGenerate.UseVisualStyleBackColor = True
        '
        'txtSuperUserPassword1
        '
        Me.txtSuperUserPassword1.AccessibleDescription = Nothing
        Me.txtSuperUserPassword1.AccessibleName = Nothing
        resources.ApplyResources(Me.txtSuperUserPassword1, "txtSuperUserPassword1")
        Me.txtSuperUserPassword1.BackgroundImage = Nothing
        Me.txtSuperUserPassword1.Font = Nothing
        Me.txtSuperUserPassword1.Name = "txtSuperUserPassword1"
        '
        'txtSuperUserLogin1
        '
        Me.txtSuperUserLogin1.AccessibleDescription = Nothing
        Me.txtSuperUserLogin1.AccessibleName = Nothing
        resources.ApplyResources(Me.txtSuperUserLogin1, "txtSuperUserLogin1")
        Me.txtSuperUserLogin1.BackgroundImage = Nothing
        Me.txtSuperUserLogin1.Font = Nothing
        Me.txtSuperUserLogin1.Name = "txtSuperUserLogin1"
        '
        'Label35
        '
        Me.Label35.AccessibleDescription = Nothing
        Me.Label35.AccessibleName = Nothing
        resources.ApplyResources(Me.Label35, "Label35")
        Me.Label35.Font = Nothing
        Me.Label35.Name = "Label35"
        '
        'Button43
        '
        Me.Button43.AccessibleDescription = Nothing
        Me.Button43.AccessibleName = Nothing
        resources.ApplyResources(Me.Button43, "Button43")
        Me.Button43.BackgroundImage = Nothing
        Me.Button43.Font = Nothing
        Me.Button43.Name = "Button43"
        Me.Button43.UseVisualStyleBackColor = True
        '
        'buttWriteSuperUserPassword
        '
        Me.buttWriteSuperUserPassword.AccessibleDescription = Nothing
        Me.buttWriteSuperUserPassword.AccessibleName = Nothing
        resources.ApplyResources(Me.buttWriteSuperUserPassword, "buttWriteSuperUserPassword")
        Me.buttWriteSuperUserPassword.BackgroundImage = Nothing
        Me.buttWriteSuperUserPassword.Font = Nothing
        Me.buttWriteSuperUserPassword.Name = "buttWriteSuperUserPassword"
        Me.buttWriteSuperUserPassword.UseVisualStyleBackColor = True
        '
        'txtSuperUserLoginOut
        '
        Me.txtSuperUserLoginOut.AccessibleDescription = Nothing
        Me.txtSuperUserLoginOut.AccessibleName = Nothing
        resources.ApplyResources(Me.txtSuperUserLoginOut, "txtSuperUserLoginOut")
        Me.txtSuperUserLoginOut.BackgroundImage = Nothing
        Me.txtSuperUserLoginOut.Font = Nothing
        Me.txtSuperUserLoginOut.Name = "txtSuperUserLoginOut"
        '
        'Label50
        '
        Me.Label50.AccessibleDescription = Nothing
        Me.Label50.AccessibleName = Nothing
        resources.ApplyResources(Me.Label50, "Label50")
        Me.Label50.Font = Nothing
        Me.Label50.Name = "Label50"
        '
        'lblStatus
        '
        Me.lblStatus.AccessibleDescription = Nothing
        Me.lblStatus.AccessibleName = Nothing
        resources.ApplyResources(Me.lblStatus, "lblStatus")
        Me.lblStatus.BackColor = System.Drawing.Color.Transparent
        Me.lblStatus.Font = Nothing
        Me.lblStatus.Name = "lblStatus"
        '
        'GroupBox16
        '
        Me.GroupBox16.AccessibleDescription = Nothing
        Me.GroupBox16.AccessibleName = Nothing
        resources.ApplyResources(Me.GroupBox16, "GroupBox16")
        Me.GroupBox16.BackgroundImage = Nothing
        Me.GroupBox16.Controls.Add(Me.Label48)
        Me.GroupBox16.Controls.Add(Me.txtWriteCntrIdx)
        Me.GroupBox16.Controls.Add(Me.Label43)
        Me.GroupBox16.Controls.Add(Me.Label44)
        Me.GroupBox16.Controls.Add(Me.Label45)
        Me.GroupBox16.Controls.Add(Me.Label46)
        Me.GroupBox16.Controls.Add(Me.Label47)
        Me.GroupBox16.Controls.Add(Me.txtCounter10)
        Me.GroupBox16.Controls.Add(Me.txtCounter09)
        Me.GroupBox16.Controls.Add(Me.txtCounter08)
        Me.GroupBox16.Controls.Add(Me.txtCounter07)
        Me.GroupBox16.Controls.Add(Me.txtCounter06)
        Me.GroupBox16.Controls.Add(Me.Label42)
        Me.GroupBox16.Controls.Add(Me.txtCounter05)
        Me.GroupBox16.Controls.Add(Me.Label41)
        Me.GroupBox16.Controls.Add(Me.txtCounter04)
        Me.GroupBox16.Controls.Add(Me.Label40)
        Me.GroupBox16.Controls.Add(Me.txtCounter03)
        Me.GroupBox16.Controls.Add(Me.Label39)
        Me.GroupBox16.Controls.Add(Me.txtCounter02)
        Me.GroupBox16.Controls.Add(Me.Label38)
        Me.GroupBox16.Controls.Add(Me.txtCounter01)
        Me.GroupBox16.Controls.Add(Me.Label37)
        Me.GroupBox16.Controls.Add(Me.buttWriteCounters)
        Me.GroupBox16.Controls.Add(Me.Button47)
        Me.GroupBox16.Font = Nothing
        Me.GroupBox16.Name = "GroupBox16"
        Me.GroupBox16.TabStop = False
        '
        'Label48
        '
        Me.Label48.AccessibleDescription = Nothing
        Me.Label48.AccessibleName = Nothing
        resources.ApplyResources(Me.Label48, "Label48")
        Me.Label48.Font = Nothing
        Me.Label48.Name = "Label48"
        '
        'txtWriteCntrIdx
        '
        Me.txtWriteCntrIdx.AccessibleDescription = Nothing
        Me.txtWriteCntrIdx.AccessibleName = Nothing
        resources.ApplyResources(Me.txtWriteCntrIdx, "txtWriteCntrIdx")
        Me.txtWriteCntrIdx.BackgroundImage = Nothing
        Me.txtWriteCntrIdx.Font = Nothing
        Me.txtWriteCntrIdx.Name = "txtWriteCntrIdx"
        '
        'Label43
        '
        Me.Label43.AccessibleDescription = Nothing
        Me.Label43.AccessibleName = Nothing
        resources.ApplyResources(Me.Label43, "Label43")
        Me.Label43.Font = Nothing
        Me.Label43.Name = "Label43"
        '
        'Label44
        '
        Me.Label44.AccessibleDescription = Nothing
        Me.Label44.AccessibleName = Nothing
        resources.ApplyResources(Me.Label44, "Label44")
        Me.Label44.Font = Nothing
        Me.Label44.Name = "Label44"
        '
        'Label45
        '
        Me.Label45.AccessibleDescription = Nothing
        Me.Label45.AccessibleName = Nothing
        resources.ApplyResources(Me.Label45, "Label45")
        Me.Label45.Font = Nothing
        Me.Label45.Name = "Label45"
        '
        'Label46
        '
        Me.Label46.AccessibleDescription = Nothing
        Me.Label46.AccessibleName = Nothing
        resources.ApplyResources(Me.Label46, "Label46")
        Me.Label46.Font = Nothing
        Me.Label46.Name = "Label46"
        '
        'Label47
        '
        Me.Label47.AccessibleDescription = Nothing
        Me.Label47.AccessibleName = Nothing
        resources.ApplyResources(Me.Label47, "Label47")
        Me.Label47.Font = Nothing
        Me.Label47.Name = "Label47"
        '
        'txtCounter10
        '
        Me.txtCounter10.AccessibleDescription = Nothing
        Me.txtCounter10.AccessibleName = Nothing
        resources.ApplyResources(Me.txtCounter10, "txtCounter10")
        Me.txtCounter10.BackgroundImage = Nothing
        Me.txtCounter10.Font = Nothing
        Me.txtCounter10.Name = "txtCounter10"
        '
        'txtCounter09
        '
        Me.txtCounter09.AccessibleDescription = Nothing
        Me.txtCounter09.AccessibleName = Nothing
        resources.ApplyResources(Me.txtCounter09, "txtCounter09")
        Me.txtCounter09.BackgroundImage = Nothing
        Me.txtCounter09.Font = Nothing
        Me.txtCounter09.Name = "txtCounter09"
        '
        'txtCounter08
        '
        Me.txtCounter08.AccessibleDescription = Nothing
        Me.txtCounter08.AccessibleName = Nothing
        resources.ApplyResources(Me.txtCounter08, "txtCounter08")
        Me.txtCounter08.BackgroundImage = Nothing
        Me.txtCounter08.Font = Nothing
        Me.txtCounter08.Name = "txtCounter08"
        '
        'txtCounter07
        '
        Me.txtCounter07.AccessibleDescription = Nothing
        Me.txtCounter07.AccessibleName = Nothing
        resources.ApplyResources(Me.txtCounter07, "txtCounter07")
        Me.txtCounter07.BackgroundImage = Nothing
        Me.txtCounter07.Font = Nothing
        Me.txtCounter07.Name = "txtCounter07"
        '
        'txtCounter06
        '
        Me.txtCounter06.AccessibleDescription = Nothing
        Me.txtCounter06.AccessibleName = Nothing
        resources.ApplyResources(Me.txtCounter06, "txtCounter06")
        Me.txtCounter06.BackgroundImage = Nothing
        Me.txtCounter06.Font = Nothing
        Me.txtCounter06.Name = "txtCounter06"
        '
        'Label42
        '
        Me.Label42.AccessibleDescription = Nothing
        Me.Label42.AccessibleName = Nothing
        resources.ApplyResources(Me.Label42, "Label42")
        Me.Label42.Font = Nothing
        Me.Label42.Name = "Label42"
        '
        'txtCounter05
        '
        Me.txtCounter05.AccessibleDescription = Nothing
        Me.txtCounter05.AccessibleName = Nothing
        resources.ApplyResources(Me.txtCounter05, "txtCounter05")
        Me.txtCounter05.BackgroundImage = Nothing
        Me.txtCounter05.Font = Nothing
        Me.txtCounter05.Name = "txtCounter05"
        '
        'Label41
        '
        Me.Label41.AccessibleDescription = Nothing
        Me.Label41.AccessibleName = Nothing
        resources.ApplyResources(Me.Label41, "Label41")
        Me.Label41.Font = Nothing
        Me.Label41.Name = "Label41"
        '
        'txtCounter04
        '
        Me.txtCounter04.AccessibleDescription = Nothing
        Me.txtCounter04.AccessibleName = Nothing
        resources.ApplyResources(Me.txtCounter04, "txtCounter04")
        Me.txtCounter04.BackgroundImage = Nothing
        Me.txtCounter04.Font = Nothing
        Me.txtCounter04.Name = "txtCounter04"
        '
        'Label40
        '
        Me.Label40.AccessibleDescription = Nothing
        Me.Label40.AccessibleName = Nothing
        resources.ApplyResources(Me.Label40, "Label40")
        Me.Label40.Font = Nothing
        Me.Label40.Name = "Label40"
        '
        'txtCounter03
        '
        Me.txtCounter03.AccessibleDescription = Nothing
        Me.txtCounter03.AccessibleName = Nothing
        resources.ApplyResources(Me.txtCounter03, "txtCounter03")
        Me.txtCounter03.BackgroundImage = Nothing
        Me.txtCounter03.Font = Nothing
        Me.txtCounter03.Name = "txtCounter03"
        '
        'Label39
        '
        Me.Label39.AccessibleDescription = Nothing
        Me.Label39.AccessibleName = Nothing
        resources.ApplyResources(Me.Label39, "Label39")
        Me.Label39.Font = Nothing
        Me.Label39.Name = "Label39"
        '
        'txtCounter02
        '
        Me.txtCounter02.AccessibleDescription = Nothing
        Me.txtCounter02.AccessibleName = Nothing
        resources.ApplyResources(Me.txtCounter02, "txtCounter02")
        Me.txtCounter02.BackgroundImage = Nothing
        Me.txtCounter02.Font = Nothing
        Me.txtCounter02.Name = "txtCounter02"
        '
        'Label38
        '
        Me.Label38.AccessibleDescription = Nothing
        Me.Label38.AccessibleName = Nothing
        resources.ApplyResources(Me.Label38, "Label38")
        Me.Label38.Font = Nothing
        Me.Label38.Name = "Label38"
        '
        'txtCounter01
        '
        Me.txtCounter01.AccessibleDescription = Nothing
        Me.txtCounter01.AccessibleName = Nothing
        resources.ApplyResources(Me.txtCounter01, "txtCounter01")
        Me.txtCounter01.BackgroundImage = Nothing
        Me.txtCounter01.Font = Nothing
        Me.txtCounter01.Name = "txtCounter01"
        '
        'Label37
        '
        Me.Label37.AccessibleDescription = Nothing
        Me.Label37.AccessibleName = Nothing
        resources.ApplyResources(Me.Label37, "Label37")
        Me.Label37.Font = Nothing
        Me.Label37.Name = "Label37"
        '
        'buttWriteCounters
        '
        Me.buttWriteCounters.AccessibleDescription = Nothing
        Me.buttWriteCounters.AccessibleName = Nothing
        resources.ApplyResources(Me.buttWriteCounters, "buttWriteCounters")
        Me.buttWriteCounters.BackgroundImage = Nothing
        Me.buttWriteCounters.Font = Nothing
        Me.buttWriteCounters.Name = "buttWriteCounters"
        Me.buttWriteCounters.UseVisualStyleBackColor = True
        '
        'Button47
        '
        Me.Button47.AccessibleDescription = Nothing
        Me.Button47.AccessibleName = Nothing
        resources.ApplyResources(Me.Button47, "Button47")
        Me.Button47.BackgroundImage = Nothing
        Me.Button47.Font = Nothing
        Me.Button47.Name = "Button47"
        Me.Button47.UseVisualStyleBackColor = True
        '
        'GroupBox15
        '
        Me.GroupBox15.AccessibleDescription = Nothing
        Me.GroupBox15.AccessibleName = Nothing
        resources.ApplyResources(Me.GroupBox15, "GroupBox15")
        Me.GroupBox15.BackgroundImage = Nothing
        Me.GroupBox15.Controls.Add(Me.Button33)
        Me.GroupBox15.Controls.Add(Me.Button28)
        Me.GroupBox15.Controls.Add(Me.Button30)
        Me.GroupBox15.Controls.Add(Me.Label30)
        Me.GroupBox15.Controls.Add(Me.txtWSL868_PanId)
        Me.GroupBox15.Controls.Add(Me.txtWSL868_Ch)
        Me.GroupBox15.Controls.Add(Me.Label31)
        Me.GroupBox15.Controls.Add(Me.txtWSL868_MyAddr)
        Me.GroupBox15.Controls.Add(Me.Label32)
        Me.GroupBox15.Controls.Add(Me.Button29)
        Me.GroupBox15.Controls.Add(Me.Button39)
        Me.GroupBox15.Controls.Add(Me.Button40)
        Me.GroupBox15.Controls.Add(Me.txtWSL868_PowerAmplitude)
        Me.GroupBox15.Controls.Add(Me.Label29)
        Me.GroupBox15.Font = Nothing
        Me.GroupBox15.Name = "GroupBox15"
        Me.GroupBox15.TabStop = False
        '
        'Button33
        '
        Me.Button33.AccessibleDescription = Nothing
        Me.Button33.AccessibleName = Nothing
        resources.ApplyResources(Me.Button33, "Button33")
        Me.Button33.BackgroundImage = Nothing
        Me.Button33.Font = Nothing
        Me.Button33.Name = "Button33"
        Me.Button33.UseVisualStyleBackColor = True
        '
        'Button28
        '
        Me.Button28.AccessibleDescription = Nothing
        Me.Button28.AccessibleName = Nothing
        resources.ApplyResources(Me.Button28, "Button28")
        Me.Button28.BackgroundImage = Nothing
        Me.Button28.Font = Nothing
        Me.Button28.Name = "Button28"
        Me.Button28.UseVisualStyleBackColor = True
        '
        'Button30
        '
        Me.Button30.AccessibleDescription = Nothing
        Me.Button30.AccessibleName = Nothing
        resources.ApplyResources(Me.Button30, "Button30")
        Me.Button30.BackgroundImage = Nothing
        Me.Button30.Font = Nothing
        Me.Button30.Name = "Button30"
        Me.Button30.UseVisualStyleBackColor = True
        '
        'Label30
        '
        Me.Label30.AccessibleDescription = Nothing
        Me.Label30.AccessibleName = Nothing
        resources.ApplyResources(Me.Label30, "Label30")
        Me.Label30.Font = Nothing
        Me.Label30.Name = "Label30"
        '
        'txtWSL868_PanId
        '
        Me.txtWSL868_PanId.AccessibleDescription = Nothing
        Me.txtWSL868_PanId.AccessibleName = Nothing
        resources.ApplyResources(Me.txtWSL868_PanId, "txtWSL868_PanId")
        Me.txtWSL868_PanId.BackgroundImage = Nothing
        Me.txtWSL868_PanId.Font = Nothing
        Me.txtWSL868_PanId.Name = "txtWSL868_PanId"
        '
        'txtWSL868_Ch
        '
        Me.txtWSL868_Ch.AccessibleDescription = Nothing
        Me.txtWSL868_Ch.AccessibleName = Nothing
        resources.ApplyResources(Me.txtWSL868_Ch, "txtWSL868_Ch")
        Me.txtWSL868_Ch.BackgroundImage = Nothing
        Me.txtWSL868_Ch.Font = Nothing
        Me.txtWSL868_Ch.Name = "txtWSL868_Ch"
        '
        'Label31
        '
        Me.Label31.AccessibleDescription = Nothing
        Me.Label31.AccessibleName = Nothing
        resources.ApplyResources(Me.Label31, "Label31")
        Me.Label31.Font = Nothing
        Me.Label31.Name = "Label31"
        '
        'txtWSL868_MyAddr
        '
        Me.txtWSL868_MyAddr.AccessibleDescription = Nothing
        Me.txtWSL868_MyAddr.AccessibleName = Nothing
        resources.ApplyResources(Me.txtWSL868_MyAddr, "txtWSL868_MyAddr")
        Me.txtWSL868_MyAddr.BackgroundImage = Nothing
        Me.txtWSL868_MyAddr.Font = Nothing
        Me.txtWSL868_MyAddr.Name = "txtWSL868_MyAddr"
        '
        'Label32
        '
        Me.Label32.AccessibleDescription = Nothing
        Me.Label32.AccessibleName = Nothing
        resources.ApplyResources(Me.Label32, "Label32")
        Me.Label32.Font = Nothing
        Me.Label32.Name = "Label32"
        '
        'Button29
        '
        Me.Button29.AccessibleDescription = Nothing
        Me.Button29.AccessibleName = Nothing
        resources.ApplyResources(Me.Button29, "Button29")
        Me.Button29.BackgroundImage = Nothing
        Me.Button29.Font = Nothing
        Me.Button29.Name = "Button29"
        Me.Button29.UseVisualStyleBackColor = True
        '
        'Button39
        '
        Me.Button39.AccessibleDescription = Nothing
        Me.Button39.AccessibleName = Nothing
        resources.ApplyResources(Me.Button39, "Button39")
        Me.Button39.BackgroundImage = Nothing
        Me.Button39.Font = Nothing
        Me.Button39.Name = "Button39"
        Me.Button39.UseVisualStyleBackColor = True
        '
        'Button40
        '
        Me.Button40.AccessibleDescription = Nothing
        Me.Button40.AccessibleName = Nothing
        resources.ApplyResources(Me.Button40, "Button40")
        Me.Button40.BackgroundImage = Nothing
        Me.Button40.Font = Nothing
        Me.Button40.Name = "Button40"
        Me.Button40.UseVisualStyleBackColor = True
        '
        'txtWSL868_PowerAmplitude
        '
        Me.txtWSL868_PowerAmplitude.AccessibleDescription = Nothing
        Me.txtWSL868_PowerAmplitude.AccessibleName = Nothing
        resources.ApplyResources(Me.txtWSL868_PowerAmplitude, "txtWSL868_PowerAmplitude")
        Me.txtWSL868_PowerAmplitude.BackgroundImage = Nothing
        Me.txtWSL868_PowerAmplitude.Font = Nothing
        Me.txtWSL868_PowerAmplitude.Name = "txtWSL868_PowerAmplitude"
        '
        'Label29
        '
        Me.Label29.AccessibleDescription = Nothing
        Me.Label29.AccessibleName = Nothing
        resources.ApplyResources(Me.Label29, "Label29")
        Me.Label29.Font = Nothing
        Me.Label29.Name = "Label29"
        '
        'Button1
        '
        Me.Button1.AccessibleDescription = Nothing
        Me.Button1.AccessibleName = Nothing
        resources.ApplyResources(Me.Button1, "Button1")
        Me.Button1.BackgroundImage = Nothing
        Me.Button1.Font = Nothing
        Me.Button1.Name = "Button1"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'Button3
        '
        Me.Button3.AccessibleDescription = Nothing
        Me.Button3.AccessibleName = Nothing
        resources.ApplyResources(Me.Button3, "Button3")
        Me.Button3.BackgroundImage = Nothing
        Me.Button3.Font = Nothing
        Me.Button3.Name = "Button3"
        Me.Button3.UseVisualStyleBackColor = True
        '
        'txtWSL868_WakeupTime
        '
        Me.txtWSL868_WakeupTime.AccessibleDescription = Nothing
        Me.txtWSL868_WakeupTime.AccessibleName = Nothing
        resources.ApplyResources(Me.txtWSL868_WakeupTime, "txtWSL868_WakeupTime")
        Me.txtWSL868_WakeupTime.BackgroundImage = Nothing
        Me.txtWSL868_WakeupTime.Font = Nothing
        Me.txtWSL868_WakeupTime.Name = "txtWSL868_WakeupTime"
        '
        'Label81
        '
        Me.Label81.AccessibleDescription = Nothing
        Me.Label81.AccessibleName = Nothing
        resources.ApplyResources(Me.Label81, "Label81")
        Me.Label81.Font = Nothing
        Me.Label81.Name = "Label81"
        '
        'GroupBox11
        '
        Me.GroupBox11.AccessibleDescription = Nothing
        Me.GroupBox11.AccessibleName = Nothing
        resources.ApplyResources(Me.GroupBox11, "GroupBox11")
        Me.GroupBox11.BackgroundImage = Nothing
        Me.GroupBox11.Controls.Add(Me.Button34)
        Me.GroupBox11.Controls.Add(Me.Button41)
        Me.GroupBox11.Controls.Add(Me.chkWSL868_IsSniffer)
        Me.GroupBox11.Font = Nothing
        Me.GroupBox11.Name = "GroupBox11"
        Me.GroupBox11.TabStop = False
        '
        'Button34
        '
        Me.Button34.AccessibleDescription = Nothing
        Me.Button34.AccessibleName = Nothing
        resources.ApplyResources(Me.Button34, "Button34")
        Me.Button34.BackgroundImage = Nothing
        Me.Button34.Font = Nothing
        Me.Button34.Name = "Button34"
        Me.Button34.UseVisualStyleBackColor = True
        '
        'Button41
        '
        Me.Button41.AccessibleDescription = Nothing
        Me.Button41.AccessibleName = Nothing
        resources.ApplyResources(Me.Button41, "Button41")
        Me.Button41.BackgroundImage = Nothing
        Me.Button41.Font = Nothing
        Me.Button41.Name = "Button41"
        Me.Button41.UseVisualStyleBackColor = True
        '
        'chkWSL868_IsSniffer
        '
        Me.chkWSL868_IsSniffer.AccessibleDescription = Nothing
        Me.chkWSL868_IsSniffer.AccessibleName = Nothing
        resources.ApplyResources(Me.chkWSL868_IsSniffer, "chkWSL868_IsSniffer")
        Me.chkWSL868_IsSniffer.BackgroundImage = Nothing
        Me.chkWSL868_IsSniffer.Font = Nothing
        Me.chkWSL868_IsSniffer.Name = "chkWSL868_IsSniffer"
        Me.chkWSL868_IsSniffer.UseVisualStyleBackColor = True
        '
        'buttWriteSerialNumber
        '
        Me.buttWriteSerialNumber.AccessibleDescription = Nothing
        Me.buttWriteSerialNumber.AccessibleName = Nothing
        resources.ApplyResources(Me.buttWriteSerialNumber, "buttWriteSerialNumber")
        Me.buttWriteSerialNumber.BackgroundImage = Nothing
        Me.buttWriteSerialNumber.Font = Nothing
        Me.buttWriteSerialNumber.Name = "buttWriteSerialNumber"
        Me.buttWriteSerialNumber.UseVisualStyleBackColor = True
        '
        'Button46
        '
        Me.Button46.AccessibleDescription = Nothing
        Me.Button46.AccessibleName = Nothing
        resources.ApplyResources(Me.Button46, "Button46")
        Me.Button46.BackgroundImage = Nothing
        Me.Button46.Font = Nothing
        Me.Button46.Name = "Button46"
        Me.Button46.UseVisualStyleBackColor = True
        '
        'txtWSL868_SerialNumber
        '
        Me.txtWSL868_SerialNumber.AccessibleDescription = Nothing
        Me.txtWSL868_SerialNumber.AccessibleName = Nothing
        resources.ApplyResources(Me.txtWSL868_SerialNumber, "txtWSL868_SerialNumber")
        Me.txtWSL868_SerialNumber.BackgroundImage = Nothing
        Me.txtWSL868_SerialNumber.Font = Nothing
        Me.txtWSL868_SerialNumber.Name = "txtWSL868_SerialNumber"
        '
        'Label34
        '
        Me.Label34.AccessibleDescription = Nothing
        Me.Label34.AccessibleName = Nothing
        resources.ApplyResources(Me.Label34, "Label34")
        Me.Label34.Font = Nothing
        Me.Label34.Name = "Label34"
        '
        'GroupBox7
        '
        Me.GroupBox7.AccessibleDescription = Nothing
        Me.GroupBox7.AccessibleName = Nothing
        resources.ApplyResources(Me.GroupBox7, "GroupBox7")
        Me.GroupBox7.BackgroundImage = Nothing
        Me.GroupBox7.Controls.Add(Me.txtDestNodeID)
        Me.GroupBox7.Controls.Add(Me.Label7)
        Me.GroupBox7.Controls.Add(Me.Label26)
        Me.GroupBox7.Controls.Add(Me.Button27)
        Me.GroupBox7.Controls.Add(Me.Label6)
        Me.GroupBox7.Controls.Add(Me.txtWSL868HexString)
        Me.GroupBox7.Controls.Add(Me.TextBox2)
        Me.GroupBox7.Controls.Add(Me.Button26)
        Me.GroupBox7.Font = Nothing
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.TabStop = False
        '
        'txtDestNodeID
        '
        Me.txtDestNodeID.AccessibleDescription = Nothing
        Me.txtDestNodeID.AccessibleName = Nothing
        resources.ApplyResources(Me.txtDestNodeID, "txtDestNodeID")
        Me.txtDestNodeID.BackgroundImage = Nothing
        Me.txtDestNodeID.Font = Nothing
        Me.txtDestNodeID.Name = "txtDestNodeID"
        '
        'Label7
        '
        Me.Label7.AccessibleDescription = Nothing
        Me.Label7.AccessibleName = Nothing
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Font = Nothing
        Me.Label7.Name = "Label7"
        '
        'Label26
        '
        Me.Label26.AccessibleDescription = Nothing
        Me.Label26.AccessibleName = Nothing
        resources.ApplyResources(Me.Label26, "Label26")
        Me.Label26.Font = Nothing
        Me.Label26.Name = "Label26"
        '
        'Button27
        '
        resources.ApplyResources(Me.Button27, "Button27")
        Me.Button27.BackgroundImage = Nothing
        Me.Button27.Font = Nothing
        Me.Button27.Name = "Button27"
        '
        'Label6
        '
        Me.Label6.AccessibleDescription = Nothing
        Me.Label6.AccessibleName = Nothing
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Font = Nothing
        Me.Label6.Name = "Label6"
        '
        'txtWSL868HexString
        '
        Me.txtWSL868HexString.AccessibleDescription = Nothing
        Me.txtWSL868HexString.AccessibleName = Nothing
        resources.ApplyResources(Me.txtWSL868HexString, "txtWSL868HexString")
        Me.txtWSL868HexString.BackgroundImage = Nothing
        Me.txtWSL868HexString.Font = Nothing
        Me.txtWSL868HexString.Name = "txtWSL868HexString"
        '
        'TextBox2
        '
        resources.ApplyResources(Me.TextBox2, "TextBox2")
        Me.TextBox2.BackgroundImage = Nothing
        Me.TextBox2.Font = Nothing
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.ReadOnly = True
        '
        'Button26
        '
        Me.Button26.AccessibleDescription = Nothing
        Me.Button26.AccessibleName = Nothing
        resources.ApplyResources(Me.Button26, "Button26")
        Me.Button26.BackgroundImage = Nothing
        Me.Button26.Font = Nothing
        Me.Button26.Name = "Button26"
        Me.Button26.UseVisualStyleBackColor = True
        '
        'Button44
        '
        Me.Button44.AccessibleDescription = Nothing
        Me.Button44.AccessibleName = Nothing
        resources.ApplyResources(Me.Button44, "Button44")
        Me.Button44.BackgroundImage = Nothing
        Me.Button44.Font = Nothing
        Me.Button44.Name = "Button44"
        Me.Button44.UseVisualStyleBackColor = True
        '
        'txtWSL868_DeviceVersion
        '
        Me.txtWSL868_DeviceVersion.AccessibleDescription = Nothing
        Me.txtWSL868_DeviceVersion.AccessibleName = Nothing
        resources.ApplyResources(Me.txtWSL868_DeviceVersion, "txtWSL868_DeviceVersion")
        Me.txtWSL868_DeviceVersion.BackgroundImage = Nothing
        Me.txtWSL868_DeviceVersion.Font = Nothing
        Me.txtWSL868_DeviceVersion.Name = "txtWSL868_DeviceVersion"
        '
        'Label33
        '
        Me.Label33.AccessibleDescription = Nothing
        Me.Label33.AccessibleName = Nothing
        resources.ApplyResources(Me.Label33, "Label33")
        Me.Label33.Font = Nothing
        Me.Label33.Name = "Label33"
        '
        'Button31
        '
        Me.Button31.AccessibleDescription = Nothing
        Me.Button31.AccessibleName = Nothing
        resources.ApplyResources(Me.Button31, "Button31")
        Me.Button31.BackgroundImage = Nothing
        Me.Button31.Font = Nothing
        Me.Button31.Name = "Button31"
        Me.Button31.UseVisualStyleBackColor = True
        '
        'Button32
        '
        Me.Button32.AccessibleDescription = Nothing
        Me.Button32.AccessibleName = Nothing
        resources.ApplyResources(Me.Button32, "Button32")
        Me.Button32.BackgroundImage = Nothing
        Me.Button32.Font = Nothing
        Me.Button32.Name = "Button32"
        Me.Button32.UseVisualStyleBackColor = True
        '
        'txtWSL868_CCA
        '
        Me.txtWSL868_CCA.AccessibleDescription = Nothing
        Me.txtWSL868_CCA.AccessibleName = Nothing
        resources.ApplyResources(Me.txtWSL868_CCA, "txtWSL868_CCA")
        Me.txtWSL868_CCA.BackgroundImage = Nothing
        Me.txtWSL868_CCA.Font = Nothing
        Me.txtWSL868_CCA.Name = "txtWSL868_CCA"
        '
        'Label25
        '
        Me.Label25.AccessibleDescription = Nothing
        Me.Label25.AccessibleName = Nothing
        resources.ApplyResources(Me.Label25, "Label25")
        Me.Label25.Font = Nothing
        Me.Label25.Name = "Label25"
        '
        'Button35
        '
        Me.Button35.AccessibleDescription = Nothing
        Me.Button35.AccessibleName = Nothing
        resources.ApplyResources(Me.Button35, "Button35")
        Me.Button35.BackgroundImage = Nothing
        Me.Button35.Font = Nothing
        Me.Button35.Name = "Button35"
        Me.Button35.UseVisualStyleBackColor = True
        '
        'Button36
        '
        Me.Button36.AccessibleDescription = Nothing
        Me.Button36.AccessibleName = Nothing
        resources.ApplyResources(Me.Button36, "Button36")
        Me.Button36.BackgroundImage = Nothing
        Me.Button36.Font = Nothing
        Me.Button36.Name = "Button36"
        Me.Button36.UseVisualStyleBackColor = True
        '
        'txtWSL868_RFconfig
        '
        Me.txtWSL868_RFconfig.AccessibleDescription = Nothing
        Me.txtWSL868_RFconfig.AccessibleName = Nothing
        resources.ApplyResources(Me.txtWSL868_RFconfig, "txtWSL868_RFconfig")
        Me.txtWSL868_RFconfig.BackgroundImage = Nothing
        Me.txtWSL868_RFconfig.Font = Nothing
        Me.txtWSL868_RFconfig.Name = "txtWSL868_RFconfig"
        '
        'Label27
        '
        Me.Label27.AccessibleDescription = Nothing
        Me.Label27.AccessibleName = Nothing
        resources.ApplyResources(Me.Label27, "Label27")
        Me.Label27.Font = Nothing
        Me.Label27.Name = "Label27"
        '
        'Button37
        '
        Me.Button37.AccessibleDescription = Nothing
        Me.Button37.AccessibleName = Nothing
        resources.ApplyResources(Me.Button37, "Button37")
        Me.Button37.BackgroundImage = Nothing
        Me.Button37.Font = Nothing
        Me.Button37.Name = "Button37"
        Me.Button37.UseVisualStyleBackColor = True
        '
        'Button38
        '
        Me.Button38.AccessibleDescription = Nothing
        Me.Button38.AccessibleName = Nothing
        resources.ApplyResources(Me.Button38, "Button38")
        Me.Button38.BackgroundImage = Nothing
        Me.Button38.Font = Nothing
        Me.Button38.Name = "Button38"
        Me.Button38.UseVisualStyleBackColor = True
        '
        'txtWSL868_PacketLength
        '
        Me.txtWSL868_PacketLength.AccessibleDescription = Nothing
        Me.txtWSL868_PacketLength.AccessibleName = Nothing
        resources.ApplyResources(Me.txtWSL868_PacketLength, "txtWSL868_PacketLength")
        Me.txtWSL868_PacketLength.BackgroundImage = Nothing
        Me.txtWSL868_PacketLength.Font = Nothing
        Me.txtWSL868_PacketLength.Name = "txtWSL868_PacketLength"
        '
        'Label28
        '
        Me.Label28.AccessibleDescription = Nothing
        Me.Label28.AccessibleName = Nothing
        resources.ApplyResources(Me.Label28, "Label28")
        Me.Label28.Font = Nothing
        Me.Label28.Name = "Label28"
        '
        'Panel3
        '
        Me.Panel3.AccessibleDescription = Nothing
        Me.Panel3.AccessibleName = Nothing
        resources.ApplyResources(Me.Panel3, "Panel3")
        Me.Panel3.BackgroundImage = Nothing
        Me.Panel3.Controls.Add(Me.Panel1)
        Me.Panel3.Controls.Add(Me.ToolStrip1)
        Me.Panel3.Font = Nothing
        Me.Panel3.Name = "Panel3"
        '
        'Panel1
        '
        Me.Panel1.AccessibleDescription = Nothing
        Me.Panel1.AccessibleName = Nothing
        resources.ApplyResources(Me.Panel1, "Panel1")
        Me.Panel1.BackgroundImage = Nothing
        Me.Panel1.Controls.Add(Me.TabControl1)
        Me.Panel1.Font = Nothing
        Me.Panel1.Name = "Panel1"
        '
        'ToolStrip1
        '
        Me.ToolStrip1.AccessibleDescription = Nothing
        Me.ToolStrip1.AccessibleName = Nothing
        resources.ApplyResources(Me.ToolStrip1, "ToolStrip1")
        Me.ToolStrip1.BackgroundImage = Nothing
        Me.ToolStrip1.Font = Nothing
        Me.ToolStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripLabel1, Me.cboInterfaceList, Me.tsbuttRefreshConnections, Me.tsbuttOpenConnection, Me.tsbuttCloseConnection, Me.tsbuttConnectionConfigure, Me.ToolStripButton1, Me.ToolStripSeparator4})
        Me.ToolStrip1.Name = "ToolStrip1"
        '
        'ToolStripLabel1
        '
        Me.ToolStripLabel1.AccessibleDescription = Nothing
        Me.ToolStripLabel1.AccessibleName = Nothing
        resources.ApplyResources(Me.ToolStripLabel1, "ToolStripLabel1")
        Me.ToolStripLabel1.BackgroundImage = Nothing
        Me.ToolStripLabel1.Name = "ToolStripLabel1"
        '
        'cboInterfaceList
        '
        Me.cboInterfaceList.AccessibleDescription = Nothing
        Me.cboInterfaceList.AccessibleName = Nothing
        resources.ApplyResources(Me.cboInterfaceList, "cboInterfaceList")
        Me.cboInterfaceList.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cboInterfaceList.Name = "cboInterfaceList"
        '
        'tsbuttRefreshConnections
        '
        Me.tsbuttRefreshConnections.AccessibleDescription = Nothing
        Me.tsbuttRefreshConnections.AccessibleName = Nothing
        resources.ApplyResources(Me.tsbuttRefreshConnections, "tsbuttRefreshConnections")
        Me.tsbuttRefreshConnections.BackgroundImage = Nothing
        Me.tsbuttRefreshConnections.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Image
        Me.tsbuttRefreshConnections.Name = "tsbuttRefreshConnections"
        '
        'tsbuttOpenConnection
        '
        Me.tsbuttOpenConnection.AccessibleDescription = Nothing
        Me.tsbuttOpenConnection.AccessibleName = Nothing
        resources.ApplyResources(Me.tsbuttOpenConnection, "tsbuttOpenConnection")
        Me.tsbuttOpenConnection.BackgroundImage = Nothing
        Me.tsbuttOpenConnection.Name = "tsbuttOpenConnection"
        '
        'tsbuttCloseConnection
        '
        Me.tsbuttCloseConnection.AccessibleDescription = Nothing
        Me.tsbuttCloseConnection.AccessibleName = Nothing
        resources.ApplyResources(Me.tsbuttCloseConnection, "tsbuttCloseConnection")
        Me.tsbuttCloseConnection.BackgroundImage = Nothing
        Me.tsbuttCloseConnection.Name = "tsbuttCloseConnection"
        '
        'tsbuttConnectionConfigure
        '
        Me.tsbuttConnectionConfigure.AccessibleDescription = Nothing
        Me.tsbuttConnectionConfigure.AccessibleName = Nothing
        resources.ApplyResources(Me.tsbuttConnectionConfigure, "tsbuttConnectionConfigure")
        Me.tsbuttConnectionConfigure.BackgroundImage = Nothing
        Me.tsbuttConnectionConfigure.Name = "tsbuttConnectionConfigure"
        '
        'ToolStripButton1
        '
        Me.ToolStripButton1.AccessibleDescription = Nothing
        Me.ToolStripButton1.AccessibleName = Nothing
        resources.ApplyResources(Me.ToolStripButton1, "ToolStripButton1")
        Me.ToolStripButton1.BackgroundImage = Nothing
        Me.ToolStripButton1.Name = "ToolStripButton1"
        '
        'ToolStripSeparator4
        '
        Me.ToolStripSeparator4.AccessibleDescription = Nothing
        Me.ToolStripSeparator4.AccessibleName = Nothing
        resources.ApplyResources(Me.ToolStripSeparator4, "ToolStripSeparator4")
        Me.ToolStripSeparator4.Name = "ToolStripSeparator4"
        '
        'Button9
        '
        Me.Button9.AccessibleDescription = Nothing
        Me.Button9.AccessibleName = Nothing
        resources.ApplyResources(Me.Button9, "Button9")
        Me.Button9.BackgroundImage = Nothing
        Me.Button9.Font = Nothing
        Me.Button9.Name = "Button9"
        Me.Button9.UseVisualStyleBackColor = True
        '
        'Button10
        '
        Me.Button10.AccessibleDescription = Nothing
        Me.Button10.AccessibleName = Nothing
        resources.ApplyResources(Me.Button10, "Button10")
        Me.Button10.BackgroundImage = Nothing
        Me.Button10.Font = Nothing
        Me.Button10.Name = "Button10"
        Me.Button10.UseVisualStyleBackColor = True
        '
        'TextBox7
        '
        Me.TextBox7.AccessibleDescription = Nothing
        Me.TextBox7.AccessibleName = Nothing
        resources.ApplyResources(Me.TextBox7, "TextBox7")
        Me.TextBox7.BackgroundImage = Nothing
        Me.TextBox7.Font = Nothing
        Me.TextBox7.Name = "TextBox7"
        '
        'Label13
        '
        Me.Label13.AccessibleDescription = Nothing
        Me.Label13.AccessibleName = Nothing
        resources.ApplyResources(Me.Label13, "Label13")
        Me.Label13.Font = Nothing
        Me.Label13.Name = "Label13"
        '
        'Button11
        '
        Me.Button11.AccessibleDescription = Nothing
        Me.Button11.AccessibleName = Nothing
        resources.ApplyResources(Me.Button11, "Button11")
        Me.Button11.BackgroundImage = Nothing
        Me.Button11.Font = Nothing
        Me.Button11.Name = "Button11"
        Me.Button11.UseVisualStyleBackColor = True
        '
        'Button12
        '
        Me.Button12.AccessibleDescription = Nothing
        Me.Button12.AccessibleName = Nothing
        resources.ApplyResources(Me.Button12, "Button12")
        Me.Button12.BackgroundImage = Nothing
        Me.Button12.Font = Nothing
        Me.Button12.Name = "Button12"
        Me.Button12.UseVisualStyleBackColor = True
        '
        'TextBox8
        '
        Me.TextBox8.AccessibleDescription = Nothing
        Me.TextBox8.AccessibleName = Nothing
        resources.ApplyResources(Me.TextBox8, "TextBox8")
        Me.TextBox8.BackgroundImage = Nothing
        Me.TextBox8.Font = Nothing
        Me.TextBox8.Name = "TextBox8"
        '
        'Label15
        '
        Me.Label15.AccessibleDescription = Nothing
        Me.Label15.AccessibleName = Nothing
        resources.ApplyResources(Me.Label15, "Label15")
        Me.Label15.Font = Nothing
        Me.Label15.Name = "Label15"
        '
        'Button13
        '
        Me.Button13.AccessibleDescription = Nothing
        Me.Button13.AccessibleName = Nothing
        resources.ApplyResources(Me.Button13, "Button13")
        Me.Button13.BackgroundImage = Nothing
        Me.Button13.Font = Nothing
        Me.Button13.Name = "Button13"
        Me.Button13.UseVisualStyleBackColor = True
        '
        'Label16
        '
        Me.Label16.AccessibleDescription = Nothing
        Me.Label16.AccessibleName = Nothing
        resources.ApplyResources(Me.Label16, "Label16")
        Me.Label16.Font = Nothing
        Me.Label16.Name = "Label16"
        '
        'TextBox9
        '
        Me.TextBox9.AccessibleDescription = Nothing
        Me.TextBox9.AccessibleName = Nothing
        resources.ApplyResources(Me.TextBox9, "TextBox9")
        Me.TextBox9.BackgroundImage = Nothing
        Me.TextBox9.Font = Nothing
        Me.TextBox9.Name = "TextBox9"
        '
        'CheckBox1
        '
        Me.CheckBox1.AccessibleDescription = Nothing
        Me.CheckBox1.AccessibleName = Nothing
        resources.ApplyResources(Me.CheckBox1, "CheckBox1")
        Me.CheckBox1.BackgroundImage = Nothing
        Me.CheckBox1.Checked = True
        Me.CheckBox1.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBox1.Font = Nothing
        Me.CheckBox1.Name = "CheckBox1"
        Me.CheckBox1.UseVisualStyleBackColor = True
        '
        'Label17
        '
        Me.Label17.AccessibleDescription = Nothing
        Me.Label17.AccessibleName = Nothing
        resources.ApplyResources(Me.Label17, "Label17")
        Me.Label17.Font = Nothing
        Me.Label17.Name = "Label17"
        '
        'TextBox10
        '
        Me.TextBox10.AccessibleDescription = Nothing
        Me.TextBox10.AccessibleName = Nothing
        resources.ApplyResources(Me.TextBox10, "TextBox10")
        Me.TextBox10.BackgroundImage = Nothing
        Me.TextBox10.Font = Nothing
        Me.TextBox10.Name = "TextBox10"
        '
        'Label18
        '
        Me.Label18.AccessibleDescription = Nothing
        Me.Label18.AccessibleName = Nothing
        resources.ApplyResources(Me.Label18, "Label18")
        Me.Label18.Font = Nothing
        Me.Label18.Name = "Label18"
        '
        'Button14
        '
        resources.ApplyResources(Me.Button14, "Button14")
        Me.Button14.BackgroundImage = Nothing
        Me.Button14.Font = Nothing
        Me.Button14.Name = "Button14"
        '
        'Button15
        '
        Me.Button15.AccessibleDescription = Nothing
        Me.Button15.AccessibleName = Nothing
        resources.ApplyResources(Me.Button15, "Button15")
        Me.Button15.BackgroundImage = Nothing
        Me.Button15.Font = Nothing
        Me.Button15.Name = "Button15"
        Me.Button15.UseVisualStyleBackColor = True
        '
        'TextBox11
        '
        resources.ApplyResources(Me.TextBox11, "TextBox11")
        Me.TextBox11.BackgroundImage = Nothing
        Me.TextBox11.Font = Nothing
        Me.TextBox11.Name = "TextBox11"
        Me.TextBox11.ReadOnly = True
        '
        'StatusStrip
        '
        Me.StatusStrip.AccessibleDescription = Nothing
        Me.StatusStrip.AccessibleName = Nothing
        resources.ApplyResources(Me.StatusStrip, "StatusStrip")
        Me.StatusStrip.BackgroundImage = Nothing
        Me.StatusStrip.Font = Nothing
        Me.StatusStrip.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.prbWaitAssociation, Me.lblAssociationSecondsLeft, Me.ttssbConnectionStatus, Me.ttssbCOMMport, Me.ttssbPAN, Me.ttssbCH, Me.ToolStripStatusLabel1, Me.ttssbMYNodeID, Me.ttssbMode, Me.tlslblTimestamp, Me.ttssbPhoneNumber})
        Me.StatusStrip.Name = "StatusStrip"
        '
        'prbWaitAssociation
        '
        Me.prbWaitAssociation.AccessibleDescription = Nothing
        Me.prbWaitAssociation.AccessibleName = Nothing
        resources.ApplyResources(Me.prbWaitAssociation, "prbWaitAssociation")
        Me.prbWaitAssociation.Name = "prbWaitAssociation"
        Me.prbWaitAssociation.Step = 5
        Me.prbWaitAssociation.Style = System.Windows.Forms.ProgressBarStyle.Marquee
        '
        'lblAssociationSecondsLeft
        '
        Me.lblAssociationSecondsLeft.AccessibleDescription = Nothing
        Me.lblAssociationSecondsLeft.AccessibleName = Nothing
        resources.ApplyResources(Me.lblAssociationSecondsLeft, "lblAssociationSecondsLeft")
        Me.lblAssociationSecondsLeft.BackgroundImage = Nothing
        Me.lblAssociationSecondsLeft.Name = "lblAssociationSecondsLeft"
        '
        'ttssbConnectionStatus
        '
        Me.ttssbConnectionStatus.AccessibleDescription = Nothing
        Me.ttssbConnectionStatus.AccessibleName = Nothing
        resources.ApplyResources(Me.ttssbConnectionStatus, "ttssbConnectionStatus")
        Me.ttssbConnectionStatus.BackgroundImage = Nothing
        Me.ttssbConnectionStatus.Name = "ttssbConnectionStatus"
        '
        'ttssbCOMMport
        '
        Me.ttssbCOMMport.AccessibleDescription = Nothing
        Me.ttssbCOMMport.AccessibleName = Nothing
        resources.ApplyResources(Me.ttssbCOMMport, "ttssbCOMMport")
        Me.ttssbCOMMport.BackgroundImage = Nothing
        Me.ttssbCOMMport.Name = "ttssbCOMMport"
        '
        'ttssbPAN
        '
        Me.ttssbPAN.AccessibleDescription = Nothing
        Me.ttssbPAN.AccessibleName = Nothing
        resources.ApplyResources(Me.ttssbPAN, "ttssbPAN")
        Me.ttssbPAN.BackgroundImage = Nothing
        Me.ttssbPAN.Name = "ttssbPAN"
        '
        'ttssbCH
        '
        Me.ttssbCH.AccessibleDescription = Nothing
        Me.ttssbCH.AccessibleName = Nothing
        resources.ApplyResources(Me.ttssbCH, "ttssbCH")
        Me.ttssbCH.BackgroundImage = Nothing
        Me.ttssbCH.Name = "ttssbCH"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.AccessibleDescription = Nothing
        Me.ToolStripStatusLabel1.AccessibleName = Nothing
        resources.ApplyResources(Me.ToolStripStatusLabel1, "ToolStripStatusLabel1")
        Me.ToolStripStatusLabel1.BackgroundImage = Nothing
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        '
        'ttssbMYNodeID
        '
        Me.ttssbMYNodeID.AccessibleDescription = Nothing
        Me.ttssbMYNodeID.AccessibleName = Nothing
        resources.ApplyResources(Me.ttssbMYNodeID, "ttssbMYNodeID")
        Me.ttssbMYNodeID.BackgroundImage = Nothing
        Me.ttssbMYNodeID.Name = "ttssbMYNodeID"
        '
        'ttssbMode
        '
        Me.ttssbMode.AccessibleDescription = Nothing
        Me.ttssbMode.AccessibleName = Nothing
        resources.ApplyResources(Me.ttssbMode, "ttssbMode")
        Me.ttssbMode.BackgroundImage = Nothing
        Me.ttssbMode.Name = "ttssbMode"
        '
        'tlslblTimestamp
        '
        Me.tlslblTimestamp.AccessibleDescription = Nothing
        Me.tlslblTimestamp.AccessibleName = Nothing
        resources.ApplyResources(Me.tlslblTimestamp, "tlslblTimestamp")
        Me.tlslblTimestamp.BackgroundImage = Nothing
        Me.tlslblTimestamp.Name = "tlslblTimestamp"
        '
        'ttssbPhoneNumber
        '
        Me.ttssbPhoneNumber.AccessibleDescription = Nothing
        Me.ttssbPhoneNumber.AccessibleName = Nothing
        resources.ApplyResources(Me.ttssbPhoneNumber, "ttssbPhoneNumber")
        Me.ttssbPhoneNumber.BackgroundImage = Nothing
        Me.ttssbPhoneNumber.DisplayStyle = System.Windows.Forms.ToolStripItemDisplayStyle.Text
        Me.ttssbPhoneNumber.Name = "ttssbPhoneNumber"
        '
        'frmConnection
        '
        Me.AccessibleDescription = Nothing
        Me.AccessibleName = Nothing
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = Nothing
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.StatusStrip)
        Me.Icon = Nothing
        Me.Name = "frmConnection"
        Me.GroupBox5.ResumeLayout(False)
        Me.GroupBox5.PerformLayout()
        Me.grpInterfaceXBEE.ResumeLayout(False)
        Me.grpInterfaceXBEE.PerformLayout()
        Me.GroupBox19.ResumeLayout(False)
        Me.GroupBox19.PerformLayout()
        Me.GroupBox18.ResumeLayout(False)
        Me.GroupBox18.PerformLayout()
        Me.grbGSMTestConnectionTest.ResumeLayout(False)
        Me.grbGSMTestConnectionTest.PerformLayout()
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.GroupBox10.ResumeLayout(False)
        Me.GroupBox10.PerformLayout()
        Me.GroupBox8.ResumeLayout(False)
        Me.GroupBox8.PerformLayout()
        Me.TabPage2.ResumeLayout(False)
        Me.TabControl2.ResumeLayout(False)
        Me.TabPage5.ResumeLayout(False)
        Me.GroupBox9.ResumeLayout(False)
        Me.GroupBox9.PerformLayout()
        Me.TabPage6.ResumeLayout(False)
        Me.grpDestAddress.ResumeLayout(False)
        Me.grpDestAddress.PerformLayout()
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox6.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox1.PerformLayout()
        Me.grpChannelList.ResumeLayout(False)
        Me.grpChannelList.PerformLayout()
        Me.TabPage3.ResumeLayout(False)
        Me.TabPage3.PerformLayout()
        Me.TabPage7.ResumeLayout(False)
        Me.TabPage7.PerformLayout()
        Me.TabPage8.ResumeLayout(False)
        Me.TabPage8.PerformLayout()
        Me.grpSuperUser.ResumeLayout(False)
        Me.grpSuperUser.PerformLayout()
        Me.GroupBox16.ResumeLayout(False)
        Me.GroupBox16.PerformLayout()
        Me.GroupBox15.ResumeLayout(False)
        Me.GroupBox15.PerformLayout()
        Me.GroupBox11.ResumeLayout(False)
        Me.GroupBox11.PerformLayout()
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox7.PerformLayout()
        Me.Panel3.ResumeLayout(False)
        Me.Panel3.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.ToolStrip1.ResumeLayout(False)
        Me.ToolStrip1.PerformLayout()
        Me.StatusStrip.ResumeLayout(False)
        Me.StatusStrip.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
End Class
