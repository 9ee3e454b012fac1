<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmConfigureWorTelecommand
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(frmConfigureWorTelecommand))
        Me.TableLayoutPanel1 = New System.Windows.Forms.TableLayoutPanel
        Me.OK_Button = New System.Windows.Forms.Button
        Me.Cancel_Button = New System.Windows.Forms.Button
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.chkUpdateRTCC_ForceTimeStamp = New System.Windows.Forms.CheckBox
        Me.chkUpdateRTCCSyncCalendar = New System.Windows.Forms.CheckBox
        Me.Label11 = New System.Windows.Forms.Label
        Me.Label8 = New System.Windows.Forms.Label
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label6 = New System.Windows.Forms.Label
        Me.txtUpdateRTCC_ForceTimeStampSECS = New System.Windows.Forms.TextBox
        Me.txtUpdateRTCC_ForceTimeStampMINS = New System.Windows.Forms.TextBox
        Me.txtUpdateRTCC_ForceTimeStampHOURS = New System.Windows.Forms.TextBox
        Me.txtUpdateRTCC_ForceTimeStampYEAR = New System.Windows.Forms.TextBox
        Me.txtUpdateRTCC_ForceTimeStampMONTH = New System.Windows.Forms.TextBox
        Me.txtUpdateRTCC_ForceTimeStampDAY = New System.Windows.Forms.TextBox
        Me.chkUpdateRTCC = New System.Windows.Forms.CheckBox
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.chkUpdateRadioConfiguration = New System.Windows.Forms.CheckBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.txtNewPASSOWORD = New System.Windows.Forms.TextBox
        Me.txtNewNA = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.txtNewCH = New System.Windows.Forms.TextBox
        Me.grpOptions = New System.Windows.Forms.GroupBox
        Me.chkSetFailureMaskOnDisplay = New System.Windows.Forms.CheckBox
        Me.txtFailureMaskValue = New System.Windows.Forms.TextBox
        Me.chkSetFailureMask = New System.Windows.Forms.CheckBox
        Me.chkResetBatteryChargeLevel = New System.Windows.Forms.CheckBox
        Me.chkClearFailure = New System.Windows.Forms.CheckBox
        Me.chkWriteBuildingPassword = New System.Windows.Forms.CheckBox
        Me.chkActivateAntiTampering = New System.Windows.Forms.CheckBox
        Me.grpRadioWakeupDeviceInfo = New System.Windows.Forms.GroupBox
        Me.rdbWORuseBroadCast = New System.Windows.Forms.RadioButton
        Me.txtWOR_EndOffset = New System.Windows.Forms.TextBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.txtWOR_DelayBetweenDevices = New System.Windows.Forms.TextBox
        Me.txtWOR_StartOffset = New System.Windows.Forms.TextBox
        Me.rdbWORuseSerial = New System.Windows.Forms.RadioButton
        Me.Label9 = New System.Windows.Forms.Label
        Me.rdbWORuseNodeID = New System.Windows.Forms.RadioButton
        Me.txtWakeupNID = New System.Windows.Forms.TextBox
        Me.txtWakeupSerialNumber = New System.Windows.Forms.TextBox
        Me.Label22 = New System.Windows.Forms.Label
        Me.Label2 = New System.Windows.Forms.Label
        Me.txtResponsePowerLevel = New System.Windows.Forms.TextBox
        Me.lblTCDestinationNID = New System.Windows.Forms.Label
        Me.txtWOR_DestAddr = New System.Windows.Forms.TextBox
        Me.Button12 = New System.Windows.Forms.Button
        Me.Label80 = New System.Windows.Forms.Label
        Me.Button14 = New System.Windows.Forms.Button
        Me.txtWSL868_WakeupTime = New System.Windows.Forms.TextBox
        Me.Label81 = New System.Windows.Forms.Label
        Me.txtWSL868_PowerAmplitude = New System.Windows.Forms.TextBox
        Me.Button40 = New System.Windows.Forms.Button
        Me.Button39 = New System.Windows.Forms.Button
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.txtWSL868NID = New System.Windows.Forms.TextBox
        Me.grpRadioWakeupRadioInfo = New System.Windows.Forms.GroupBox
        Me.Label78 = New System.Windows.Forms.Label
        Me.txtPanID = New System.Windows.Forms.TextBox
        Me.txtCH = New System.Windows.Forms.TextBox
        Me.lblChannel = New System.Windows.Forms.Label
        Me.txtBuilingPassword = New System.Windows.Forms.TextBox
        Me.Label79 = New System.Windows.Forms.Label
        Me.TableLayoutPanel1.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.grpOptions.SuspendLayout()
        Me.grpRadioWakeupDeviceInfo.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.grpRadioWakeupRadioInfo.SuspendLayout()
        Me.SuspendLayout()
        '
        'TableLayoutPanel1
        '
        Me.TableLayoutPanel1.AccessibleDescription = Nothing
        Me.TableLayoutPanel1.AccessibleName = Nothing
        resources.ApplyResources(Me.TableLayoutPanel1, "TableLayoutPanel1")
        Me.TableLayoutPanel1.BackgroundImage = Nothing
        Me.TableLayoutPanel1.Controls.Add(Me.OK_Button, 0, 0)
        Me.TableLayoutPanel1.Controls.Add(Me.Cancel_Button, 1, 0)
        Me.TableLayoutPanel1.Font = Nothing
        Me.TableLayoutPanel1.Name = "TableLayoutPanel1"
        '
        'OK_Button
        '
        Me.OK_Button.AccessibleDescription = Nothing
        Me.OK_Button.AccessibleName = Nothing
        resources.ApplyResources(Me.OK_Button, "OK_Button")
        Me.OK_Button.BackgroundImage = Nothing
        Me.OK_Button.Font = Nothing
        Me.OK_Button.Name = "OK_Button"
        '
        'Cancel_Button
        '
        Me.Cancel_Button.AccessibleDescription = Nothing
        Me.Cancel_Button.AccessibleName = Nothing
        resources.ApplyResources(Me.Cancel_Button, "Cancel_Button")
        Me.Cancel_Button.BackgroundImage = Nothing
        Me.Cancel_Button.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.Cancel_Button.Font = Nothing
        Me.Cancel_Button.Name = "Cancel_Button"
        '
        'GroupBox1
        '
        Me.GroupBox1.AccessibleDescription = Nothing
        Me.GroupBox1.AccessibleName = Nothing
        resources.ApplyResources(Me.GroupBox1, "GroupBox1")
        Me.GroupBox1.BackgroundImage = Nothing
        Me.GroupBox1.Controls.Add(Me.GroupBox4)
        Me.GroupBox1.Controls.Add(Me.GroupBox3)
        Me.GroupBox1.Controls.Add(Me.grpOptions)
        Me.GroupBox1.Controls.Add(Me.grpRadioWakeupDeviceInfo)
        Me.GroupBox1.Font = Nothing
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.TabStop = False
        '
        'GroupBox4
        '
        Me.GroupBox4.AccessibleDescription = Nothing
        Me.GroupBox4.AccessibleName = Nothing
        resources.ApplyResources(Me.GroupBox4, "GroupBox4")
        Me.GroupBox4.BackgroundImage = Nothing
        Me.GroupBox4.Controls.Add(Me.chkUpdateRTCC_ForceTimeStamp)
        Me.GroupBox4.Controls.Add(Me.chkUpdateRTCCSyncCalendar)
        Me.GroupBox4.Controls.Add(Me.Label11)
        Me.GroupBox4.Controls.Add(Me.Label8)
        Me.GroupBox4.Controls.Add(Me.Label7)
        Me.GroupBox4.Controls.Add(Me.Label6)
        Me.GroupBox4.Controls.Add(Me.txtUpdateRTCC_ForceTimeStampSECS)
        Me.GroupBox4.Controls.Add(Me.txtUpdateRTCC_ForceTimeStampMINS)
        Me.GroupBox4.Controls.Add(Me.txtUpdateRTCC_ForceTimeStampHOURS)
        Me.GroupBox4.Controls.Add(Me.txtUpdateRTCC_ForceTimeStampYEAR)
        Me.GroupBox4.Controls.Add(Me.txtUpdateRTCC_ForceTimeStampMONTH)
        Me.GroupBox4.Controls.Add(Me.txtUpdateRTCC_ForceTimeStampDAY)
        Me.GroupBox4.Controls.Add(Me.chkUpdateRTCC)
        Me.GroupBox4.Font = Nothing
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.TabStop = False
        '
        'chkUpdateRTCC_ForceTimeStamp
        '
        Me.chkUpdateRTCC_ForceTimeStamp.AccessibleDescription = Nothing
        Me.chkUpdateRTCC_ForceTimeStamp.AccessibleName = Nothing
        resources.ApplyResources(Me.chkUpdateRTCC_ForceTimeStamp, "chkUpdateRTCC_ForceTimeStamp")
        Me.chkUpdateRTCC_ForceTimeStamp.BackgroundImage = Nothing
        Me.chkUpdateRTCC_ForceTimeStamp.Font = Nothing
        Me.chkUpdateRTCC_ForceTimeStamp.Name = "chkUpdateRTCC_ForceTimeStamp"
        Me.chkUpdateRTCC_ForceTimeStamp.UseVisualStyleBackColor = True
        '
        'chkUpdateRTCCSyncCalendar
        '
        Me.chkUpdateRTCCSyncCalendar.AccessibleDescription = Nothing
        Me.chkUpdateRTCCSyncCalendar.AccessibleName = Nothing
        resources.ApplyResources(Me.chkUpdateRTCCSyncCalendar, "chkUpdateRTCCSyncCalendar")
        Me.chkUpdateRTCCSyncCalendar.BackgroundImage = Nothing
        Me.chkUpdateRTCCSyncCalendar.Font = Nothing
        Me.chkUpdateRTCCSyncCalendar.Name = "chkUpdateRTCCSyncCalendar"
        Me.chkUpdateRTCCSyncCalendar.UseVisualStyleBackColor = True
        '
        'Label11
        '
        Me.Label11.AccessibleDescription = Nothing
        Me.Label11.AccessibleName = Nothing
        resources.ApplyResources(Me.Label11, "Label11")
        Me.Label11.Font = Nothing
        Me.Label11.Name = "Label11"
        '
        'Label8
        '
        Me.Label8.AccessibleDescription = Nothing
        Me.Label8.AccessibleName = Nothing
        resources.ApplyResources(Me.Label8, "Label8")
        Me.Label8.Font = Nothing
        Me.Label8.Name = "Label8"
        '
        'Label7
        '
        Me.Label7.AccessibleDescription = Nothing
        Me.Label7.AccessibleName = Nothing
        resources.ApplyResources(Me.Label7, "Label7")
        Me.Label7.Font = Nothing
        Me.Label7.Name = "Label7"
        '
        'Label6
        '
        Me.Label6.AccessibleDescription = Nothing
        Me.Label6.AccessibleName = Nothing
        resources.ApplyResources(Me.Label6, "Label6")
        Me.Label6.Font = Nothing
        Me.Label6.Name = "Label6"
        '
        'txtUpdateRTCC_ForceTimeStampSECS
        '
        Me.txtUpdateRTCC_ForceTimeStampSECS.AccessibleDescription = Nothing
        Me.txtUpdateRTCC_ForceTimeStampSECS.AccessibleName = Nothing
        resources.ApplyResources(Me.txtUpdateRTCC_ForceTimeStampSECS, "txtUpdateRTCC_ForceTimeStampSECS")
        Me.txtUpdateRTCC_ForceTimeStampSECS.BackgroundImage = Nothing
        Me.txtUpdateRTCC_ForceTimeStampSECS.Font = Nothing
        Me.txtUpdateRTCC_ForceTimeStampSECS.Name = "txtUpdateRTCC_ForceTimeStampSECS"
        '
        'txtUpdateRTCC_ForceTimeStampMINS
        '
        Me.txtUpdateRTCC_ForceTimeStampMINS.AccessibleDescription = Nothing
        Me.txtUpdateRTCC_ForceTimeStampMINS.AccessibleName = Nothing
        resources.ApplyResources(Me.txtUpdateRTCC_ForceTimeStampMINS, "txtUpdateRTCC_ForceTimeStampMINS")
        Me.txtUpdateRTCC_ForceTimeStampMINS.BackgroundImage = Nothing
        Me.txtUpdateRTCC_ForceTimeStampMINS.Font = Nothing
        Me.txtUpdateRTCC_ForceTimeStampMINS.Name = "txtUpdateRTCC_ForceTimeStampMINS"
        '
        'txtUpdateRTCC_ForceTimeStampHOURS
        '
        Me.txtUpdateRTCC_ForceTimeStampHOURS.AccessibleDescription = Nothing
        Me.txtUpdateRTCC_ForceTimeStampHOURS.AccessibleName = Nothing
        resources.ApplyResources(Me.txtUpdateRTCC_ForceTimeStampHOURS, "txtUpdateRTCC_ForceTimeStampHOURS")
        Me.txtUpdateRTCC_ForceTimeStampHOURS.BackgroundImage = Nothing
        Me.txtUpdateRTCC_ForceTimeStampHOURS.Font = Nothing
        Me.txtUpdateRTCC_ForceTimeStampHOURS.Name = "txtUpdateRTCC_ForceTimeStampHOURS"
        '
        'txtUpdateRTCC_ForceTimeStampYEAR
        '
        Me.txtUpdateRTCC_ForceTimeStampYEAR.AccessibleDescription = Nothing
        Me.txtUpdateRTCC_ForceTimeStampYEAR.AccessibleName = Nothing
        resources.ApplyResources(Me.txtUpdateRTCC_ForceTimeStampYEAR, "txtUpdateRTCC_ForceTimeStampYEAR")
        Me.txtUpdateRTCC_ForceTimeStampYEAR.BackgroundImage = Nothing
        Me.txtUpdateRTCC_ForceTimeStampYEAR.Font = Nothing
        Me.txtUpdateRTCC_ForceTimeStampYEAR.Name = "txtUpdateRTCC_ForceTimeStampYEAR"
        '
        'txtUpdateRTCC_ForceTimeStampMONTH
        '
        Me.txtUpdateRTCC_ForceTimeStampMONTH.AccessibleDescription = Nothing
        Me.txtUpdateRTCC_ForceTimeStampMONTH.AccessibleName = Nothing
        resources.ApplyResources(Me.txtUpdateRTCC_ForceTimeStampMONTH, "txtUpdateRTCC_ForceTimeStampMONTH")
        Me.txtUpdateRTCC_ForceTimeStampMONTH.BackgroundImage = Nothing
        Me.txtUpdateRTCC_ForceTimeStampMONTH.Font = Nothing
        Me.txtUpdateRTCC_ForceTimeStampMONTH.Name = "txtUpdateRTCC_ForceTimeStampMONTH"
        '
        'txtUpdateRTCC_ForceTimeStampDAY
        '
        Me.txtUpdateRTCC_ForceTimeStampDAY.AccessibleDescription = Nothing
        Me.txtUpdateRTCC_ForceTimeStampDAY.AccessibleName = Nothing
        resources.ApplyResources(Me.txtUpdateRTCC_ForceTimeStampDAY, "txtUpdateRTCC_ForceTimeStampDAY")
        Me.txtUpdateRTCC_ForceTimeStampDAY.BackgroundImage = Nothing
        Me.txtUpdateRTCC_ForceTimeStampDAY.Font = Nothing
        Me.txtUpdateRTCC_ForceTimeStampDAY.Name = "txtUpdateRTCC_ForceTimeStampDAY"
        '
        'chkUpdateRTCC
        '
        Me.chkUpdateRTCC.AccessibleDescription = Nothing
        Me.chkUpdateRTCC.AccessibleName = Nothing
        resources.ApplyResources(Me.chkUpdateRTCC, "chkUpdateRTCC")
        Me.chkUpdateRTCC.BackgroundImage = Nothing
        Me.chkUpdateRTCC.Font = Nothing
        Me.chkUpdateRTCC.Name = "chkUpdateRTCC"
        Me.chkUpdateRTCC.UseVisualStyleBackColor = True
        '
        'GroupBox3
        '
        Me.GroupBox3.AccessibleDescription = Nothing
        Me.GroupBox3.AccessibleName = Nothing
        resources.ApplyResources(Me.GroupBox3, "GroupBox3")
        Me.GroupBox3.BackgroundImage = Nothing
        Me.GroupBox3.Controls.Add(Me.chkUpdateRadioConfiguration)
        Me.GroupBox3.Controls.Add(Me.Label5)
        Me.GroupBox3.Controls.Add(Me.Label3)
        Me.GroupBox3.Controls.Add(Me.txtNewPASSOWORD)
        Me.GroupBox3.Controls.Add(Me.txtNewNA)
        Me.GroupBox3.Controls.Add(Me.Label4)
        Me.GroupBox3.Controls.Add(Me.txtNewCH)
        Me.GroupBox3.Font = Nothing
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.TabStop = False
        '
        'chkUpdateRadioConfiguration
        '
        Me.chkUpdateRadioConfiguration.AccessibleDescription = Nothing
        Me.chkUpdateRadioConfiguration.AccessibleName = Nothing
        resources.ApplyResources(Me.chkUpdateRadioConfiguration, "chkUpdateRadioConfiguration")
        Me.chkUpdateRadioConfiguration.BackgroundImage = Nothing
        Me.chkUpdateRadioConfiguration.Font = Nothing
        Me.chkUpdateRadioConfiguration.Name = "chkUpdateRadioConfiguration"
        Me.chkUpdateRadioConfiguration.UseVisualStyleBackColor = True
        '
        'Label5
        '
        Me.Label5.AccessibleDescription = Nothing
        Me.Label5.AccessibleName = Nothing
        resources.ApplyResources(Me.Label5, "Label5")
        Me.Label5.Font = Nothing
        Me.Label5.Name = "Label5"
        '
        'Label3
        '
        Me.Label3.AccessibleDescription = Nothing
        Me.Label3.AccessibleName = Nothing
        resources.ApplyResources(Me.Label3, "Label3")
        Me.Label3.Font = Nothing
        Me.Label3.Name = "Label3"
        '
        'txtNewPASSOWORD
        '
        Me.txtNewPASSOWORD.AccessibleDescription = Nothing
        Me.txtNewPASSOWORD.AccessibleName = Nothing
        resources.ApplyResources(Me.txtNewPASSOWORD, "txtNewPASSOWORD")
        Me.txtNewPASSOWORD.BackgroundImage = Nothing
        Me.txtNewPASSOWORD.Font = Nothing
        Me.txtNewPASSOWORD.Name = "txtNewPASSOWORD"
        '
        'txtNewNA
        '
        Me.txtNewNA.AccessibleDescription = Nothing
        Me.txtNewNA.AccessibleName = Nothing
        resources.ApplyResources(Me.txtNewNA, "txtNewNA")
        Me.txtNewNA.BackgroundImage = Nothing
        Me.txtNewNA.Font = Nothing
        Me.txtNewNA.Name = "txtNewNA"
        '
        'Label4
        '
        Me.Label4.AccessibleDescription = Nothing
        Me.Label4.AccessibleName = Nothing
        resources.ApplyResources(Me.Label4, "Label4")
        Me.Label4.Font = Nothing
        Me.Label4.Name = "Label4"
        '
        'txtNewCH
        '
        Me.txtNewCH.AccessibleDescription = Nothing
        Me.txtNewCH.AccessibleName = Nothing
        resources.ApplyResources(Me.txtNewCH, "txtNewCH")
        Me.txtNewCH.BackgroundImage = Nothing
        Me.txtNewCH.Font = Nothing
        Me.txtNewCH.Name = "txtNewCH"
        '
        'grpOptions
        '
        Me.grpOptions.AccessibleDescription = Nothing
        Me.grpOptions.AccessibleName = Nothing
        resources.ApplyResources(Me.grpOptions, "grpOptions")
        Me.grpOptions.BackgroundImage = Nothing
        Me.grpOptions.Controls.Add(Me.chkSetFailureMaskOnDisplay)
        Me.grpOptions.Controls.Add(Me.txtFailureMaskValue)
        Me.grpOptions.Controls.Add(Me.chkSetFailureMask)
        Me.grpOptions.Controls.Add(Me.chkResetBatteryChargeLevel)
        Me.grpOptions.Controls.Add(Me.chkClearFailure)
        Me.grpOptions.Controls.Add(Me.chkWriteBuildingPassword)
        Me.grpOptions.Controls.Add(Me.chkActivateAntiTampering)
        Me.grpOptions.Font = Nothing
        Me.grpOptions.Name = "grpOptions"
        Me.grpOptions.TabStop = False
        '
        'chkSetFailureMaskOnDisplay
        '
        Me.chkSetFailureMaskOnDisplay.AccessibleDescription = Nothing
        Me.chkSetFailureMaskOnDisplay.AccessibleName = Nothing
        resources.ApplyResources(Me.chkSetFailureMaskOnDisplay, "chkSetFailureMaskOnDisplay")
        Me.chkSetFailureMaskOnDisplay.BackgroundImage = Nothing
        Me.chkSetFailureMaskOnDisplay.Font = Nothing
        Me.chkSetFailureMaskOnDisplay.Name = "chkSetFailureMaskOnDisplay"
        Me.chkSetFailureMaskOnDisplay.UseVisualStyleBackColor = True
        '
        'txtFailureMaskValue
        '
        Me.txtFailureMaskValue.AccessibleDescription = Nothing
        Me.txtFailureMaskValue.AccessibleName = Nothing
        resources.ApplyResources(Me.txtFailureMaskValue, "txtFailureMaskValue")
        Me.txtFailureMaskValue.BackgroundImage = Nothing
        Me.txtFailureMaskValue.Font = Nothing
        Me.txtFailureMaskValue.Name = "txtFailureMaskValue"
        '
        'chkSetFailureMask
        '
        Me.chkSetFailureMask.AccessibleDescription = Nothing
        Me.chkSetFailureMask.AccessibleName = Nothing
        resources.ApplyResources(Me.chkSetFailureMask, "chkSetFailureMask")
        Me.chkSetFailureMask.BackgroundImage = Nothing
        Me.chkSetFailureMask.Font = Nothing
        Me.chkSetFailureMask.Name = "chkSetFailureMask"
        Me.chkSetFailureMask.UseVisualStyleBackColor = True
        '
        'chkResetBatteryChargeLevel
        '
        Me.chkResetBatteryChargeLevel.AccessibleDescription = Nothing
        Me.chkResetBatteryChargeLevel.AccessibleName = Nothing
        resources.ApplyResources(Me.chkResetBatteryChargeLevel, "chkResetBatteryChargeLevel")
        Me.chkResetBatteryChargeLevel.BackgroundImage = Nothing
        Me.chkResetBatteryChargeLevel.Font = Nothing
        Me.chkResetBatteryChargeLevel.Name = "chkResetBatteryChargeLevel"
        Me.chkResetBatteryChargeLevel.UseVisualStyleBackColor = True
        '
        'chkClearFailure
        '
        Me.chkClearFailure.AccessibleDescription = Nothing
        Me.chkClearFailure.AccessibleName = Nothing
        resources.ApplyResources(Me.chkClearFailure, "chkClearFailure")
        Me.chkClearFailure.BackgroundImage = Nothing
        Me.chkClearFailure.Font = Nothing
        Me.chkClearFailure.Name = "chkClearFailure"
        Me.chkClearFailure.UseVisualStyleBackColor = True
        '
        'chkWriteBuildingPassword
        '
        Me.chkWriteBuildingPassword.AccessibleDescription = Nothing
        Me.chkWriteBuildingPassword.AccessibleName = Nothing
        resources.ApplyResources(Me.chkWriteBuildingPassword, "chkWriteBuildingPassword")
        Me.chkWriteBuildingPassword.BackgroundImage = Nothing
        Me.chkWriteBuildingPassword.Font = Nothing
        Me.chkWriteBuildingPassword.Name = "chkWriteBuildingPassword"
        Me.chkWriteBuildingPassword.UseVisualStyleBackColor = True
        '
        'chkActivateAntiTampering
        '
        Me.chkActivateAntiTampering.AccessibleDescription = Nothing
        Me.chkActivateAntiTampering.AccessibleName = Nothing
        resources.ApplyResources(Me.chkActivateAntiTampering, "chkActivateAntiTampering")
        Me.chkActivateAntiTampering.BackgroundImage = Nothing
        Me.chkActivateAntiTampering.Font = Nothing
        Me.chkActivateAntiTampering.Name = "chkActivateAntiTampering"
        Me.chkActivateAntiTampering.UseVisualStyleBackColor = True
        '
        'grpRadioWakeupDeviceInfo
        '
        Me.grpRadioWakeupDeviceInfo.AccessibleDescription = Nothing
        Me.grpRadioWakeupDeviceInfo.AccessibleName = Nothing
        resources.ApplyResources(Me.grpRadioWakeupDeviceInfo, "grpRadioWakeupDeviceInfo")
        Me.grpRadioWakeupDeviceInfo.BackgroundImage = Nothing
        Me.grpRadioWakeupDeviceInfo.Controls.Add(Me.rdbWORuseBroadCast)
        Me.grpRadioWakeupDeviceInfo.Controls.Add(Me.txtWOR_EndOffset)
        Me.grpRadioWakeupDeviceInfo.Controls.Add(Me.Label10)
        Me.grpRadioWakeupDeviceInfo.Controls.Add(Me.txtWOR_DelayBetweenDevices)
        Me.grpRadioWakeupDeviceInfo.Controls.Add(Me.txtWOR_StartOffset)
        Me.grpRadioWakeupDeviceInfo.Controls.Add(Me.rdbWORuseSerial)
        Me.grpRadioWakeupDeviceInfo.Controls.Add(Me.Label9)
        Me.grpRadioWakeupDeviceInfo.Controls.Add(Me.rdbWORuseNodeID)
        Me.grpRadioWakeupDeviceInfo.Controls.Add(Me.txtWakeupNID)
        Me.grpRadioWakeupDeviceInfo.Controls.Add(Me.txtWakeupSerialNumber)
        Me.grpRadioWakeupDeviceInfo.Controls.Add(Me.Label22)
        Me.grpRadioWakeupDeviceInfo.Font = Nothing
        Me.grpRadioWakeupDeviceInfo.Name = "grpRadioWakeupDeviceInfo"
        Me.grpRadioWakeupDeviceInfo.TabStop = False
        '
        'rdbWORuseBroadCast
        '
        Me.rdbWORuseBroadCast.AccessibleDescription = Nothing
        Me.rdbWORuseBroadCast.AccessibleName = Nothing
        resources.ApplyResources(Me.rdbWORuseBroadCast, "rdbWORuseBroadCast")
        Me.rdbWORuseBroadCast.BackgroundImage = Nothing
        Me.rdbWORuseBroadCast.Font = Nothing
        Me.rdbWORuseBroadCast.Name = "rdbWORuseBroadCast"
        Me.rdbWORuseBroadCast.UseVisualStyleBackColor = True
        '
        'txtWOR_EndOffset
        '
        Me.txtWOR_EndOffset.AccessibleDescription = Nothing
        Me.txtWOR_EndOffset.AccessibleName = Nothing
        resources.ApplyResources(Me.txtWOR_EndOffset, "txtWOR_EndOffset")
        Me.txtWOR_EndOffset.BackgroundImage = Nothing
        Me.txtWOR_EndOffset.Font = Nothing
        Me.txtWOR_EndOffset.Name = "txtWOR_EndOffset"
        '
        'Label10
        '
        Me.Label10.AccessibleDescription = Nothing
        Me.Label10.AccessibleName = Nothing
        resources.ApplyResources(Me.Label10, "Label10")
        Me.Label10.Font = Nothing
        Me.Label10.Name = "Label10"
        '
        'txtWOR_DelayBetweenDevices
        '
        Me.txtWOR_DelayBetweenDevices.AccessibleDescription = Nothing
        Me.txtWOR_DelayBetweenDevices.AccessibleName = Nothing
        resources.ApplyResources(Me.txtWOR_DelayBetweenDevices, "txtWOR_DelayBetweenDevices")
        Me.txtWOR_DelayBetweenDevices.BackgroundImage = Nothing
        Me.txtWOR_DelayBetweenDevices.Font = Nothing
        Me.txtWOR_DelayBetweenDevices.Name = "txtWOR_DelayBetweenDevices"
        '
        'txtWOR_StartOffset
        '
        Me.txtWOR_StartOffset.AccessibleDescription = Nothing
        Me.txtWOR_StartOffset.AccessibleName = Nothing
        resources.ApplyResources(Me.txtWOR_StartOffset, "txtWOR_StartOffset")
        Me.txtWOR_StartOffset.BackgroundImage = Nothing
        Me.txtWOR_StartOffset.Font = Nothing
        Me.txtWOR_StartOffset.Name = "txtWOR_StartOffset"
        '
        'rdbWORuseSerial
        '
        Me.rdbWORuseSerial.AccessibleDescription = Nothing
        Me.rdbWORuseSerial.AccessibleName = Nothing
        resources.ApplyResources(Me.rdbWORuseSerial, "rdbWORuseSerial")
        Me.rdbWORuseSerial.BackgroundImage = Nothing
        Me.rdbWORuseSerial.Font = Nothing
        Me.rdbWORuseSerial.Name = "rdbWORuseSerial"
        Me.rdbWORuseSerial.UseVisualStyleBackColor = True
        '
        'Label9
        '
        Me.Label9.AccessibleDescription = Nothing
        Me.Label9.AccessibleName = Nothing
        resources.ApplyResources(Me.Label9, "Label9")
        Me.Label9.Font = Nothing
        Me.Label9.Name = "Label9"
        '
        'rdbWORuseNodeID
        '
        Me.rdbWORuseNodeID.AccessibleDescription = Nothing
        Me.rdbWORuseNodeID.AccessibleName = Nothing
        resources.ApplyResources(Me.rdbWORuseNodeID, "rdbWORuseNodeID")
        Me.rdbWORuseNodeID.BackgroundImage = Nothing
        Me.rdbWORuseNodeID.Font = Nothing
        Me.rdbWORuseNodeID.Name = "rdbWORuseNodeID"
        Me.rdbWORuseNodeID.UseVisualStyleBackColor = True
        '
        'txtWakeupNID
        '
        Me.txtWakeupNID.AccessibleDescription = Nothing
        Me.txtWakeupNID.AccessibleName = Nothing
        resources.ApplyResources(Me.txtWakeupNID, "txtWakeupNID")
        Me.txtWakeupNID.BackgroundImage = Nothing
        Me.txtWakeupNID.Font = Nothing
        Me.txtWakeupNID.Name = "txtWakeupNID"
        '
        'txtWakeupSerialNumber
        '
        Me.txtWakeupSerialNumber.AccessibleDescription = Nothing
        Me.txtWakeupSerialNumber.AccessibleName = Nothing
        resources.ApplyResources(Me.txtWakeupSerialNumber, "txtWakeupSerialNumber")
        Me.txtWakeupSerialNumber.BackgroundImage = Nothing
        Me.txtWakeupSerialNumber.Font = Nothing
        Me.txtWakeupSerialNumber.Name = "txtWakeupSerialNumber"
        '
        'Label22
        '
        Me.Label22.AccessibleDescription = Nothing
        Me.Label22.AccessibleName = Nothing
        resources.ApplyResources(Me.Label22, "Label22")
        Me.Label22.Font = Nothing
        Me.Label22.Name = "Label22"
        '
        'Label2
        '
        Me.Label2.AccessibleDescription = Nothing
        Me.Label2.AccessibleName = Nothing
        resources.ApplyResources(Me.Label2, "Label2")
        Me.Label2.Font = Nothing
        Me.Label2.Name = "Label2"
        '
        'txtResponsePowerLevel
        '
        Me.txtResponsePowerLevel.AccessibleDescription = Nothing
        Me.txtResponsePowerLevel.AccessibleName = Nothing
        resources.ApplyResources(Me.txtResponsePowerLevel, "txtResponsePowerLevel")
        Me.txtResponsePowerLevel.BackgroundImage = Nothing
        Me.txtResponsePowerLevel.Font = Nothing
        Me.txtResponsePowerLevel.Name = "txtResponsePowerLevel"
        '
        'lblTCDestinationNID
        '
        Me.lblTCDestinationNID.AccessibleDescription = Nothing
        Me.lblTCDestinationNID.AccessibleName = Nothing
        resources.ApplyResources(Me.lblTCDestinationNID, "lblTCDestinationNID")
        Me.lblTCDestinationNID.Font = Nothing
        Me.lblTCDestinationNID.Name = "lblTCDestinationNID"
        '
        'txtWOR_DestAddr
        '
        Me.txtWOR_DestAddr.AccessibleDescription = Nothing
        Me.txtWOR_DestAddr.AccessibleName = Nothing
        resources.ApplyResources(Me.txtWOR_DestAddr, "txtWOR_DestAddr")
        Me.txtWOR_DestAddr.BackgroundImage = Nothing
        Me.txtWOR_DestAddr.Font = Nothing
        Me.txtWOR_DestAddr.Name = "txtWOR_DestAddr"
        '
        'Button12
        '
        Me.Button12.AccessibleDescription = Nothing
        Me.Button12.AccessibleName = Nothing
        resources.ApplyResources(Me.Button12, "Button12")
        Me.Button12.BackgroundImage = Nothing
        Me.Button12.Font = Nothing
        Me.Button12.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Button12.Name = "Button12"
        Me.Button12.UseVisualStyleBackColor = True
        '
        'Label80
        '
        Me.Label80.AccessibleDescription = Nothing
        Me.Label80.AccessibleName = Nothing
        resources.ApplyResources(Me.Label80, "Label80")
        Me.Label80.Font = Nothing
        Me.Label80.Name = "Label80"
        '
        'Button14
        '
        Me.Button14.AccessibleDescription = Nothing
        Me.Button14.AccessibleName = Nothing
        resources.ApplyResources(Me.Button14, "Button14")
        Me.Button14.BackgroundImage = Nothing
        Me.Button14.Font = Nothing
        Me.Button14.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Button14.Name = "Button14"
        Me.Button14.UseVisualStyleBackColor = True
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
        'txtWSL868_PowerAmplitude
        '
        Me.txtWSL868_PowerAmplitude.AccessibleDescription = Nothing
        Me.txtWSL868_PowerAmplitude.AccessibleName = Nothing
        resources.ApplyResources(Me.txtWSL868_PowerAmplitude, "txtWSL868_PowerAmplitude")
        Me.txtWSL868_PowerAmplitude.BackgroundImage = Nothing
        Me.txtWSL868_PowerAmplitude.Font = Nothing
        Me.txtWSL868_PowerAmplitude.Name = "txtWSL868_PowerAmplitude"
        '
        'Button40
        '
        Me.Button40.AccessibleDescription = Nothing
        Me.Button40.AccessibleName = Nothing
        resources.ApplyResources(Me.Button40, "Button40")
        Me.Button40.BackgroundImage = Nothing
        Me.Button40.Font = Nothing
        Me.Button40.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Button40.Name = "Button40"
        Me.Button40.UseVisualStyleBackColor = True
        '
        'Button39
        '
        Me.Button39.AccessibleDescription = Nothing
        Me.Button39.AccessibleName = Nothing
        resources.ApplyResources(Me.Button39, "Button39")
        Me.Button39.BackgroundImage = Nothing
        Me.Button39.Font = Nothing
        Me.Button39.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Button39.Name = "Button39"
        Me.Button39.UseVisualStyleBackColor = True
        '
        'GroupBox2
        '
        Me.GroupBox2.AccessibleDescription = Nothing
        Me.GroupBox2.AccessibleName = Nothing
        resources.ApplyResources(Me.GroupBox2, "GroupBox2")
        Me.GroupBox2.BackgroundImage = Nothing
        Me.GroupBox2.Controls.Add(Me.Label1)
        Me.GroupBox2.Controls.Add(Me.Label2)
        Me.GroupBox2.Controls.Add(Me.txtResponsePowerLevel)
        Me.GroupBox2.Controls.Add(Me.txtWSL868NID)
        Me.GroupBox2.Controls.Add(Me.lblTCDestinationNID)
        Me.GroupBox2.Controls.Add(Me.Label80)
        Me.GroupBox2.Controls.Add(Me.Button39)
        Me.GroupBox2.Controls.Add(Me.Button40)
        Me.GroupBox2.Controls.Add(Me.txtWSL868_PowerAmplitude)
        Me.GroupBox2.Controls.Add(Me.Label81)
        Me.GroupBox2.Controls.Add(Me.txtWOR_DestAddr)
        Me.GroupBox2.Controls.Add(Me.txtWSL868_WakeupTime)
        Me.GroupBox2.Controls.Add(Me.Button14)
        Me.GroupBox2.Controls.Add(Me.Button12)
        Me.GroupBox2.Font = Nothing
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.TabStop = False
        '
        'Label1
        '
        Me.Label1.AccessibleDescription = Nothing
        Me.Label1.AccessibleName = Nothing
        resources.ApplyResources(Me.Label1, "Label1")
        Me.Label1.Font = Nothing
        Me.Label1.Name = "Label1"
        '
        'txtWSL868NID
        '
        Me.txtWSL868NID.AccessibleDescription = Nothing
        Me.txtWSL868NID.AccessibleName = Nothing
        resources.ApplyResources(Me.txtWSL868NID, "txtWSL868NID")
        Me.txtWSL868NID.BackgroundImage = Nothing
        Me.txtWSL868NID.Font = Nothing
        Me.txtWSL868NID.Name = "txtWSL868NID"
        '
        'grpRadioWakeupRadioInfo
        '
        Me.grpRadioWakeupRadioInfo.AccessibleDescription = Nothing
        Me.grpRadioWakeupRadioInfo.AccessibleName = Nothing
        resources.ApplyResources(Me.grpRadioWakeupRadioInfo, "grpRadioWakeupRadioInfo")
        Me.grpRadioWakeupRadioInfo.BackgroundImage = Nothing
        Me.grpRadioWakeupRadioInfo.Controls.Add(Me.Label78)
        Me.grpRadioWakeupRadioInfo.Controls.Add(Me.txtPanID)
        Me.grpRadioWakeupRadioInfo.Controls.Add(Me.txtCH)
        Me.grpRadioWakeupRadioInfo.Controls.Add(Me.lblChannel)
        Me.grpRadioWakeupRadioInfo.Controls.Add(Me.txtBuilingPassword)
        Me.grpRadioWakeupRadioInfo.Controls.Add(Me.Label79)
        Me.grpRadioWakeupRadioInfo.Font = Nothing
        Me.grpRadioWakeupRadioInfo.Name = "grpRadioWakeupRadioInfo"
        Me.grpRadioWakeupRadioInfo.TabStop = False
        '
        'Label78
        '
        Me.Label78.AccessibleDescription = Nothing
        Me.Label78.AccessibleName = Nothing
        resources.ApplyResources(Me.Label78, "Label78")
        Me.Label78.Font = Nothing
        Me.Label78.Name = "Label78"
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
        'txtCH
        '
        Me.txtCH.AccessibleDescription = Nothing
        Me.txtCH.AccessibleName = Nothing
        resources.ApplyResources(Me.txtCH, "txtCH")
        Me.txtCH.BackgroundImage = Nothing
        Me.txtCH.Font = Nothing
        Me.txtCH.Name = "txtCH"
        '
        'lblChannel
        '
        Me.lblChannel.AccessibleDescription = Nothing
        Me.lblChannel.AccessibleName = Nothing
        resources.ApplyResources(Me.lblChannel, "lblChannel")
        Me.lblChannel.Font = Nothing
        Me.lblChannel.Name = "lblChannel"
        '
        'txtBuilingPassword
        '
        Me.txtBuilingPassword.AccessibleDescription = Nothing
        Me.txtBuilingPassword.AccessibleName = Nothing
        resources.ApplyResources(Me.txtBuilingPassword, "txtBuilingPassword")
        Me.txtBuilingPassword.BackgroundImage = Nothing
        Me.txtBuilingPassword.Font = Nothing
        Me.txtBuilingPassword.Name = "txtBuilingPassword"
        '
        'Label79
        '
        Me.Label79.AccessibleDescription = Nothing
        Me.Label79.AccessibleName = Nothing
        resources.ApplyResources(Me.Label79, "Label79")
        Me.Label79.Font = Nothing
        Me.Label79.Name = "Label79"
        '
        'frmConfigureWorTelecommand
        '
        Me.AcceptButton = Me.OK_Button
        Me.AccessibleDescription = Nothing
        Me.AccessibleName = Nothing
        resources.ApplyResources(Me, "$this")
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = Nothing
        Me.CancelButton = Me.Cancel_Button
        Me.Controls.Add(Me.grpRadioWakeupRadioInfo)
        Me.Controls.Add(Me.GroupBox1)
        Me.Controls.Add(Me.TableLayoutPanel1)
        Me.Controls.Add(Me.GroupBox2)
        Me.Font = Nothing
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.Icon = Nothing
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmConfigureWorTelecommand"
        Me.ShowInTaskbar = False
        Me.TableLayoutPanel1.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        Me.GroupBox4.PerformLayout()
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox3.PerformLayout()
        Me.grpOptions.ResumeLayout(False)
        Me.grpOptions.PerformLayout()
        Me.grpRadioWakeupDeviceInfo.ResumeLayout(False)
        Me.grpRadioWakeupDeviceInfo.PerformLayout()
        Me.GroupBox2.ResumeLayout(False)
        Me.GroupBox2.PerformLayout()
        Me.grpRadioWakeupRadioInfo.ResumeLayout(False)
        Me.grpRadioWakeupRadioInfo.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TableLayoutPanel1 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents OK_Button As System.Windows.Forms.Button
    Friend WithEvents Cancel_Button As System.Windows.Forms.Button
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents lblTCDestinationNID As System.Windows.Forms.Label
    Friend WithEvents txtWOR_DelayBetweenDevices As System.Windows.Forms.TextBox
    Friend WithEvents txtWOR_EndOffset As System.Windows.Forms.TextBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents txtWOR_StartOffset As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents txtWOR_DestAddr As System.Windows.Forms.TextBox
    Friend WithEvents Button12 As System.Windows.Forms.Button
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Label80 As System.Windows.Forms.Label
    Friend WithEvents Button14 As System.Windows.Forms.Button
    Friend WithEvents txtWSL868_WakeupTime As System.Windows.Forms.TextBox
    Friend WithEvents Label81 As System.Windows.Forms.Label
    Friend WithEvents txtWSL868_PowerAmplitude As System.Windows.Forms.TextBox
    Friend WithEvents Button40 As System.Windows.Forms.Button
    Friend WithEvents Button39 As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents grpRadioWakeupRadioInfo As System.Windows.Forms.GroupBox
    Friend WithEvents Label78 As System.Windows.Forms.Label
    Friend WithEvents txtPanID As System.Windows.Forms.TextBox
    Friend WithEvents txtCH As System.Windows.Forms.TextBox
    Friend WithEvents lblChannel As System.Windows.Forms.Label
    Friend WithEvents txtBuilingPassword As System.Windows.Forms.TextBox
    Friend WithEvents Label79 As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents txtWSL868NID As System.Windows.Forms.TextBox
    Friend WithEvents grpRadioWakeupDeviceInfo As System.Windows.Forms.GroupBox
    Friend WithEvents rdbWORuseBroadCast As System.Windows.Forms.RadioButton
    Friend WithEvents rdbWORuseSerial As System.Windows.Forms.RadioButton
    Friend WithEvents rdbWORuseNodeID As System.Windows.Forms.RadioButton
    Friend WithEvents txtWakeupNID As System.Windows.Forms.TextBox
    Friend WithEvents txtWakeupSerialNumber As System.Windows.Forms.TextBox
    Friend WithEvents grpOptions As System.Windows.Forms.GroupBox
    Friend WithEvents txtFailureMaskValue As System.Windows.Forms.TextBox
    Friend WithEvents chkSetFailureMask As System.Windows.Forms.CheckBox
    Friend WithEvents chkResetBatteryChargeLevel As System.Windows.Forms.CheckBox
    Friend WithEvents chkClearFailure As System.Windows.Forms.CheckBox
    Friend WithEvents chkWriteBuildingPassword As System.Windows.Forms.CheckBox
    Friend WithEvents chkActivateAntiTampering As System.Windows.Forms.CheckBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txtResponsePowerLevel As System.Windows.Forms.TextBox
    Friend WithEvents chkSetFailureMaskOnDisplay As System.Windows.Forms.CheckBox
    Friend WithEvents chkUpdateRadioConfiguration As System.Windows.Forms.CheckBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txtNewNA As System.Windows.Forms.TextBox
    Friend WithEvents txtNewCH As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txtNewPASSOWORD As System.Windows.Forms.TextBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents chkUpdateRTCC As System.Windows.Forms.CheckBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents txtUpdateRTCC_ForceTimeStampSECS As System.Windows.Forms.TextBox
    Friend WithEvents txtUpdateRTCC_ForceTimeStampMINS As System.Windows.Forms.TextBox
    Friend WithEvents txtUpdateRTCC_ForceTimeStampHOURS As System.Windows.Forms.TextBox
    Friend WithEvents txtUpdateRTCC_ForceTimeStampYEAR As System.Windows.Forms.TextBox
    Friend WithEvents txtUpdateRTCC_ForceTimeStampMONTH As System.Windows.Forms.TextBox
    Friend WithEvents txtUpdateRTCC_ForceTimeStampDAY As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents chkUpdateRTCC_ForceTimeStamp As System.Windows.Forms.CheckBox
    Friend WithEvents chkUpdateRTCCSyncCalendar As System.Windows.Forms.CheckBox
End Class
