''' <summary>
''' Feeds getListenerSystemInformation an in-memory DataSet holding users and areas tables, then
''' reads mb_ClientUsers and mb_ClientVehicleAreas for a random client ID. The first sync shows the
''' mirror replacing rows the listener no longer has. The second shows what remains when a batch
''' contains a bad row.
''' </summary>
Public Class ListenerSyncTests
    ''' <summary>
    ''' Each user number becomes an enabled user 'officer' plus the number, of type patrol and grade
    ''' A; the areas table holds the same two vehicles, V1 and V2, on every call.
    ''' </summary>
    Private Shared Function Listener(ByVal userNos As String()) As DataSet
        Dim ds As New DataSet
        Dim users As DataTable = ds.Tables.Add("users")
        For Each c As String In {"userID", "userPassword", "userType", "userGrade", "UserNo", "Enabled"}
            users.Columns.Add(c)
        Next
        For Each no As String In userNos
            users.Rows.Add("officer" & no, "pw", "patrol", "A", no, "Y")
        Next
        Dim areas As DataTable = ds.Tables.Add("areas")
        For Each c As String In {"division", "subDivision", "mainArea", "subArea", "vehicleCode", "vehicleId", "RegNo"}
            areas.Columns.Add(c)
        Next
        areas.Rows.Add("North", "N1", "M1", "S1", "V1", "1", "CA 1")
        areas.Rows.Add("North", "N1", "M1", "S2", "V2", "2", "CA 2")
        Return ds
    End Function

    <Fact>
    Public Sub UsersAndVehicleAreasMirrorTheListenerAndABadRowStopsTheSync()
        Dim m As New mobile
        Dim clientID As Integer = New Random().Next(100000, 900000)
        ' The 'gone' user and 'OLD' area are missing from the listener data, so after the first
        ' sync only the listener's two users and two vehicles may remain.
        Scalar("INSERT INTO mb_ClientUsers (userID, clientID, Updated) VALUES ('gone', @p0, 'Y'); INSERT INTO mb_ClientVehicleAreas (vehicleCode, clientID, Updated) VALUES ('OLD', @p0, 'Y')", clientID)

        m.getListenerSystemInformation(Listener({"1", "2"}), clientID)

        Dim users As DataTable = Rows("SELECT userID, userNo, Updated FROM mb_ClientUsers WHERE clientID=@p0 ORDER BY userNo", clientID)
        Assert.Equal({"officer1 1 Y", "officer2 2 Y"}, users.Select().Select(Function(r) CStr(r(0) & " " & r(1) & " " & r(2))).ToArray())
        Assert.Equal({"V1 CA 1", "V2 CA 2"}, Rows("SELECT vehicleCode, RegNo FROM mb_ClientVehicleAreas WHERE clientID=@p0 ORDER BY vehicleId", clientID).Select().Select(Function(r) CStr(r(0) & " " & r(1))).ToArray())

        ' In this batch 'x' is the bad user number: officer3 is still expected, two users end up
        ' with Updated='N', and the vehicle areas stay at the two from the first sync.
        m.getListenerSystemInformation(Listener({"3", "x"}), clientID)
        Assert.Equal(1, Scalar("SELECT COUNT(*) FROM mb_ClientUsers WHERE clientID=@p0 AND userID='officer3'", clientID))
        Assert.Equal(2, Scalar("SELECT COUNT(*) FROM mb_ClientUsers WHERE clientID=@p0 AND Updated='N'", clientID))
        Assert.Equal(2, Scalar("SELECT COUNT(*) FROM mb_ClientVehicleAreas WHERE clientID=@p0", clientID))
    End Sub
End Class
