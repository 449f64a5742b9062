''' <summary>
''' Follows one panic through the mobile class from raising to cancelling, checking the device
''' status, the mb_Panic row and what the control-room poll returns after each call. Each test signs
''' on a fresh device under its own client, so the poll's rows belong to that test alone.
''' </summary>
Public Class PanicTests
    <Fact>
    Public Sub PanicIsPolledOnceFollowedAndCancelledBackToTheDevice()
        Dim m As New mobile
        Dim device As String = NewDevice()
        Dim client As Integer = NewClient()
        SignOn(device, client)

        Dim sent As boolMessage = m.sendPanic("officer", device, "-26.1", "28.0", "V1", "1 Main Rd", "A1")
        Dim panicID As Integer = CInt(sent.message)
        Assert.True(sent.booleanValue)
        Assert.Equal("Panic", Scalar("SELECT status FROM mb_deviceNumber WHERE deviceID=@p0", device))
        Dim first As communication = Assert.Single(Items(m.getPanic(client, Nothing), "panic", panicID))
        ' Items matches the panic ID in values(0); the poll puts the latitude in values(4) and the
        ' device in values(7).
        Assert.Equal({"new", "-26.1", device}, {first.status, first.values(4), first.values(7)})
        ' A second poll with no change in between returns Nothing, so each change is handed out
        ' once.
        Assert.Null(m.getPanic(client, Nothing))

        Assert.Equal("Distress call logged successfully", m.updatePanic(panicID, "-26.2", "28.1").message)
        Assert.Equal("-26.2", Assert.Single(Items(m.getPanic(client, Nothing), "panic", panicID)).values(4))

        Assert.Equal("Cancelled successfully", m.cancelPanic(device).message)
        Assert.Equal("Open", Scalar("SELECT status FROM mb_deviceNumber WHERE deviceID=@p0", device))
        ' Cancelling queues a command 11 message carrying the panic ID for the device's next
        ' getDeviceUpdate.
        Assert.Contains("<msg><dvc>" & device & "</dvc><cmd>11</cmd><content>" & panicID & "</content></msg>", m.getDeviceUpdate(device))
        Assert.Equal("closed", Assert.Single(Items(m.getPanic(client, Nothing), "panic", panicID)).status)
        Assert.Equal(1, Scalar("SELECT done FROM mb_Panic WHERE panicID=@p0", panicID))
    End Sub

    <Fact>
    Public Sub ACancelledPanicRefusesUpdatesInBothForms()
        Dim m As New mobile
        Dim device As String = NewDevice()
        SignOn(device, NewClient())
        Dim panicID As Integer = CInt(m.sendPanic_New("officer", device, "1", "2", "V1", "here", "A1").message)
        Assert.Equal("Panic", Scalar("SELECT status FROM mb_deviceNumber WHERE deviceID=@p0", device))

        Assert.True(m.updatePanic_New(panicID, "3", "4").booleanValue)
        Assert.Equal("3", Scalar("SELECT latitude FROM mb_Panic WHERE panicID=@p0", panicID))

        Assert.True(m.cancelPanic_New(device).booleanValue)
        ' The _New cancel sets done to 2, not the 1 that cancelPanic leaves; after it, neither
        ' update form changes latitude or done.
        Assert.Equal(2, Scalar("SELECT done FROM mb_Panic WHERE panicID=@p0", panicID))
        Dim refused As boolMessage = m.updatePanic(panicID, "5", "6")
        Assert.Equal({"False", "Distress call already cancelled"}, {refused.booleanValue.ToString, refused.message})
        m.updatePanic_New(panicID, "7", "8")
        Assert.Equal({"3", "2"}, {CStr(Scalar("SELECT latitude FROM mb_Panic WHERE panicID=@p0", panicID)), CStr(Scalar("SELECT done FROM mb_Panic WHERE panicID=@p0", panicID))})
    End Sub

    <Fact>
    Public Sub UpdatingAPanicThatDoesNotExistChangesNothing()
        Dim m As New mobile
        Dim result As boolMessage = m.updatePanic(-5, "1", "2")
        Assert.False(result.booleanValue)
        ' An unknown ID gives False with no message, unlike the cancelled case, which explains
        ' itself.
        Assert.Null(result.message)
    End Sub
End Class
