' Opens the program's serial-link connections and builds the list of serial ports offered to the
' user. Each connection-open method first opens its port through a matching Open…Interface helper.
' The helper clears the shared message log and passes the instance's Comm* settings, with 8 data
' bits fixed, to the low-level open call. The method then runs its own device exchange and updates
' connection state, showing a message and returning False on failure. CommPortEnumerateProducts
' merges the framework's port names with descriptions from two WMI queries and types each port
' from its description. The radio-module event callback advances the request state kept in
' stInterfaceInfo.
Option Strict On
Option Explicit On

Imports System.IO.Ports
Imports System.Runtime.InteropServices
Imports System.Net.Sockets
Imports System.Management
Imports SEUTILS
Imports SEUTILS.CBufferManagment


Partial Public Class CInterfaces

    ' ****************************************************************************
#Region "Trace Logger Utilities"

#End Region

    ' ****************************************************************************
#Region "Communication Interfaces"

    ''' <summary>
    ''' Timeout in milliseconds for each of the three setup AT commands in GSMConnectionOpen; the
    ''' dial command uses 60000 ms and the hang-up 2000 ms instead.
    ''' </summary>
    Public Const CONST_TM_WAIT_BROADCAST_TIMEOUT_MS As Integer = 1000

    ' *********************************************
    ' Interfaces Information
    '


    Private Function WSL868ConnectionOpen() As Boolean

        ' Opens the device port, then reads in fixed order the firmware/board/DTF version, the
        ' sniffer status, the network info and the serial number, each with the same command
        ' timeout, and finally checks the model name for the current user mode. Every failure
        ' after the open calls CloseConnection and returns False, so fields set by earlier steps
        ' keep their new values while the connection is closed.
        Dim boRET As Boolean
        Dim CurrentPanID As Byte
        Dim CurrentChannel As Byte
        Dim SourceAddr As UInt16

        Try

            ' **********************************************************************************************
            ' Step 1: Check Communication Settings and Open RS232 comm interfaces
            '
            boRET = OpenWSL868RS232Interface(WSL868Interface)

            ' A failed open returns at once without calling CloseConnection, unlike every later
            ' failure path in this method.
            If (boRET = False) Then
                Return False
            End If

            ' The port object can still be Nothing after the open call returned True; that case is
            ' treated as not connected.
            If (IsNothing(WSL868Interface)) Then
                MessageBox.Show("Open a Comm Connection before Proceeds")
                CloseConnection()
                Return False
            End If

            ' Get Device Firmware and Protocol Version To determine which WSL868 Version is connected
            Dim CurrentFWMajor As Byte
            Dim CurrentFWMinor As Byte
            Dim CurrentFWReview As Byte
            Dim CurrentDeviceBoardVersion As Byte
            Dim CurrentDeviceDTF_Family As Byte
            Dim CurrentDeviceDTF_Type As Byte
            Dim CurrentDeviceDTF_Model As Byte


            ' Read WSL868 protocol Version
            If (WSL868Interface.WSL868_GetDeviceVersion(CurrentFWMajor, CurrentFWMinor, CurrentFWReview, CurrentDeviceBoardVersion, CurrentDeviceDTF_Family, CurrentDeviceDTF_Type, CurrentDeviceDTF_Model, CWSL868CommPort.COMMAND_TIMEOUT_MSEC) = True) Then
                ' The seven locals are filled by reference; the firmware, board and DTF fields are
                ' updated only when the read succeeds, otherwise they keep the values of the
                ' previous connection.
                m_CurrentDeviceFirmwareVersion.Major = CurrentFWMajor
                m_CurrentDeviceFirmwareVersion.Minor = CurrentFWMinor
                m_CurrentDeviceFirmwareVersion.Review = CurrentFWReview
                ' Board Version read from WSL868
                m_CurrentDeviceBoardVersion = CurrentDeviceBoardVersion
                ' Store the DTF of the WSL868
                m_CurrentRadioProtocolVersion.Family = CurrentDeviceDTF_Family
                m_CurrentRadioProtocolVersion.Type = CurrentDeviceDTF_Type
                m_CurrentRadioProtocolVersion.Model = CurrentDeviceDTF_Model
            Else
                ConsoleMessage(MLString.ml_string(275, "Impossibile comunicare con la chiavetta WSL868"), True)
                CloseConnection()
                Return False
            End If

            ' Status 1 is only reported on the console and does not block the connection; any
            ' other value passes silently. Only a failed read aborts.
            Dim SnifferStatus As Byte
            SnifferStatus = 0
            If (WSL868Interface.WSL868_GetSnifferStatus(SnifferStatus, CWSL868CommPort.COMMAND_TIMEOUT_MSEC) = True) Then
                If (SnifferStatus = 1) Then
                    ConsoleMessage("The device is configured to work as sniffer ", False)
                End If
            Else
                ConsoleMessage("Check Current Device Function is failed ", False)
                CloseConnection()
                Return False
            End If

            ' Get Network Info
            If (WSL868Interface.WSL868_GetNetworkInfo(CurrentPanID, CurrentChannel, SourceAddr, CWSL868CommPort.COMMAND_TIMEOUT_MSEC) = True) Then
                ' The Me. qualifier is required because the locals have the same names as the
                ' fields; without it these lines would assign each local to itself.
                Me.CurrentPanID = CurrentPanID
                Me.CurrentChannel = CurrentChannel
                Me.SourceAddr = SourceAddr
            Else
                ConsoleMessage("Errors during Reading of WSL868 Device Network Info", False)
                CloseConnection()
                Return False
            End If

            ' Get Serial Number
            Dim DeviceSerialNumber As String = ""
            If (WSL868Interface.WSL868_GetDeviceSerialNumber(DeviceSerialNumber, CWSL868CommPort.COMMAND_TIMEOUT_MSEC) = True) Then
                m_DeviceSerialNumber = DeviceSerialNumber
            Else
                ConsoleMessage("Errors during Reading of WSL868 Device Serial Number Info ", False)
                CloseConnection()
                Return False
            End If

            ' Get the model name
            Me.m_ModelName = ObriNix.CDevice.GetModelNameFromDTF(CurrentDeviceDTF_Family, CurrentDeviceDTF_Type, CurrentDeviceDTF_Model, ObriNix.CDevice.brand.TORLATRA)

            ' In normal mode the model check runs only when the firmware minor number is at least
            ' 2, and only the minor byte is tested: firmware 1.1.x or 3.1.x accepts any model,
            ' while 1.2.x requires the exact model name. The comparison is an exact,
            ' case-sensitive string match.
            If (globals.g_MODE_SUPERUSER = False) Then
                If CurrentFWMinor >= 2 Then
                    ' verifico che il mio device sia di tipo WLS868
                    m_CurrentDeviceFirmwareVersion.Review = CurrentFWReview
                    If (Me.m_ModelName <> "WSL868") Then
                        Dim StrMSG As String = "Questa Chiavetta USB è di tipo " & Me.m_ModelName & _
                                                                ", Numero Seriale " & DeviceSerialNumber & " non è compatibile con questa  " & vbCrLf & _
                                                          "versione di software, Contattare TorlaTra Srl " & vbCrLf & _
                                                          "L'operazione è annullata!"
                        MessageBox.Show(StrMSG, "", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                        CloseConnection()
                        Return (False)
                    End If
                End If
            Else
                ' In superuser mode the brand setting decides: any brand other than the one tested
                ' here is rejected before the model name is even compared.
                If (globals.g_BRAND = globals.e_BRAND.TORLATRA) Then
                    ' In superuser mode only the TORLATRA brand is accepted, and the model name
                    ' must match this exact string.
                    If (Me.m_ModelName <> "WSL868-SU (TorlaTra)") Then
                        Dim StrMSG As String = "Questa Chiavetta USB è di tipo " & Me.m_ModelName & _
                                                                ", Numero Seriale " & DeviceSerialNumber & " non è compatibile con questa  " & vbCrLf & _
                                                          "versione di software, Contattare TorlaTra Srl " & vbCrLf & _
                                                          "L'operazione è annullata!"
                        MessageBox.Show(StrMSG, "", MessageBoxButtons.OK, MessageBoxIcon.Error, MessageBoxDefaultButton.Button1)
                        CloseConnection()
                        Return (False)
                    End If
                Else
                    MessageBox.Show("Invalid WSL868 Super User Brand ")
                    CloseConnection()
                    Return (False)
                End If
            End If

            ' Reached only after every read succeeded and the model check passed for the active
            ' mode.
            Return True

        Catch ex As Exception
            ' Any exception is logged, the connection closed, and the function falls through to
            ' return False.
            TraceLogger.TraceException(ex, True)
            CloseConnection()
        End Try

        ' Reached only through the Catch block, after the exception was traced and the connection
        ' closed.
        Return False

    End Function


    ''' <summary>
    ''' Opens the modem's port and checks the port object; no command is exchanged with the modem,
    ''' so the status moves from CONNECTING to CONNECTED immediately once the port is open.
    ''' </summary>
    Private Function BITxxRMConnectionOpen() As Boolean

        Dim CMD_NAME As String

        CMD_NAME = "BITxxRM Connection Open"

        Try

            ' **********************************************************************************************
            ' Step 1: Check Communication Settings and Open RS232 comm interfaces
            '
            If (Me.OpenBITxxRMRS232Interface(Me.BITxxRMInterface) = False) Then
                MessageBox.Show("Impossible to open the RS232 port used by BITxxRM Modem", CMD_NAME)
                Return (False)
            End If

            ' **********************************************************************************************
            '
            If (IsNothing(Me.BITxxRMInterface)) Then
                MessageBox.Show("Open a BITxxRM Comm Connection before Proceeds", CMD_NAME)
                ' The FAILED status is set only when the port object is Nothing; a failed open
                ' above returns without changing the status.
                Me.m_CurrentConnectionStatus = t_CINTERFACE_CONNECTION_STATUS.BITxxRM_FAILED
                Me.GSMInterface.ClosePort()
                Return (False)
            End If

            ' *********************************************************************************************
            '
            Me.m_CurrentConnectionStatus = t_CINTERFACE_CONNECTION_STATUS.BITxxRM_CONNECTING

            Me.m_CurrentConnectionStatus = t_CINTERFACE_CONNECTION_STATUS.BITxxRM_CONNECTED

            Return (True)

        Catch ex As Exception
            ' Resets the mouse cursor to the default before tracing; the connection status is left
            ' as it was.
            Cursor.Current = Cursors.Default
            TraceLogger.TraceException(ex, True)
        End Try

        Return False

    End Function

    ' **************************************************************************************************************************

    Private Function GSMConnectionOpen() As Boolean

        ' Validates the phone number, opens the modem port, then sends AT, ATE0 and AT again, and
        ' dials with ATD followed by the number. The first two commands pass False and an empty
        ' expected string, while the third and the hang-up pass True and "OK". Each failure after
        ' the port opens sets GSM_FAILED and closes the port; success sets GSM_CONNECTED.
        Dim ResponseString As String = ""
        Dim CMD_NAME As String
        CMD_NAME = "GSMConnectionOpen"

        Try

            ' **********************************************************************************************
            ' Step 0: Check that the Phone Number is valid
            '

            If (IsNothing(Me.GSMPhoneNumber)) Then
                MessageBox.Show("The phone number is invalid, cannot start connection request", CMD_NAME)
                Return (False)
            End If

            ' Nothing and blank or whitespace-only numbers are rejected before any port is opened,
            ' so no status change or port close is needed on this path.
            If (Trim$(Me.GSMPhoneNumber) = "") Then
                MessageBox.Show("The phone number is invalid, cannot start connection request", CMD_NAME)
                Return (False)
            End If

            ' **********************************************************************************************
            ' Step 1: Check Communication Settings and Open RS232 comm interfaces
            '
            If (Me.OpenGSMRS232Interface(Me.GSMInterface) = False) Then
                MessageBox.Show("Impossible to open the RS232 port used by GSM Modem", CMD_NAME)
                Return (False)
            End If

            ' **********************************************************************************************
            '
            If (IsNothing(Me.GSMInterface)) Then
                MessageBox.Show("Open a GSM Comm Connection before Proceeds", CMD_NAME)
                Me.m_CurrentConnectionStatus = t_CINTERFACE_CONNECTION_STATUS.GSM_FAILED
                Me.GSMInterface.ClosePort()
                Return (False)
            End If

            ' *********************************************************************************************
            '
            Me.m_CurrentConnectionStatus = t_CINTERFACE_CONNECTION_STATUS.GSM_CONNECTING

            ' **********************************************************************************************

            ' Verifico che il Modem GSM sia predisposto ed attivo
            If (Me.GSMInterface.SendATcmdWaitResponse("AT", ResponseString, CONST_TM_WAIT_BROADCAST_TIMEOUT_MS, False, "") = False) Then
                Me.m_CurrentConnectionStatus = t_CINTERFACE_CONNECTION_STATUS.GSM_FAILED
                Me.GSMInterface.ClosePort()
                MessageBox.Show("Cannot activate communication on (AT Command Error)", CMD_NAME)
                Return (False)
            End If

            'Disabilitare la modalità di debug
            If (Me.GSMInterface.SendATcmdWaitResponse("ATE0", ResponseString, CONST_TM_WAIT_BROADCAST_TIMEOUT_MS, False, "") = False) Then
                Me.m_CurrentConnectionStatus = t_CINTERFACE_CONNECTION_STATUS.GSM_FAILED
                Me.GSMInterface.ClosePort()
                MessageBox.Show("Cannot activate communication on (ATE0 Command Error)", CMD_NAME)
                Return (False)
            End If

            If (Me.GSMInterface.SendATcmdWaitResponse("AT", ResponseString, CONST_TM_WAIT_BROADCAST_TIMEOUT_MS, True, "OK") = False) Then
                Me.m_CurrentConnectionStatus = t_CINTERFACE_CONNECTION_STATUS.GSM_FAILED
                Me.GSMInterface.ClosePort()
                MessageBox.Show("Cannot activate communication on (ATE0 Command Error)", CMD_NAME)
                Return (False)
            End If

            ' The dial waits up to 60 seconds. On failure ATH is sent with a 2000 ms timeout to
            ' hang up before the port is closed; the result of ATH is ignored.
            If (Me.GSMInterface.SendATcmdWaitResponse("ATD" + Me.GSMPhoneNumber, ResponseString, 60000, False, "CONNECT  9600") = False) Then
                MessageBox.Show("Cannot activate communication on (ATD" + Me.GSMPhoneNumber + " Command Error)", CMD_NAME)
                Me.GSMInterface.SendATcmdWaitResponse("ATH", ResponseString, 2000, True, "OK")
                Me.m_CurrentConnectionStatus = t_CINTERFACE_CONNECTION_STATUS.GSM_FAILED
                Me.GSMInterface.ClosePort()
                Return (False)
            End If

            ' Even when the dial call returns True, success also requires "CONNECT" in the
            ' response text; a reply such as "NO CARRIER" takes the failure branch and closes the
            ' port.
            If (ResponseString.Contains("CONNECT") = True) Then
                TraceLogger.TraceLogMessage(DateTime.Now, Me.CommPortName, "GSM Data Connection Established", Color.White, True, Color.Blue, 0, False, Nothing)
                MessageBox.Show(ResponseString & " sulla porta " & Me.CommPortName & " !!)")
                Me.m_CurrentConnectionStatus = t_CINTERFACE_CONNECTION_STATUS.GSM_CONNECTED
                Return (True)
            Else
                TraceLogger.TraceLogMessage(DateTime.Now, Me.CommPortName, "GSM Data Connection FAILED!!", Color.White, True, Color.Blue, 0, False, Nothing)
                MessageBox.Show(ResponseString & " sulla porta " & Me.CommPortName & " !!)")
                Me.m_CurrentConnectionStatus = t_CINTERFACE_CONNECTION_STATUS.GSM_FAILED
                Me.GSMInterface.ClosePort()
                Return (False)
            End If

        Catch ex As Exception
            Cursor.Current = Cursors.Default
            TraceLogger.TraceException(ex, True)
            Me.m_CurrentConnectionStatus = t_CINTERFACE_CONNECTION_STATUS.GSM_FAILED
            Me.GSMInterface.ClosePort()
        End Try

        Return False

    End Function

    ' **************************************************************************************************************************

    Public Function OpenBITxxRMRS232Interface(ByRef BITxxRMInterface As CBITxxRMCommPort) As Boolean

        ' The port is ByRef so the open call can set the caller's field, typically
        ' Me.BITxxRMInterface. Only this helper passes the read timeout setting; the GSM and plain
        ' RS232 helpers do not. Any exception is shown with its full text and yields False.
        Dim boRet As Boolean
        Try

            ' *********************************************************************************************
            ' Cleared all previous logged 
            CLogManager.m_aMessageLog.Clear()

            ' *********************************************************************************************
            ' Open COM Interface ausing User Settings
            boRet = OpenBITxxRMRS232Connection(BITxxRMInterface, Me.CommPortName, Me.CommBaudRate, Me.CommParityBit, 8, Me.CommStopBit, Me.CommHandshake, Me.CommReadTimeout)
            Return (boRet)

        Catch ex As System.Exception
            Cursor.Current = Cursors.Default
            MessageBox.Show(ex.ToString, "internal error")
            Return (False)
        End Try

    End Function


    Public Function OpenGSMRS232Interface(ByRef GSMPort As CGSMCommPort) As Boolean

        ' Same pattern as the other open helpers: clears the shared log, opens the GSM port from
        ' the instance's Comm settings with 8 data bits, and returns the open result; exceptions
        ' show their full text and return False.
        Dim boRet As Boolean
        Try

            ' *********************************************************************************************
            ' Cleared all previous logged 
            CLogManager.m_aMessageLog.Clear()

            ' *********************************************************************************************
            ' Open COM Interface using User Settings
            boRet = OpenGSMConnection(GSMPort, Me.CommPortName, Me.CommBaudRate, Me.CommParityBit, 8, Me.CommStopBit, Me.CommHandshake)
            Return (boRet)

        Catch ex As System.Exception
            Cursor.Current = Cursors.Default
            MessageBox.Show(ex.ToString, "internal error")
            Return (False)
        End Try

    End Function


    ' **************************************************************************************************************************

    Public Function OpenRS232Interface(ByRef RS232Port As CRS232CommPort) As Boolean

        ' Opens the generic serial port through the ByRef parameter using the same Comm settings
        ' and fixed 8 data bits; exceptions are shown in a message box and return False rather
        ' than being traced.
        Dim boRet As Boolean
        Try

            ' *********************************************************************************************
            ' Cleared all previous logged 
            CLogManager.m_aMessageLog.Clear()

            ' *********************************************************************************************
            ' Open COM Interface using User Settings
            boRet = OpenRS232Connection(RS232Port, Me.CommPortName, Me.CommBaudRate, Me.CommParityBit, 8, Me.CommStopBit, Me.CommHandshake)
            Return (boRet)

        Catch ex As System.Exception
            Cursor.Current = Cursors.Default
            MessageBox.Show(ex.ToString, "internal error")
            Return (False)
        End Try

    End Function


    ' **************************************************************************************************************************

    Private Function RS232ConnectionOpen(Optional ByVal boVerbose As Boolean = True) As Boolean

        ' Opens the generic serial port without any device exchange; boVerbose = False suppresses
        ' both message boxes, for callers that handle failure silently. No connection status is
        ' changed here.
        Dim boRet As Boolean

        Try
            boRet = OpenRS232Interface(Me.RS232Interface)

            If (boRet = False) Then
                If (boVerbose = True) Then
                    MessageBox.Show("Impossible to open the RS232 Port")
                End If
                Return (False)
            End If

            If (IsNothing(Me.RS232Interface)) Then
                If (boVerbose = True) Then
                    MessageBox.Show("Open a connection before proceed")
                End If
                Return (False)
            End If

            Return (True)

        Catch ex As Exception
            Cursor.Current = Cursors.Default
            TraceLogger.TraceException(ex, True)
        End Try

        Return False

    End Function

    ' **************************************************************************************************************************


    Public Shared Sub CommPortEnumerateProducts(ByRef ComList As t_INTERFACE_PORT_LIST)

        ' Shared routine that fills ComList with one entry per serial port name reported by the
        ' framework. Descriptions come from the hardware and virtual WMI lists, and the interface
        ' type comes from the description text. ComList is replaced only at the end, so an
        ' exception leaves the caller's value unchanged after showing a message.
        Dim ComPortList() As String
        Dim ComPortDescr() As String

        Try

            ' esco se non ci sono porte presenti sul computer. se non mettessi l'if
            ' verrebbe generato un errore.
            If My.Computer.Ports.SerialPortNames.Count = 0 Then
                ' With no ports the caller still gets an empty, non-Nothing list, so it can
                ' iterate without a null check.
                ComList.PortList = New List(Of t_PORT_LIST_ENTRY)
                Exit Sub
            End If

            ' ridimensiono gli array per contenere tutte le porte
            ReDim ComPortList(My.Computer.Ports.SerialPortNames.Count - 1)
            ReDim ComPortDescr(My.Computer.Ports.SerialPortNames.Count - 1)

            ' assegno l'id della porta alla lista e una descrizione vuota (di default)
            Dim icont As Integer
            ' Every description starts empty, so a port found by neither WMI query keeps "" and is
            ' later typed RS232.
            For icont = 0 To My.Computer.Ports.SerialPortNames.Count - 1
                ComPortList(icont) = My.Computer.Ports.SerialPortNames.Item(icont)
                ComPortDescr(icont) = ""
            Next icont

            ' cerco le porte hardware e me le salvo in due array paralleli
            ' (uno per la descrizinoe, uno per la porta associata)
            Dim ComPortListHardware() As String
            Dim ComPortDescrHardware() As String

            ComPortListHardware = Nothing
            ComPortDescrHardware = Nothing

            EnumerateComPortHardware(ComPortListHardware, ComPortDescrHardware)

            ' faccio la stessa cosa con le porte virtuali
            Dim ComPortListVirtual() As String
            Dim ComPortDescrVirtual() As String

            ComPortListVirtual = Nothing
            ComPortDescrVirtual = Nothing

            EnumerateComPortVirtual(ComPortListVirtual, ComPortDescrVirtual)

            ' unisco le informazioni raccolte
            ' faccio giri immani, ma sono solo 24 porte, al massimo, e 100 virtuali!
            ' di contro è più chiaro.

            ' giro su tutte le porte totali
            If Not IsNothing(ComPortList) Then
                For iCont = 0 To ComPortList.Length - 1
                    ' prima controllo le porte hardware
                    If Not IsNothing(ComPortListHardware) Then
                        Dim iContHw As Integer
                        For iContHw = 0 To ComPortListHardware.Length - 1
                            If ComPortList(iCont) = ComPortListHardware(iContHw) Then
                                ComPortDescr(iCont) = ComPortDescrHardware(iContHw)
                            End If
                        Next iContHw
                    End If

                    ' poi controllo quelle virtuali
                    If Not IsNothing(ComPortListVirtual) Then
                        Dim iContVw As Integer
                        For iContVw = 0 To ComPortListVirtual.Length - 1
                            If ComPortList(iCont) = ComPortListVirtual(iContVw) Then
                                ComPortDescr(iCont) = ComPortDescrVirtual(iContVw)
                            End If
                        Next iContVw
                    End If

                Next iCont
            End If

            ' alla fine passo tutte le porte e le relative descrizione alla struttura chiamante.
            Dim aComPort As t_PORT_LIST_ENTRY
            Dim aComList As t_INTERFACE_PORT_LIST
            aComList = New t_INTERFACE_PORT_LIST()
            aComList.PortList = New List(Of t_PORT_LIST_ENTRY)

            ' The output entries follow the framework's port order, so ComPortList and
            ' ComPortDescr, built at that same size, index in step with it.
            For iCont = 0 To My.Computer.Ports.SerialPortNames.Count - 1
                aComPort.Number = ComPortList(iCont)
                aComPort.Description = ComPortDescr(iCont)
                ' Order matters here. A description with both "TorlaTra" and "WSL868" is typed
                ' WSL868 even if it also contains "GSM". "TorlaTra" plus "Link" is kept out of
                ' the GSM/RS232 choice. Any other port is RS232 unless "GSM" appears. All
                ' tests are case-sensitive.
                If (aComPort.Description.Contains("TorlaTra") And aComPort.Description.Contains("WSL868")) Then
                    aComPort.InterfaceType = t_INTERFACE_PORT.WSL868
                Else
                    If (aComPort.Description.Contains("TorlaTra") And aComPort.Description.Contains("Link")) Then
                    Else
                        If (aComPort.Description.Contains("GSM")) Then
                            aComPort.InterfaceType = t_INTERFACE_PORT.GSM
                        Else
                            aComPort.InterfaceType = t_INTERFACE_PORT.RS232
                        End If
                    End If
                End If
                aComList.PortList.Add(aComPort)
            Next iCont

            ComList = aComList

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    ' ***************************************************************************************************************************

    Private Shared Sub EnumerateComPortHardware(ByRef ComPortList() As String, ByRef ComPortDescr() As String)

        ' inizializzo i risultati che ritornerò alla funzione chiamante
        ' per evitare la doppia assegnazione

        ComPortList = Nothing
        ' Both outputs start as Nothing, so a failure before the arrays are sized leaves Nothing,
        ' which CommPortEnumerateProducts skips through its IsNothing checks.
        ComPortDescr = Nothing


        Try

            ' cerco tutte le schede pci che WINDOWS riconosce come seriali.
            ' capitano anche alcune periferiche di rete.
            ' non c'è modo di farne a meno, perchè non c'è il tipo modem (devo
            ' completare il controllo incrociandolo con le porte riconosciute dal
            ' sistema

            Dim query As String = "Select * from Win32_SerialPort"
            ' Win32_SerialPort returns serial devices Windows knows; DeviceID (for example "COM1")
            ' is matched against the framework's names, and Name becomes the description.
            Dim search As New Management.ManagementObjectSearcher(query)
            '
            Dim info As Management.ManagementObject
            Dim col As Management.ManagementObjectCollection = Nothing
            col = search.Get

            ' ridimensiono gli array per contenere tutte le porte
            ReDim ComPortList(col.Count - 1)
            ReDim ComPortDescr(col.Count - 1)

            ' assegno l'id della porta alla lista e la descrizione alla seconda lista (parallela)
            Dim i As Integer = 0
            For Each info In col

                ' Index i advances once per result, so the two arrays stay parallel: the same
                ' index holds a port and its description.
                ComPortList(i) = CStr(info.Properties("DeviceID").Value)
                ComPortDescr(i) = CStr(info.Properties("Name").Value)

                i = i + 1
            Next info
            col.Dispose()
            search.Dispose()

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    ' ***************************************************************************************************

    Private Shared Sub EnumerateComPortVirtual(ByRef ComPortList() As String, ByRef ComPortDescr() As String)

        ' inizializzo i risultati che ritornerò alla funzione chiamante

        ComPortList = Nothing
        ' Both outputs start as Nothing and grow only on a match, so a run with no matching device
        ' returns Nothing, which the caller skips.
        ComPortDescr = Nothing

        Try
            ' Cerco tutte le comm port che NON HANNO ERRORI (ConfigManagerErrorCode = 0)

            ' (questa query potrebbe essere alleggerita selezionando solo quelle che nel nome hanno la parola Save o FTDI)


            Dim query As String = "Select * from Win32_PnPEntity WHERE ConfigManagerErrorCode = 0"
            ' Only Plug and Play devices with no configuration error are read. A device is kept
            ' when its Name contains "COM" and one of two further vendor substrings; devices with
            ' a null Name are skipped.
            Dim search As New Management.ManagementObjectSearcher(query)
            Dim info As Management.ManagementObject
            Dim col As Management.ManagementObjectCollection = Nothing
            col = search.Get

            ' carico le porte COM  
            For Each info In col

                ' Questa query mi restituisce delle informazioni che per alcuni
                ' dispositivi sono nulle.
                If Not IsNothing(info.Properties("Name").Value) Then
                    ' Verifico che il Campo "Name" Contenga COM e 
                    ' che il Campo Nome Contenga "Save" oppure "FTDI"
                    If (CStr(info.Properties("Name").Value).Contains("COM") And (CStr(info.Properties("Name").Value).Contains("Save") Or (CStr(info.Properties("Name").Value).Contains("FTDI")))) Then

                        ' se non sono caricate le porte, allora carico il primo elemento
                        If IsNothing(ComPortList) Then
                            ' The first match creates one-element arrays; each later match grows
                            ' both arrays by one with ReDim Preserve, so the last index is always
                            ' the new slot.
                            ReDim Preserve ComPortList(0)
                            ReDim Preserve ComPortDescr(0)
                        Else
                            ' sono già caricate, faccio una copia e ne aggiungo un'altra
                            ReDim Preserve ComPortList(ComPortList.Length)
                            ReDim Preserve ComPortDescr(ComPortDescr.Length)
                        End If

                        Dim myName As String = CStr(info.Properties("Name").Value)

                        ' splitto la modalità DeviceID (COM1)
                        Dim myWordarray() As String = Split(myName, "(")
                        ' The port name is taken from the last parenthesised group. Example:
                        ' "Serial Port (COM7)" splits on "(" into "Serial Port " and "COM7)", then
                        ' on ")" giving "COM7". With "Adapter (v2) (COM8)" the last group still
                        ' yields "COM8".
                        If Not IsNothing(myWordarray) Then
                            If myWordarray.Length >= 1 Then
                                myName = myWordarray(myWordarray.Length - 1)
                                ' splitto la modalità Name (COM1) del secondo carattere che è la parentesi chiusa:
                                myWordarray = Split(myName, ")")
                                myName = myWordarray(0)
                            Else
                                myName = CStr(info.Properties("Name").Value)
                            End If
                        Else
                            myName = CStr(info.Properties("Name").Value)
                        End If

                        ' The short name becomes the port key and the full Name the description;
                        ' the index comes from ComPortList's length, which equals ComPortDescr's
                        ' because both grow together.
                        ComPortList(ComPortList.Length - 1) = myName
                        ComPortDescr(ComPortList.Length - 1) = CStr(info.Properties("Name").Value)

                    End If
                End If
            Next info
            col.Dispose()
            search.Dispose()

        Catch ex As Exception
            MessageBox.Show(ex.Message)
        End Try

    End Sub

    ' **************************************************************************************************************************************************

    Private Sub debug_lista_com()

        Dim query As String
        Dim search As Management.ManagementObjectSearcher
        Dim info As Management.ManagementObject
        '
        Dim col As Management.ManagementObjectCollection

        query = "Select * from Win32_PnPEntity WHERE ConfigManagerErrorCode = 0"
        search = New Management.ManagementObjectSearcher(query)
        col = search.Get

        Dim aCollOfDevice As New System.Collections.Specialized.StringCollection

        For Each info In col
            aCollOfDevice.Add(CStr(info.Properties("DeviceID").Value))
        Next info

        query = "Select * from Win32_PnPEntity WHERE ConfigManagerErrorCode = 0"
        search = New Management.ManagementObjectSearcher(query)
        col = search.Get
        Dim iCont As Integer = 0

        For Each info In col

            If (CStr(info.Properties("Name").Value).Contains("Save") And CStr(info.Properties("Name").Value).Contains("COM")) Then
            End If

        Next info

    End Sub

    ' *************************************************************************************************

    Private Function EnumeraPorte() As Integer

        ' Returns the number of Win32_USBHub instances WMI reports, or 0 when the query throws.
        Dim ReturnVal As Integer = 0

        Try

            Dim query As String

            query = "SELECT * FROM Win32_USBHub"

            Dim searcher As New System.Management.ManagementObjectSearcher(query)
            Dim collection As System.Management.ManagementObjectCollection = Nothing
            ' qui populo la connection
            collection = searcher.Get()

            For Each queryObj As System.Management.ManagementObject In collection
            Next

            ReturnVal = collection.Count

        Catch ex As Exception
            ReturnVal = 0
        End Try

        Return (ReturnVal)

    End Function

    ' *************************************************************************************************

    Public Sub onXbeeDeviceEvents(ByVal action As ObriNix.CXBEECommPort.t_XbeeEvents, ByVal command As ObriNix.CXBEECommPort.t_XbeeCommands, ByVal message As String)

        ' Dispatches on the event kind. Exceptions are logged in red and shown in a box. Modem
        ' status is only logged. Transmit status may complete a queued transmit request. Command
        ' responses are counted toward a queued AT command. Any other kind is logged as invalid.
        ' Each branch exits, so at most one branch runs per event.
        Try

            If (action = CXBEECommPort.t_XbeeEvents.Raised_Exception) Then
                Me.TraceLogger.TraceLogMessage(DateTime.Now, Me.XBEEInterface.serialPort.PortName(), " XbeeLib Internal Error: " & message, Color.Black, False, Color.Red, 4, False, Nothing)
                MessageBox.Show(message, " XbeeLib Internal Error")
                Exit Sub
            End If

            If (action = CXBEECommPort.t_XbeeEvents.API_Modem_Status) Then
                Me.TraceLogger.TraceLogMessage(DateTime.Now, Me.XBEEInterface.serialPort.PortName(), "XBEE API Modem_Status: " & message, Color.Black, False, Color.White, 4, False, Nothing)
                Exit Sub
            End If

            If (action = CXBEECommPort.t_XbeeEvents.API_TX64bit_Status) Then
                ' Manage Xbee Response Status
                If (message <> CXBEECommPort.t_API_TxStatus.Success.ToString()) Then
                    ' Do Log for TX failed
                    Me.TraceLogger.TraceLogMessage(DateTime.Now, Me.XBEEInterface.serialPort.PortName(), "XBEE TX STATUS failed: " & message, Color.Black, False, Color.Red, 4, False, Nothing)

                End If

                ' The request moves from TX64_QUEUED to TX64_DONE whether or not the transmit
                ' succeeded; other request states are left unchanged.
                If (Me.stInterfaceInfo.Request = e_INTERFACE_REQUEST.TX64_QUEUED) Then
                    Me.stInterfaceInfo.Request = e_INTERFACE_REQUEST.TX64_DONE
                End If
                Exit Sub
            End If

            ' ******************************************************************************
            '
            If (action = CXBEECommPort.t_XbeeEvents.Response_Ok Or action = CXBEECommPort.t_XbeeEvents.Response_Ok_NoData Or action = CXBEECommPort.t_XbeeEvents.Response_WithError Or action = CXBEECommPort.t_XbeeEvents.Response_Timeout) Then
                ' Are Expected un number of responses greter than 1
                If (Me.stInterfaceInfo.Request = e_INTERFACE_REQUEST.ATCOMMAND_QUEUED) Then
                    ' Errors and timeouts count as responses too. Example: with
                    ' ExpectedNumOfRxRequest = 3, the third response of any of the four kinds sets
                    ' ATCOMMAND_DONE. Responses arriving when no AT command is queued are not
                    ' counted.
                    Me.stInterfaceInfo.NumOfRxRequest = Me.stInterfaceInfo.NumOfRxRequest + 1
                    If (Me.stInterfaceInfo.NumOfRxRequest >= Me.stInterfaceInfo.ExpectedNumOfRxRequest) Then
                        Me.stInterfaceInfo.Request = e_INTERFACE_REQUEST.ATCOMMAND_DONE
                    End If
                End If

                ' Error responses are counted first and then reported in a message box naming the
                ' port and the command.
                If (action = CXBEECommPort.t_XbeeEvents.Response_WithError) Then
                    MessageBox.Show(Me.XBEEInterface.serialPort.PortName() & " - Command: " & command.ToString & " Failed", "Xbee Config Command Status")
                End If
            Else
                ' Do Log for TX failed
                Me.TraceLogger.TraceLogMessage(DateTime.Now, Me.XBEEInterface.serialPort.PortName(), "XBEE Reveived an invalid actions: " & message, Color.Black, False, Color.Red, 4, False, Nothing)

            End If

        Catch ex As Exception
            ' Exceptions raised while handling an event, for example while reading the port name
            ' for the log, are traced and not passed back to the module that raised the event.
            TraceLogger.TraceException(ex, True)
        End Try

    End Sub

#End Region

    ' ****************************************************************************

End Class
