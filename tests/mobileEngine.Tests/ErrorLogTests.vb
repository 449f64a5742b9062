''' <summary>
''' Checks that each error-logging entry point of mobile writes its rows into mb_ErrorLog. Every
''' test tags its rows with a fresh errID so its queries see only what it wrote. Each row's columns
''' are joined with spaces, in errLogID order, and compared as one string.
''' </summary>
Public Class ErrorLogTests
    Private Shared Function NewErrID() As Integer
        ' Seeding from a new GUID's hash gives each call its own sequence; results fall in 1000000
        ' to 8999999.
        Return New Random(Guid.NewGuid().GetHashCode()).Next(1000000, 9000000)
    End Function

    <Fact>
    Public Sub DeviceErrorsAreLoggedWithTheirDeviceAndUser()
        Dim m As New mobile
        Dim device As String = NewDevice()
        Dim errID As Integer = NewErrID()

        Assert.True(m.recordError(device, "7", "GPS lost", "at Main()", "inner", errID))
        Assert.True(m.logMobileError(device, "7", "Battery low", "", "", errID))

        ' The second argument lands in userID; the empty inner exception and stack trace explain
        ' the three spaces in 'Battery low   7'.
        Assert.Equal({"GPS lost inner at Main() 7", "Battery low   7"}, Rows("SELECT errMessage, errInnerException, errStackTrace, userID FROM mb_ErrorLog WHERE mobileID=@p0 AND errID=@p1 ORDER BY errLogID", device, errID).Select().Select(Function(r) CStr(r(0) & " " & r(1) & " " & r(2) & " " & r(3))).ToArray())
    End Sub

    <Fact>
    Public Sub ClientAndServerErrorsAreLoggedWithTheirExtraInformation()
        Dim m As New mobile
        Dim errID As Integer = NewErrID()

        m.logErrorNew("Timeout", "none", "at Poll()", errID, "Integrator", 5, "notifyID=9")
        m.logErrorNew("Refused", "none", "at Poll()", errID, "Integrator", 0, Nothing)
        m.logError(New InvalidOperationException("Bad state"), errID)

        ' logErrorNew adds '. ' and the extra info to the message when it is given, stores the
        ' number in errCommsServer and writes the extra info, '; Application: ' and the name to
        ' extraInfo; logError stores 0 and an empty extraInfo.
        Assert.Equal({"Timeout. notifyID=9 5 notifyID=9; Application: Integrator", "Refused 0 ; Application: Integrator", "Bad state 0 "},
                     Rows("SELECT errMessage, errCommsServer, extraInfo FROM mb_ErrorLog WHERE errID=@p0 ORDER BY errLogID", errID).Select().Select(Function(r) CStr(r(0) & " " & r(1) & " " & r(2))).ToArray())
    End Sub
End Class
