Public Class DeviceTests
    <Fact>
    Public Sub RegisteredDeviceGetsItsClientAndAnUnassignedOneIsRefused()
        Dim m As New mobile
        Dim device As String = NewDevice()
        Dim unassigned As String = NewDevice()

        Assert.True(m.notifyIPaddressChange(device, "127.0.0.1|3.5.02", "1").booleanValue)
        m.notifyIPaddressChange(unassigned, "127.0.0.1", "")

        Assert.Equal("1", m.getClientID(device).message)
        Assert.Equal("3.5.02", Scalar("SELECT version FROM mb_deviceNumber WHERE deviceID=@p0", device))
        Assert.False(m.getClientID(unassigned).booleanValue)
    End Sub
End Class
