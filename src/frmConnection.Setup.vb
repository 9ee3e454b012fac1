' Runs a connection panel for a serial or XBEE device through one shared CInterfaces object,
' m_CInterface. The constructor and every Activated event refresh the panel from it. Load numbers
' the session and builds a per-session trace log file. It also reads a stored forced-interface
' choice, fills the interface list and shows or hides the debug-only controls.
' PopulateConnectionPannel copies stored serial settings into the fields, and
' GetRS232InfoFromPannel validates them, returns them and saves them back. The XBEE handlers read
' and write PAN ID, channel and 16-bit address through m_CInterface, which FormClosing closes and
' sets to Nothing.
Imports System
Imports System.IO.Ports 'used by the serial port object
Imports SEStack
Imports TeltaroAmr
Imports TeltaroAmr.IAR800.EN_Registers
Imports SEUTILS
Imports System.Management
Imports System.Timers

Partial Public Class frmConnection
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Built by the field initializer, so it exists before the constructor body calls
    ''' RefreshPannel. Every handler uses it, and FormClosing sets it to Nothing, which is why
    ''' ConsoleMessage checks it first.
    ''' </summary>
    Private WithEvents m_CInterface As CInterfaces = New CInterfaces(g_MODE_SUPERUSER, g_MODE_DEBUG, g_BRAND.ToString(), False)
    ''' <summary>
    ''' Caption for the message boxes raised by ConsoleMessage.
    ''' </summary>
    Dim m_strModuleInfo As String = "Pannello Connessioni"
    ''' <summary>
    ''' Set in Load: True only when the stored forced-interface value differs from
    ''' t_INTERFACE_PORT.UNKNOWN.
    ''' </summary>
    Dim m_boForceInterface As Boolean = False
    ''' <summary>
    ''' Passed to RefreshConnectionsPannel in Load together with cboInterfaceList.
    ''' </summary>
    Dim m_ComList As CInterfaces.t_INTERFACE_PORT_LIST = New CInterfaces.t_INTERFACE_PORT_LIST

    '************************************************************
    '***** INITIALIZE FORM
    '************************************************************
    Public Sub New(ByRef caller As Form)
        '
        ' Required for Windows Form Designer support
        '
        InitializeComponent()
        ' Kept so ToolStripButton1 can pass the calling form when it opens the trace log.
        m_Caller = caller
        '
        ' Add any initialization after the InitializeComponent() call.
        '
        'Gestione anagrafica interna
        CInitRegister.InitRegisters()

        Call RefreshPannel(m_CInterface)
    End Sub
    ''' <summary>
    ''' Fills cboBox with the system's serial port names and selects the one that exactly equals
    ''' DefaultComPort, or the first entry if none does; e.g. ports COM1, COM3 with default "COM3"
    ''' select index 1.
    ''' </summary>
    Public Sub PopulateSerialPortComboBoxList(ByRef cboBox As ComboBox, ByVal DefaultComPort As String)

        Dim i As Integer
        Dim Index As Integer
        Dim comlist As CInterfaces.t_INTERFACE_PORT_LIST
        '
        ' --- Start by clearing the combo box of any items, 
        ' this method could be called more than once
        '
        cboBox.Items.Clear()

        '
        ' --- Start by checking quickly to see if there are
        ' any items in the SerialPortNames collection
        '
        If (My.Computer.Ports.SerialPortNames.Count = 0) Then
            ' With no ports the method returns before SelectedIndex is set, because index 0 does
            ' not exist in an empty list.
            cboBox.Text = ""
            Exit Sub
        End If

        '
        ' --- Loop through each element of the SerialPortNames collection
        ' and add each one to the combo box
        '
        Index = 0
        For i = 0 To My.Computer.Ports.SerialPortNames.Count - 1
            cboBox.Items.Add(My.Computer.Ports.SerialPortNames(i))

            If (My.Computer.Ports.SerialPortNames(i) = DefaultComPort) Then
                Index = i
            End If
        Next i

        cboBox.SelectedIndex = Index

        comlist = New CInterfaces.t_INTERFACE_PORT_LIST
        CInterfaces.CommPortEnumerateProducts(comlist)
    End Sub
    ''' <summary>
    ''' Runs each time the form gets focus, so the panel follows changes made while it was in the
    ''' background.
    ''' </summary>
    Private Sub frmConnection_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Activated

        Call RefreshPannel(m_CInterface)

    End Sub
    ''' <summary>
    ''' Loads the stored port, parity, stop bit, baud rate and handshake from CRegistry into the
    ''' given controls; always returns True.
    ''' </summary>
    Public Function PopulateConnectionPannel(ByRef cboBox As ComboBox, _
                                             ByVal oIniFile As CRegistry, _
                                             ByRef txtCOMParity As TextBox, _
                                             ByRef txtCOMStopBit As TextBox, _
                                             ByRef txtCOMBaudRate As TextBox, _
                                             ByRef cbbCOMPortsHandshake As ComboBox) As Boolean


        PopulateSerialPortComboBoxList(cboBox, CRegistry.GetValue(CRegistry.ERegistry.COM_DEFAULT_PORT).ToString)
        txtCOMParity.Text = CRegistry.GetValue(CRegistry.ERegistry.COM_COMMPARITY).ToString
        txtCOMStopBit.Text = CRegistry.GetValue(CRegistry.ERegistry.COM_COMMSTOPBIT).ToString
        txtCOMBaudRate.Text = CRegistry.GetValue(CRegistry.ERegistry.COM_COMMBAUDRATE).ToString
        ' Cleared first so repeated calls do not duplicate the four entries.
        cbbCOMPortsHandshake.Items.Clear()
        cbbCOMPortsHandshake.Items.Add("None")
        cbbCOMPortsHandshake.Items.Add("RequestToSend")
        cbbCOMPortsHandshake.Items.Add("RequestToSendXOnXOff")
        cbbCOMPortsHandshake.Items.Add("XOnXOff")
        ' GetRS232InfoFromPannel accepts only these four exact strings, so a stored value outside
        ' them is rejected there.
        cbbCOMPortsHandshake.Text = CRegistry.GetValue(CRegistry.ERegistry.COMMHANDSHAKE).ToString

        PopulateConnectionPannel = True

    End Function

    ''' <summary>
    ''' Closes the trace log form, then the connection if one is open, then drops the interface
    ''' reference.
    ''' </summary>
    Private Sub frmConnection_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing

        m_CInterface.TraceLogger.CloseFormTraceLog(Me)

        If (m_CInterface.IsConnetted) Then
            Call m_CInterface.CloseConnection()
        End If

        m_CInterface = Nothing


    End Sub

    Private Sub frmConnection_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load

        ' Also called in the constructor; here it runs again before any registry value is read.
        CInitRegister.InitRegisters()

        ' Val turns empty or non-numeric text into 0, so the first session becomes 1; the
        ' incremented number is saved before use, e.g. stored "41" gives
        ' log_0042_<yyyyMMdd_HHmmss>.log.
        m_CurrentSession = Val(CRegistry.GetValue(CRegistry.ERegistry.CURRENTSESSION))
        m_CurrentSession = m_CurrentSession + 1
        CRegistry.SetValue(CRegistry.ERegistry.CURRENTSESSION, m_CurrentSession.ToString)
        m_CurrentLogFile = GetArchiveDirectory() + "\log_" + m_CurrentSession.ToString("0000") + "_" + Now.ToString("yyyyMMdd_HHmmss") + ".log"

        ' If that name is taken, a second "2."-prefixed timestamp and ".log" are appended. A file
        ' already at the new name is deleted, which File.Delete does silently when none exists.
        If (System.IO.File.Exists(m_CurrentLogFile)) Then
            m_CurrentLogFile = m_CurrentLogFile + Now.ToString("2.yyyyMMdd_HHmmss") + ".log"
            System.IO.File.Delete(m_CurrentLogFile)
        End If

        Call m_CInterface.TraceLogConfiguration(m_CurrentLogFile, True, True)

        Me.Text = "TorlaTra Device Connection Pannel - Ver:" & Me.ProductVersion

        If (g_MODE_DEBUG) Then
            Me.Text = Me.Text + " DEBUG VERSION"
        End If

        ' Val makes non-numeric text 0, and CByte throws OverflowException for values outside
        ' 0–255.
        m_ForcedInterface = CByte(Val(CRegistry.GetValue(CRegistry.ERegistry.FORCEINTERFACETOUSE)))
        If (m_ForcedInterface = CInterfaces.t_INTERFACE_PORT.UNKNOWN) Then
            m_boForceInterface = False
        Else
            m_boForceInterface = True
        End If

        CInterfaces.RefreshConnectionsPannel(m_boForceInterface, m_ForcedInterface, CInterfaces.t_INTERFACE_PORT.NONE_USB, m_ComList, cboInterfaceList, "", False, False)
        ' The status bar timer starts only once the interface list has been filled.
        timerUpdateStatusBar.Enabled = True

        ' The serial-number and counter buttons and the super-user group are shown only in debug
        ' mode.
        If (g_MODE_DEBUG) Then
            buttWriteSerialNumber.Visible = True
            buttWriteCounters.Visible = True
            grpSuperUser.Visible = True
        Else
            buttWriteSerialNumber.Visible = False
            buttWriteCounters.Visible = False
            grpSuperUser.Visible = False
        End If


    End Sub

    ''' <summary>
    ''' The folder that holds the session logs, made if missing. It has no trailing backslash,
    ''' since Load appends "\log_...".
    ''' </summary>
    Private Function GetArchiveDirectory() As String
        Dim strDir As String = System.IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData), "ObriNix", "Archive")
        ' CreateDirectory does nothing when the folder exists, so calling it on every Load is
        ' harmless.
        System.IO.Directory.CreateDirectory(strDir)
        Return strDir
    End Function

    ''' <summary>
    ''' Sends a message to any of three outputs: the label if one is given, the trace log if the
    ''' interface still exists, and a message box if boMsgBox is True.
    ''' </summary>
    Private Sub ConsoleMessage(ByVal message As String, ByVal boMsgBox As Boolean, ByRef lbl As Label, Optional ByVal boIsTMTCPacket As Boolean = False, Optional ByVal au8Payload() As Byte = Nothing)
        If Not IsNothing(lbl) Then
            lbl.Visible = True
            lbl.Text = message
            lbl.Refresh()
        End If

        ' The trace entry is tagged with the port name and current interface; the TM/TC flag and
        ' payload are passed through to it.
        If Not IsNothing(m_CInterface) AndAlso Not IsNothing(m_CInterface.TraceLogger) Then
            m_CInterface.TraceLogger.TraceLogMessage(Now(), m_CInterface.CommPortName & " " & m_CInterface.CurrentInterface.ToString, message, Drawing.Color.Black, False, Drawing.Color.White, 0, boIsTMTCPacket, au8Payload)
        End If

        If boMsgBox Then
            MessageBox.Show(message, m_strModuleInfo)
        End If

    End Sub
    ''' <summary>
    ''' Appends the received text and a CRLF to the GSM status box.
    ''' </summary>
    Private Sub onGenericRXString(ByVal message As String)
        txtCSPROD_GSM_RxStatus.Text = txtCSPROD_GSM_RxStatus.Text + message
        txtCSPROD_GSM_RxStatus.Text = txtCSPROD_GSM_RxStatus.Text + vbCrLf
    End Sub


    Private Sub rdbXBEE_AddressMode64BIT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdbXBEE_AddressMode64BIT.Click

        If (rdbXBEE_AddressMode64BIT.Checked) Then
            m_CInterface.CurrentMode = CInterfaces.t_INTERFACE_MODE.XBEE_TX64
        End If

    End Sub

    ''' <summary>
    ''' Also handles CheckedChanged, so 16-bit mode is applied when the button is checked by code as
    ''' well as by a click; the 64-bit handler reacts only to clicks.
    ''' </summary>
    Private Sub rdbXBEE_AddressMode16BIT_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles rdbXBEE_AddressMode16BIT.Click, rdbXBEE_AddressMode16BIT.CheckedChanged

        If (rdbXBEE_AddressMode16BIT.Checked) Then
            m_CInterface.CurrentMode = CInterfaces.t_INTERFACE_MODE.XBEE_TX16
        End If

    End Sub

    Private Sub buttConnection_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)


    End Sub

    ''' <summary>
    ''' Validates the serial fields in order (baud, parity, stop bits, handshake, port) and returns
    ''' False with a message at the first bad one. Earlier ByRef outputs may already be set by then;
    ''' the registry is written only when every check has passed.
    ''' </summary>
    Private Function GetRS232InfoFromPannel(ByRef CommPortName As String, _
                                            ByRef CommBaudRate As Integer, _
                                            ByRef CommParityBit As System.IO.Ports.Parity, _
                                            ByRef CommStopBit As System.IO.Ports.StopBits, _
                                            ByRef CommHandshake As System.IO.Ports.Handshake) As Boolean

        Dim strPortInfo() As String
        Dim strModuleInfo As String = "GetRS232InfoFromPannel"

        Try

            Cursor.Current = Cursors.WaitCursor

            '
            '--- VERIFICO la validità dei dati numerici e costruisco la connetion string
            '
            If (Trim(txtCOMBaudRate.Text) = "") Then
                MessageBox.Show("Invalid BaudRate", strModuleInfo)
                Return False
            Else
                If (Not IsNumeric(txtCOMBaudRate.Text)) Then
                    MessageBox.Show("Invalid BaudRate", strModuleInfo)
                    Return False
                Else
                    ' IsNumeric accepts decimals, so Val can yield e.g. 9600.5, which is rounded
                    ' on assignment to the Integer.
                    CommBaudRate = Val(txtCOMBaudRate.Text)
                End If
            End If

            '
            '--- VERIFICO la validità dei parametri e  costruisco la connetion string
            '
            Select Case txtCOMParity.Text
                ' Matching is exact and case-sensitive: "e" or " E" falls to Case Else.
                Case "E"
                    CommParityBit = Parity.Even
                Case "N"
                    CommParityBit = Parity.None
                Case "O"
                    CommParityBit = Parity.Odd
                Case "M"
                    CommParityBit = Parity.Mark
                Case "S"
                    CommParityBit = Parity.Space
                Case Else
                    MessageBox.Show("Invalid Comm Parity Setting", strModuleInfo)
                    Return False
            End Select

            '
            '--- VERIFICO la validità delle Stop Bit e  costruisco la connetion string
            '
            Select Case txtCOMStopBit.Text
                Case "N"
                    CommStopBit = StopBits.None
                Case "1"
                    CommStopBit = StopBits.One
                Case "1.5"
                    CommStopBit = StopBits.OnePointFive
                Case "2"
                    CommStopBit = StopBits.Two
                Case Else
                    MessageBox.Show("Invalid Comm Stop Bit Setting", strModuleInfo)
                    Return False
            End Select


            '
            '--- VERIFICO la validità dell'Handshake e  costruisco la connetion string
            '
            Select Case cbbCOMPortsHandshake.Text
                Case "None"
                    CommHandshake = System.IO.Ports.Handshake.None
                Case "RequestToSend"
                    CommHandshake = System.IO.Ports.Handshake.RequestToSend
                Case "RequestToSendXOnXOff"
                    CommHandshake = System.IO.Ports.Handshake.RequestToSendXOnXOff
                Case "XOnXOff"
                    CommHandshake = System.IO.Ports.Handshake.XOnXOff
                Case Else
                    MessageBox.Show("Invalid Comm Handshake Setting", strModuleInfo)
                    Return False
            End Select

            ' The interface text must contain a dash with the port after it, e.g. "USB Serial -
            ' COM3" gives "COM3". Without a dash, index 1 throws and the Catch below returns
            ' False.
            strPortInfo = Split(cboInterfaceList.Text, "-")
            CommPortName = Trim(strPortInfo(1))


            '
            ' --- Salvo in Registro la porta selezionata
            '
            CRegistry.SetValue(CRegistry.ERegistry.COM_DEFAULT_PORT, CommPortName)
            ' Values are stored exactly as typed, so the next PopulateConnectionPannel shows them
            ' unchanged.
            CRegistry.SetValue(CRegistry.ERegistry.COM_COMMPARITY, txtCOMParity.Text)
            CRegistry.SetValue(CRegistry.ERegistry.COM_COMMSTOPBIT, txtCOMStopBit.Text)
            CRegistry.SetValue(CRegistry.ERegistry.COM_COMMBAUDRATE, txtCOMBaudRate.Text)
            CRegistry.SetValue(CRegistry.ERegistry.COMMHANDSHAKE, cbbCOMPortsHandshake.Text)

            Return True

        Catch ex As Exception
            ' Any exception restores the cursor, shows the full exception text and returns False.
            Cursor.Current = Cursors.Default
            MessageBox.Show(ex.ToString, "internal error")
            Return False
        End Try
    End Function

    Private Sub ToolStripButton1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ToolStripButton1.Click
        m_CInterface.TraceLogger.OpenFormTraceLog(m_Caller)
    End Sub

#Region "XBEE"


    Private Sub buttReadXbeeNetworkInfo_Click(ByVal sender As System.Object, _
                                              ByVal e As System.EventArgs) Handles buttReadXbeeNetworkInfo.Click

        CSPROD_ReadNetworkInfo()

    End Sub

    ''' <summary>
    ''' Reads network info with 5000 as the timeout argument and shows it as hex, e.g. address 26 as
    ''' "0x001A" and channel 12 as "0x0C".
    ''' </summary>
    Function CSPROD_ReadNetworkInfo() As Boolean

        Dim Channel As Byte
        Dim PanID, Address16 As UInt16

        Try
            Cursor.Current = Cursors.WaitCursor

            ' On a failed read GET_NetworkInfo shows the error, the fields keep their old text and
            ' False is returned.
            If (Not m_CInterface.GET_NetworkInfo(PanID, Channel, Address16, 5000)) Then
                Cursor.Current = Cursors.Default
                Return False
            Else
                txtMyAddr.Text = "0x" & Address16.ToString("X4")
                txtPanID.Text = "0x" & PanID.ToString("X4")
                txtCH.Text = "0x" & Channel.ToString("X2")
            End If

            Cursor.Current = Cursors.Default
            Return True

        Catch ex As Exception
            Cursor.Current = Cursors.Default
            ' No label is passed, so the error goes only to the trace log and a message box.
            Call Me.ConsoleMessage(ex.Message, True, Nothing, False, Nothing)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' All three fields must parse before anything is sent, and an invalid one stops with a
    ''' message. On success the fields are rewritten from the interface's SourceAddr, CurrentPanID
    ''' and CurrentChannel, not from the typed text.
    ''' </summary>
    Private Sub buttWriteXbeeNetworkInfo_Click(ByVal sender As System.Object, _
                                               ByVal e As System.EventArgs) Handles buttWriteXbeeNetworkInfo.Click
        Dim Channel As Byte
        Dim PanID, Address16 As UInt16
        Dim strModuleInfo As String = "buttWriteXbeeNetworkInfo_Click"

        If (Not SEUTILS.CUtils.ConvertString2NodeId(txtPanID.Text, PanID)) Then
            MessageBox.Show("Invalid PanID Value", strModuleInfo)
            Exit Sub
        End If

        If (Not SEUTILS.CUtils.ConvertStringToByteValue(txtCH.Text, Channel)) Then
            MessageBox.Show("Invalid Channel Value", strModuleInfo)
            Exit Sub
        End If

        If (Not SEUTILS.CUtils.ConvertString2NodeId(txtMyAddr.Text, Address16)) Then
            MessageBox.Show("Invalid MyAddr Value", strModuleInfo)
            Exit Sub
        End If

        If (Not m_CInterface.SET_NetworkInfo(PanID, Channel, Address16, 5000)) Then
            Call MessageBox.Show("Error Setting XBEE_SetNetworkInfo", "buttWriteXbeeNetworkInfo")
        Else
            txtMyAddr.Text = "0x" & m_CInterface.SourceAddr.ToString("X4")
            txtPanID.Text = "0x" & m_CInterface.CurrentPanID.ToString("X4")
            txtCH.Text = "0x" & m_CInterface.CurrentChannel.ToString("X2")
        End If

    End Sub

    ''' <summary>
    ''' A False result and an exception are reported differently: a plain message box, or
    ''' ConsoleMessage, which also logs.
    ''' </summary>
    Private Sub buttWriteCommand_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles buttWriteCommand.Click
        Try
            If (Not m_CInterface.WriteFlash()) Then
                Call MessageBox.Show("Error during XBEE_WriteFlash Request", "XBEE Comunication")
            End If
        Catch ex As Exception
            Call Me.ConsoleMessage(ex.Message, True, Nothing, False, Nothing)
        End Try
    End Sub
#End Region


End Class
