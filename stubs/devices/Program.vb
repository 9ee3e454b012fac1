' Stand-in devices: starts the device named by the first argument ("Wsl868", "Gsm", "Bitxxrm",
' "Rs232", "XBee") on the device end of a virtual cable (second argument, a pty path). Each device
' class has a Shared Sub Run(path As String, args() As String) that answers until the cable closes.
Module Program
    Sub Main(args() As String)
        Dim device = Type.GetType("Devices." & args(0) & "Device", True, True)
        device.GetMethod("Run").Invoke(Nothing, New Object() {args(1), args})
    End Sub
End Module
