Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Data
Imports System.Data.Common
Imports System.Configuration
Imports System.Math
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Partial Public Class mobile
    Inherits System.Web.Services.WebService


#Region "Mobile Implementation of Communcations System Stuff"

#Region "Log when Officer does not Respond"
    ''' <summary>
    ''' Runs the stored procedure mb_logOfficerNotResponding_1 with the response ID and the reported
    ''' coordinates, then wraps the procedure's retStr output in a True boolMessage. True means only
    ''' that the call completed without an exception. Any exception becomes a False boolMessage
    ''' carrying the exception text and is also passed to logServerError, so the failure is reported
    ''' in the result rather than escaping from this method's own work.
    ''' </summary>
    <WebMethod(Description:="Logs to the database when an officer Presses Will Not Respond on the Mobile Communications system")> _
    Public Function logOfficerNotRespondingException(ByVal responseID As Integer, ByVal latitude As String, ByVal longitude As String) As boolMessage

        ' Declaring
        Dim db As Database = Nothing
        ' Both db and dbComm start as Nothing so the Finally block can tell whether creation got
        ' far enough to need cleanup.
        Dim dbComm As DbCommand = Nothing
        Dim returnMsg As String = Nothing
        ' Assigning Nothing to an Integer stores 0; the value is replaced once the procedure's
        ' retInt output is read.
        Dim returnInt As Integer = Nothing

        'Initialising
        Try
            ' With no name given, the Enterprise Library factory builds the default database set
            ' in the application's configuration.
            db = DatabaseFactory.CreateDatabase
            dbComm = db.GetStoredProcCommand("mb_logOfficerNotResponding_1")

            db.AddInParameter(dbComm, "responseID", DbType.Int32, responseID)
            db.AddInParameter(dbComm, "latitude", DbType.String, latitude)
            db.AddInParameter(dbComm, "longitude", DbType.String, longitude)


            ' A size of -1 leaves the output string unbounded, so a long message from the
            ' procedure is not cut short.
            db.AddOutParameter(dbComm, "retStr", DbType.String, -1)
            db.AddOutParameter(dbComm, "retInt", DbType.Int32, -1)

            ' Output parameters only hold values after execution, so the two GetParameterValue
            ' reads must follow this call.
            db.ExecuteNonQuery(dbComm)

            ' Both reads convert an Object implicitly. If the procedure leaves retInt or retStr as
            ' NULL, the DBNull conversion throws and control goes to the Catch, so the caller is
            ' told the call failed even though the procedure has already run.
            returnInt = db.GetParameterValue(dbComm, "retInt")
            returnMsg = db.GetParameterValue(dbComm, "retStr")
            logOfficerNotRespondingException = New boolMessage(True, returnMsg)


        Catch ex As Exception

            logOfficerNotRespondingException = New boolMessage(False, ex.Message)
            ' If the failure came before the output was read, returnMsg is still Nothing, which VB
            ' concatenates into the log text as an empty string.
            Call logServerError(ex, 50103, "logOfficerNotResponding. responseID=" & responseID & "; msg=" & returnMsg)

        Finally

            ' Clean up variables
            If Not IsNothing(dbComm) Then
                ' Cleanup sits in Finally so the command is released whether the procedure
                ' succeeded or threw.
                dbComm.Dispose()
                dbComm = Nothing
            End If

            If Not IsNothing(db) Then
                ' Only the reference is cleared here; the Database object itself is not disposed.
                db = Nothing
            End If

        End Try

    End Function
#End Region
#Region "Log when a Mobile Callsign has arrived/departed"
    ''' <summary>
    ''' Runs mb_LogOffSiteFeedback with the response ID, a status string and the coordinates. It
    ''' returns the procedure's retStr in a True boolMessage, or the exception text in a False one.
    ''' Its error handling mirrors logOfficerNotRespondingException, including the same log code and
    ''' the same "logOfficerNotResponding" text in the log entry, but here logging happens before
    ''' the result is set.
    ''' </summary>
    <WebMethod(Description:="Logs to the database when an officer Presses Will Not Respond on the Mobile Communications system")> _
    Public Function logGPSEvent(ByVal responseID As Integer, ByVal status As String, ByVal latitude As String, ByVal longitude As String) As boolMessage

        ' Declaring
        Dim db As Database = Nothing
        Dim dbComm As DbCommand = Nothing
        ' Without an initialiser a String local is Nothing, which the Catch may still see when the
        ' failure comes before the output read.
        Dim returnMsg As String
        Dim returnInt As Integer

        'Initialising
        Try
            db = DatabaseFactory.CreateDatabase
            dbComm = db.GetStoredProcCommand("mb_LogOffSiteFeedback")

            db.AddInParameter(dbComm, "responseID", DbType.Int32, responseID)
            ' Status is passed through as free text; this method does not check its value.
            db.AddInParameter(dbComm, "status", DbType.String, status)
            db.AddInParameter(dbComm, "latitude", DbType.String, latitude)
            db.AddInParameter(dbComm, "longitude", DbType.String, longitude)


            db.AddOutParameter(dbComm, "retStr", DbType.String, -1)
            db.AddOutParameter(dbComm, "retInt", DbType.Int32, -1)

            db.ExecuteNonQuery(dbComm)

            ' As in the method above, outputs are read only after execution, and a NULL retInt or
            ' retStr makes the implicit conversion throw into the Catch.
            returnInt = db.GetParameterValue(dbComm, "retInt")
            returnMsg = db.GetParameterValue(dbComm, "retStr")
            logGPSEvent = New boolMessage(True, returnMsg)


        Catch ex As Exception

            Call logServerError(ex, 50103, "logOfficerNotResponding. responseID=" & responseID & "; msg=" & returnMsg)
            logGPSEvent = New boolMessage(False, ex.Message)

        Finally

            ' Clean up variables
            If Not IsNothing(dbComm) Then
                dbComm.Dispose()
                dbComm = Nothing
            End If

            If Not IsNothing(db) Then
                db = Nothing
            End If

        End Try

    End Function
#End Region
    ''' <summary>
    ''' Sends Call Me Message
    ''' </summary>

#Region "Send Please Call Me Form"
    ''' <summary>
    ''' Has no WebMethod attribute, so ASMX does not publish it as a service operation. It finds the
    ''' device's newest login that is not Closed and, when one exists, inserts an mb_CallMe row
    ''' carrying that login's user, vehicle and area. When the device has no such login, nothing is
    ''' inserted, yet the returned boolMessage still reports the request as lodged.
    ''' </summary>
    Public Function sendCallMeold(ByVal deviceID As String) As boolMessage

        Try

            ' Both connections read the connection string named mainDBConnString from the
            ' application configuration.
            Dim conn As New SqlConnection(ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            conn.Open()
            Dim userID As String = Nothing
            Dim vehicleID As String = Nothing
            Dim areaID As String = Nothing
            'Check to see if this device is already logged in
            Dim sql As String = "SELECT TOP 1 * FROM mb_loginTable with(NOLOCK) WHERE (deviceID=@deviceID) AND (status<>'Closed') ORDER BY loginTime DESC"
            Dim com As New SqlCommand(sql, conn)
            ' A Nothing device ID is sent as an empty string, so the parameter always carries a
            ' value.
            com.Parameters.AddWithValue("@deviceID", If(deviceID, ""))
            Dim read As SqlDataReader = com.ExecuteReader
            ' With TOP 1 and ORDER BY loginTime DESC, the row read is the most recent login for
            ' this device whose status is not Closed.
            If read.HasRows Then
                read.Read()
                ' A NULL column leaves the local as Nothing, which the insert below turns into an
                ' empty string.
                If IsDBNull(read("userID")) = False Then
                    userID = read("userID")
                End If
                If IsDBNull(read("vehicleID")) = False Then
                    vehicleID = read("vehicleID")
                End If
                If IsDBNull(read("areaID")) = False Then
                    areaID = read("areaID")
                End If
                'The device is already logged in. Now lodge the call me request
                Dim conn1 As New SqlConnection(ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
                conn1.Open()
                ' The new row is stamped with the server's getDate() time and starts with done set
                ' to 0.
                Dim sql1 As String = "INSERT INTO mb_CallMe (deviceID, requestDate, done, userID, vehicleID, areaID) VALUES (@deviceID, getDate(), 0, @userID, @vehicleID, @areaID)"
                Dim com1 As New SqlCommand(sql1, conn1)
                com1.Parameters.AddWithValue("@deviceID", If(deviceID, ""))
                com1.Parameters.AddWithValue("@userID", If(userID, ""))
                com1.Parameters.AddWithValue("@vehicleID", If(vehicleID, ""))
                com1.Parameters.AddWithValue("@areaID", If(areaID, ""))
                com1.ExecuteNonQuery()
                com1.Dispose()
                conn1.Dispose()
            End If
            read.Close()
            com.Dispose()
            conn.Dispose()
            sendCallMeold = New boolMessage(True, "The Call Me request was successfully lodged")

        Catch ex As Exception
            ' Only the error code is logged here, with no device ID in the context.
            Call logServerError(ex, 51)
            sendCallMeold = New boolMessage(False, ex.Message)
        End Try
    End Function
#End Region
#Region "Send Please Call Me Form_New"
    ''' <summary>
    ''' Passes only the device ID to the stored procedure mb_SendCallMe and reports success whenever
    ''' the procedure runs without an exception. Unlike sendCallMeold, this method does no login
    ''' lookup of its own.
    ''' </summary>
    <WebMethod(Description:="Lodges the users call me Request into the database. Requestingh a call from the communcaitons Centre")> _
    Public Function sendCallMe(ByVal deviceID As String) As boolMessage

        ' Declaring
        Dim db As Database = Nothing
        Dim dbComm As DbCommand = Nothing

        'Initialising
        Try

            'create database commands
            db = DatabaseFactory.CreateDatabase
            dbComm = db.GetStoredProcCommand("mb_SendCallMe")
            'Add parameters
            db.AddInParameter(dbComm, "deviceID", DbType.String, deviceID)
            'execute
            db.ExecuteNonQuery(dbComm)

            'create output
            sendCallMe = New boolMessage(True, "The Call Me request was successfully lodged")


        Catch ex As Exception
            ' The device ID goes into the log context so a failed request can be traced to its
            ' device.
            Call logServerError(ex, 5084, "SendPleaseCallMe. deviceID=" & deviceID)
            sendCallMe = New boolMessage(False, ex.Message)

        Finally

            ' Clean up variables
            If Not IsNothing(dbComm) Then
                dbComm.Dispose()
                dbComm = Nothing
            End If

            If Not IsNothing(db) Then
                db = Nothing
            End If

        End Try

    End Function
#End Region
#Region "Gets Report Codes and Error Messages"
    ''' <summary>
    ''' Reads every mb_Reports row for the given category and client and returns each one as an
    ''' intMessage of reportID and reportText. The caller receives Nothing both when no rows match
    ''' and when an exception occurs, because the Catch never assigns the function result. By
    ''' contrast, areaMsgs returns an empty array when there is no data.
    ''' </summary>
    <WebMethod(Description:="Returns an Array Of Messages with their respective codes.")> _
   Public Function getReportText(ByVal reportCategory As Integer, ByVal ClientID As Integer) As intMessage()
        Dim conn As SqlConnection = Nothing
        Try
            conn = New SqlConnection(ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            conn.Open()
            Dim codes() As intMessage
            ' counter is both the next free index and, after the loop, the number of rows read.
            Dim counter As Integer = 0
            Dim sql As String = String.Format("SELECT * FROM mb_Reports with(NOLOCK) WHERE reportCategory='{0}' AND ClientID='{1}'", reportCategory, ClientID)
            Dim com As New SqlCommand(sql, conn)
            Dim read As SqlDataReader = com.ExecuteReader
            If read.HasRows Then
                While read.Read
                    ' ReDim Preserve grows the array by one slot per row while keeping earlier
                    ' entries; after three rows, codes has indices 0 to 2.
                    ReDim Preserve codes(counter)
                    codes(counter) = New intMessage(read("reportID"), read("reportText"))
                    counter += 1
                End While
            Else
                ' No rows gives Nothing rather than an empty array.
                codes = Nothing
            End If
            read.Close()
            com.Dispose()
            ' The connection is also disposed in Finally; a second Dispose on a SqlConnection has
            ' no further effect.
            conn.Dispose()
            getReportText = codes

        Catch ex As Exception
            ' The function result is never assigned on this path, so the caller gets Nothing.
            Call logServerError(ex, 50201)
        Finally
            If Not IsNothing(conn) Then conn.Dispose()
        End Try
    End Function
#End Region
#Region "Finds the Index of a listbox count to begin with"
    '################################################################################
    ' ROUTINE:      Private function getActivityID
    ' PURPOSE:      Retrieves the activityID when given an activity name
    ' COMMENTS: 
    ' DATE:         28/12/2009
    ' INPUT:        activityName (string)
    ' OUTPUT:       
    ' MODIFICATION HISTORY
    ' NAME          DATE            DESCRIPTION
    ' ----          ----------      --------------------------------------------------------
    '################################################################################
    Private Function getActivityID(ByVal activityName As String) As Integer
        ' Returns the ID of the mb_Activity row whose name matches. It returns 0 both when there
        ' is no match and when an exception occurs, so the result alone does not tell a missing
        ' name from a failure.
        Try
            Dim conn As New SqlConnection(ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            conn.Open()
            Dim activityID As Integer = 0
            Dim sql As String = "SELECT activityID As actID FROM mb_Activity WHERE activityName=@activityName"
            Dim com As New SqlCommand(sql, conn)
            ' A Nothing name is sent as an empty string.
            com.Parameters.AddWithValue("@activityName", If(activityName, ""))
            Dim read As SqlDataReader = com.ExecuteReader
            If read.HasRows Then
                read.Read()
                ' Only the first row is read; with no ORDER BY, which row that is among duplicate
                ' names is not fixed.
                activityID = read("actID")
            End If
            read.Close()
            com.Dispose()
            conn.Close()

            Return activityID

        Catch ex As Exception
            Call logServerError(ex, 50202)
            Return 0
        End Try
        
    End Function
#End Region
#Region "Get Vehicle Registrations"
    '################################################################################
    ' ROUTINE:      public Area() getVehicleRegistrations
    ' PURPOSE:      Retrieves the current vehicle registration numbers from the Live System
    ' COMMENTS:     Returns Vehicle ID and Vehicle Registration on the live system
    ' DATE:         23/12/2009
    ' INPUT:        deviceID 
    ' OUTPUT:       Area() object containing area ID and area Description
    ' MODIFICATION HISTORY
    ' NAME          DATE            DESCRIPTION
    ' ----          ----------      --------------------------------------------------------
    '################################################################################
    <WebMethod(Description:="Returns the current vehicle registration numbers from Live")> _
    Public Function getVehicleRegistrations(ByVal deviceID As String, ByVal areaID As String, ByVal vehicleID As String) As Area()
        ' Runs mb_getVehicles through QueryExecuter against the connection string that
        ' getConnectionString returns for the device. Each row of the first result table becomes
        ' an Area holding the vehicle code from vc and the registration from RegNo. When the
        ' result has no tables or no rows, the function result is never assigned and the caller
        ' gets Nothing.
        Try
            ' A VB array bound of 3 gives four slots, indices 0 to 3, one per parameter.
            Dim sqlParm(3) As SqlParameter
            Dim regSet As New DataSet
            ' The vehicle code and working area are sent as Char of size 5, and SqlParameter
            ' truncates a longer value to the declared size.
            sqlParm(0) = New SqlParameter("vehicleCode", SqlDbType.Char, 5, ParameterDirection.Input, True, 10, 0, Nothing, DataRowVersion.Current, vehicleID)
            sqlParm(1) = New SqlParameter("workingArea", SqlDbType.Char, 5, ParameterDirection.Input, True, 10, 0, Nothing, DataRowVersion.Current, areaID)
            ' The output string is declared with unbounded size; this method does not read its
            ' value.
            sqlParm(2) = New SqlParameter("outputString", SqlDbType.VarChar, -1, ParameterDirection.Output, True, 10, 0, Nothing, DataRowVersion.Current, Nothing)
            sqlParm(3) = New SqlParameter("deviceID", SqlDbType.VarChar, 100, ParameterDirection.Input, True, 10, 0, Nothing, DataRowVersion.Current, deviceID)
            regSet = QueryExecuter("mb_getVehicles", sqlParm, getConnectionString(deviceID))
            If regSet.Tables.Count > 0 Then
                ' Select with no filter returns every row of the table as an array.
                Dim regDr() As DataRow = regSet.Tables(0).Select()
                If regDr.Length > 0 Then
                    Dim Area() As Area
                    For i As Integer = 0 To UBound(regDr)
                        ReDim Preserve Area(i)
                        ' ToString turns a NULL vc or RegNo into an empty string instead of
                        ' failing.
                        Area(i) = New Area(regDr(i)("vc").ToString(), regDr(i)("RegNo").ToString)
                    Next
                    getVehicleRegistrations = Area
                End If
            End If

        Catch ex As Exception
            'Messages, which are logged as critical, cause areas not to be entered on users phones.  Alarmworker gets an error
            'before the area table can be truncated and once a failure occured, no areas would be entered => only IT support can fix.
            Call logServerError(ex, 21)
            ' The error comes back as a single Area built from Nothing and the exception text, so
            ' it can be told apart from real entries by its Nothing vehicle code.
            Dim Area(0) As Area
            Area(0) = New Area(Nothing, ex.Message)
            getVehicleRegistrations = Area
        End Try

    End Function
#End Region
#Region "Get Vehicle Registrations_New"
    <WebMethod(Description:="Returns a list of vehicle registration numbers from the Server.")> _
    Public Function getVehicleRegistrations_New(ByVal deviceID As String, ByVal areaID As String, ByVal vehicleID As String) As Area()
        ' Follows the same flow as getVehicleRegistrations but runs mb_getVehicles_1. It adds a
        ' fifth parameter, Division, which getDivision looks up for the device before the query
        ' runs.
        Try
            ' A bound of 4 gives five slots for the five parameters.
            Dim sqlParm(4) As SqlParameter
            Dim regSet As New DataSet
            sqlParm(0) = New SqlParameter("vehicleCode", SqlDbType.Char, 5, ParameterDirection.Input, True, 10, 0, Nothing, DataRowVersion.Current, vehicleID)
            sqlParm(1) = New SqlParameter("workingArea", SqlDbType.Char, 5, ParameterDirection.Input, True, 10, 0, Nothing, DataRowVersion.Current, areaID)
            sqlParm(2) = New SqlParameter("outputString", SqlDbType.VarChar, -1, ParameterDirection.Output, True, 10, 0, Nothing, DataRowVersion.Current, Nothing)
            sqlParm(3) = New SqlParameter("deviceID", SqlDbType.VarChar, 100, ParameterDirection.Input, True, 10, 0, Nothing, DataRowVersion.Current, deviceID)
            ' getDivision returns Nothing when its lookup fails, and that Nothing becomes the
            ' Division value.
            sqlParm(4) = New SqlParameter("Division", SqlDbType.VarChar, 30, ParameterDirection.Input, True, 10, 0, Nothing, DataRowVersion.Current, getDivision(deviceID))
            regSet = QueryExecuter("mb_getVehicles_1", sqlParm, getConnectionString(deviceID))
            If regSet.Tables.Count > 0 Then
                Dim regDr() As DataRow = regSet.Tables(0).Select()
                If regDr.Length > 0 Then
                    Dim Area() As Area
                    For i As Integer = 0 To UBound(regDr)
                        ' The column check depends only on the table, so for a given result it is
                        ' true for every row or for none. When RegNo is absent, no entry is added,
                        ' Area stays Nothing and the caller receives Nothing. The vc column is not
                        ' checked.
                        If regDr(i).Table.Columns.Contains("RegNo") Then
                            ReDim Preserve Area(i)
                            Area(i) = New Area(regDr(i)("vc").ToString(), regDr(i)("RegNo").ToString)
                        End If
                    Next
                    ' This line is reached with Area still Nothing when the table has rows but no
                    ' RegNo column.
                    getVehicleRegistrations_New = Area
                End If
            End If

        Catch ex As Exception
            'Messages, which are logged as critical, cause areas not to be entered on users phones.  Alarmworker gets an error
            'before the area table can be truncated and once a failure occured, no areas would be entered => only IT support can fix.
            Call logServerError(ex, 21)
            Dim Area(0) As Area
            Area(0) = New Area(Nothing, ex.Message)
            getVehicleRegistrations_New = Area
        End Try

    End Function
#End Region
    ''' <summary>
    ''' Calls mb_GetDivision for the device and returns its division output, up to 30 characters.
    ''' The return value is set in Finally, so it is set on failure too; returnValue was never
    ''' assigned on that path, so the result is Nothing.
    ''' </summary>
    Private Function getDivision(ByVal deviceID As String) As String

        ' Declaring
        Dim db As Database = Nothing
        Dim dbComm As DbCommand = Nothing
        Dim returnValue As String

        'Initialising
        Try
            db = DatabaseFactory.CreateDatabase
            dbComm = db.GetStoredProcCommand("mb_GetDivision")

            db.AddInParameter(dbComm, "deviceID", DbType.String, deviceID)
            ' The output size of 30 matches the Division parameter size used in
            ' getVehicleRegistrations_New.
            db.AddOutParameter(dbComm, "division", DbType.String, 30)

            db.ExecuteNonQuery(dbComm)
            ' A NULL division makes this conversion throw, which lands in the Catch and yields
            ' Nothing.
            returnValue = db.GetParameterValue(dbComm, "division")

        Catch ex As Exception
            Call logServerError(ex, 50500, "DeviceID=" & deviceID)
        Finally

            ' Clean up variables
            If Not IsNothing(dbComm) Then
                dbComm.Dispose()
                dbComm = Nothing
            End If

            If Not IsNothing(db) Then
                db = Nothing
            End If


            ' Return Values
            getDivision = returnValue
        End Try

    End Function

#Region "Verify Login and Password"
    '################################################################################
    ' ROUTINE:      private function confirmPassword() As intMessage
    ' PURPOSE:      Determines if a username password match is found and returns true or false
    ' COMMENTS: 
    ' DATE:         16/12/2009
    ' INPUT:        Username, password
    ' OUTPUT:       
    ' MODIFICATION HISTORY
    ' NAME          DATE            DESCRIPTION
    ' ----          ----------      --------------------------------------------------------
    '################################################################################
    <WebMethod(Description:="Returns an integer value from a generic function. Generally 0 for success and 1 for false")> _
    Public Function retrieveIntMsgs(ByVal functionName As String, ByVal str As String()) As intMessage()
        ' Picks the handler by name and passes it elements of str by position. This method has no
        ' Try, so a str too short for the chosen case raises IndexOutOfRangeException. Non-numeric
        ' text where an Integer is expected raises a conversion error. Both reach the caller.
        Select Case functionName
            Case "requestBreak"
                ' A UBound of 2 means exactly three elements. With any other count the third
                ' argument is 0, so a two-element array calls requestBreak(a, b, 0), and a
                ' four-element array also drops its third and fourth values.
                If UBound(str) = 2 Then
                    retrieveIntMsgs = requestBreak(str(0), str(1), str(2))
                Else
                    retrieveIntMsgs = requestBreak(str(0), str(1), 0)
                End If
            Case "getVehicleID"
                ' This name is accepted but yields Nothing.
                retrieveIntMsgs = Nothing
            Case "verifyPassword"
                ' This case needs at least four elements; str(3) is converted implicitly to the
                ' Integer panicID.
                retrieveIntMsgs = Me.verifyPassword(str(0), str(1), str(2), str(3))
            Case "getCountries"
                ' The three area cases differ only in the category text handed to areaMsgs.
                retrieveIntMsgs = areaMsgs("country", str)
            Case "getProvinces"
                retrieveIntMsgs = areaMsgs("province", str)
            Case "getSuburbs"
                retrieveIntMsgs = areaMsgs("suburb", str)
            Case Else
                Dim mg(0) As intMessage
                ' An unknown name still returns a one-item array, with code 0 and an explanatory
                ' text.
                mg(0) = New intMessage(0, "Function name was not recognised. Please contact your administrator")
                retrieveIntMsgs = mg
        End Select
    End Function
#End Region

    'The areas of one category (under the parent area in str(1), if given) as pick-list items of area ID and name;
    'str(0) is the device whose client's listener holds the areas
    Private Function areaMsgs(ByVal category As String, ByVal str As String()) As intMessage()
        Try
            ' With only one element in str there is no parent, so Nothing is passed in its place.
            Dim areas() As Area = getArea(Nothing, If(UBound(str) > 0, str(1), Nothing), category, str(0))
            ' No areas gives an empty array, not Nothing.
            If areas Is Nothing Then Return New intMessage() {}
            ' Each Area becomes an intMessage of its numeric ID and name. An ID such as "12"
            ' becomes 12, while a non-numeric ID makes CInt throw, and the Catch returns the
            ' single -1 item.
            Return Array.ConvertAll(areas, Function(a) New intMessage(CInt(a.areaID), a.areaName))
        Catch ex As Exception
            Call logServerError(ex, 50204)
            Return New intMessage() {New intMessage(-1, "Could not retrieve the areas")}
        End Try
    End Function

    ''' <summary>
    ''' Runs mob_ListenerMobileLogin against the device's connection string and returns a single
    ''' intMessage built from the procedure's outputInt code and outputString text. Code 0 counts as
    ''' a successful login and also triggers cancelPanic_New for the device. The method returns -1
    ''' when the call itself throws.
    ''' </summary>
    Private Function verifyPassword(ByVal userCode As String, ByVal password As String, ByVal deviceID As String, ByVal panicID As Integer) As intMessage()
        Dim mg(0) As intMessage
        Try
            Dim sqlParm(3) As SqlParameter
            sqlParm(0) = New SqlParameter("username", SqlDbType.VarChar, -1, ParameterDirection.Input, False, 10, 0, Nothing, DataRowVersion.Current, userCode)
            sqlParm(1) = New SqlParameter("password", SqlDbType.VarChar, -1, ParameterDirection.Input, False, 10, 0, Nothing, DataRowVersion.Current, password)
            sqlParm(2) = New SqlParameter("outputString", SqlDbType.VarChar, -1, ParameterDirection.Output, True, 10, 0, Nothing, DataRowVersion.Current, Nothing)
            sqlParm(3) = New SqlParameter("outputInt", SqlDbType.Int, 2, ParameterDirection.Output, False, 10, 0, Nothing, DataRowVersion.Current, Nothing)
            ' The returned DataSet is discarded; only the two output parameters in sqlParm are
            ' read afterwards.
            Call QueryExecuter("mob_ListenerMobileLogin", sqlParm, getConnectionString(deviceID))
            If sqlParm(3).Value = 0 Then
                mg(0) = New intMessage(0, sqlParm(2).Value)
                'Device will not be logged in at this point. Cancel the panic Alarm
                Try
                    ' Errors from cancelPanic_New are swallowed so that a failure there does not
                    ' turn a successful login into a failed one.
                    Call cancelPanic_New(deviceID)
                Catch ex As Exception

                End Try
            Else
                ' Any non-zero code from the procedure is passed through unchanged, together with
                ' its text.
                mg(0) = New intMessage(sqlParm(3).Value, sqlParm(2).Value)
            End If
        Catch ex As Exception
            Call logServerError(ex, 50203)
            ' -1 marks a failure of the check itself, separate from the procedure's own codes.
            mg(0) = New intMessage(-1, "Could not verify your login details")
        End Try
        Return mg
    End Function

#Region "Record Activity if an officer PC unlocks a part"
    '################################################################################
    ' ROUTINE:      private function recordActivity() As boolMessage
    ' PURPOSE:      This function records activity in the database when needed.
    ' COMMENTS: 
    ' DATE:         16/12/2009
    ' INPUT:        activityID (int), val(string),userID(string),deviceID(string),vehicleID(string)
    ' OUTPUT:       
    ' MODIFICATION HISTORY
    ' NAME          DATE            DESCRIPTION
    ' ----          ----------      --------------------------------------------------------
    '################################################################################
    Private Function recordActivity(ByVal activityID As Integer, ByVal val As String, ByVal userID As String, _
                                   ByVal deviceID As String, ByVal vehicleID As String, ByVal docTblRef As Integer) As boolMessage
        ' Looks up the device's clientID, then inserts an mb_ActivityAudit row. The row holds the
        ' user, device, vehicle, activity, value, that client ID, the table reference and the
        ' server's current time. An unknown device leaves clientID at 0, and the row is still
        ' inserted with 0.
        Dim clientID As Integer = 0
        Try
            Dim conn As New SqlConnection(ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            conn.Open()

            'first get the clientID
            Dim sql As String = "SELECT clientID FROM mb_deviceNumber with(NOLOCK) WHERE deviceID=@deviceID"
            Dim com As New SqlCommand(sql, conn)
            com.Parameters.AddWithValue("@deviceID", If(deviceID, ""))
            Dim read As SqlDataReader = com.ExecuteReader

            If read.HasRows Then
                read.Read()
                clientID = read("clientID")
            End If
            ' The reader must be closed before the insert because both commands share one
            ' connection, which can have only one open reader.
            read.Close()
            com.Dispose()

            'insert the values
            Dim sqlz As String = "INSERT INTO mb_ActivityAudit (userID, deviceID, vehicleID, activityID, activityValue, activityDate, clientID, tableID) VALUES " & _
                    "(@userID, @deviceID, @vehicleID,'" & activityID & "', @activityValue,GetDate(), " & clientID & ", " & docTblRef & ")"
            Dim coms As New SqlCommand(sqlz, conn)
            ' Nothing values for the four text fields are stored as empty strings.
            coms.Parameters.AddWithValue("@userID", If(userID, ""))
            coms.Parameters.AddWithValue("@deviceID", If(deviceID, ""))
            coms.Parameters.AddWithValue("@vehicleID", If(vehicleID, ""))
            coms.Parameters.AddWithValue("@activityValue", If(val, ""))
            Dim reads As SqlDataReader = coms.ExecuteReader
            If reads.HasRows Then
                reads.Read()
            End If
            reads.Close()
            coms.Dispose()
            conn.Close()
            conn.Dispose()
            recordActivity = New boolMessage(True, "Successfully entered")
        Catch ex As Exception
            Call logServerError(ex, 22)
            ' The caller gets a fixed message; the exception detail goes only to the log.
            recordActivity = New boolMessage(False, "Unable to record this activity in Database. Please contact your administrator")
        End Try
    End Function
#End Region

#Region "Retrieves VehicleIDs"
    '################################################################################
    ' ROUTINE:      public function getVehicleID() As String
    ' PURPOSE:      Retrieves the vehicle ID from the live system
    ' COMMENTS: 
    ' DATE:         16/12/2009
    ' INPUT:        registration(String),deviceID(string)
    ' OUTPUT:       
    ' MODIFICATION HISTORY
    ' NAME          DATE            DESCRIPTION
    ' ----          ----------      --------------------------------------------------------
    '################################################################################
    <WebMethod(Description:="Returns the current vehicleID number from the Live system")> _
    Public Function getVehicleID(<System.Xml.Serialization.XmlElement("regNo")> ByVal registration As String, ByVal deviceID As String) As String
        ' The XmlElement attribute binds the SOAP element named regNo to registration. The method
        ' returns Nothing when the device has no client row, when no vehicle matches, or when
        ' anything throws.
        Dim vehicleID As String = Nothing
        Try
            Dim conn As New SqlConnection(ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            conn.Open()
            ' The device's client row supplies LsnConnString, the connection string used for the
            ' vehicle search that follows.
            Dim sql As String = "SELECT LsnConnString FROM mb_Clients with(NOLOCK) INNER JOIN mb_deviceNumber ON " & _
                                "mb_deviceNumber.clientID = mb_Clients.clientID WHERE mb_deviceNumber.deviceID=@deviceID"
            Dim com As New SqlCommand(sql, conn)
            com.Parameters.AddWithValue("@deviceID", If(deviceID, ""))
            Dim read2 As SqlDataReader = com.ExecuteReader

            If read2.HasRows Then
                read2.Read()
                ' A separate connection is needed because the search goes wherever the client's
                ' LsnConnString points, and because read2 still holds the first connection open.
                Dim connLive As New SqlConnection(read2("LsnConnString"))
                connLive.Open()
                ' Spaces are removed on both sides before comparing, so "ABC 123" entered on the
                ' device matches "AB C123" stored in Vehicle, since both become "ABC123".
                Dim com2 As New SqlCommand("SELECT * FROM Vehicle with(NOLOCK) WHERE REPLACE(RegNo, ' ', '') = @registration", connLive)
                com2.Parameters.AddWithValue("@registration", If(Replace(registration, " ", ""), ""))

                Dim read3 As SqlDataReader = com2.ExecuteReader()
                If read3.HasRows Then
                    read3.Read()
                    ' Only the first match is used; with no ORDER BY, which row that is among
                    ' several is not fixed.
                    vehicleID = read3("VehicleCode")
                Else
                    vehicleID = Nothing
                End If
                read3.Close()
                com2.Dispose()
                connLive.Close()
                connLive.Dispose()
            End If
            read2.Close()
            com.Dispose()
            conn.Close()
            getVehicleID = vehicleID

        Catch ex As Exception

            Call logServerError(ex, 50204)
            ' The failure result here is the same Nothing as a not-found result.
            getVehicleID = Nothing
        End Try
    End Function
#End Region

#Region "Insert Functions"
    '################################################################################
    ' ROUTINE:      public function insertValues() As boolMessage
    ' PURPOSE:      such as activity audits
    ' COMMENTS: 
    ' DATE:         16/12/2009
    ' INPUT:        
    ' OUTPUT:       
    ' MODIFICATION HISTORY
    ' NAME          DATE            DESCRIPTION
    ' ----          ----------      --------------------------------------------------------
    '################################################################################
    <WebMethod(Description:="This function carries out any insert type generic function that you may desire")> _
    Public Function insertValues(ByVal functionName As String, ByVal str As String()) As boolMessage

        ' Dispatches by name to the matching insert routine, passing elements of str by position.
        ' As in retrieveIntMsgs there is no Try, so a short str, or an argument that cannot be
        ' converted, raises an exception to the caller.
        Select Case functionName
            Case "recordArea" 'pass userID,vehicleID,areaID,clientID, vehicleSign On ID
                Return recordArea(str(0), str(1), str(2), str(3), str(4))
            Case "vehicleLogin"
                Return vehicleLogin(str(0), str(1), str(2), str(3), str(4), str(5))
            Case "recordActivity"
                ' str(0) and str(5) are converted implicitly to the Integer activityID and
                ' docTblRef at this call, outside recordActivity's Try.
                Return recordActivity(str(0), str(1), str(2), str(3), str(4), str(5))
            Case "insertCustomValue"
                ' This name is accepted but returns Nothing.
                Return Nothing
            Case "sendMessage"
                Return sendMessage(str(0), str(1), str(2), str(3), str(4))
            Case "testNew"
                ' Echoes str(0) after a fixed line and returns True without touching the database.
                Return New boolMessage(True, "The tester value worked properly" & vbCrLf & str(0))
            ' techArrived and alarmTest have no statements, so, like an unknown name, they fall
            ' through End Select and the function returns Nothing.
            Case "techArrived"
            Case "alarmTest"

            Case "vehicleCheckReport"
                Return vehicleCheckReport(str(0), str(1), str(2), str(3))

            Case "combinedLogin"
                Return combinedLogin(str(0), str(1), str(2), str(3), str(4))
            Case "combinedLogin_New" 'this involves taking two arguments from a combined input (two sets of numbers that equal the length of a device number
                Return combinedLogin_New(str(0), str(1), str(2), str(3), str(4))
            Case "TomTomLogin"
                Return TomTomLogin(str(0), str(1), str(2), str(3), str(4))
            Case "vehicleReport"
                Return submitVehicleReport(str(0), str(1), str(2), str(3), str(4))


        End Select
    End Function
#End Region
#End Region
End Class
