''' <summary>
''' Covers login_new_1 and password verification for officers created in the listener's
''' ListenerUsers table, each with a device registered to client 1. A successful login returns the
''' user's client, type and grade and writes an mb_loginTable row with status 'Login' under the
''' returned loginID. Wrong password, unknown user and unregistered device are each refused with
''' their own message. Verifying the right password also advances the device's panic.
''' </summary>
Public Class LoginTests
    ''' <summary>A device registered to client 1 and a listener user of that client.</summary>
    Private Shared Function NewOfficer(ByVal password As String) As String()
        Dim device As String = NewDevice()
        Dim user As String = "L" & Guid.NewGuid().ToString("N").Substring(0, 8)
        ' Registration means an mb_deviceNumber row for client 1; the 'Closed' status does not
        ' stop a login.
        Scalar("INSERT INTO mb_deviceNumber (deviceID, clientID, status) VALUES (@p0, 1, 'Closed')", device)
        ' The officer's password, type and grade live in the listener database, and the login
        ' result is expected to echo them.
        ListenerScalar("INSERT INTO ListenerUsers (userID, userPassword, userType, userGrade, ClientID) VALUES (@p0, @p1, 'RO', 'A', 1)", user, password)
        Return {device, user}
    End Function

    <Fact>
    Public Sub OfficerLogsInOnARegisteredDevice()
        Dim m As New mobile
        Dim o As String() = NewOfficer("1234")

        ' Arguments are user, password, device: the reverse of the array order NewOfficer returns.
        Dim result As loginItem = m.login_new_1(o(1), "1234", o(0))

        Assert.True(result.successfulLogin)
        Assert.Equal(1, result.clientID)
        Assert.Equal("RO", result.userType)
        Assert.Equal("A", result.userGrade)
        Dim row As DataRow = Rows("SELECT * FROM mb_loginTable WHERE logID=@p0", result.loginID).Rows(0)
        Assert.Equal(o(0), row("deviceID"))
        Assert.Equal(o(1), row("userID"))
        Assert.Equal("Login", row("status"))
    End Sub

    <Fact>
    Public Sub LoginIsRefusedForWrongPasswordUnknownUserAndUnregisteredDevice()
        Dim m As New mobile
        Dim o As String() = NewOfficer("1234")

        Dim wrongPassword As loginItem = m.login_new_1(o(1), "9999", o(0))
        Dim unknownUser As loginItem = m.login_new_1("nobody" & o(1), "1234", o(0))
        ' The right credentials on a fresh device with no mb_deviceNumber row must still be
        ' refused.
        Dim unregistered As loginItem = m.login_new_1(o(1), "1234", NewDevice())

        Assert.False(wrongPassword.successfulLogin)
        Assert.Equal("You have given an incorrect password. Please try login again", wrongPassword.loginMessage)
        Assert.Equal("You have provided an invalid username. Please try again", unknownUser.loginMessage)
        Assert.False(unregistered.successfulLogin)
        Assert.StartsWith("Your device was not successfully registered", unregistered.loginMessage)
        ' The two refusals on the officer's own device must leave no login row.
        Assert.Equal(0, CInt(Scalar("SELECT COUNT(*) FROM mb_loginTable WHERE deviceID=@p0", o(0))))
    End Sub

    <Fact>
    Public Sub PasswordIsVerifiedAndCancelsThePanic()
        Dim m As New mobile
        Dim o As String() = NewOfficer("4321")
        ' A panic with done=1 is seeded so the test can see whether verification changes it.
        Scalar("INSERT INTO mb_Panic (deviceID, userID, logDate, done) VALUES (@p0, @p1, getDate(), 1)", o(0), o(1))

        ' verifyPassword takes user, password, device and "0"; a wrong password gives -6 and
        ' leaves done at 1, the right one gives 0 and moves done to 2.
        Dim wrong As intMessage = m.retrieveIntMsgs("verifyPassword", {o(1), "0000", o(0), "0"})(0)
        Assert.Equal(1, CInt(Scalar("SELECT done FROM mb_Panic WHERE deviceID=@p0", o(0))))
        Dim right As intMessage = m.retrieveIntMsgs("verifyPassword", {o(1), "4321", o(0), "0"})(0)

        Assert.Equal(-6, wrong.intValue)
        Assert.Equal(0, right.intValue)
        Assert.Equal(2, CInt(Scalar("SELECT done FROM mb_Panic WHERE deviceID=@p0", o(0))))
    End Sub
End Class
