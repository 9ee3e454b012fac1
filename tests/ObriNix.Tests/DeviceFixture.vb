' The drivers and the window share WinForms' one message loop under Mono: tests run one at a time.
<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Shared by the tests that talk to the serial device stand-ins: starts the cables and stand-ins once
''' (stubs/start-devices.sh) plus one cable with nothing at its far end (/dev/ttyS3), and stops the
''' stand-ins at the end. Test classes using it join the "Devices" collection, so they run one after
''' another. Needs the test run started with LD_PRELOAD=stubs/ptyserial.so (see README).
''' </summary>
Public Class DeviceFixture
    Implements IDisposable

    Public Const SilentPort As String = "/dev/ttyS3"
    ''' <summary>The channel the tests send TCs on: RS232, from node 65533 to 65534, 2 s timeout, one retry.</summary>
    Public Shared ReadOnly Rs232Channel As New CInterfaces.t_CHANNEL With {.Port = CInterfaces.t_INTERFACE_PORT.RS232,
        .Mode = CInterfaces.t_INTERFACE_MODE.MODE_TX, .SrcNodeId = 65533, .DestNodeId = 65534, .NextHopNodeId = 65534, .TimeoutMillisec = 2000, .NumOfRetry = 1}
    Public Shared ReadOnly Root As String = FindRoot()

    Public Sub New()
        Shell("stubs/start-devices.sh")
        Shell("stubs/cable.sh S3")
        ' Let the stand-ins (mono processes) open their ends before the first test.
        Threading.Thread.Sleep(2000)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Shell("stubs/start-devices.sh stop")
    End Sub

    Public Shared Sub Shell(command As String)
        Dim p = Process.Start(New ProcessStartInfo("bash", "-c """ & command & """") With {.WorkingDirectory = Root, .UseShellExecute = False})
        p.WaitForExit()
        If p.ExitCode <> 0 Then Throw New InvalidOperationException(command & " failed with " & p.ExitCode)
    End Sub

    Private Shared Function FindRoot() As String
        Dim dir = AppDomain.CurrentDomain.BaseDirectory
        Do Until IO.File.Exists(IO.Path.Combine(dir, "stubs", "start-devices.sh"))
            dir = IO.Path.GetDirectoryName(dir.TrimEnd("/"c))
        Loop
        Return dir
    End Function

    ''' <summary>
    ''' Sets up a CInterfaces as the window's Open button does (frmConnection tsbuttOpenConnection_Click)
    ''' and opens it; every message box shown meanwhile is closed and its caption added to boxes.
    ''' </summary>
    Public Shared Function OpenConnection(ci As CInterfaces, port As CInterfaces.t_INTERFACE_PORT, portName As String, baudRate As Integer,
                                          handshake As IO.Ports.Handshake, boxes As List(Of String), Optional phoneNumber As String = "") As Boolean
        ci.CurrentInterface = port
        ci.CurrentMode = CInterfaces.t_INTERFACE_MODE.MODE_TX
        ci.CommPortName = portName
        ci.CommBaudRate = baudRate
        ci.CommParityBit = IO.Ports.Parity.None
        ci.CommDataBits = 8
        ci.CommStopBit = IO.Ports.StopBits.One
        ci.CommHandshake = handshake
        ci.GSMPhoneNumber = phoneNumber
        ci.CommReadTimeout = 500
        Return ClosingMessageBoxes(Function() ci.OpenConnection(True, True), boxes)
    End Function

    ''' <summary>Runs job on this thread, closing each modal message box it shows (their captions and
    ''' texts go to boxes), since nobody is there to press OK.</summary>
    Public Shared Function ClosingMessageBoxes(Of T)(job As Func(Of T), boxes As List(Of String)) As T
        Dim closer As New Timer With {.Interval = 100}
        AddHandler closer.Tick,
            Sub()
                For Each f In Application.OpenForms.Cast(Of Form)().Where(Function(x) x.Modal).ToList()
                    Dim text = f.GetType().GetField("msgbox_text", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic)
                    boxes.Add(f.Text & ": " & If(text Is Nothing, "", CStr(text.GetValue(f))))
                    f.Close()
                Next
            End Sub
        closer.Start()
        Try
            Return job()
        Finally
            closer.Stop()
            closer.Dispose()
        End Try
    End Function
End Class

<CollectionDefinition("Devices")>
Public Class DeviceCollection
    Implements ICollectionFixture(Of DeviceFixture)
End Class
