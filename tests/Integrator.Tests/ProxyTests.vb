Imports JALRONO.AutoDespatch.Integrator

''' <summary>The integrator's own SOAP proxy against the site that .ci/run serves on 127.0.0.1:8081.</summary>
Public Class ProxyTests
    ''' <summary>
    ''' Registers a device through the generated proxy, then reads its client ID back; a device that
    ''' was never registered must get a false booleanValue.
    ''' </summary>
    <Fact>
    Public Sub ProxyRegistersADeviceAndReadsItsClientBackFromTheSite()
        Dim srv As New WebReference.Service With {.Url = "http://127.0.0.1:8081/mobile.asmx"}
        ' The GUID suffix makes the device new on every run, so an earlier registration cannot
        ' satisfy the lookup.
        Dim device As String = "PROXY-" & Guid.NewGuid().ToString("N")

        Assert.True(srv.notifyIPaddressChange(device, "127.0.0.1|3.5.02", "1").booleanValue)

        Dim reply As WebReference.boolMessage = srv.getClientID(device)
        Assert.True(reply.booleanValue)
        ' The client ID read back is the "1" passed at registration.
        Assert.Equal("1", reply.message)
        Assert.False(srv.getClientID("PROXY-unknown").booleanValue)
    End Sub
End Class
