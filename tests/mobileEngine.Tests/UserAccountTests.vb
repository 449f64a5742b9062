''' <summary>
''' Checks user registration into mb_Users and the login-attempt limit read through the user's
''' client.
''' </summary>
Public Class UserAccountTests
    <Fact>
    Public Sub RegisteredUsersAreStoredWithEncryptedPasswordAndTakenNameGetsSuggestion()
        Dim m As New mobile
        Dim name1 As String = "ua" & Guid.NewGuid().ToString("N").Substring(0, 8) & "x"
        ' With name1 & '1' registered first, a clash on name1 must be met with the quoted
        ' suggestion name1 & '2'.
        Dim name2 As String = name1 & "1"

        Assert.True(m.registerUser(name1, "secret1", 1, 2, "Ann", "Smith", 1, 3, "ann@localhost").booleanValue)
        Assert.True(m.registerUser(name2, "secret2", 1, 2, "Bob", "Jones", 1, 3, Nothing).booleanValue)
        Dim taken As boolMessage = m.registerUser(name1, "other", 1, 2, "Ann", "Other", 1, 3, Nothing)

        Dim row As DataRow = Rows("SELECT * FROM mb_Users WHERE username=@p0", name1).Rows(0)
        ' The stored password must equal what encryptString gives for the same text, so the
        ' encryption is repeatable.
        Assert.Equal(New encryption().encryptString("secret1"), row("password"))
        Assert.True(CBool(row("enabled")))
        ' The refused duplicate adds no row.
        Assert.Equal(2, CInt(Scalar("SELECT COUNT(*) FROM mb_Users WHERE username=@p0 OR username=@p1", name1, name2)))
        Assert.False(taken.booleanValue)
        Assert.Contains("'" & name1 & "2'", taken.message)
    End Sub

    <Fact>
    Public Sub RegisterUserRefusesAnEmptyUsernameOrPassword()
        Dim m As New mobile
        ' Each empty field is refused with its own message.
        Assert.Equal("You must provide a valid username", m.registerUser("", "x", 1, 2, "A", "B", 1, 3, Nothing).message)
        Assert.Equal("You must provide a valid password", m.registerUser("someone", "", 1, 2, "A", "B", 1, 3, Nothing).message)
    End Sub

    <Fact>
    Public Sub LoginAttemptsComeFromTheUsersClient()
        Dim m As New mobile
        Dim client As Integer = New Random().Next(1000, 1000000)
        Dim name As String = "la" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Scalar("INSERT INTO mb_Clients (clientID, LsnConnString) VALUES (@p0, '')", client)
        ' The limit of 4 is set only on the new client, so the result shows getNoLoginAttempts
        ' reaches mb_MobileManagement through the user's clientID.
        Scalar("INSERT INTO mb_MobileManagement (clientID, NoOfLoginAttempts) VALUES (@p0, 4)", client)
        m.registerUser(name, "pw", client, 2, "A", "B", 1, 3, Nothing)
        Dim userID As String = CStr(Scalar("SELECT userID FROM mb_Users WHERE username=@p0", name))

        Assert.Equal(4, m.getNoLoginAttempts(userID))
        ' An unknown user ID gives 0.
        Assert.Equal(0, m.getNoLoginAttempts("-1"))
    End Sub
End Class
