''' <summary>
''' Covers the sign-on jobs a device runs through insertValues at the start of a shift: logging into
''' an area and vehicle, submitting the vehicle check, and the vehicle and area lookups in the
''' client's listener database. Helpers make a fresh client and a logged-in device and user so no
''' other test claims the rows, and the tests pass LoggedIn's {device, user, logID} into
''' insertValues' value arrays by position.
''' </summary>
Public Class ShiftStartTests
    Private Shared Function Code() As String
        ' Five hex characters of a new GUID, used as area and vehicle codes unlikely to clash with
        ' other runs.
        Return Guid.NewGuid().ToString("N").Substring(0, 5)
    End Function

    ''' <summary>A client of its own (so no other test's getUpdate takes its rows), with client 1's listener.</summary>
    Friend Shared Function NewClient() As Integer
        Dim client As Integer = New Random().Next(1000, 100000000)
        ' Copies client 1's listener connection string and sets language 1; if client 1 has no row
        ' the SELECT inserts nothing and the client is never created.
        Scalar("INSERT INTO mb_Clients (clientID, LsnConnString, languageID) SELECT @p0, LsnConnString, 1 FROM mb_Clients WHERE clientID=1", client)
        Return client
    End Function

    ''' <summary>Registers a device to the client and a listener user, and logs the user in on it: {device, user, logID}.</summary>
    Friend Shared Function LoggedIn(ByVal m As mobile, Optional ByVal client As Integer = 1) As String()
        Dim device As String = NewDevice()
        Dim user As String = "S" & Guid.NewGuid().ToString("N").Substring(0, 8)
        ' login_new_1 is called with the user and password just put in ListenerUsers, and its
        ' loginID becomes the third element, kept as a string.
        Scalar("INSERT INTO mb_deviceNumber (deviceID, clientID, status) VALUES (@p0, @p1, 'Closed')", device, client)
        ListenerScalar("INSERT INTO ListenerUsers (userID, userPassword, ClientID) VALUES (@p0, 'pw', @p1)", user, client)
        Return {device, user, CStr(m.login_new_1(user, "pw", device).loginID)}
    End Function

    <Fact>
    Public Sub OfficerSignsIntoAreaAndVehicleSubmitsTheCheckAndTheLoginIsReportedOnce()
        Dim m As New mobile
        Dim client As Integer = NewClient(), o As String() = LoggedIn(m, client)
        Dim area As String = Code(), vehicle As String = Code()
        ' Random activity IDs; the first doubles as the language string ID, so both checklist
        ' items get the value 'Good' through langID 1.
        Dim act As Integer = New Random().Next(100000, 1000000)
        Scalar("INSERT INTO mb_Activity (activityID, activityName) VALUES (@p0, 'Tyres')", act)
        Scalar("INSERT INTO mb_Activity (activityID, activityName) VALUES (@p0, 'Lights')", act + 1)
        Scalar("INSERT INTO mb_LanguageEntries (stringID, langID, value) VALUES (@p0, 1, 'Good')", act)
        Dim doc As Integer = CInt(Scalar("INSERT INTO mb_Documents (docData) VALUES ('aW1n'); SELECT CAST(scope_identity() AS int)"))

        Assert.True(m.insertValues("combinedLogin_New", {o(0), CStr(client), o(1), area, vehicle}).booleanValue)
        Assert.Equal("shiftChange", Scalar("SELECT status FROM mb_loginTable WHERE logID=@p0", CInt(o(2))))
        ' The last value lists items split by '|', each 'activityID,valueStringID,documentID';
        ' Tyres carries the document and Lights leaves it empty, so only Tyres gets an IMAGE
        ' element.
        Assert.True(m.insertValues("vehicleReport", {o(1), CStr(client), vehicle, o(0), act & "," & act & "," & doc & "|" & act + 1 & "," & act & ","}).booleanValue)

        Dim report As String = CStr(Scalar("SELECT vehicleReport FROM mb_vehicleReports WHERE deviceID=@p0", o(0)))
        Assert.Contains("<ITEMNAME>Tyres</ITEMNAME><VALUE>Good</VALUE><IMAGE>aW1n</IMAGE>", report)
        Assert.Contains("<ITEMNAME>Lights</ITEMNAME><VALUE>Good</VALUE></ITEM>", report)
        Assert.Equal("Open", Scalar("SELECT status FROM mb_loginTable WHERE logID=@p0", CInt(o(2))))
        ' The log entry carries {logID, device, area, user, vehicle} in its first five values.
        Dim first As communication = Assert.Single(m.getUpdate(client, Nothing), Function(c) c.category = "log")
        Assert.Equal("login", first.status)
        Assert.Equal({o(2), o(0), area, o(1), vehicle}, first.values.Take(5).ToArray())
        ' A second poll must not repeat the login; If covers getUpdate returning Nothing.
        Assert.DoesNotContain(If(m.getUpdate(client, Nothing), {}), Function(c) c.category = "log")
    End Sub

    <Fact>
    Public Sub CombinedLoginsTakeTheLoginRowAndRefuseAnAreaOrVehicleHeldByAnother()
        ' The three login jobs take the same value order {device, client, user, area, vehicle} and
        ' must give the same refusals.
        For Each job As String In {"combinedLogin", "combinedLogin_New", "TomTomLogin"}
            Dim m As New mobile
            Dim holder As String() = LoggedIn(m), other As String() = LoggedIn(m)
            Dim area As String = Code(), vehicle As String = Code()
            m.insertValues(job, {holder(0), "1", holder(1), area, vehicle})
            ' An empty checklist is enough to move the holder's login to Open.
            m.insertValues("vehicleReport", {holder(1), "1", vehicle, holder(0), ""})
            Assert.Equal("Open", Scalar("SELECT status FROM mb_loginTable WHERE logID=@p0", CInt(holder(2))))

            Dim areaTaken As boolMessage = m.insertValues(job, {other(0), "1", other(1), area, Code()})
            Dim vehicleTaken As boolMessage = m.insertValues(job, {other(0), "1", other(1), Code(), vehicle})
            ' A device with no login row gets the generic failure, whatever the area and vehicle.
            Dim noLogin As boolMessage = m.insertValues(job, {NewDevice(), "1", other(1), Code(), Code()})

            Assert.StartsWith("Another user is already logged into this area", areaTaken.message)
            Assert.StartsWith("Another user is already logged into this vehicle", vehicleTaken.message)
            Assert.Equal("Cannot log you into the system. Please try login again", noLogin.message)
            ' After all three refusals the other login is still at Login.
            Assert.Equal("Login", Scalar("SELECT status FROM mb_loginTable WHERE logID=@p0", CInt(other(2))))
        Next
    End Sub

    <Fact>
    Public Sub AreaAndVehicleAreRecordedOnTheLoginAndRefusedWhenTaken()
        Dim m As New mobile
        Dim holder As String() = LoggedIn(m), other As String() = LoggedIn(m)
        Dim area As String = Code(), vehicle As String = Code()

        ' recordArea and vehicleLogin order their fields differently from the combined jobs and
        ' from each other; logID comes last in both.
        Assert.True(m.insertValues("recordArea", {holder(0), area, holder(1), "1", holder(2)}).booleanValue)
        Assert.True(m.insertValues("vehicleLogin", {holder(1), holder(0), "1", vehicle, area, holder(2)}).booleanValue)
        Dim areaTaken As boolMessage = m.insertValues("recordArea", {other(0), area, other(1), "1", other(2)})
        Dim vehicleTaken As boolMessage = m.insertValues("vehicleLogin", {other(1), other(0), "1", vehicle, area, other(2)})

        Dim row As DataRow = Rows("SELECT * FROM mb_loginTable WHERE logID=@p0", CInt(holder(2))).Rows(0)
        Assert.Equal({area, vehicle, "Open"}, {row("areaID"), row("vehicleID"), row("status")})
        Assert.False(areaTaken.booleanValue)
        Assert.False(vehicleTaken.booleanValue)
        ' The refused vehicle is not written to the other login.
        Assert.Equal(DBNull.Value, Scalar("SELECT vehicleID FROM mb_loginTable WHERE logID=@p0", CInt(other(2))))
    End Sub

    <Fact>
    Public Sub RecordedActivitiesMakeOneVehicleCheckReport()
        Dim m As New mobile
        Dim device As String = NewDevice(), vehicle As String = Code()
        Scalar("INSERT INTO mb_deviceNumber (deviceID, clientID) VALUES (@p0, 1)", device)
        Dim act As Integer = New Random().Next(100000, 1000000)
        Scalar("INSERT INTO mb_Activity (activityID, activityName) VALUES (@p0, 'Fuel')", act)
        Scalar("INSERT INTO mb_LanguageEntries (stringID, langID, value) VALUES (@p0, 1, 'Full')", act)
        Dim doc As Integer = CInt(Scalar("INSERT INTO mb_Documents (docData) VALUES ('cGlj'); SELECT CAST(scope_identity() AS int)"))

        ' Values are {activityID, valueStringID, user, device, vehicle, documentID}; document 0
        ' gives an empty Image element.
        Assert.True(m.insertValues("recordActivity", {CStr(act), CStr(act), "U1", device, vehicle, CStr(doc)}).booleanValue)
        Assert.True(m.insertValues("recordActivity", {CStr(act), CStr(act), "U1", device, vehicle, "0"}).booleanValue)
        Assert.True(m.insertValues("vehicleCheckReport", {"U1", "1", vehicle, device}).booleanValue)
        ' The repeat report for the same vehicle stores an empty report yet still returns True,
        ' and both recorded activities end with done=1.
        Assert.True(m.insertValues("vehicleCheckReport", {"U1", "1", vehicle, device}).booleanValue)

        Dim reports As DataTable = Rows("SELECT vehicleReport FROM mb_vehicleReports WHERE deviceID=@p0 ORDER BY vehicleCheckID", device)
        Assert.Contains("<ItemName>Fuel</ItemName><Value>Full</Value><Image>cGlj</Image>", CStr(reports.Rows(0)(0)))
        Assert.Contains("<Value>Full</Value><Image></Image>", CStr(reports.Rows(0)(0)))
        Assert.Equal("", reports.Rows(1)(0))
        Assert.Equal(2, CInt(Scalar("SELECT COUNT(*) FROM mb_ActivityAudit WHERE deviceID=@p0 AND clientID=1 AND done=1", device)))
        Dim vehicle2 As String = Code()
        m.insertValues("recordActivity", {CStr(act), CStr(act), "U1", device, vehicle2, "0"})
        ' An empty value string ID on one of the two activities makes the whole report fail and
        ' leaves neither activity done.
        m.insertValues("recordActivity", {CStr(act), "", "U1", device, vehicle2, "0"})
        Assert.False(m.insertValues("vehicleCheckReport", {"U1", "1", vehicle2, device}).booleanValue)
        Assert.Equal(0, CInt(Scalar("SELECT COUNT(*) FROM mb_ActivityAudit WHERE vehicleID=@p0 AND done=1", vehicle2)))
    End Sub

    <Fact>
    Public Sub VehiclesAndAreasComeFromTheListenerOfTheDevicesClient()
        Dim m As New mobile
        Dim device As String = NewDevice(), area As String = Code(), category As String = Code()
        Dim c1 As String = Code(), c2 As String = Code()
        Scalar("INSERT INTO mb_deviceNumber (deviceID, clientID) VALUES (@p0, 1)", device)
        ListenerScalar("INSERT INTO Vehicle (VehicleCode, RegNo, mainArea) VALUES (@p0, @p1, @p2)", c1, "CA " & c1, area)
        ListenerScalar("INSERT INTO Vehicle (VehicleCode, RegNo, mainArea) VALUES (@p0, @p1, @p2)", c2, "CA " & c2, area)
        ListenerScalar("INSERT INTO Areas (AreaID, AreaName, ParentID, Category) VALUES ('A1', 'North', 'P', @p0)", category)
        ListenerScalar("INSERT INTO Areas (AreaID, AreaName, ParentID, Category) VALUES ('A2', 'South', 'P', @p0)", category)

        ' Both versions must return the listener's vehicles in that area, with the code in areaID
        ' and the registration in areaName.
        For Each found As Area() In {m.getVehicleRegistrations(device, area, Nothing), m.getVehicleRegistrations_New(device, area, Nothing)}
            Assert.Equal({c1, c2}, found.Select(Function(a) a.areaID).ToArray())
            Assert.Equal({"CA " & c1, "CA " & c2}, found.Select(Function(a) a.areaName).ToArray())
        Next
        ' A registration written without the stored space still finds the vehicle.
        Assert.Equal(c2, m.getVehicleID("CA" & c2, device))
        Assert.Null(m.getVehicleID("NO" & c2, device))
        Assert.Equal({"North", "South"}, m.getAreas(category, Nothing, "P", device).Select(Function(a) a.areaName).ToArray())
        ' A device with no mb_deviceNumber row still gets one Area back, with areaID Nothing.
        Assert.Null(m.getVehicleRegistrations(NewDevice(), area, Nothing)(0).areaID)
    End Sub
End Class
