''' <summary>
''' Drives breaks through mobile: requestBreak through retrieveIntMsgs, approval or denial through
''' administerBreak and administerBreak_Old, the device message from getDeviceUpdate and the
''' control-room view from getUpdate. The tests check the status strings in mb_loginTable and
''' mb_deviceNumber, the reply text of each form, and the errors returned when no break was
''' requested.
''' </summary>
Public Class BreakTests
    <Fact>
    Public Sub ABreakIsRequestedApprovedAnsweredOverdueAndEnded()
        Dim m As New mobile
        Dim device As String = NewDevice()
        Dim client As Integer = NewClient()
        SignOn(device, client)

        Dim asked As intMessage = Assert.Single(m.retrieveIntMsgs("requestBreak", {device, "start"}))
        Dim breakID As Integer = asked.intValue
        Assert.Equal("The request was made successfully and approval is pending", asked.message)
        ' The break item is picked out by breakID, the intValue returned with the request.
        Assert.Equal("requested", Assert.Single(Items(m.getUpdate(client, Nothing), "break", breakID)).status)

        Assert.Equal("Successful", m.administerBreak(0, "allow", "Lunch", 0D, device).message)
        Assert.Equal("On Break", Scalar("SELECT status FROM mb_loginTable WHERE deviceID=@p0", device))
        ' The content is the break ID, -1, the reason and the break time formatted with two
        ' decimals, so 0D appears as 0.00.
        Assert.Equal({"<msg><dvc>" & device & "</dvc><cmd>9</cmd><content>" & breakID & "|-1|Lunch|0.00</content></msg>"}, m.getDeviceUpdate(device))
        ' With a break time of zero, sleeping just over a second takes the break past its end, so
        ' the next poll reports it as overdue with area A1.
        Threading.Thread.Sleep(1100)
        Dim overdue As communication = Assert.Single(Items(m.getUpdate(client, Nothing), "break", breakID))
        Assert.Equal({"overdue", "A1"}, {overdue.status, overdue.values(2)})
        ' Overdue is reported once; a second poll has nothing more for this break.
        Assert.Empty(Items(m.getUpdate(client, Nothing), "break", breakID))

        Assert.Equal("Your break end was recorded successfully", Assert.Single(m.retrieveIntMsgs("requestBreak", {device, "end", CStr(breakID)})).message)
        Assert.Equal("Open", Scalar("SELECT status FROM mb_loginTable WHERE deviceID=@p0", device))
        Assert.Equal("ended", Assert.Single(Items(m.getUpdate(client, Nothing), "break", breakID)).status)
    End Sub

    <Fact>
    Public Sub ADeniedBreakIsAnsweredWithMinusThreeInBothForms()
        Dim m As New mobile
        Dim device As String = NewDevice()
        SignOn(device, NewClient())

        Dim first As Integer = m.retrieveIntMsgs("requestBreak", {device, "start"})(0).intValue
        Assert.Equal("The break request was denied", m.administerBreak_Old(0, "decline", "Busy", 0D, device).message)
        Dim second As Integer = m.retrieveIntMsgs("requestBreak", {device, "start"})(0).intValue
        Assert.Equal("Successful", m.administerBreak(0, "decline", "Later", 0D, device).message)

        ' Only the text between <content> and </content> of each queued message is compared; in a
        ' denial, both forms send -3 and the reason, with the break time as a plain 0.
        Assert.Equal({first & "|-3|Busy|0", second & "|-3|Later|0"}, m.getDeviceUpdate(device).Select(Function(s) s.Split({"<content>", "</content>"}, StringSplitOptions.None)(1)).ToArray())
        ' After the denials, the device is back to Open.
        Assert.Equal("Open", Scalar("SELECT status FROM mb_deviceNumber WHERE deviceID=@p0", device))
    End Sub

    <Fact>
    Public Sub TheOldFormApprovesWithAnAuthorisedEnd()
        Dim m As New mobile
        Dim device As String = NewDevice()
        SignOn(device, NewClient())
        Dim breakID As Integer = m.retrieveIntMsgs("requestBreak", {device, "start"})(0).intValue

        Assert.Equal("The break request was approved successfully", m.administerBreak_Old(0, "Allow", "Tea", 1.5D, device).message)
        Dim row As DataRow = Rows("SELECT status, startTime, authorisedEnd FROM mb_Breaks WHERE breakID=@p0", breakID).Rows(0)
        Assert.Equal("approved", row("status"))
        ' The 1.5 given to the old form becomes an authorised end 90 seconds after startTime,
        ' compared to within one second.
        Assert.Equal(90.0, (CDate(row("authorisedEnd")) - CDate(row("startTime"))).TotalSeconds, 1.0)
        Assert.Equal("On Break", Scalar("SELECT status FROM mb_deviceNumber WHERE deviceID=@p0", device))
    End Sub

    <Fact>
    Public Sub ABreakThatWasNotRequestedCannotBeAdministered()
        Dim m As New mobile
        Dim device As String = NewDevice()
        SignOn(device, NewClient())

        ' With no requested break, the new form answers false or a generic error, while the old
        ' form has a distinct message for allow, for decline and for an unknown command.
        Assert.False(m.administerBreak(0, "allow", "x", 1D, device).booleanValue)
        Assert.Equal("An error occured while administering the break", m.administerBreak(0, "decline", "x", 1D, device).message)
        Assert.Equal("The break to be approved was not found in the database", m.administerBreak_Old(0, "allow", "x", 1D, device).message)
        Assert.Equal("The break request could not be located", m.administerBreak_Old(0, "decline", "x", 1D, device).message)
        Assert.Equal("Unrecognised command", m.administerBreak_Old(0, "pause", "x", 1D, device).message)
        Assert.Equal("Function name was not recognised. Please contact your administrator", m.retrieveIntMsgs("takeBreak", {device})(0).message)
    End Sub
End Class
