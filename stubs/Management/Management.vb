' Stands in for the part of System.Management (WMI) the program uses to list serial ports; WMI is a
' Windows service and Mono's System.Management throws NotImplementedException. The answers come from
' the Linux machine's own serial devices in /sys/class/tty:
'   Select * from Win32_SerialPort                               one object per tty with a device behind
'       it: DeviceID = "/dev/<name>" (as SerialPort.GetPortNames gives it under Mono), Name = a USB
'       adapter's manufacturer and product (else "Communications Port", as Windows names a plain port)
'       and " (/dev/<name>)"
'   Select * from Win32_PnPEntity [WHERE <Property> = <value>]   the same devices (Name, DeviceID,
'       ConfigManagerErrorCode = 0), filtered by the WHERE clause
' A pty (the virtual cables) has no device behind it, so it gets no object. Any other class: empty.
Namespace System.Management

    Public Class ManagementObjectSearcher

        Private Const SYS_TTY As String = "/sys/class/tty"
        Private m_Query As String

        Public Sub New(ByVal queryString As String)
            m_Query = queryString
        End Sub

        ' Holds no handle: the answers are read from /sys when Get is called.
        Public Sub Dispose()
        End Sub

        Public Function [Get]() As ManagementObjectCollection
            Dim found As New List(Of ManagementObject)
            Dim m As Match = Regex.Match(m_Query, "^\s*select\s+\*\s+from\s+(\w+)(?:\s+where\s+(\w+)\s*=\s*'?([^']*?)'?\s*)?$", RegexOptions.IgnoreCase)
            If m.Success AndAlso Directory.Exists(SYS_TTY) Then
                Dim wmiClass As String = m.Groups(1).Value.ToLowerInvariant()
                If wmiClass = "win32_serialport" OrElse wmiClass = "win32_pnpentity" Then
                    For Each ttyDir As String In Directory.GetDirectories(SYS_TTY)
                        Dim device As ManagementObject = SerialDevice(ttyDir)
                        If device Is Nothing Then Continue For
                        If wmiClass = "win32_pnpentity" Then device.Properties("ConfigManagerErrorCode") = New PropertyData(0UI)
                        If m.Groups(2).Success AndAlso Not (device.Properties.ContainsKey(m.Groups(2).Value) AndAlso CStr(device.Properties(m.Groups(2).Value).Value) = m.Groups(3).Value) Then Continue For
                        found.Add(device)
                    Next
                End If
            End If
            Return New ManagementObjectCollection(found)
        End Function

        ' The serial port behind /sys/class/tty/<name>, or Nothing when there is no device behind it
        ' (virtual consoles, ptys) or the kernel found no UART there (8250 placeholders have type 0).
        Private Shared Function SerialDevice(ByVal ttyDir As String) As ManagementObject
            If Not Directory.Exists(Path.Combine(ttyDir, "device")) Then Return Nothing
            If ReadAttribute(ttyDir, "type") = "0" Then Return Nothing
            Dim devPath As String = "/dev/" & Path.GetFileName(ttyDir)
            ' A USB adapter names itself in the USB device above the tty: manufacturer and product.
            Dim description As String = ""
            Dim realDir As String = RealPath(Path.Combine(ttyDir, "device"))
            While realDir IsNot Nothing AndAlso realDir.StartsWith("/sys/devices/")
                If File.Exists(Path.Combine(realDir, "product")) Then
                    description = (ReadAttribute(realDir, "manufacturer") & " " & ReadAttribute(realDir, "product")).Trim()
                    Exit While
                End If
                realDir = Path.GetDirectoryName(realDir)
            End While
            If description = "" Then description = "Communications Port"
            Dim obj As New ManagementObject()
            obj.Properties("DeviceID") = New PropertyData(devPath)
            obj.Properties("Name") = New PropertyData(description & " (" & devPath & ")")
            Return obj
        End Function

        ' The device directory with the sysfs links resolved, so its parents are the devices above it.
        Private Shared Function RealPath(ByVal linkPath As String) As String
            Dim resolved As IntPtr = LibcRealPath(linkPath, IntPtr.Zero)
            If resolved = IntPtr.Zero Then Return Nothing
            Dim result As String = Runtime.InteropServices.Marshal.PtrToStringAnsi(resolved)
            LibcFree(resolved)
            Return result
        End Function

        <Runtime.InteropServices.DllImport("libc", EntryPoint:="realpath")>
        Private Shared Function LibcRealPath(ByVal path As String, ByVal resolved As IntPtr) As IntPtr
        End Function

        <Runtime.InteropServices.DllImport("libc", EntryPoint:="free")>
        Private Shared Sub LibcFree(ByVal ptr As IntPtr)
        End Sub

        Private Shared Function ReadAttribute(ByVal dir As String, ByVal name As String) As String
            Try
                Return File.ReadAllText(Path.Combine(dir, name)).Trim()
            Catch ex As Exception
                Return ""
            End Try
        End Function

    End Class

    Public Class ManagementObjectCollection
        Inherits ObjectModel.ReadOnlyCollection(Of ManagementObject)
        Public Sub New(ByVal objects As IList(Of ManagementObject))
            MyBase.New(objects)
        End Sub

        ' Holds no handle: the objects are plain values.
        Public Sub Dispose()
        End Sub
    End Class

    Public Class ManagementObject
        Public ReadOnly Property Properties As New Dictionary(Of String, PropertyData)(StringComparer.OrdinalIgnoreCase)
    End Class

    Public Class PropertyData
        Public ReadOnly Property Value As Object
        Public Sub New(ByVal value As Object)
            Me.Value = value
        End Sub
    End Class

End Namespace
