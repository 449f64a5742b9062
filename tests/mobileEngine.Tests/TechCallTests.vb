''' <summary>
''' Checks that tech calls are stored in mb_Appointments against the user signed in on the device,
''' and that test signals are stored per device.
''' </summary>
Public Class TechCallTests
    <Fact>
    Public Sub TechCallsAreLoggedForTheSignedInUserOrUserZero()
        Dim m As New mobile
        Dim device As String = NewDevice()
        Dim idle As String = NewDevice()
        ' Only this device has a login row; the idle one is logged with user 0.
        Scalar("INSERT INTO mb_loginTable (deviceID, userID, status) VALUES (@p0, '42', 'Open')", device)

        Assert.Equal("Call logged successfully", m.logTechCall(device, "2024-05-01 10:30", "1 Main Rd", "PIR", 3, "faulty", "-26.1", "28.0", "BC1", "C9").message)
        Assert.True(m.logTechCall(idle, "2024-05-02 08:00", "2 Side St", "Siren", 4, "", "", "", "", "C7").booleanValue)

        Dim call1 As DataRow = Rows("SELECT * FROM mb_Appointments WHERE deviceID=@p0", device).Rows(0)
        ' A new call is saved with status 'new' and done 0, and the text date becomes apptDate.
        Assert.Equal({"42", "1 Main Rd", "PIR", "C9", "new", "0"}, {call1("userID").ToString, call1("address"), call1("faultType"), call1("custCode"), call1("status"), call1("done").ToString})
        Assert.Equal(New DateTime(2024, 5, 1, 10, 30, 0), call1("apptDate"))
        Assert.Equal(0, Scalar("SELECT userID FROM mb_Appointments WHERE deviceID=@p0", idle))
    End Sub

    <Fact>
    Public Sub TestSignalsAreStoredAndTheTesterEchoes()
        Dim m As New mobile
        Dim device As String = NewDevice()

        Assert.Equal("Successfully sent test data", m.sendTestData(device, 11, "TEST", 5, "OB1", "10:00", "Burglary", "3", "Kitchen", "info", "raw", "dec", "tx").message)
        ' Nothing in the last four fields is accepted; actualInfo then reads back empty, as the
        ' trailing space of the second expected row shows.
        Assert.True(m.sendTestData(device, 12, "TEST", 5, "OB2", "10:05", "Fire", "4", "Hall", Nothing, Nothing, Nothing, Nothing).booleanValue)

        Assert.Equal({"OB1 3 Kitchen info", "OB2 4 Hall "}, Rows("SELECT OBnumber, zone, zoneDesc, actualInfo FROM mb_testSignal WHERE deviceID=@p0 AND done=0 ORDER BY notifyID", device).Select().Select(Function(r) CStr(r(0) & " " & r(1) & " " & r(2) & " " & r(3))).ToArray())
        ' testNew echoes its one value after a fixed reply line.
        Assert.Equal("The tester value worked properly" & vbCrLf & "ping", m.insertValues("testNew", {"ping"}).message)
    End Sub
End Class
