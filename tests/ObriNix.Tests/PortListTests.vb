''' <summary>
''' The window's port list (CInterfaces.CommPortEnumerateProducts, filled through the WMI stand-in
''' stubs/Management) with the virtual cables DeviceFixture starts.
''' </summary>
<Collection("Devices")>
Public Class PortListTests

    <Fact>
    Public Sub PortList_ListsACableAsRS232_WithoutMessageBoxes()
        Dim list As New CInterfaces.t_INTERFACE_PORT_LIST
        Dim boxes As New List(Of String)
        DeviceFixture.ClosingMessageBoxes(Function()
                                              CInterfaces.CommPortEnumerateProducts(list)
                                              Return True
                                          End Function, boxes)
        Assert.Empty(boxes)
        Dim cable = list.PortList.Single(Function(p) p.Number = DeviceFixture.SilentPort)
        Assert.Equal(CInterfaces.t_INTERFACE_PORT.RS232, cable.InterfaceType)
        Assert.Equal("", cable.Description)
    End Sub

End Class
