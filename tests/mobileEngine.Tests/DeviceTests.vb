''' <summary>
''' Tests device registration and heartbeat polling against the database. notifyIPaddressChange
''' stores a device's client and version, which getClientID and mb_deviceNumber then report. A
''' heartbeat recorded over HTTP is expected from getUpdate exactly once each time its row is
''' pending.
''' </summary>
Public Class DeviceTests
    <Fact>
    Public Sub RegisteredDeviceGetsItsClientAndAnUnassignedOneIsRefused()
        Dim m As New mobile
        Dim device As String = NewDevice()
        Dim unassigned As String = NewDevice()

        ' The second argument packs address and version around '|' and the third is the client ID;
        ' the unassigned device gets an empty client, so getClientID must refuse it.
        Assert.True(m.notifyIPaddressChange(device, "127.0.0.1|3.5.02", "1").booleanValue)
        m.notifyIPaddressChange(unassigned, "127.0.0.1", "")

        Assert.Equal("1", m.getClientID(device).message)
        Assert.Equal("3.5.02", Scalar("SELECT version FROM mb_deviceNumber WHERE deviceID=@p0", device))
        Assert.False(m.getClientID(unassigned).booleanValue)
    End Sub

    <Fact>
    Public Sub HeartbeatIsPolledOnceAlsoWithoutAConnectionTime()
        Dim m As New mobile
        Dim device As String = NewDevice()
        Dim client As Integer = NewClient()
        SignOn(device, client)
        m.RecordHeartbeatHTTP(device, "-26.1", "28.0")
        Dim beat As communication = Assert.Single(Items(m.getUpdate(client, Nothing), "heartbeat", device, 1))
        Assert.Equal({"new", "-26.1", "28.0"}, {beat.status, beat.values(3), beat.values(4)})

        ' Clearing lastConn and done makes the heartbeat pending again: the next poll must return
        ' it with a null connection time in values(2), and the poll after that nothing.
        Scalar("UPDATE mb_tcpConnections SET lastConn=NULL, done=0 WHERE deviceID=@p0", device)
        Assert.Null(Assert.Single(Items(m.getUpdate(client, Nothing), "heartbeat", device, 1)).values(2))
        Assert.Empty(Items(m.getUpdate(client, Nothing), "heartbeat", device, 1))
    End Sub
End Class
