''' <summary>
''' Example caller of the wake-up telecommand dialog: opens a WSL868 dongle through CInterfaces,
''' presets the dialog from the dongle's network, shows it, and prints every property after OK.
''' Usage: WorTelecommandDialog.exe PORT   (PORT is the dongle's serial port, e.g. /dev/ttyUSB0)
''' </summary>
Module Program

    <STAThread()> _
    Sub Main(ByVal args() As String)

        Dim ci As New CInterfaces(False, False, "SAVE_ENERGY", False)
        Dim entry As New CInterfaces.t_PORT_LIST_ENTRY

        If args.Length = 0 Then
            Console.WriteLine("Usage: WorTelecommandDialog.exe PORT")
            Return
        End If
        entry.Number = args(0)
        entry.InterfaceType = CInterfaces.t_INTERFACE_PORT.WSL868
        If Not ci.Execute_OpenConnection(entry, False) Then
            Console.WriteLine("Cannot open the WSL868 dongle on " & entry.Number)
            Return
        End If

        Dim dlg As New frmConfigureWorTelecommand(ci, Nothing)
        dlg.BuildingPassword = "00000000"
        dlg.RadioPreampleDuration = 5500
        dlg.RadioNetworkAddress = CByte(ci.CurrentPanID And &HFF)
        dlg.RadioChannel = ci.CurrentChannel
        dlg.RadioBaseID = ci.SourceAddr
        dlg.TcDestinastionAddress = &HFFFF
        dlg.TcDeviceAddressStartOffset = 1
        dlg.TcDeviceAddressEndOffset = 10
        dlg.TcDelayBetweenDevices = 200

        If dlg.ShowDialog() = DialogResult.OK Then
            For Each p In GetType(frmConfigureWorTelecommand).GetProperties(Reflection.BindingFlags.Public Or Reflection.BindingFlags.Instance Or Reflection.BindingFlags.DeclaredOnly)
                Console.WriteLine(p.Name & " = " & Convert.ToString(p.GetValue(dlg, Nothing)))
            Next
        Else
            Console.WriteLine("Cancelled")
        End If

        ci.Execute_CloseConnection(True, False)

    End Sub

End Module
