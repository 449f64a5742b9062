''' <summary>
''' Exercises the despatch path of mobile against the database: a call is created with
''' logSimpleResponseCall or its FindU and newer forms, queued for the device, fetched with
''' getDeviceUpdate, answered with respondToCall, moved on by arrival and event logs, and closed by
''' fileResponseReport. Each step is checked in the reply message, in the rows of mb_Responses or
''' mb_ResponsesFindU, and in what getUpdate and mb_EventLog report to the control room. SeedReports
''' gives each test report IDs derived from its own client number.
''' </summary>
Public Class DespatchTests
    ''' <summary>
    ''' Builds the REPORT document the device files; code is a report ID from SeedReports or 0, and
    ''' text goes in unescaped, so a &amp; stays raw here and any escaping is up to the engine.
    ''' </summary>
    Private Shared Function Report(ByVal code As Integer, ByVal text As String, ByVal password As String) As String
        Return "<REPORT><REPORTCODE>" & code & "</REPORTCODE><REPORTTEXT>" & text & "</REPORTTEXT><PASSWORD>" & password & "</PASSWORD></REPORT>"
    End Function

    ''' <summary>The client's report lists: main 1, secondary 2 and panic 3.</summary>
    Private Shared Function SeedReports(ByVal client As Integer) As Integer
        ' IDs are client*10 plus 1 to 4; for client 57 that gives 571 to 574, so the lists of two
        ' different clients never overlap.
        Dim id As Integer = client * 10
        Scalar("INSERT INTO mb_Reports (reportID, reportCode, reportText, ClientID, reportCategory) VALUES (@p0, 'R01', 'All clear', @p1, 1)", id + 1, client)
        Scalar("INSERT INTO mb_Reports (reportID, reportCode, reportText, ClientID, reportCategory) VALUES (@p0, 'R02', 'Break in', @p1, 1)", id + 2, client)
        Scalar("INSERT INTO mb_Reports (reportID, reportCode, reportText, ClientID, reportCategory) VALUES (@p0, 'S01', 'Gate open', @p1, 2)", id + 3, client)
        Scalar("INSERT INTO mb_Reports (reportID, reportCode, reportText, ClientID, reportCategory) VALUES (@p0, 'P01', 'Officer safe', @p1, 3)", id + 4, client)
        Return id
    End Function

    Private Shared Function Despatch(ByVal m As mobile, ByVal client As Integer, ByVal ob As String, ByVal device As String) As boolMessage
        ' Fixed call details: pw1 is both the password and the first of two options, and the
        ' options and keyholders each appear joined with ; in the device message.
        Return m.logSimpleResponseCall(client, ob, device, "Burglary", "Acme Ltd", "1 Main Rd", "Back gate", "BC1", "-26.1", "28.0", "pw1", {"pw1", "pw2"}, {"Ann 011", "Bob 012"})
    End Function

    Private Shared Function Events(ByVal id As Integer, ByVal source As String) As String()
        ' Select() with no filter returns every row of the table, already ordered by eventID, so
        ' the event codes come back in the order they were logged.
        Return Rows("SELECT eventResult FROM mb_EventLog WHERE linkID=@p0 AND eventCode=@p1 ORDER BY eventID", CStr(id), source).Select().Select(Function(r) CStr(r(0))).ToArray()
    End Function

    <Fact>
    Public Sub ADespatchGoesFromTheControlRoomToTheDeviceAndBackToAFiledReport()
        Dim m As New mobile
        Dim device As String = NewDevice()
        Dim client As Integer = NewClient()
        Dim reports As Integer = SeedReports(client)
        SignOn(device, client)
        Dim ob As String = "OB-" & device

        Assert.Equal("The response call was posted successfully", Despatch(m, client, ob, device).message)
        Dim id As Integer = Scalar("SELECT responseID FROM mb_Responses WHERE deviceID=@p0", device)
        ' Posting a call puts the login into status response.
        Assert.Equal("response", Scalar("SELECT status FROM mb_loginTable WHERE deviceID=@p0", device))

        Dim msg As String = Assert.Single(m.getDeviceUpdate(device))
        ' With reports = 570, the content is the response ID, client, a CLIENT/ADDRESS line, the
        ' instruction, the options and keyholders joined with ;, the alarm type, then 571,All
        ' clear;572,Break in; as category 1, 573,Gate open; as category 2, the password pw1 and
        ' 574,Officer safe; as category 3.
        Assert.Equal("<msg><dvc>" & device & "</dvc><cmd>4</cmd><content>" & id & "|Acme Ltd|CLIENT: Acme Ltd; ADDRESS: 1 Main Rd|Back gate|pw1;pw2|Ann 011;Bob 012|Burglary|" &
                     (reports + 1) & ",All clear;" & (reports + 2) & ",Break in;|" & (reports + 3) & ",Gate open;|pw1|" & (reports + 4) & ",Officer safe;</content></msg>", msg)
        ' Once the message has been fetched, the response is transmitted.
        Assert.Equal("transmitted", Scalar("SELECT status FROM mb_Responses WHERE responseID=@p0", id))
        Assert.Equal(id, m.getResponseInfo(device).responseID)

        Assert.Equal("The response was accepted", m.respondToCall(id, device, "V1", "officer", "accept").message)
        Assert.Equal("accepted", Assert.Single(Items(m.getUpdate(client, Nothing), "response", id)).status)
        ' Each state change is reported once; a second poll has nothing for this response.
        Assert.Empty(Items(m.getUpdate(client, Nothing), "response", id))

        Assert.True(m.logArrival(id, "-26.11", "28.01").booleanValue)
        Dim arrived As communication = Assert.Single(Items(m.getUpdate(client, Nothing), "response", id))
        ' values(7) holds the latitude passed to logArrival.
        Assert.Equal({"arrived", "-26.11"}, {arrived.status, arrived.values(7)})

        ' The report gives reports+2, the ID of R02, together with the correct password pw1.
        Assert.Equal("The report was filed successfully", m.fileResponseReport(id, Report(reports + 2, "gate & fence checked", "pw1"), "BC1", "-26.1", "28.0", "1 Main Rd").message)
        Dim closed As communication = Assert.Single(Items(m.getUpdate(client, Nothing), "response", id))
        Assert.Equal("closed", closed.status)
        ' The stored report replaces the ID with code R02, the officer's text with the mb_Reports
        ' text Break in, and pw1 with CORRECT.
        Assert.Equal("<REPORT><REPORTCODE>R02</REPORTCODE><REPORTTEXT>Break in</REPORTTEXT><PASSWORD>CORRECT</PASSWORD></REPORT>", closed.values(10))
        Assert.Equal("Open", Scalar("SELECT status FROM mb_loginTable WHERE deviceID=@p0", device))
        ' Filing again on a closed response still answers true, but the stored report stays the
        ' same; only another PASC and CLS event is added, as the event list below shows.
        Assert.True(m.fileResponseReport(id, Report(0, "again", "pw1"), "", "1", "2", "").booleanValue)
        Assert.Equal(closed.values(10), Scalar("SELECT report FROM mb_Responses WHERE responseID=@p0", id))
        Assert.Equal({"TRAN", "PASC", "CLS", "PASC", "CLS"}, Events(id, "ADRES"))
        Assert.Equal({"closed", "closed"}, Events(id, "LSN"))
    End Sub

    <Fact>
    Public Sub ACancelledDespatchTellsTheDeviceAndTheControlRoom()
        Dim m As New mobile
        Dim device As String = NewDevice()
        Dim client As Integer = NewClient()
        SignOn(device, client)
        Dim ob As String = "OB-" & device
        Despatch(m, client, ob, device)
        Dim id As Integer = Scalar("SELECT responseID FROM mb_Responses WHERE deviceID=@p0", device)
        ' Fetching the queue now empties it, so only the cancel message is left to check below.
        m.getDeviceUpdate(device)

        ' An OB number that does not belong to this device is refused.
        Assert.Equal("The response call does not exist for this device", m.cancelDespatch(client, "OB-other", device).message)
        Assert.Equal("The response call was cancelled", m.cancelDespatch(client, ob, device).message)
        Assert.Equal("Open", Scalar("SELECT status FROM mb_loginTable WHERE deviceID=@p0", device))
        Assert.Equal({"<msg><dvc>" & device & "</dvc><cmd>5</cmd><content>" & id & "|cancelled</content></msg>"}, m.getDeviceUpdate(device))
        Assert.Equal("cancelled", Assert.Single(Items(m.getUpdate(client, Nothing), "response", id)).status)
        ' Once the queue has been read, getDeviceUpdate returns Nothing, not an empty array.
        Assert.Null(m.getDeviceUpdate(device))
    End Sub

    <Fact>
    Public Sub ADespatchNeedsAUnitOnDuty()
        Dim m As New mobile
        Dim device As String = NewDevice()
        ' SignOn is given status Login here instead of its default, and the despatch is then
        ' refused for lack of a unit on duty.
        SignOn(device, NewClient(), "Login")

        Dim refused As boolMessage = Despatch(m, 1, "OB-" & device, device)
        Assert.Equal({"False", "There are no units in this area that are on duty. Please re-allocate this call"}, {refused.booleanValue.ToString, refused.message})
        ' The FindU form refuses too, and neither form leaves a row behind.
        Assert.False(m.logSimpleResponseCallFindU(1, "OB", device, "a", "c", "ad", "s", "b", "1", "2", "p", {"p"}, {"k"}).booleanValue)
        Assert.Equal(0, Scalar("SELECT COUNT(*) FROM mb_Responses WHERE deviceID=@p0", device))
    End Sub

    <Fact>
    Public Sub TheNewerCreateFormsTakeTheClientFromTheLogin()
        Dim m As New mobile
        Dim device As String = NewDevice()
        Dim client As Integer = NewClient()
        SignOn(device, client)

        ' Each form is given client 0; the rows checked below carry the client of the device's
        ' login instead.
        Assert.True(m.logSimpleResponseCall_New(0, "OB-1", device, "a", "c", "ad", "s", "b", "1", "2", "p", {"p1", "p2"}, {"k1", "k2"}).booleanValue)
        Assert.True(m.logSimpleResponseCall_Password(0, "OB-2", device, "a", "c", "ad", "s", "b", "1", "2", "p", {"p1"}, {"k1"}, "yes").booleanValue)
        Assert.True(m.logSimpleResponseCall_NewFindU(0, "OB-3", device, "a", "c", "ad", "s", "b", "1", "2", "p", {"p1"}, {"k1"}).booleanValue)

        ' Each row becomes listenerID, the options joined with ;, and showPassword or empty when
        ' NULL: the _New form leaves it NULL and the _Password form stores yes.
        Assert.Equal({"OB-1 p1;p2 ", "OB-2 p1 yes"}, Rows("SELECT listenerID, passwordOptions, showPassword FROM mb_Responses WHERE deviceID=@p0 AND clientCode=@p1 ORDER BY responseID", device, client).Select().Select(Function(r) r(0) & " " & r(1) & " " & If(IsDBNull(r(2)), "", r(2))).ToArray())
        Assert.Equal(client, Scalar("SELECT clientCode FROM mb_ResponsesFindU WHERE deviceID=@p0 AND listenerID='OB-3'", device))
        ' Only the two mb_Responses calls are counted as cmd 4 messages; the FindU call goes out
        ' as cmd 13, as the FindU test shows.
        Assert.Equal(2, m.getDeviceUpdate_LatestVersion(device).Count(Function(s) s.Contains("<cmd>4</cmd>")))
        Assert.Equal(2, Scalar("SELECT COUNT(*) FROM mb_Responses WHERE deviceID=@p0 AND status='transmitted'", device))
        Assert.Equal(2, m.getUpdate_NewVersion(client, Nothing).Count(Function(c) c.status = "transmitted"))
        ' A second poll returns Nothing once the transmitted items have been reported.
        Assert.Null(m.getUpdate_NewVersion(client, Nothing))
    End Sub

    <Fact>
    Public Sub ADeclinedDespatchKeepsItsStatusWhenTheReportIsFiled()
        Dim m As New mobile
        Dim device As String = NewDevice()
        Dim client As Integer = NewClient()
        SeedReports(client)
        SignOn(device, client)
        Despatch(m, client, "OB-" & device, device)
        Dim id As Integer = Scalar("SELECT responseID FROM mb_Responses WHERE deviceID=@p0", device)

        ' The part of the user argument after the pipe is the decline reason, which the poll
        ' reports in values(10).
        Assert.Equal("The response was declined", m.respondToCall(id, device, "V1", "officer|Vehicle broken", "decline").message)
        Dim declined As communication = Assert.Single(Items(m.getUpdate(client, Nothing), "response", id))
        Assert.Equal("Vehicle broken", declined.values(10))
        Assert.NotNull(declined.values(6))
        Assert.Equal("Successfully recorded reason", m.fileReasonForDecline(id, "Flat tyre", "1", "2").message)
        ' fileReasonForDecline replaces the reason reported in values(10).
        Assert.Equal("Flat tyre", Assert.Single(Items(m.getUpdate(client, Nothing), "response", id)).values(10))

        ' With code 0 and a wrong password, the status stays declined and the stored report names
        ' S01, the entry whose text is Gate open, with PASSWORD INCORRECT.
        Assert.True(m.fileResponseReport(id, Report(0, "Gate open", "wrong"), "", "1", "2", "").booleanValue)
        Dim row As DataRow = Rows("SELECT status, report FROM mb_Responses WHERE responseID=@p0", id).Rows(0)
        Assert.Equal({"declined", "<REPORT><REPORTCODE>S01</REPORTCODE><REPORTTEXT>Gate open</REPORTTEXT><PASSWORD>INCORRECT</PASSWORD></REPORT>"}, {CStr(row(0)), CStr(row(1))})
        Assert.Equal({"PASI", "CLS"}, Events(id, "ADRES"))
        ' An unknown response ID gets intValue -1.
        Assert.Equal(-1, m.respondToCall(-7, device, "V1", "officer", "accept").intValue)
    End Sub

    <Fact>
    Public Sub EventsOnTheWayReachTheControlRoomOnce()
        Dim m As New mobile
        Dim device As String = NewDevice()
        Dim client As Integer = NewClient()
        SignOn(device, client)
        Despatch(m, client, "OB-" & device, device)
        Dim id As Integer = Scalar("SELECT responseID FROM mb_Responses WHERE deviceID=@p0", device)

        ' Each event logger has its own reply, and an unknown response ID is answered with not
        ' found.
        Assert.Equal("Out of area arrival logged successfully", m.logOutOfAreaArrival(id, "1", "2").message)
        Assert.Equal("Client address dispute logged successfully", m.logDisputeClientAddress(id, "1", "2").message)
        Assert.Equal("Officer not responding logged successfully", m.logOfficerNotRespondingException(id, "1", "2").message)
        Assert.Equal("Feedback logged successfully", m.logGPSEvent(id, "FeedbackOffsite", "1", "2").message)
        Assert.Equal("The response was not found", m.logOutOfAreaArrival(-3, "1", "2").message)
        Assert.Equal("The response was not found", m.logArrival(-3, "1", "2").message)

        Dim poll As communication() = m.getUpdate(client, Nothing)
        ' Once the transmitted item is dropped, the four events remain as statuses, in the order
        ' they were logged.
        Assert.Equal({"OutOfAreaArrival", "DisputeClientAddress", "OfficerNotResponding", "FeedbackOffsite"}, Items(poll, "response", id).Select(Function(c) c.status).Where(Function(s) s <> "transmitted").ToArray())
        Assert.Empty(Items(m.getUpdate(client, Nothing), "response", id))
    End Sub

    <Fact>
    Public Sub AFindUDespatchLocatesTheClientAndFollowsItsOwnTable()
        Dim m As New mobile
        Dim device As String = NewDevice()
        Dim client As Integer = NewClient()
        Dim reports As Integer = SeedReports(client)
        SignOn(device, client)
        Dim ob As String = "OB-" & device

        Assert.Equal("The responseFindU call was posted successfully", m.logSimpleResponseCallFindU(client, ob, device, "Person", "Jo", "2 Side St", "Blue car", "", "1", "2", "pw", {"pw"}, {"Kim", "Lee"}).message)
        Dim id As Integer = Scalar("SELECT responseID FROM mb_ResponsesFindU WHERE deviceID=@p0", device)
        Dim msg As String = Assert.Single(m.getDeviceUpdate(device))
        ' A FindU call goes to the device as cmd 13, with its content laid out like a plain
        ' despatch.
        Assert.StartsWith("<msg><dvc>" & device & "</dvc><cmd>13</cmd><content>" & id & "|Jo|CLIENT: Jo; ADDRESS: 2 Side St|Blue car|pw|Kim;Lee|Person|", msg)
        Assert.Contains((reports + 1) & ",All clear;", msg)
        ' getResponseInfo also finds a response in the FindU table.
        Assert.Equal(id, m.getResponseInfo(device).responseID)

        Assert.Equal("The response was accepted", m.respondToCallFindU(id, device, "V1", "officer", "accept").message)
        Assert.Equal("Arrival logged successfully", m.logArrivalFindU(id, "3", "4").message)
        Assert.Equal("Successfully recorded reason", m.fileReasonForDeclineFindU(id, "note", "3", "4").message)
        Assert.Equal("arrived", Assert.Single(Items(m.getUpdate(client, Nothing), "response", id)).status)

        ' The map is uploaded by device and OB number and read back by response ID as OB number,
        ' data and time; after these reads, its done flag is 1.
        Assert.True(m.uploadFindUMap(device, ob, New DateTime(2024, 5, 1, 10, 0, 0), "MAPDATA").booleanValue)
        Dim map As String() = m.getResourceFUMap(id)
        Assert.Equal({ob, "MAPDATA"}, map.Take(2).ToArray())
        ' The time comes back as a string, so it is parsed before the comparison.
        Assert.Equal(New DateTime(2024, 5, 1, 10, 0, 0), DateTime.Parse(map(2)))
        Assert.Equal(map(2), Assert.Single(m.getResourceFUMapRefresh(id)))
        Assert.Equal(1, Scalar("SELECT done FROM mb_resourceFileFUMap WHERE responseID=@p0", id))

        Assert.True(m.uploadUserProfiletoDB(device, ob, "30", "F", "1.7", "Brown", "Green", "Slim", "E", "N", "EN", "ABC123", "VW", "Hatch", "Red", "None", "None", "PIC").booleanValue)
        Dim profile As String() = m.getUserProfileInfo(id)
        ' The returned array follows the order of the upload arguments after device and OB number:
        ' index 0 is 30, index 9 is ABC123 and index 15 is PIC.
        Assert.Equal({"30", "ABC123", "PIC"}, {profile(0), profile(9), profile(15)})
        Assert.Equal(1, Scalar("SELECT done FROM mb_UserProfile WHERE responseID=@p0", id))

        Assert.True(m.fileResponseReport(id, Report(reports + 1, "Kim's gate & door", "pw"), "", "1", "2", "").booleanValue)
        Assert.Equal("closed", Scalar("SELECT status FROM mb_ResponsesFindU WHERE responseID=@p0", id))
        ' The apostrophe is stored as it is, while the & is stored escaped as &amp;.
        Assert.Equal("<REPORT><REPORTCODE>R01</REPORTCODE><REPORTTEXT>Kim's gate &amp; door</REPORTTEXT><PASSWORD>CORRECT</PASSWORD></REPORT>", Scalar("SELECT report FROM mb_ResponsesFindU WHERE responseID=@p0", id))
        Assert.Equal({"FMAPR", "FPASC", "FCLS"}, Events(id, "FURES"))
    End Sub

    <Fact>
    Public Sub AFindUMapOrProfileThatWasNeverUploadedIsNothing()
        Dim m As New mobile
        ' Response -9 was never uploaded, so the map is three Nothings, the refresh a single
        ' Nothing and each profile value Nothing.
        Assert.Equal(New String() {Nothing, Nothing, Nothing}, m.getResourceFUMap(-9))
        Assert.Null(Assert.Single(m.getResourceFUMapRefresh(-9)))
        Assert.All(m.getUserProfileInfo(-9), Sub(v) Assert.Null(v))
        ' Distinct is needed because every run logs these codes again under the same linkID -9.
        Assert.Equal({"FUMNA", "FCPNI"}, Events(-9, "FURES").Distinct().ToArray())
    End Sub

    <Fact>
    Public Sub EveryCancelFormCancelsOnlyAnOpenDespatchOfItsOwnTable()
        Dim m As New mobile
        Dim device As String = NewDevice()
        Dim client As Integer = NewClient()
        SignOn(device, client)
        ' The device holds one FindU call, OB-F, and one plain call, OB-N.
        m.logSimpleResponseCallFindU(client, "OB-F", device, "a", "c", "ad", "s", "b", "1", "2", "p", {"p"}, {"k"})
        Despatch(m, client, "OB-N", device)

        ' Each cancel form only finds a call in its own table: the FindU form refuses OB-N and the
        ' _New form refuses OB-F.
        Assert.False(m.cancelDespatchFindU(client, "OB-N", device).booleanValue)
        Assert.Equal("The response call was cancelled", m.cancelDespatchFindU(client, "OB-F", device).message)
        Assert.Equal("Response was not cancelled", m.cancelDespatch_New(client, "OB-F", device).message)
        Assert.Equal("Response cancelled successfully", m.cancelDespatch_New(client, "OB-N", device).message)
        ' The _NewFindU form still reports success for OB-F after the FindU form has cancelled it.
        Assert.Equal("ResponseFU cancelled successfully", m.cancelDespatch_NewFindU(client, "OB-F", device).message)
        Assert.Equal("ResponseFU was not cancelled", m.cancelDespatch_NewFindU(client, "OB-X", device).message)

        Assert.Equal(2, m.getDeviceUpdate(device).Count(Function(s) s.Contains("<cmd>5</cmd>")))
        Assert.Equal("cancelled", Scalar("SELECT status FROM mb_ResponsesFindU WHERE deviceID=@p0", device))
        Assert.Equal(2, Items(m.getUpdate(client, Nothing), "response", device, 2).Count(Function(c) c.status = "cancelled"))
        ' A device with no login gets this message, whatever the OB number.
        Assert.Equal("This unit is not available for cancelling", m.cancelDespatch(client, "OB-N", NewDevice()).message)
    End Sub

    <Fact>
    Public Sub ReportTextsAreListedByCategoryAndClient()
        Dim m As New mobile
        Dim client As Integer = NewClient()
        Dim reports As Integer = SeedReports(client)

        ' Category 1 for this client lists R01 and R02 as ID and text, in the order they were
        ' seeded.
        Assert.Equal({(reports + 1) & " All clear", (reports + 2) & " Break in"}, m.getReportText(1, client).Select(Function(r) r.intValue & " " & r.message).ToArray())
        ' A client with no reports gets Nothing, not an empty array.
        Assert.Null(m.getReportText(2, NewClient()))
    End Sub
End Class
