Imports System.Threading

''' <summary>
''' The service run by mono-service, as the README starts it, with the configuration it ships with:
''' its timers poll the listener and the main database on the stand-in. Users in the listener
''' before the start are what the system-information sync copies at once.
''' </summary>
Public Class RunningService
    Implements IDisposable

    ''' <summary>
    ''' Started by the constructor and killed by Dispose, so the service process lives as long as
    ''' the fixture that xUnit shares across ServiceTests.
    ''' </summary>
    Private ReadOnly service As Process

    ''' <summary>
    ''' The SYNC1 insert has to come before Process.Start, so the user is already in ListenerUsers
    ''' when the service begins; StartCopiesTheListenerUsersToTheMainDatabase looks for it in the
    ''' main database afterwards.
    ''' </summary>
    Public Sub New()
        ListenerScalar("INSERT INTO ListenerUsers (userID, userPassword, userType, userGrade, ClientID) VALUES ('SYNC1', 'pw', 'officer', '2', 1)")
        Dim lockFile As String = Path.Combine(Path.GetTempPath(), "integrator-tests.lock")
        ' File.Delete does nothing when the file is absent, so a first run needs no check; on
        ' later runs it clears any lock file that a killed earlier service left behind.
        File.Delete(lockFile)
        ' The working directory is the test output folder, which holds the service's executable
        ' and its .exe.config, so the service starts on the configuration it ships with;
        ' UseShellExecute False makes Process.Start launch mono-service directly.
        service = Process.Start(New ProcessStartInfo("mono-service", "--debug -l:" & lockFile & " JALRONOAutoDespatchIntegrator.exe") With {
            .WorkingDirectory = AppDomain.CurrentDomain.BaseDirectory, .UseShellExecute = False})
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' WaitForExit after Kill makes sure the process has really ended before the fixture is
        ' considered disposed.
        service.Kill()
        service.WaitForExit()
    End Sub
End Class

''' <summary>
''' xUnit creates one RunningService for the whole class, so every test here talks to the same
''' running service; most tests keep their rows apart with fresh device IDs from NewDevice.
''' </summary>
Public Class ServiceTests
    Implements IClassFixture(Of RunningService)

    ''' <summary>Inserts a notification for client 1 as the listener does.</summary>
    Private Shared Sub Notify(ByVal type As String, ByVal device As String, ByVal OBNumber As String, ByVal detail As String)
        ' Callers pass only the inner elements and this wraps them in NOTIFYDETAIL; the values go
        ' in as @p0 to @p3 parameters, so the XML text needs no SQL quoting.
        ListenerScalar("INSERT INTO notify (ClientID, NotifyType, MobileDevice, OBNumber, Detail) VALUES (1, @p0, @p1, @p2, @p3)", type, device, OBNumber, "<NOTIFYDETAIL>" & detail & "</NOTIFYDETAIL>")
    End Sub

    ''' <summary>Polls until the query gives a value, as the timers take a few seconds.</summary>
    Private Shared Function WaitFor(ByVal query As Func(Of Object)) As Object
        ' Retries every 250 ms for up to 40 seconds; a null or DBNull result means the row is not
        ' there yet, and Nothing after the deadline makes the caller's assert fail.
        Dim deadline As Date = Now.AddSeconds(40)
        Do
            Dim value As Object = query()
            If value IsNot Nothing AndAlso Not IsDBNull(value) Then Return value
            Thread.Sleep(250)
        Loop While Now < deadline
        Return Nothing
    End Function

    ''' <summary>The next document the service wrote back to the listener that contains the text.</summary>
    Private Shared Function ListenerUpdate(ByVal text As String) As String
        ' The text is matched with LIKE between % signs, so it must be specific enough to pick one
        ' document, such as a whole OBNumber element; when several rows match, ExecuteScalar takes
        ' the first.
        Return WaitFor(Function() ListenerScalar("SELECT UpdateDoc FROM ListenerUpdates WHERE UpdateDoc LIKE @p0", "%" & text & "%"))
    End Function

    ''' <summary>A device of client 1 signed on with an open login.</summary>
    Private Shared Function SignedOn() As String
        ' Signs on as client 1, the same client that Notify writes into every notification.
        Dim device As String = NewDevice()
        SignOn(device, 1)
        Return device
    End Function

    <Fact>
    Public Sub StartReportsTheVersionWithTheListenerServerAndDatabase()
        ' AppInfo must be the machine name followed by the server and database of the listener
        ' connection string, as "name [server].[database]".
        Assert.NotNull(WaitFor(Function() ListenerScalar("SELECT AppVersion FROM AppVersions WHERE AppName = 'SIMULATELSNSERVICE' AND AppInfo = @p0", Environment.MachineName & " [127.0.0.1,14330].[Listener]")))
    End Sub

    ''' <summary>
    ''' Starts a second copy of the service as client 0, with Database moved to the end of the
    ''' connection string and the system-information sync switched off, and expects a new version
    ''' row from that copy.
    ''' </summary>
    <Fact>
    Public Sub StartReportsTheVersionWhenTheDatabaseComesLastInTheConnectionString()
        ' Waiting first for the fixture's own version row makes sure that row predates started, so
        ' the VersionDt check below can only be met by the copy.
        Assert.NotNull(WaitFor(Function() ListenerScalar("SELECT AppVersion FROM AppVersions WHERE AppName = 'SIMULATELSNSERVICE'")))
        Dim started As Date = Now
        ' A copy of the service for client 0, with no semicolon after the database
        Dim folder As String = Path.Combine(Path.GetTempPath(), "integrator-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        ' Every file of the test output is copied, executable and config included, so the copy
        ' runs from its own folder with its own lock file and does not clash with the fixture's
        ' instance.
        For Each name As String In Directory.GetFiles(AppDomain.CurrentDomain.BaseDirectory)
            File.Copy(name, Path.Combine(folder, Path.GetFileName(name)))
        Next
        Dim config As String = Path.Combine(folder, "JALRONOAutoDespatchIntegrator.exe.config")
        ' Each Replace must match the shipped config text exactly; if one does not match, that
        ' part of the config stays unchanged and the copy no longer tests that case.
        File.WriteAllText(config, File.ReadAllText(config).Replace("Database=Listener;User ID=sa;Password=standin;", "User ID=sa;Password=standin;Database=Listener").Replace("""clientID"" value=""1""", """clientID"" value=""0""").Replace("""getLsnSystemInformation"" value=""true""", """getLsnSystemInformation"" value=""false"""))
        Dim copy As Process = Process.Start(New ProcessStartInfo("mono-service", "--debug -l:" & Path.Combine(folder, "lock") & " JALRONOAutoDespatchIntegrator.exe") With {.WorkingDirectory = folder, .UseShellExecute = False})
        Try
            Assert.NotNull(WaitFor(Function() ListenerScalar("SELECT AppVersion FROM AppVersions WHERE AppName = 'SIMULATELSNSERVICE' AND VersionDt >= @p0", started)))
        Finally
            copy.Kill()
            copy.WaitForExit()
            Directory.Delete(folder, True)
        End Try
    End Sub

    <Fact>
    Public Sub StartCopiesTheListenerUsersToTheMainDatabase()
        ' SYNC1 was inserted by the RunningService constructor before the service started; WaitFor
        ' gives the service up to 40 seconds to copy it with its userType.
        Assert.Equal("officer", WaitFor(Function() Scalar("SELECT userType FROM mb_ClientUsers WHERE userID = 'SYNC1' AND clientID = 1")))
    End Sub

    <Fact>
    Public Sub DespatchBecomesAResponseWithItsProfileAndIsLoggedWhileAnOfficerOffDutyFails()
        ' Three despatches for client 1: a signed-on device that also has a profile row, a device
        ' that never signed on, and a signed-on device whose keyholder list is empty.
        Dim device As String = SignedOn()
        Dim offDuty As String = NewDevice()
        Dim noKeyholders As String = SignedOn()
        ' {0} and {1} are filled with the OB number and the device; the KEYHOLDERS content is
        ' XML-escaped once, so it travels as text inside the detail and holds two K entries, Jan
        ' and Mia.
        Dim detail As String = "<NotifyId>0</NotifyId><OBNumber>{0}</OBNumber><DeviceName>{1}</DeviceName><AlarmType>Burglary</AlarmType><Client>Sample Shop</Client><address>12 Sample Court</address><ResponseInst>Call a keyholder</ResponseInst><Directions>Left at the lights</Directions><Barcode>B1</Barcode><Latitude>-26.1</Latitude><Longitude>28.0</Longitude><password>secret</password><PasswordFalse1>a</PasswordFalse1><PasswordFalse2>b</PasswordFalse2><PasswordFalse3>c</PasswordFalse3><PasswordFalse4>d</PasswordFalse4><PasswordFalse5>e</PasswordFalse5><KEYHOLDERS>&lt;K&gt;&lt;NAME&gt;Jan&lt;/NAME&gt;&lt;/K&gt;&lt;K&gt;&lt;NAME&gt;Mia&lt;/NAME&gt;&lt;/K&gt;</KEYHOLDERS><showpassword>1</showpassword>"

        ListenerScalar("INSERT INTO UserProfile (OBNumber, MobileDevice, AGE, GENDER, PHOTO) VALUES (@p0, @p1, 34, 'F', 'iVBORw0KGgo=')", "OB-" & device, device)
        Notify("DESPATCH", device, "OB-" & device, String.Format(detail, "OB-" & device, device))
        Notify("DESPATCH", offDuty, "OB-" & offDuty, String.Format(detail, "OB-" & offDuty, offDuty))
        ' Removing both K entries leaves an empty KEYHOLDERS element, and this despatch must still
        ' be logged.
        Notify("DESPATCH", noKeyholders, "OB-" & noKeyholders, String.Format(detail, "OB-" & noKeyholders, noKeyholders).Replace("&lt;K&gt;&lt;NAME&gt;Jan&lt;/NAME&gt;&lt;/K&gt;&lt;K&gt;&lt;NAME&gt;Mia&lt;/NAME&gt;&lt;/K&gt;", ""))

        Assert.Contains("<Status>logged</Status>", ListenerUpdate("<OBNumber>OB-" & device & "</OBNumber>"))
        ' The keyholder names are stored in mb_Responses joined by a semicolon, in the order they
        ' were listed.
        Assert.Equal("Jan;Mia", Scalar("SELECT keyHolders FROM mb_Responses WHERE listenerID = @p0 AND deviceID = @p1", "OB-" & device, device))
        ' The device that never signed on must come back as failed, not as logged.
        Assert.Contains("<Status>failed</Status>", ListenerUpdate("<OBNumber>OB-" & offDuty & "</OBNumber>"))
        Assert.Contains("<Status>logged</Status>", ListenerUpdate("<OBNumber>OB-" & noKeyholders & "</OBNumber>"))
        ' The profile always goes through the web service, to the site that .ci/run serves
        Assert.Equal("34", WaitFor(Function() Scalar("SELECT Age FROM mb_UserProfile WHERE OBnumber = @p0 AND deviceID = @p1", "OB-" & device, device)))
    End Sub

    <Fact>
    Public Sub DespatchCancelReachesTheEngineAndIsLogged()
        Dim device As String = SignedOn()
        ' A transmitted response is seeded straight into mb_Responses, so the cancel notification
        ' has an open despatch to act on.
        Scalar("INSERT INTO mb_Responses (listenerID, deviceID, clientCode, userID, status, done, requestTime) VALUES (@p0, @p1, 1, 'CPTR6', 'transmitted', 0, getDate())", "OB-" & device, device)

        Notify("DESPCANCEL", device, "OB-" & device, String.Format("<NotifyId>0</NotifyId><OBNumber>OB-{0}</OBNumber><DeviceName>{0}</DeviceName>", device))

        Assert.Contains("<Status>logged</Status>", ListenerUpdate("<OBNumber>OB-" & device & "</OBNumber>"))
        ' Looking up by listenerID alone is enough, because the OB number contains this test's new
        ' device ID.
        Assert.Equal("cancelled", Scalar("SELECT status FROM mb_Responses WHERE listenerID = @p0", "OB-" & device))
    End Sub

    <Fact>
    Public Sub TechCallAndTestSignalReachTheEngine()
        Dim device As String = SignedOn()
        Scalar("UPDATE mb_loginTable SET userID = '42' WHERE deviceID = @p0", device)
        Notify("TECHCALL", device, "", String.Format("<notifyID>7</notifyID><jobLink>7001</jobLink><deviceName>{0}</deviceName><scheduleDate>2026-12-20 09:00</scheduleDate><Notes>Bring a ladder</Notes><address>3 Test Street</address><FaultType>Siren</FaultType><Latitude>-26.2</Latitude><Longitude>28.1</Longitude><Barcode>B7</Barcode><CustCode>C7</CustCode>", device))
        Notify("TECHTEST", device, "OB-T" & device, String.Format("<deviceName>{0}</deviceName><notifyID>8</notifyID><notifyType>TECHTEST</notifyType><jobLink>8001</jobLink><OBNumber>OB-T{0}</OBNumber><signalTime>2026-12-20 09:05</signalTime><alarmType>Test</alarmType><zone>3</zone><zoneDesc>Front door</zoneDesc><actualInfo>ok</actualInfo><decoder>D1</decoder><transmitter>T1</transmitter>", device))

        ' Both notifications carry the same device, so this returns whichever matching document is
        ' found first; the two table checks that follow confirm each notification separately.
        Assert.Contains("<Status>logged</Status>", ListenerUpdate("<MobileDevice>" & device & "</MobileDevice>"))
        ' Read without WaitFor, so the appointment row must already exist once the listener update
        ' has appeared; the test signal below is polled instead.
        Assert.Equal("Siren", Scalar("SELECT faultType FROM mb_Appointments WHERE deviceID = @p0 AND jobID = 7001", device))
        Assert.Equal("Front door", WaitFor(Function() Scalar("SELECT zoneDesc FROM mb_testSignal WHERE deviceID = @p0", device)))
    End Sub

    <Fact>
    Public Sub MessageBreakPanicStatusAndResetReachTheEngine()
        ' Five signed-on devices, one for each notification type, each seeded into the state its
        ' notification acts on: a requested break, a panic row and a login held in 'response'.
        Dim messaged As String = SignedOn(), onBreak As String = SignedOn(), panicked As String = SignedOn(), held As String = SignedOn(), reset As String = SignedOn()
        Scalar("INSERT INTO mb_Breaks (deviceID, userID, areaID, vehicleID, status, requestDate, done) VALUES (@p0, 'CPTR6', 'A1', 'V1', 'requested', getDate(), 1)", onBreak)
        Scalar("INSERT INTO mb_Panic (deviceID, userID, logDate, done) VALUES (@p0, 'CPTR6', getDate(), 1)", panicked)
        Scalar("UPDATE mb_loginTable SET status = 'response' WHERE deviceID = @p0", held)

        Notify("MESSAGING", messaged, "", "<MSG>Call the control room</MSG><ID>5</ID><USERCODE>CTRL</USERCODE>")
        Notify("BREAKREQ", onBreak, "", String.Format("<STATUS>allow</STATUS><msg>Lunch</msg><BREAKTIME>30</BREAKTIME><DeviceName>{0}</DeviceName>", onBreak))
        Notify("PANIC", panicked, "", String.Format("<DeviceName>{0}</DeviceName>", panicked))
        Notify("STATUS", held, "", String.Format("<STATUS>MAKEAVAILABLE</STATUS><deviceName>{0}</deviceName><areaCode>A1</areaCode><vehicleCode>V1</vehicleCode>", held))
        Notify("RESET", reset, "", "<AREACODE>A1</AREACODE>")

        ' Each query filters on the value it expects, so WaitFor keeps polling until the state has
        ' changed instead of returning the old row.
        Assert.Equal("Call the control room", WaitFor(Function() Scalar("SELECT message FROM mb_Messaging WHERE deviceID = @p0 AND destination = 2", messaged)))
        Assert.Equal("approved", WaitFor(Function() Scalar("SELECT status FROM mb_Breaks WHERE deviceID = @p0 AND status = 'approved'", onBreak)))
        Assert.Equal(2, WaitFor(Function() Scalar("SELECT done FROM mb_Panic WHERE deviceID = @p0 AND done = 2", panicked)))
        Assert.Equal("Open", WaitFor(Function() Scalar("SELECT status FROM mb_loginTable WHERE deviceID = @p0 AND status = 'Open'", held)))
        Assert.Equal("Closed", WaitFor(Function() Scalar("SELECT status FROM mb_loginTable WHERE deviceID = @p0 AND status = 'Closed'", reset)))
    End Sub

    <Fact>
    Public Sub UpdateAndPanicPollsWriteTheMainDatabaseEventsToTheListener()
        Dim device As String = SignedOn()
        ' SignedOn already opened a login for this device; this extra Open row carries userID
        ' CPTR7, which the history-log check below looks for.
        Scalar("INSERT INTO mb_loginTable (deviceID, userID, clientID, areaID, vehicleID, status, loginTime, done) VALUES (@p0, 'CPTR7', 1, 'A2', 'V2', 'Open', getDate(), 0)", device)
        Scalar("INSERT INTO mb_Panic (deviceID, userID, areaID, vehicleID, latitude, longitude, logDate, done) VALUES (@p0, 'CPTR7', 'A2', 'V2', '-26.3', '28.2', getDate(), 0)", device)
        ' The message contains & and <, so it must reach the listener escaped, or the LoadXml
        ' below fails and the text does not round-trip.
        Scalar("INSERT INTO mb_Messaging (fromUserID, vehicleID, deviceID, message, areaID, sendDate, done, destination, clientID) VALUES ('CPTR7', 'V2', @p0, 'Fish & chips <hot>', 'A2', getDate(), 0, 1, 1)", device)

        Assert.NotNull(WaitFor(Function() ListenerScalar("SELECT UpdateDoc FROM ListenerUpdates WHERE UpdateType = 'LOGIN' AND MobileDevice = @p0", device)))
        ' logger is on in the service's configuration, so the login is also in its history log, which
        ' the service rewrites for each event of the poll
        Assert.NotNull(WaitFor(Function() If(File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "historyLog.xml")).Contains("Log: login recorded by userID CPTR7"), "", Nothing)))
        Assert.Contains("<STATUS>new</STATUS>", WaitFor(Function() ListenerScalar("SELECT UpdateDoc FROM ListenerUpdates WHERE UpdateType = 'PANIC' AND MobileDevice = @p0", device)))
        Dim message As New Xml.XmlDocument
        message.LoadXml(WaitFor(Function() ListenerScalar("SELECT UpdateDoc FROM ListenerUpdates WHERE UpdateType = 'MESSAGING' AND MobileDevice = @p0", device)))
        Assert.Equal("Fish & chips <hot>", message.SelectSingleNode("//MSG").InnerText)
        ' A closed response, whose report the engine stored as a FEEDBACK document with & escaped
        Scalar("INSERT INTO mb_Responses (listenerID, deviceID, clientCode, userID, status, done, endTime, report) VALUES (@p0, @p0, 1, 'CPTR7', 'closed', 0, getDate(), '<FEEDBACK><ACCESS>1</ACCESS><COMMS>1</COMMS><KEYHOLDER>Jan</KEYHOLDER><PASSWORD>CORRECT</PASSWORD><REPORTTEXT>Gate &amp; door open</REPORTTEXT><REPORTCODE>0</REPORTCODE></FEEDBACK>')", device)
        Dim closed As New Xml.XmlDocument
        closed.LoadXml(ListenerUpdate("<MOBILEDEVICE>" & device & "</MOBILEDEVICE>"))
        Assert.Single(closed.SelectNodes("//FEEDBACK"))
        ' The &amp; stored in the report must reach the listener as a single &, and the report
        ' text upper-cased.
        Assert.Equal("GATE & DOOR OPEN", closed.SelectSingleNode("//REPORTTEXT").InnerText)
        ' A user with a job
        Dim patrol As String = SignedOn()
        ' scope_identity gives the new mb_Users key as an int, which is then written into the
        ' login's userID as a string.
        Dim user As Integer = CInt(Scalar("INSERT INTO mb_Users (username, jobID) VALUES ('patrol', 7007); SELECT CAST(scope_identity() AS int)"))
        Scalar("INSERT INTO mb_jobDefinition (jobID, jobName) VALUES (7007, 'Night patrol')")
        Scalar("INSERT INTO mb_loginTable (deviceID, userID, clientID, areaID, vehicleID, status, loginTime, done) VALUES (@p0, @p1, 1, 'A2', 'V2', 'Open', getDate(), 0)", patrol, CStr(user))
        ' The LOGIN document of this device must end with a pipe and the job name that
        ' mb_Users.jobID leads to in mb_jobDefinition.
        Assert.EndsWith("|Night patrol", WaitFor(Function() ListenerScalar("SELECT UpdateDoc FROM ListenerUpdates WHERE UpdateType = 'LOGIN' AND MobileDevice = @p0", patrol)))
    End Sub

    <Fact>
    Public Sub OwnUpdatePollReportsTheLatestLoginAndTheAreaOfAnOverdueBreak()
        Dim client As Integer = NewClient(), device As String = NewDevice()
        Scalar("INSERT INTO mb_deviceNumber (deviceID, clientID, status, userID, areaID, vehicleID, done) VALUES (@p0, @p1, 'Open', 'CPTR8', 'A3', 'V3', 0)", device, client)
        ' Two logins of the same device, a closed older one and an open newer one; the poll must
        ' report the later loginTime.
        Scalar("INSERT INTO mb_loginTable (deviceID, userID, clientID, areaID, vehicleID, status, loginTime, done) VALUES (@p0, 'CPTR8', @p1, 'A3', 'V3', 'Closed', '2026-01-01 08:00', 1)", device, client)
        Scalar("INSERT INTO mb_loginTable (deviceID, userID, clientID, areaID, vehicleID, status, loginTime, done) VALUES (@p0, 'CPTR8', @p1, 'A3', 'V3', 'Open', '2026-01-02 08:00', 0)", device, client)
        ' An approved break whose authorisedEnd has long passed must come back in the poll as a
        ' break item carrying area A3.
        Scalar("INSERT INTO mb_Breaks (deviceID, userID, areaID, vehicleID, status, authorisedEnd, done) VALUES (@p0, 'CPTR8', 'A3', 'V3', 'approved', '2026-01-02 09:00', 2)", device)
        ' The service's own poll of the main database, on the connection string that OnStart sets
        Dim service As New SimulateLsnService
        ' The service is created directly, so OnStart never runs; reflection writes the private
        ' mainDBConnString before getUpdateInformation is called.
        GetType(SimulateLsnService).GetField("mainDBConnString", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).SetValue(service, "Server=127.0.0.1,14330;Database=mobileEngine;User ID=sa;Password=standin;")

        Dim poll As communication() = service.getUpdateInformation(client, Nothing)

        ' Both sides are formatted with "dd MMM yyyy HH:mm:ss" in the current culture, so the
        ' comparison holds whatever month names the machine uses.
        Assert.Equal(New Date(2026, 1, 2, 8, 0, 0).ToString("dd MMM yyyy HH:mm:ss"), Assert.Single(Items(poll, "log", device, 1)).values(5))
        Assert.Equal("A3", Assert.Single(Items(poll, "break", device, 4)).values(2))
    End Sub
End Class
