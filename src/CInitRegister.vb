Imports SEUTILS

''' <summary>
''' Seeds first-run defaults.
''' </summary>
Public Class CInitRegister : Inherits CRegistry

    ''' <summary>
    ''' Writes a value only when the key is missing, so settings the user already saved are never
    ''' overwritten. This must run before code that reads these keys expecting a value.
    ''' </summary>
    Public Shared Sub InitRegisters()

        ' Each key is checked and seeded on its own, so when only some keys are missing, just
        ' those get defaults and the rest keep their stored values.
        If CRegistry.GetValue(CRegistry.ERegistry.COMM_PORT) Is Nothing Then
            CRegistry.SetValue(CRegistry.ERegistry.COMM_PORT, "COM1")
        End If

        If CRegistry.GetValue(CRegistry.ERegistry.SPEED) Is Nothing Then
            ' Defaults go in as text even for numbers such as 9600, so code that reads these keys
            ' works with strings.
            CRegistry.SetValue(CRegistry.ERegistry.SPEED, "9600")
        End If

        If CRegistry.GetValue(CRegistry.ERegistry.Parity) Is Nothing Then
            CRegistry.SetValue(CRegistry.ERegistry.Parity, "N")
        End If

        If CRegistry.GetValue(CRegistry.ERegistry.StopBit) Is Nothing Then
            CRegistry.SetValue(CRegistry.ERegistry.StopBit, "1")
        End If
        If CRegistry.GetValue(CRegistry.ERegistry.FlowControl) Is Nothing Then
            CRegistry.SetValue(CRegistry.ERegistry.FlowControl, "RequestToSend")
        End If
        If CRegistry.GetValue(CRegistry.ERegistry.EXCEL_MAP) Is Nothing Then
            ' Only a bare file name is stored, with no folder, so where the workbook is looked for
            ' depends on the code that reads this key.
            CRegistry.SetValue(CRegistry.ERegistry.EXCEL_MAP, "JUSTMemoryMapModel_FB_FullRegistration.xls")
        End If
        If CRegistry.GetValue(CRegistry.ERegistry.GPRS_IP_PORT_REMOTE_SERVER) Is Nothing Then
            CRegistry.SetValue(CRegistry.ERegistry.GPRS_IP_PORT_REMOTE_SERVER, "5")
        End If
        If CRegistry.GetValue(CRegistry.ERegistry.GPRS_GSM_TIMEOUT_RETRY) Is Nothing Then
            CRegistry.SetValue(CRegistry.ERegistry.GPRS_GSM_TIMEOUT_RETRY, "10")
        End If
        If CRegistry.GetValue(CRegistry.ERegistry.GPRS_IP_Server_Selection) Is Nothing Then
            ' Server selection and advanced configuration both start at "0", written like the
            ' other settings only when absent.
            CRegistry.SetValue(CRegistry.ERegistry.GPRS_IP_Server_Selection, "0")
        End If
        If CRegistry.GetValue(CRegistry.ERegistry.GPRS_ADVANCED_CONFIGURE) Is Nothing Then
            CRegistry.SetValue(CRegistry.ERegistry.GPRS_ADVANCED_CONFIGURE, "0")
        End If

    End Sub
End Class
