Imports System.IO.Ports
Imports System.Reflection
Imports System.Threading

''' <summary>
''' Mono on Linux never raises SerialPort.DataReceived, the only way the drivers receive. Under Mono
''' a background thread polls the open port and raises the real event through Mono's internal
''' OnDataReceived whenever new bytes are waiting, so the drivers' handlers run unchanged.
''' </summary>
Public Module MonoSerial

    ''' <summary>
    ''' True on Mono, which also throws NotImplementedException on SerialPort.ReceivedBytesThreshold.
    ''' </summary>
    Public ReadOnly IsMono As Boolean = Type.GetType("Mono.Runtime") IsNot Nothing

    Public Sub WatchDataReceived(ByVal port As SerialPort)
        If Not IsMono Then Exit Sub
        Dim flags = BindingFlags.Instance Or BindingFlags.NonPublic
        Dim raise = GetType(SerialPort).GetMethod("OnDataReceived", flags, Nothing, New Type() {GetType(SerialDataReceivedEventArgs)}, Nothing)
        Dim args = Activator.CreateInstance(GetType(SerialDataReceivedEventArgs), flags, Nothing, New Object() {SerialData.Chars}, Nothing)
        ' One watcher per opening: it ends when that opening's stream is closed.
        Dim stream = port.BaseStream
        Dim watcher As New Thread(
            Sub()
                Try
                    While port.IsOpen AndAlso port.BaseStream Is stream
                        Dim iPending = port.BytesToRead
                        If iPending > 0 Then
                            Try
                                raise.Invoke(port, New Object() {args})
                            Catch ex As TargetInvocationException
                                ' A handler's own fault; the next bytes are raised as usual.
                            End Try
                            ' Bytes a handler leaves for later are raised again after a pause.
                            If port.BytesToRead = iPending Then Thread.Sleep(10)
                        Else
                            Thread.Sleep(5)
                        End If
                    End While
                Catch ex As Exception
                    ' The port was closed while it was polled.
                End Try
            End Sub) With {.IsBackground = True}
        watcher.Start()
    End Sub

End Module
