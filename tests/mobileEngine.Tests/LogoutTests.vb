''' <summary>
''' Tests the ways a shift ends: logout, logOut_old, resetArea and the two resetDeviceStatus
''' variants, each checked through mb_loginTable and mb_deviceNumber. OnShift gives every officer a
''' client of their own and signs them into a random area and vehicle. It then drains getUpdate, so
''' later polls show only what the tested call produced.
''' </summary>
Public Class LogoutTests
    ''' <summary>An officer of a client of its own, signed into an area and a vehicle ('Open'), whose login getUpdate has taken: {device, user, logID, area, vehicle, client}.</summary>
    Private Shared Function OnShift(ByVal m As mobile) As String()
        Dim client As Integer = ShiftStartTests.NewClient()
        Dim o As String() = ShiftStartTests.LoggedIn(m, client)
        Dim area As String = Guid.NewGuid().ToString("N").Substring(0, 5), vehicle As String = Guid.NewGuid().ToString("N").Substring(0, 5)
        ' combinedLogin_New takes device, client, user, area, vehicle; vehicleReport takes user,
        ' client, vehicle, device and an empty last value.
        m.insertValues("combinedLogin_New", {o(0), CStr(client), o(1), area, vehicle})
        m.insertValues("vehicleReport", {o(1), CStr(client), vehicle, o(0), ""})
        ' This poll takes the sign-in's pending items, so afterwards exactly one 'log' item for
        ' the logout is expected.
        m.getUpdate(client, Nothing)
        Return {o(0), o(1), o(2), area, vehicle, CStr(client)}
    End Function

    Private Shared Function Login(ByVal logID As String) As DataRow
        Return Rows("SELECT * FROM mb_loginTable WHERE logID=@p0", CInt(logID)).Rows(0)
    End Function

    <Fact>
    Public Sub OfficerLogsOutAndTheLogoutIsReportedOnce()
        Dim m As New mobile
        Dim o As String() = OnShift(m)

        ' Arguments are user, device and vehicle; the login and the device row must both end
        ' Closed, and the logout time must be set.
        Assert.True(m.logout(o(1), o(0), o(4)).booleanValue)

        Assert.Equal("Closed", Login(o(2))("status"))
        Assert.NotEqual(DBNull.Value, Login(o(2))("logoutTime"))
        Assert.Equal("Closed", Scalar("SELECT status FROM mb_deviceNumber WHERE deviceID=@p0", o(0)))
        ' values(0) to values(4) of the logout item are logID, device, area, user and vehicle, a
        ' different order from OnShift's array.
        Dim item As communication = Assert.Single(m.getUpdate(CInt(o(5)), Nothing), Function(c) c.category = "log")
        Assert.Equal("logout", item.status)
        Assert.Equal({o(2), o(0), o(3), o(1), o(4)}, item.values.Take(5).ToArray())
        ' A second poll may return Nothing, so If substitutes an empty array before checking that
        ' the logout is not reported again.
        Assert.DoesNotContain(If(m.getUpdate(CInt(o(5)), Nothing), {}), Function(c) c.category = "log")
    End Sub

    <Fact>
    Public Sub OldLogoutClosesOnlyTheNewestLoginOfTheDevice()
        Dim m As New mobile
        ' The second shift is on another device and client; logOut_old must leave its login Open.
        Dim o As String() = OnShift(m), other As String() = OnShift(m)

        Assert.True(m.logOut_old(o(1), o(0), o(4)).booleanValue)

        Assert.Equal("Closed", Login(o(2))("status"))
        ' Unlike logout, the old path is expected to leave the closed login with done 0.
        Assert.Equal(0, CInt(Login(o(2))("done")))
        Assert.Equal("Closed", Scalar("SELECT status FROM mb_deviceNumber WHERE deviceID=@p0", o(0)))
        Assert.Equal("Open", Login(other(2))("status"))
    End Sub

    <Fact>
    Public Sub ResetAreaSignsTheGivenDeviceOutOfTheGivenAreaOnly()
        Dim m As New mobile
        Dim o As String() = OnShift(m)

        ' A wrong area with the right device, and the right area with the client ID in place of a
        ' device, must both leave the login Open.
        m.resetArea("other", o(0))
        m.resetArea(o(3), o(5))
        Assert.Equal("Open", Login(o(2))("status"))
        Assert.True(m.resetArea(o(3), o(0)).booleanValue)

        Assert.Equal("Closed", Login(o(2))("status"))
        Assert.Equal(0, CInt(Login(o(2))("done")))
        Assert.Equal("Closed", Scalar("SELECT status FROM mb_deviceNumber WHERE deviceID=@p0", o(0)))
        ' A successful reset also clears the device's areaID to NULL.
        Assert.Equal(DBNull.Value, Scalar("SELECT areaID FROM mb_deviceNumber WHERE deviceID=@p0", o(0)))
    End Sub

    <Fact>
    Public Sub DeviceStatusIsResetOnlyWhileSignedIn()
        Dim m As New mobile
        Dim o As String() = OnShift(m), o2 As String() = OnShift(m)
        Dim loggedOut As String = NewDevice()
        ' This device's only login has status 'Login', not 'Open', so both reset variants refuse
        ' it, each with its own message; an unknown device gets the older variant's message.
        Scalar("INSERT INTO mb_loginTable (deviceID, userID, clientID, areaID, vehicleID, status, loginTime) VALUES (@p0, 'U', 1, 'A', 'V', 'Login', getDate())", loggedOut)

        ' The status argument is written to the login as given, for example 'On Break' or
        ' 'response'.
        Assert.Equal("Status changed successfully", m.resetDeviceStatus(o(0), 1, "On Break", o(3), o(4)).message)
        Assert.Equal("The device was reset successfully", m.resetDeviceStatus_New(o2(0), 1, "response", o2(3), o2(4)).message)
        Assert.Equal("This user is currently logged out", m.resetDeviceStatus(loggedOut, 1, "Open", "A", "V").message)
        Assert.Equal("The device is not currently logged in", m.resetDeviceStatus_New(loggedOut, 1, "Open", "A", "V").message)
        Assert.Equal("This user is currently logged out", m.resetDeviceStatus(NewDevice(), 1, "Open", "A", "V").message)

        Assert.Equal("On Break", Login(o(2))("status"))
        Assert.Equal("response", Login(o2(2))("status"))
        Assert.Equal("Login", Scalar("SELECT status FROM mb_loginTable WHERE deviceID=@p0", loggedOut))
    End Sub
End Class
