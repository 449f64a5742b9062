''' <summary>
''' Checks that sendCallMe and sendCallMeold each lodge one call-me for a signed-on device, that
''' both are reported once in the next getUpdate poll with status new and the officer, vehicle and
''' area, and that a device with no login gets a true reply but no mb_CallMe row.
''' </summary>
Public Class CallMeTests
    <Fact>
    Public Sub CallMeRequestsReachTheControlRoomOnce()
        Dim m As New mobile
        Dim device As String = NewDevice()
        Dim client As Integer = NewClient()
        SignOn(device, client)

        Assert.Equal("The Call Me request was successfully lodged", m.sendCallMe(device).message)
        Assert.True(m.sendCallMeold(device).booleanValue)

        Dim calls As communication() = Items(m.getUpdate(client, Nothing), "callMe", device, 1)
        Assert.Equal(2, calls.Length)
        Assert.All(calls, Sub(c) Assert.Equal({"new", "officer", "V1", "A1"}, {c.status, c.values(2), c.values(3), c.values(4)}))
        Assert.Empty(Items(m.getUpdate(client, Nothing), "callMe", device, 1))
    End Sub

    <Fact>
    Public Sub ADeviceThatIsNotLoggedInLodgesNoCallMe()
        Dim m As New mobile
        Dim device As String = NewDevice()

        Assert.True(m.sendCallMe(device).booleanValue)
        Assert.True(m.sendCallMeold(device).booleanValue)
        Assert.Equal(0, Scalar("SELECT COUNT(*) FROM mb_CallMe WHERE deviceID=@p0", device))
    End Sub
End Class
