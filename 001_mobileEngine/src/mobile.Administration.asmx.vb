Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Data.SqlClient
Imports System.Math
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports System.Collections
Imports ADODB

Partial Public Class mobile
    Inherits System.Web.Services.WebService

#Region "User Login"

    Public Function getJobName(ByVal userID As String) As String
        Try
            Dim conn As New SqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            conn.Open()
            Dim txtSQL As String = "SELECT * FROM mb_jobDefinition with(NOLOCK) " & _
             "INNER JOIN mb_Users ON mb_Users.jobID = mb_jobDefinition.jobID " & _
             "WHERE mb_Users.userID=@userID"
            Dim cmdJob As New SqlCommand(txtSQL, conn)
            ' A Nothing value would leave the parameter with no value, so an empty string is sent
            ' instead.
            cmdJob.Parameters.AddWithValue("@userID", If(userID, ""))
            Dim rdJob As SqlDataReader = cmdJob.ExecuteReader()
            ' Only the first matching row is read. With no row the function returns Nothing, the
            ' same as on error.
            If rdJob.HasRows = True Then
                rdJob.Read()
                getJobName = rdJob.Item("jobName")
            End If
            rdJob.Close()
            cmdJob.Dispose()
            conn.Dispose()
        Catch ex As Exception
            logServerError(ex, 59, Nothing)
            Return Nothing
        End Try
    End Function

#End Region

#Region "JobSpec Functions"

    ' ======================================================================================================================

    ' Function to return all User Permissions
    Public Function getAllPermissions() As intMessage()
        ' Sized to one slot from the start so the error branch can always write users(0), even if
        ' no row was read.
        Dim users(0) As intMessage
        Dim idx As Integer = 0
        Try
            Dim conn As New SqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            conn.Open()
            Dim txtSQL As String = "SELECT * FROM mb_userControl with(NOLOCK) "
            Dim cmdUsers As New SqlCommand(txtSQL, conn)
            Dim rdUsers As SqlDataReader = cmdUsers.ExecuteReader()
            If rdUsers.HasRows = True Then
                While rdUsers.Read
                    ' The array grows by one element per row. Three rows give indices 0 to 2.
                    ReDim Preserve users(idx)
                    users(idx) = New intMessage(rdUsers.Item("userCategoryID"), rdUsers.Item("userCategory"))
                    idx += 1
                End While
            Else
                ' With no rows, a single entry with ID 0 carries the message, so ID 0 is the
                ' "nothing found" marker.
                ReDim users(0)
                users(0) = New intMessage(0, "No user permissions defined")
            End If
            rdUsers.Close()
            cmdUsers.Dispose()
            conn.Close()
            conn.Dispose()
        Catch ex As Exception
            logServerError(ex, 58, Nothing)
            ' Only slot 0 is overwritten. Rows read before the error stay in slots 1 and up.
            users(0) = New intMessage(0, "There was an error retrieving the permissions list from the database.")
        End Try
        Return users
    End Function

    ' Function to return a list of Landuages in the system
    Public Function getLanguages() As intMessage()
        Dim lang(0) As intMessage
        Dim i As Integer = 0
        Dim conn As SqlConnection = Nothing
        Try
            conn = New SqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            conn.Open()
            Dim txtSQL As String = "SELECT * FROM mb_Languages with(NOLOCK) "
            Dim cmdLang As New SqlCommand(txtSQL, conn)
            Dim rdLang As SqlDataReader = cmdLang.ExecuteReader()
            If rdLang.HasRows = True Then
                While rdLang.Read
                    ReDim Preserve lang(i)
                    lang(i) = New intMessage(rdLang.Item("languageID"), rdLang.Item("languageName"))
                    i += 1
                End While
            Else
                ReDim lang(0)
                lang(0) = New intMessage(0, "No user languages defined")
            End If
            rdLang.Close()
            cmdLang.Dispose()
        Catch ex As Exception
            logServerError(ex, 57, Nothing)
            ' Error code 57 here matches the code passed to logServerError.
            lang(0) = New intMessage(0, "An error occured while retrieving the language list. Error Code 57")
        Finally
            If Not conn Is Nothing Then conn.Close()
        End Try
        Return lang
    End Function
    ' ------------------------------------------------------------------------------------------------------------

    ' Function to supply the list of Active Areas to the device
    Public Function getActiveAreas(ByVal clientID As Integer) As intMessage()
    End Function

    ' Function to supply the list of Active Vehicles to the device
    Public Function getActiveVehicles(ByVal clientID As Integer) As intMessage()
    End Function

    ' Function to add a Jobspec Definition to the database.
    Public Function addJobSpec(ByVal jobName As String, ByVal clientID As Integer) As boolMessage

    End Function

    ' Function to return the list of available jobs
    Public Function getJobList(ByVal clientID As Integer) As intMessage()

    End Function

    ' Function to edit a JobName
    Public Function editJobName(ByVal jobID As Integer, ByVal jobName As String, ByVal clientID As Integer) As boolMessage
    End Function

    ' Function to delete a Jobname
    Public Function deleteJob(ByVal jobID As Integer) As boolMessage

    End Function
    ' --------------------------------------------------------------------------------------------------------------

    ' Function to check whether the userID supplied has permissions to access the current activityID as supplied
    Public Function checkUserPermissions(ByVal userID As String, ByVal activityID As Integer) As boolMessage
        Try
            Dim conn As New SqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            conn.Open()
            Dim txtSQL = "SELECT * FROM mb_Users with(NOLOCK) " & _
            "INNER JOIN mb_userControlMatrix ON mb_userControlMatrix.userCategoryID = mb_Users.userCategoryID " & _
            "WHERE (mb_Users.userID=@userID) " & _
            "AND (mb_userControlMatrix.activityID=@activityID)"
            Dim cmdUser As New SqlCommand(txtSQL, conn)
            ' A Nothing userID is sent as an empty string so the parameter always has a value.
            cmdUser.Parameters.AddWithValue("@userID", If(userID, ""))
            cmdUser.Parameters.AddWithValue("@activityID", activityID)
            Dim rdUser As SqlDataReader = cmdUser.ExecuteReader()
            ' Permission exists when any row in mb_userControlMatrix links the user's category to
            ' this activity.
            If rdUser.HasRows = True Then
                rdUser.Read()
                checkUserPermissions = New boolMessage(True, "User has permission to perform this function")
            Else
                checkUserPermissions = New boolMessage(False, "You do not have sufficient permissions to perform this function. Please speak to your administrator")
            End If
            rdUser.Close()
            cmdUser.Dispose()
            conn.Close()
            conn.Dispose()
        Catch ex As Exception
            logServerError(ex, 55, Nothing)
            ' A failure also returns False, so the flag alone cannot tell a denial from an error.
            ' Only the message differs.
            Return New boolMessage(False, ex.Message)
        End Try
    End Function

    ' =======================================================================================================================

#End Region

#Region "Mobile Device Functions"
    Public Function getMobileDevices(ByVal clientID As Integer, Optional ByVal areaID As Integer = 0) As intMessage()

    End Function
    'This Function will retrieve the information associated with the devCellID as supplied by the user interface
    Public Function getDeviceDetails(ByVal devCellID As Integer) As deviceDetail

    End Function
    ' This Function will commit the changes to the database as returned by the WAP
    Public Function updateDeviceDetails(ByVal devInfo As deviceDetail) As boolMessage
    End Function
#End Region

#Region "Device Instruction Functions"
    ' This function will allow the Client Administrator to send a message to the mobile Device from the Web Client

    <WebMethod()> _
    Public Function sendMsgFromWebClient(ByVal userID As Integer, ByVal recip() As String, ByVal clientID As Integer, ByVal msg As String, ByVal parentID As Integer) As boolMessage
        ' Each recipient device gets the message as sendMessage stores it, destination 2 (to the device);
        ' the answer is that of the last one stored, or of the first that failed
        Dim result As New boolMessage(False, "No recipient given")
        If recip IsNot Nothing Then
            For Each deviceID As String In recip
                result = sendMessage(deviceID, msg, parentID, "2", userID)
                If Not result.booleanValue Then Exit For
            Next
        End If
        Return result
    End Function

    ' This function will return messages to the Web Client
    Public Function getMessageLists(ByVal clientID As Integer, ByVal category As Integer, Optional ByVal onlyNewMsgs As Boolean = True) As message()

    End Function

    Public Function getMsgHistory(ByVal msgID As Integer) As message()

    End Function

#End Region

#Region "Collector Activity Functions"

    ''' <summary>
    ''' Returns Nothing when the activity is not found or the query fails.
    ''' </summary>
    Private Function getActivityName(ByVal activityID As Integer) As String
        Dim retStr As String = Nothing
        Try
            Dim conn As New SqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            conn.Open()
            Dim strSQL As String = "SELECT activityName From mb_Activity WHERE activityID=@activityID"
            Dim cmActivity As New SqlCommand(strSQL, conn)
            cmActivity.Parameters.AddWithValue("@activityID", activityID)
            Dim rdActivity As SqlDataReader = cmActivity.ExecuteReader()
            If rdActivity.HasRows Then
                rdActivity.Read()
                retStr = rdActivity("activityName")
            End If
            rdActivity.Close()
            cmActivity.Dispose()
            conn.Close()
            conn.Dispose()
        Catch ex As Exception
            logServerError(ex, 139, Nothing)
        End Try
        Return retStr
    End Function

    ' This function retrieves the activities list as found on the server
    Public Function getActivities(ByVal clientID As Integer, Optional ByVal jobID As Integer = 0) As intMessage()
        Dim message() As intMessage
        Dim idx As Integer = 0
        Try
            Dim conn As New SqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            conn.Open()
            Dim txtSQL As String = Nothing
            ' A jobID of 0 lists every activity with deviceControl=1 by name. Any other jobID
            ' lists only that job's activities in activitySequence order.
            If jobID = 0 Then
                txtSQL = "SELECT activityID As actID, activityName FROM mb_Activity with(NOLOCK) " & _
                "WHERE deviceControl=1 ORDER BY activityName ASC"
            Else
                txtSQL = "SELECT mb_Activity.activityID As actID, mb_Activity.activityName FROM mb_Activity with(NOLOCK) " & _
                "INNER JOIN mb_JobActivity ON mb_jobActivity.activityID = mb_Activity.activityID " & _
                "WHERE mb_JobActivity.jobID=@jobID" & _
                " ORDER BY mb_JObActivity.activitySequence ASC"
            End If
            Dim cmdActivity As New SqlCommand(txtSQL, conn)
            ' When jobID is 0 the query has no @jobID, so this parameter is not used.
            cmdActivity.Parameters.AddWithValue("@jobID", jobID)
            Dim rdActivity As SqlDataReader = cmdActivity.ExecuteReader()
            If rdActivity.HasRows = True Then
                'We have rows - place them into the message
                While rdActivity.Read
                    ReDim Preserve message(idx)
                    message(idx) = New intMessage(rdActivity.Item("actID"), rdActivity.Item("activityName"))
                    idx += 1
                End While
            Else
                ' An ID of 0 marks the placeholder entry used when nothing is found.
                ReDim message(0)
                message(0) = New intMessage(0, "No activities recorded in database")
            End If
            rdActivity.Close()
            cmdActivity.Dispose()
            conn.Close()
            conn.Dispose()
        Catch ex As Exception
            ' On error the caller receives Nothing, not an array, so callers must handle Nothing
            ' as well as the placeholder entry.
            logServerError(ex, 74, Nothing)
            ReDim message(0)
            message(0) = New intMessage(0, ex.Message)
            Return Nothing
        End Try
        Return message
    End Function
    ' ------------------------------------------------------------------------------------------------------------------

    'This Function will add an activity to the JobActivity table - supplied with sequence number
    Public Function addActivity(ByVal activityID As Integer, ByVal jobID As Integer) As boolMessage
        Try
            Dim conn As New SqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            conn.Open()
            Dim sequence As Integer = 0
            ' MAX over a job with no activities still returns one row, holding NULL, so the
            ' IsDBNull test below is what gives a new job sequence 1.
            Dim txtSQL As String = "SELECT max(activitySequence) As maxActSeq FROM mb_JobActivity with(NOLOCK) WHERE jobID=@jobID"
            Dim cmdActMax As New SqlCommand(txtSQL, conn)
            cmdActMax.Parameters.AddWithValue("@jobID", jobID)
            Dim rdActMax As SqlDataReader = cmdActMax.ExecuteReader()
            If rdActMax.Read() AndAlso Not IsDBNull(rdActMax.Item("maxActSeq")) Then
                ' The new activity goes after the current last one. With sequences 1, 2 and 5 it
                ' gets 6.
                sequence = rdActMax.Item("maxActSeq") + 1
            Else
                sequence = 1
            End If
            rdActMax.Close()
            cmdActMax.Dispose()
            ' Every row added here has iterative set to 1.
            Dim sqlSQL = "INSERT INTO mb_jobActivity (jobID, activityID, activitySequence, iterative) " & _
            "VALUES (@jobID,@activityID,@sequence,1)"
            Dim cmdNewAct As New SqlCommand(sqlSQL, conn)
            cmdNewAct.Parameters.AddWithValue("@jobID", jobID)
            cmdNewAct.Parameters.AddWithValue("@activityID", activityID)
            cmdNewAct.Parameters.AddWithValue("@sequence", sequence)
            cmdNewAct.ExecuteNonQuery()
            cmdNewAct.Dispose()
            conn.Dispose()
            Return New boolMessage(True, "The activity was successfully added")
        Catch ex As Exception
            logServerError(ex, 75, Nothing)
            Return New boolMessage(False, ex.Message)
        End Try
    End Function

    ' This function is used to move the activity up or down the queue
    Public Function moveActivity(ByVal activityID As Integer, ByVal jobID As Integer, ByVal dir As String) As boolMessage

    End Function
    ' --------------------------------------------------------------------------------------------------------------------
    ' This function will return the components of an activity as input by the Admin user
    Public Function getActivityComponents(ByVal activityID As Integer) As activityComponent()

    End Function

    ' --------------------------------------------------------------------------------------------------------------------
    Public Function getComponent(ByVal componentID As Integer) As activityComponent

    End Function

    ' ---------------------------------------------------------------------------------------------------------------------
#End Region

#Region "Drone Handling Functions"

    ' Function to check for the presence of Panic alarms that have not been thrown yet. This function is used within the
    ' drone function and will check to see if any panic alarms have been sent to the server from the devices

    <WebMethod()> _
    Public Function getPanic(ByVal clientID As Integer, ByVal err As String) As communication()
        ' Stays Nothing when no alarm matches, so callers get Nothing rather than an empty array.
        Dim panicList() As communication = Nothing
        Try
            'Open the first connection
            Dim connString = System.Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString
            Dim conn As New SqlConnection(connString)
            conn.Open()
            'Create secondary connection to update
            Dim connUpdate As New SqlConnection(connString)
            connUpdate.Open()
            Dim i As Integer = 0
            Dim txtSQL As String = "SELECT mb_Panic.* FROM mb_Panic with(NOLOCK) " & _
            "INNER JOIN mb_deviceNumber ON mb_deviceNumber.deviceID=mb_Panic.deviceID " & _
            "WHERE ((mb_Panic.done=0) AND (mb_deviceNumber.clientID=@clientID))"
            Dim cmdPanic As New SqlCommand(txtSQL, conn)
            cmdPanic.Parameters.AddWithValue("@clientID", clientID)
            Dim rdPanic As SqlDataReader = cmdPanic.ExecuteReader
            ' Chceck for alarms that have not been picked up by the system and resend a message back to the mobile device
            If rdPanic.HasRows = True Then
                While rdPanic.Read
                    ' Eight slots (0 to 7) in a fixed order: panicID, userID, areaID, vehicleID,
                    ' latitude, longitude, logDate, deviceID. The closed entries use the same
                    ' order.
                    Dim panic(7) As String
                    panic(0) = rdPanic.Item("panicID")
                    panic(1) = rdPanic.Item("userID")
                    panic(2) = rdPanic.Item("areaID")
                    panic(3) = rdPanic.Item("vehicleID")
                    panic(4) = rdPanic.Item("latitude")
                    panic(5) = rdPanic.Item("longitude")
                    panic(6) = formatDate(rdPanic.Item("logDate"))
                    panic(7) = rdPanic.Item("deviceID")
                    ReDim Preserve panicList(i)
                    panicList(i) = New communication("panic", "new", panic)
                    ' !NOTE: The Server MUST ensure that the Mobile Device responds to the Panic alarm with a status change update before the drone continues
                    i += 1
                    ' Each alarm is marked done=1 as soon as it is added to the list, so it is
                    ' sent only once. If an error stops the loop, the alarms already in the list
                    ' are already marked done.
                    Dim dbSQL As String = "UPDATE mb_Panic SET done=1 WHERE panicID=@panicID"
                    Dim cmdUpStat As New SqlCommand(dbSQL, connUpdate)
                    cmdUpStat.Parameters.AddWithValue("@panicID", rdPanic.Item("panicID"))
                    cmdUpStat.ExecuteNonQuery()
                    cmdUpStat.Dispose()
                    ' -- This does not accomodate check calls or any relations between the panic and responses to it.
                End While
            End If
            ' This reader must be closed before the next command runs on conn, which cannot open a
            ' second reader while this one is open.
            rdPanic.Close()
            cmdPanic.Dispose()
            'Check the panic update table for the current client to see whether any close actions have been initiated on the triggered panic
            Dim panSQL As String = "SELECT mb_Panic.* FROM mb_Panic with(NOLOCK) " & _
            "INNER JOIN mb_deviceNumber ON mb_deviceNumber.deviceID = mb_Panic.deviceID " & _
                        "WHERE (mb_Panic.done=3) AND (mb_deviceNumber.clientID=@clientID)"
            Dim cmdPanSTat As New SqlCommand(panSQL, conn)
            cmdPanSTat.Parameters.AddWithValue("@clientID", clientID)
            Dim rdPanStat As SqlDataReader = cmdPanSTat.ExecuteReader()
            If rdPanStat.HasRows = True Then
                While rdPanStat.Read
                    ' We now need to loop through for all panic response updates
                    Dim panicResp(7) As String
                    panicResp(0) = rdPanStat.Item("panicID")
                    panicResp(1) = rdPanStat.Item("userID")
                    panicResp(2) = rdPanStat.Item("areaID")
                    panicResp(3) = rdPanStat.Item("vehicleID")
                    panicResp(4) = rdPanStat.Item("latitude")
                    panicResp(5) = rdPanStat.Item("longitude")
                    panicResp(6) = formatDate(rdPanStat.Item("logDate"))
                    panicResp(7) = rdPanStat.Item("deviceID")

                    ' i carries on from the first loop, so closed entries follow the new ones in
                    ' the same array.
                    ReDim Preserve panicList(i)
                    panicList(i) = New communication("panic", "closed", panicResp)
                    i += 1
                    ' Now we must update the panic update information to indicate that the drone has been thrown
                    Dim dbUpdApp As String = "UPDATE mb_Panic SET done=1 WHERE panicID=@panicID"
                    Dim cmdUpdPanStat As New SqlCommand(dbUpdApp, connUpdate)
                    cmdUpdPanStat.Parameters.AddWithValue("@panicID", rdPanStat.Item("panicID"))
                    cmdUpdPanStat.ExecuteNonQuery()
                    cmdUpdPanStat.Dispose()
                End While
            End If
            rdPanStat.Close()
            cmdPanSTat.Dispose()
            connUpdate.Close()
            connUpdate.Dispose()
            conn.Close()
            conn.Dispose()
        Catch ex As Exception
            logServerError(ex, 78, Nothing)
            err = ex.Message
        End Try
        Return panicList
    End Function
    ' Function to test a signal from within the WAP
    <WebMethod()> _
    Public Function sendTestData(ByVal deviceID As String, ByVal notifyID As Integer, ByVal notifyType As String, ByVal jobLink As Integer, ByVal OBNumber As String, ByVal signalTime As String, ByVal alarmType As String, ByVal zone As String, ByVal zoneDesc As String, ByVal actualInfo As String, ByVal rawData As String, ByVal decoder As String, ByVal transmitter As String) As boolMessage
        ' Test signals are stored with done=0. Nothing strings are stored as empty strings, and
        ' signalTime is stored as the text supplied.
        Try
            Dim conn As New SqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            conn.Open()
            Dim txtSQL As String = "INSERT INTO mb_testSignal (deviceID, notifyID, notifyType, jobLink, OBnumber, signalTime, alarmType, zone, zoneDesc, actualInfo, rawData, decoder, transmitter, done) VALUES " & _
            "(@deviceID,@notifyID,@notifyType,@jobLink,@OBNumber, @signalTime,@alarmType, @zone, @zoneDesc,@actualInfo, @rawData, @decoder, @transmitter, 0)"
            Dim cmdTestData As New SqlCommand(txtSQL, conn)
            cmdTestData.Parameters.AddWithValue("@deviceID", If(deviceID, ""))
            cmdTestData.Parameters.AddWithValue("@notifyID", notifyID)
            cmdTestData.Parameters.AddWithValue("@notifyType", If(notifyType, ""))
            cmdTestData.Parameters.AddWithValue("@jobLink", jobLink)
            cmdTestData.Parameters.AddWithValue("@OBNumber", If(OBNumber, ""))
            cmdTestData.Parameters.AddWithValue("@signalTime", If(signalTime, ""))
            cmdTestData.Parameters.AddWithValue("@alarmType", If(alarmType, ""))
            cmdTestData.Parameters.AddWithValue("@zone", If(zone, ""))
            cmdTestData.Parameters.AddWithValue("@zoneDesc", If(zoneDesc, ""))
            cmdTestData.Parameters.AddWithValue("@actualInfo", If(actualInfo, ""))
            cmdTestData.Parameters.AddWithValue("@rawData", If(rawData, ""))
            cmdTestData.Parameters.AddWithValue("@decoder", If(decoder, ""))
            cmdTestData.Parameters.AddWithValue("@transmitter", If(transmitter, ""))
            cmdTestData.ExecuteNonQuery()
            cmdTestData.Dispose()
            conn.Dispose()
            Return New boolMessage(True, "Successfully sent test data")
        Catch ex As Exception
            logServerError(ex, 93, Nothing)
            Return New boolMessage(False, ex.Message)
        End Try
    End Function

#End Region

#Region "Utility Functions"
    ' Function to trap NULL values
    Private Function assignValue(ByVal rd As SqlDataReader, ByVal fieldName As String) As String
        ' Returns Nothing for a database NULL, so callers can test the result with IsNothing
        ' instead of IsDBNull.
        If IsDBNull(rd(fieldName)) = False Then
            Return rd(fieldName)
        Else
            Return Nothing
        End If
    End Function

    'Function to strip out invalid parts of text strings - to help the mobile device keep in parsing order (ie no pipes, commas or semicolons)
    Private Function formatText(ByVal inStr As String) As String
        ' Strips the characters the device uses as separators. The ampersand becomes a plus, so
        ' "A&B, Ltd" comes out as "A+B Ltd".
        Dim tmpStr As String = Nothing
        Try
            tmpStr = Replace(inStr, "|", "")
            tmpStr = Replace(tmpStr, ";", "")
            tmpStr = Replace(tmpStr, ",", "")
            tmpStr = Replace(tmpStr, "<", "")
            tmpStr = Replace(tmpStr, ">", "")
            tmpStr = Replace(tmpStr, "&", "+")
            Return tmpStr
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    'Function to strip out invalid parts of text strings - to help the message process in parsing order (ie no pipes)
    Private Function formatArray(ByVal inStr As String) As String
        ' Unlike formatText, commas and semicolons are kept. Pipes, angle brackets are removed and
        ' an ampersand is escaped, so "a&b|c" becomes "a&amp;bc".
        Dim tmpStr As String = Nothing
        Try
            tmpStr = Replace(inStr, "|", "")
            tmpStr = Replace(tmpStr, "<", "")
            tmpStr = Replace(tmpStr, ">", "")
            ' No earlier step touches the ampersand, so the "&amp;" produced here is never
            ' stripped again.
            tmpStr = Replace(tmpStr, "&", "&amp;")
            Return tmpStr
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    ' Function to extract the list of reports as supplied in the StoredReports table
    Private Function getReportOptions(ByVal category As Integer) As String
        ' Builds "id,text;" pairs with a trailing semicolon. Reports 4 "Daily" and 7 "Week, end"
        ' give "4,Daily;7,Week end;".
        Dim retStr As String = Nothing
        Try
            Dim conn As New SqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            conn.Open()
            Dim txtSQL As String = "SELECT * FROM mb_Reports with(NOLOCK) WHERE reportCategory=@category"
            Dim cmdReport As New SqlCommand(txtSQL, conn)
            cmdReport.Parameters.AddWithValue("@category", category)
            Dim rdReport As SqlDataReader = cmdReport.ExecuteReader()
            ' With no reports the result is Nothing, not an empty string. On error, whatever was
            ' built before the failure is returned.
            If rdReport.HasRows = True Then
                While rdReport.Read
                    ' The text goes through formatText so a comma or semicolon in it cannot split
                    ' a pair.
                    retStr = retStr & rdReport.Item("reportID") & "," & formatText(rdReport.Item("reportText")) & ";"
                End While
            End If
            rdReport.Close()
            cmdReport.Dispose()
            conn.Close()
            conn.Dispose()
        Catch ex As Exception
            logServerError(ex, 50207, Nothing)
        End Try
        Return retStr
    End Function

#End Region

End Class
