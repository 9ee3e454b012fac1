Option Strict Off
Option Explicit On

Imports System.Threading
Imports SEUTILS.Utils
Imports SEUTILS.CSpecTableCollection
Imports SEUTILS.DASFInstrument
Imports SEUTILS.DACQ_X_GW_Instrument
Imports SEUTILS.WslInstrument

Imports SEUTILS.Threading
Imports ObriNix.SEFILEFORMATS.CommonFileFormats

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Public Class frmConnection
    Inherits System.Windows.Forms.Form

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    ''' <summary>
    ''' Declares the controls of the designer-generated half of the connection form as Friend
    ''' WithEvents fields, plus three private state fields. The controls fall into groups named for
    ''' radio channel selection, coordinator and end-device association settings, destination
    ''' address and raw command entry, per-interface settings pages, ten counter boxes, super user
    ''' login entry, a status strip with a timer, and a tool strip for interface connections.
    ''' Because each control field is WithEvents, a handler that names the field in a Handles clause
    ''' is attached to whatever control is assigned to it, and detached from the old one when it is
    ''' reassigned. Every field here is Nothing, or zero for value types, until code of the class
    ''' assigns it.
    ''' </summary>
    Friend WithEvents xbeeChannelCh13 As System.Windows.Forms.CheckBox
    Friend WithEvents xbeeChannelCh12 As System.Windows.Forms.CheckBox
    Friend WithEvents xbeeChannelCh11 As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' Nothing in these declarations ties a button to the checkboxes or text box beside it. Which
    ''' controls a button reads or writes is fixed only by its Click handler, so reordering or
    ''' regrouping the declarations here changes no behaviour by itself.
    ''' </summary>
    Friend WithEvents butAllowedChannelSet As System.Windows.Forms.Button
    Friend WithEvents butAllowedChannelGet As System.Windows.Forms.Button
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents chkInstEDPollCoordOnPinWake As System.Windows.Forms.CheckBox
    Friend WithEvents chkInstEDAutoAssociate As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' A CheckBox reports Checked as False until it is set, so code reading these boxes sees the
    ''' same value for a setting never read from the device as for one the user cleared.
    ''' </summary>
    Friend WithEvents chkInstEDReassingChannel As System.Windows.Forms.CheckBox
    Friend WithEvents chkInstEDReassingPanID As System.Windows.Forms.CheckBox
    Friend WithEvents buttA1EDWriteAssociation As System.Windows.Forms.Button
    Friend WithEvents buttReadA1EDAssociation As System.Windows.Forms.Button
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents buttReadCoordEnable As System.Windows.Forms.Button
    Friend WithEvents buttSetCoordinatorEnabled As System.Windows.Forms.Button
    ''' <summary>
    ''' The enable and disable buttons are exclusive only while they share a parent container. If
    ''' they were split apart, both could end up checked or both unchecked.
    ''' </summary>
    Friend WithEvents rbCoordEnable As System.Windows.Forms.RadioButton
    ''' <summary>
    ''' When the user switches between two grouped radio buttons, CheckedChanged is raised on both
    ''' the button being cleared and the one being set. A handler wired to both therefore runs twice
    ''' per switch and must check Checked to tell which case it is in.
    ''' </summary>
    Friend WithEvents rbCoordDisable As System.Windows.Forms.RadioButton
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents buttAssociationInfo As System.Windows.Forms.Button
    Friend WithEvents lblAssociationInfo As System.Windows.Forms.Label
    Friend WithEvents grpDestAddress As System.Windows.Forms.GroupBox
    ''' <summary>
    ''' TextBox.Text returns an empty string rather than Nothing when the box is blank, so parsing
    ''' code sees an empty string for a missing address and must handle that case before conversion.
    ''' </summary>
    Friend WithEvents txtDestinationAddress As System.Windows.Forms.TextBox
    Friend WithEvents buttWriteDestAddress As System.Windows.Forms.Button
    Friend WithEvents buttReadDestAddress As System.Windows.Forms.Button
    ''' <summary>
    ''' A TextBox keeps its text exactly as typed, including leading and trailing spaces, so any
    ''' code that sends this text on must trim it if stray spaces matter.
    ''' </summary>
    Friend WithEvents txtSendATcmd As System.Windows.Forms.TextBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    ''' <summary>
    ''' Which radio buttons exclude each other depends only on the Parent each is added to, not on
    ''' the order of these declarations. rdbInterfaceWSL868, declared much further down, joins this
    ''' choice only if it shares this button's container.
    ''' </summary>
    Friend WithEvents rdbInterfaceBITxxRM As System.Windows.Forms.RadioButton
    Friend WithEvents TabPage7 As System.Windows.Forms.TabPage
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents TextBox4 As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Button2 As System.Windows.Forms.Button
    Friend WithEvents Button4 As System.Windows.Forms.Button
    Friend WithEvents TextBox5 As System.Windows.Forms.TextBox
    Friend WithEvents chkBITxxRMEnableATcmdCharDelay As System.Windows.Forms.CheckBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    ''' <summary>
    ''' The delay is held as text, and the file sets Option Strict Off, so assigning it to a numeric
    ''' variable converts implicitly. For example, "250" becomes 250, but an empty or non-numeric
    ''' entry throws InvalidCastException at the point of conversion.
    ''' </summary>
    Friend WithEvents txtBITxxRM_CharDelayMS As System.Windows.Forms.TextBox
    Friend WithEvents SetATCmdDelay As System.Windows.Forms.Button
    Friend WithEvents Button6 As System.Windows.Forms.Button
    Friend WithEvents Button5 As System.Windows.Forms.Button
    Friend WithEvents txtBITxxRMPowerLevel As System.Windows.Forms.TextBox
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Button7 As System.Windows.Forms.Button
    Friend WithEvents Button8 As System.Windows.Forms.Button
    Friend WithEvents TextBox6 As System.Windows.Forms.TextBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents Button20 As System.Windows.Forms.Button
    Friend WithEvents Button21 As System.Windows.Forms.Button
    Friend WithEvents TextBox14 As System.Windows.Forms.TextBox
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents Button18 As System.Windows.Forms.Button
    Friend WithEvents Button19 As System.Windows.Forms.Button
    Friend WithEvents TextBox13 As System.Windows.Forms.TextBox
    Friend WithEvents Label20 As System.Windows.Forms.Label
    Friend WithEvents Button16 As System.Windows.Forms.Button
    Friend WithEvents Button17 As System.Windows.Forms.Button
    Friend WithEvents TextBox12 As System.Windows.Forms.TextBox
    Friend WithEvents Label19 As System.Windows.Forms.Label
    Friend WithEvents Button9 As System.Windows.Forms.Button
    Friend WithEvents Button10 As System.Windows.Forms.Button
    Friend WithEvents TextBox7 As System.Windows.Forms.TextBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents Button11 As System.Windows.Forms.Button
    Friend WithEvents Button12 As System.Windows.Forms.Button
    Friend WithEvents TextBox8 As System.Windows.Forms.TextBox
    Friend WithEvents Label15 As System.Windows.Forms.Label
    Friend WithEvents Button13 As System.Windows.Forms.Button
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents TextBox9 As System.Windows.Forms.TextBox
    Friend WithEvents CheckBox1 As System.Windows.Forms.CheckBox
    Friend WithEvents Label17 As System.Windows.Forms.Label
    Friend WithEvents TextBox10 As System.Windows.Forms.TextBox
    Friend WithEvents Label18 As System.Windows.Forms.Label
    Friend WithEvents Button14 As System.Windows.Forms.Button
    Friend WithEvents Button15 As System.Windows.Forms.Button
    Friend WithEvents TextBox11 As System.Windows.Forms.TextBox
    Friend WithEvents Button22 As System.Windows.Forms.Button
    Friend WithEvents Button23 As System.Windows.Forms.Button
    Friend WithEvents TextBox15 As System.Windows.Forms.TextBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents Button24 As System.Windows.Forms.Button
    Friend WithEvents Button25 As System.Windows.Forms.Button
    Friend WithEvents TextBox16 As System.Windows.Forms.TextBox
    Friend WithEvents Label23 As System.Windows.Forms.Label
    ''' <summary>
    ''' The form keeps no separate numeric copy of this timeout. A value read from the box is
    ''' whatever is typed at that moment, not a value checked when the user left the box.
    ''' </summary>
    Friend WithEvents txtCOMReadTimeout As System.Windows.Forms.TextBox
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents rdbInterfaceWSL868 As System.Windows.Forms.RadioButton
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents TabPage8 As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox7 As System.Windows.Forms.GroupBox
    Friend WithEvents txtWSL868HexString As System.Windows.Forms.TextBox
    Friend WithEvents Button26 As System.Windows.Forms.Button
    Friend WithEvents Button29 As System.Windows.Forms.Button
    Friend WithEvents Button31 As System.Windows.Forms.Button
    Friend WithEvents Button32 As System.Windows.Forms.Button
    Friend WithEvents txtWSL868_CCA As System.Windows.Forms.TextBox
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents Button35 As System.Windows.Forms.Button
    Friend WithEvents Button36 As System.Windows.Forms.Button
    Friend WithEvents txtWSL868_RFconfig As System.Windows.Forms.TextBox
    Friend WithEvents Label27 As System.Windows.Forms.Label
    Friend WithEvents Button37 As System.Windows.Forms.Button
    Friend WithEvents Button38 As System.Windows.Forms.Button
    Friend WithEvents txtWSL868_PacketLength As System.Windows.Forms.TextBox
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents Button39 As System.Windows.Forms.Button
    Friend WithEvents Button40 As System.Windows.Forms.Button
    Friend WithEvents txtWSL868_PowerAmplitude As System.Windows.Forms.TextBox
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Button27 As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents Button28 As System.Windows.Forms.Button
    Friend WithEvents Button30 As System.Windows.Forms.Button
    Friend WithEvents Label30 As System.Windows.Forms.Label
    ''' <summary>
    ''' These three boxes enforce no format. Once the user edits text that was read back from a
    ''' device, nothing records whether the shown value came from the device or from typing.
    ''' </summary>
    Friend WithEvents txtWSL868_PanId As System.Windows.Forms.TextBox
    Friend WithEvents txtWSL868_Ch As System.Windows.Forms.TextBox
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents txtWSL868_MyAddr As System.Windows.Forms.TextBox
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents buttWriteSerialNumber As System.Windows.Forms.Button
    Friend WithEvents Button46 As System.Windows.Forms.Button
    Friend WithEvents txtWSL868_SerialNumber As System.Windows.Forms.TextBox
    Friend WithEvents Label34 As System.Windows.Forms.Label
    Friend WithEvents Button44 As System.Windows.Forms.Button
    Friend WithEvents txtWSL868_DeviceVersion As System.Windows.Forms.TextBox
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents Button33 As System.Windows.Forms.Button
    Friend WithEvents txtDestNodeID As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents GroupBox8 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox10 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox11 As System.Windows.Forms.GroupBox
    Friend WithEvents Button34 As System.Windows.Forms.Button
    Friend WithEvents Button41 As System.Windows.Forms.Button
    Friend WithEvents chkWSL868_IsSniffer As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' The StatusStrip lays out its items in the order they were added to its Items collection, not
    ''' in the order of the field declarations below.
    ''' </summary>
    Friend WithEvents StatusStrip As System.Windows.Forms.StatusStrip
    ''' <summary>
    ''' A ToolStripProgressBar throws ArgumentOutOfRangeException if Value is set outside Minimum to
    ''' Maximum. A countdown shown here alongside the seconds-left label must keep its value within
    ''' that range, including when the wait is cut short or overruns.
    ''' </summary>
    Friend WithEvents prbWaitAssociation As System.Windows.Forms.ToolStripProgressBar
    Friend WithEvents lblAssociationSecondsLeft As System.Windows.Forms.ToolStripStatusLabel
    ''' <summary>
    ''' A ToolStripSplitButton raises ButtonClick for its main part and DropDownItemClicked for
    ''' entries in its drop-down. A handler on Click alone does not tell these two parts apart.
    ''' </summary>
    Friend WithEvents ttssbConnectionStatus As System.Windows.Forms.ToolStripSplitButton
    ''' <summary>
    ''' Each status label shows only the text last assigned to it and is not bound to the
    ''' connection. After a change it stays stale until the code that fills it runs again.
    ''' </summary>
    Friend WithEvents ttssbCOMMport As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ttssbPAN As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ttssbCH As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ttssbMYNodeID As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ttssbMode As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents tlslblTimestamp As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents ttssbPhoneNumber As System.Windows.Forms.ToolStripStatusLabel
    ''' <summary>
    ''' A Windows Forms Timer raises Tick on the UI thread through the message loop, so its handler
    ''' may update the status bar labels directly. While a Tick handler blocks, the whole window
    ''' stops responding and further ticks are delayed.
    ''' </summary>
    Friend WithEvents timerUpdateStatusBar As System.Windows.Forms.Timer
    Friend WithEvents ToolStrip1 As System.Windows.Forms.ToolStrip
    Friend WithEvents ToolStripLabel1 As System.Windows.Forms.ToolStripLabel
    ''' <summary>
    ''' A ToolStripComboBox has SelectedIndex -1 and SelectedItem Nothing while no entry is chosen,
    ''' including right after its Items are cleared and refilled. Code that opens a connection from
    ''' the selection must handle that case.
    ''' </summary>
    Friend WithEvents cboInterfaceList As System.Windows.Forms.ToolStripComboBox
    Friend WithEvents tsbuttRefreshConnections As System.Windows.Forms.ToolStripButton
    ''' <summary>
    ''' A ToolStripButton whose Enabled is False raises no Click, so disabling the open or close
    ''' button is enough to block that action from the tool strip.
    ''' </summary>
    Friend WithEvents tsbuttOpenConnection As System.Windows.Forms.ToolStripButton
    Friend WithEvents tsbuttCloseConnection As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripButton1 As System.Windows.Forms.ToolStripButton
    Friend WithEvents ToolStripSeparator4 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents GroupBox12 As System.Windows.Forms.GroupBox
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents Button3 As System.Windows.Forms.Button
    Friend WithEvents txtWSL868_WakeupTime As System.Windows.Forms.TextBox
    Friend WithEvents Label81 As System.Windows.Forms.Label
    Friend WithEvents GroupBox15 As System.Windows.Forms.GroupBox
    Friend WithEvents tsbuttConnectionConfigure As System.Windows.Forms.ToolStripButton
    Friend WithEvents GroupBox16 As System.Windows.Forms.GroupBox
    Friend WithEvents Label42 As System.Windows.Forms.Label
    ''' <summary>
    ''' The counter boxes are declared out of numeric order: 05 down to 01 here, then 10 down to 06
    ''' further on. A counter's position is given by the number in its name, not by where it appears
    ''' in this list.
    ''' </summary>
    Friend WithEvents txtCounter05 As System.Windows.Forms.TextBox
    Friend WithEvents Label41 As System.Windows.Forms.Label
    Friend WithEvents txtCounter04 As System.Windows.Forms.TextBox
    Friend WithEvents Label40 As System.Windows.Forms.Label
    Friend WithEvents txtCounter03 As System.Windows.Forms.TextBox
    Friend WithEvents Label39 As System.Windows.Forms.Label
    Friend WithEvents txtCounter02 As System.Windows.Forms.TextBox
    Friend WithEvents Label38 As System.Windows.Forms.Label
    Friend WithEvents txtCounter01 As System.Windows.Forms.TextBox
    Friend WithEvents Label37 As System.Windows.Forms.Label
    Friend WithEvents buttWriteCounters As System.Windows.Forms.Button
    Friend WithEvents Button47 As System.Windows.Forms.Button
    Friend WithEvents Label43 As System.Windows.Forms.Label
    Friend WithEvents Label44 As System.Windows.Forms.Label
    Friend WithEvents Label45 As System.Windows.Forms.Label
    Friend WithEvents Label46 As System.Windows.Forms.Label
    Friend WithEvents Label47 As System.Windows.Forms.Label
    Friend WithEvents txtCounter10 As System.Windows.Forms.TextBox
    Friend WithEvents txtCounter09 As System.Windows.Forms.TextBox
    Friend WithEvents txtCounter08 As System.Windows.Forms.TextBox
    Friend WithEvents txtCounter07 As System.Windows.Forms.TextBox
    Friend WithEvents txtCounter06 As System.Windows.Forms.TextBox
    Friend WithEvents lblStatus As System.Windows.Forms.Label
    Friend WithEvents Label48 As System.Windows.Forms.Label
    ''' <summary>
    ''' The counter index is typed as text. Under Option Strict Off, implicit conversion of a
    ''' non-numeric entry throws InvalidCastException, and nothing in these declarations limits the
    ''' entry to the range of the ten counter boxes.
    ''' </summary>
    Friend WithEvents txtWriteCntrIdx As System.Windows.Forms.TextBox
    Friend WithEvents Button43 As System.Windows.Forms.Button
    Friend WithEvents buttWriteSuperUserPassword As System.Windows.Forms.Button
    Friend WithEvents txtSuperUserLoginOut As System.Windows.Forms.TextBox
    Friend WithEvents Label50 As System.Windows.Forms.Label
    Friend WithEvents grpSuperUser As System.Windows.Forms.GroupBox
    Friend WithEvents Label35 As System.Windows.Forms.Label
    Friend WithEvents buttGenerate As System.Windows.Forms.Button
    Friend WithEvents txtSuperUserPassword1 As System.Windows.Forms.TextBox
    Friend WithEvents txtSuperUserLogin1 As System.Windows.Forms.TextBox
    ''' <summary>
    ''' A Label does not recompute its text. A byte count shown here keeps its old value when the
    ''' login text changes, until code writes the label again.
    ''' </summary>
    Friend WithEvents lblNumOfByteLogin As System.Windows.Forms.Label
    Friend WithEvents Label49 As System.Windows.Forms.Label
    Friend WithEvents Label36 As System.Windows.Forms.Label
    Friend WithEvents buttCheckSuperUserPassword As System.Windows.Forms.Button

    ''' <summary>
    ''' This field starts as Nothing. Once assigned, it keeps the other form reachable for as long
    ''' as this form holds the reference.
    ''' </summary>
    Private m_Caller As Form
    ''' <summary>
    ''' An enum field starts at the underlying value zero, whether or not t_INTERFACE_PORT defines a
    ''' member with that value. Reading this field before any assignment yields that zero value, not
    ''' a chosen interface.
    ''' </summary>
    Private m_ForcedInterface As CInterfaces.t_INTERFACE_PORT
    ''' <summary>
    ''' The session number starts at 0 until something assigns it.
    ''' </summary>
    Private m_CurrentSession As Integer

    ''' <summary>
    ''' The log file name also starts as Nothing rather than an empty string. Code that opens or
    ''' appends to it must handle the unassigned case first.
    ''' </summary>
    Private m_CurrentLogFile As String

End Class
