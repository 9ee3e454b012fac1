Imports Microsoft.Win32

Namespace Global.SEUTILS

    ''' <summary>
    ''' The program's settings, one registry value per ERegistry key under the current user's
    ''' Software\ObriNix key. Names that stand for the same setting share one value.
    ''' </summary>
    Public Class CRegistry

        Private Const REGISTRY_KEY As String = "Software\ObriNix"

        ''' <summary>
        ''' Each alias takes the number of the member it names, and the next plain member counts on
        ''' from there, so COMM_PORT and its aliases are 0, SPEED 1, Parity 2, StopBit 3 and
        ''' FlowControl 4; inserting or reordering members renumbers every later setting.
        ''' </summary>
        Public Enum ERegistry
            COMM_PORT
            COMM_ITF = COMM_PORT
            SERIAL_PORT = COMM_PORT
            CommPortName = COMM_PORT
            COM_DEFAULT_PORT = COMM_PORT
            SPEED
            COMM_BAUDRATE = SPEED
            cRegKeyValNameBAUD_RATE = SPEED
            CommBaudRate = SPEED
            COM_COMMBAUDRATE = SPEED
            Parity
            COMM_BIT_PARITY = Parity
            cRegKeyValNamePARITY_BIT = Parity
            CommParityBit = Parity
            COM_COMMPARITY = Parity
            StopBit
            COMM_BIT_STOP = StopBit
            cRegKeyValNameSTOP_BIT = StopBit
            CommStopBit = StopBit
            COM_COMMSTOPBIT = StopBit
            FlowControl
            COMM_HANDSHAKE = FlowControl
            cRegKeyValNameHANDSHAKE = FlowControl
            COMMHANDSHAKE = FlowControl
            ''' <summary>
            ''' EXCEL_MAP is 5 and each following member one more, up to CURRENT_PROTOCOL_MODE at
            ''' 13.
            ''' </summary>
            EXCEL_MAP
            GPRS_IP_PORT_REMOTE_SERVER
            GPRS_GSM_TIMEOUT_RETRY
            GPRS_IP_Server_Selection
            GPRS_ADVANCED_CONFIGURE
            CURRENTSESSION
            FORCEINTERFACETOUSE
            DEFAULT_COM_PORT
            CURRENT_PROTOCOL_MODE
        End Enum

        ''' <summary>
        ''' The stored text, or Nothing for a key never set.
        ''' </summary>
        Public Shared Function GetValue(ByVal eKey As ERegistry) As Object
            ' OpenSubKey opens read-only and gives Nothing when the key was never created, which
            ' happens before the first SetValue.
            Using key As RegistryKey = Registry.CurrentUser.OpenSubKey(REGISTRY_KEY)
                If IsNothing(key) Then Return Nothing
                ' The value name is the member's decimal number, so Parity and CommParityBit both
                ' read value "2".
                Return key.GetValue(CInt(eKey).ToString)
            End Using
        End Function

        Public Shared Sub SetValue(ByVal eKey As ERegistry, ByVal strValue As String)
            ' CreateSubKey opens the key for writing, creating it first when it is absent.
            Using key As RegistryKey = Registry.CurrentUser.CreateSubKey(REGISTRY_KEY)
                key.SetValue(CInt(eKey).ToString, strValue)
            End Using
        End Sub

    End Class

End Namespace
