' Serves a mobile client and keeps the server's tables in step with a listener system, all through
' stored procedures and direct SQL on the configured databases. getUpdate_NewVersion reads the
' waiting updates for a client and turns each row into a communication whose field array depends
' on the row's item type and status. getListenerSystemInformation takes a listener snapshot and
' runs a mark, upsert and delete pass so that the client's user and vehicle-area rows end up
' matching it. updateResponseStat reads one response, maps its status to the outward wording and
' hands it to updateResponseStatus, which wraps it in a DESPATCH XML document and sends it through
' QueryExecuter. Most failures are logged with errorHandler.logServerError under a numeric code,
' and the caller gets Nothing or a False message instead of an exception.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Web
Imports System.Math
Imports System.IO
Imports System.Xml
Imports System.Xml.Serialization
Imports System.Security.Cryptography
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports mobileEngine.errorHandler
Imports System.Linq
Imports System.Configuration
Imports System.Data.Common
Imports System.Data.SqlClient
Partial Public Class mobile
    Inherits System.Web.Services.WebService

#Region "MobileReference code"
    ''' <summary>
    ''' Runs mb_GetWaitingUpdates for the client and converts each row of the first result table
    ''' into a communication. Slot i of the result always matches row i. The method returns Nothing
    ''' when there are no rows or when any step throws, because the exception is only logged.
    ''' </summary>
    Public Function getUpdate_NewVersion(ByVal clientID As Integer, ByVal err As String) As communication()
        Dim comm() As communication
        Dim dB As Database = Nothing
        Dim dbCmd As DbCommand = Nothing
        ' The New DataSet is replaced by the one ExecuteDataSet returns, so the Finally block
        ' disposes whichever set is current.
        Dim dSet As New DataSet

        Try
            dB = DatabaseFactory.CreateDatabase()
            dbCmd = dB.GetStoredProcCommand("mb_GetWaitingUpdates")
            dB.AddInParameter(dbCmd, "clientID", DbType.Int32, clientID)
            dSet = dB.ExecuteDataSet(dbCmd)

            'serialise
            'tables are communication, and log

            If dSet.Tables.Count > 0 Then
                ' Select() with no filter returns every row in table order, which keeps the row
                ' index and the comm index equal.
                Dim dRows() As DataRow = dSet.Tables(0).Select()
                For i = 0 To UBound(dRows)
                    ' Rows that are not responses are either log entries or plain communications,
                    ' and they carry their own item type through. Response rows are remapped by
                    ' status further down.
                    If Not dRows(i)("itemType").ToString = "response" Then
                        If dRows(i)("itemType").ToString = "log" Then

                            ' Log rows carry seven fields, and only field5 is treated as a date.
                            ' The rest are passed through as text.
                            Dim log As String() = {
                                 dRows(i)("field0").ToString, dRows(i)("field1").ToString, dRows(i)("field2").ToString,
                                 dRows(i)("field3").ToString, dRows(i)("field4").ToString, formatDate(dRows(i)("field5").ToString),
                                 dRows(i)("field6").ToString}

                            ' The array grows to the current row index rather than by one. A row
                            ' whose response status matches no Case below gets no slot assignment,
                            ' so it stays Nothing. If such a row is last, the array simply ends
                            ' before it.
                            ReDim Preserve comm(i)
                            comm(i) = New communication("log", dRows(i)("status").ToString, log)

                        Else

                            ' Non-log, non-response rows carry eleven fields, with the date in
                            ' field6 rather than field5.
                            Dim com As String() = {
                                 dRows(i)("field0").ToString, dRows(i)("field1").ToString, dRows(i)("field2").ToString,
                                 dRows(i)("field3").ToString, dRows(i)("field4").ToString, dRows(i)("field5").ToString,
                                 formatDate(dRows(i)("field6").ToString), dRows(i)("field7").ToString,
                                 dRows(i)("field8").ToString, dRows(i)("field9").ToString, dRows(i)("field10").ToString}

                            ReDim Preserve comm(i)
                            comm(i) = New communication(dRows(i)("itemType").ToString, dRows(i)("status").ToString, com)
                        End If
                    Else
                        ' Maps the stored response status onto the word sent to the device. "en
                        ' route" becomes "accepted" and "On client premises" becomes "arrived".
                        ' The other listed statuses keep their name, and any other status falls
                        ' through with no entry.
                        Select Case dRows(i)("status").ToString
                            Case "en route"
                                ' For an accepted response, fields 7, 8 and 10 are sent as
                                ' Nothing. Only the identifying fields, the formatted time and
                                ' field9 are filled.
                                Dim com As String() = {
                                 dRows(i)("field0").ToString, dRows(i)("field1").ToString, dRows(i)("field2").ToString,
                                 dRows(i)("field3").ToString, dRows(i)("field4").ToString, dRows(i)("field5").ToString,
                                 formatDate(dRows(i)("field6").ToString), Nothing,
                                 Nothing, dRows(i)("field9").ToString, Nothing}

                                ReDim Preserve comm(i)
                                comm(i) = New communication("response", "accepted", com)

                            ' A declined response is blanked in the same shape as an accepted one:
                            ' fields 7, 8 and 10 are Nothing.
                            Case "declined"
                                Dim com As String() = {
                                 dRows(i)("field0").ToString, dRows(i)("field1").ToString, dRows(i)("field2").ToString,
                                 dRows(i)("field3").ToString, dRows(i)("field4").ToString, dRows(i)("field5").ToString,
                                 formatDate(dRows(i)("field6").ToString), Nothing,
                                 Nothing, dRows(i)("field9").ToString, Nothing}

                                ReDim Preserve comm(i)
                                comm(i) = New communication("response", "declined", com)

                            ' An arrival carries fields 7 to 9 but leaves field10 empty. A closed
                            ' or incident response carries all eleven fields.
                            Case "On client premises"
                                Dim com As String() = {
                                 dRows(i)("field0").ToString, dRows(i)("field1").ToString, dRows(i)("field2").ToString,
                                 dRows(i)("field3").ToString, dRows(i)("field4").ToString, dRows(i)("field5").ToString,
                                 formatDate(dRows(i)("field6").ToString), dRows(i)("field7").ToString,
                                 dRows(i)("field8").ToString, dRows(i)("field9").ToString, Nothing}

                                ReDim Preserve comm(i)
                                comm(i) = New communication("response", "arrived", com)
                            Case "closed"
                                Dim com As String() = {
                                 dRows(i)("field0").ToString, dRows(i)("field1").ToString, dRows(i)("field2").ToString,
                                 dRows(i)("field3").ToString, dRows(i)("field4").ToString, dRows(i)("field5").ToString,
                                 formatDate(dRows(i)("field6").ToString), dRows(i)("field7").ToString,
                                 dRows(i)("field8").ToString, dRows(i)("field9").ToString, dRows(i)("field10").ToString}

                                ReDim Preserve comm(i)
                                comm(i) = New communication("response", "closed", com)
                            Case "incident"
                                Dim com As String() = {
                                 dRows(i)("field0").ToString, dRows(i)("field1").ToString, dRows(i)("field2").ToString,
                                 dRows(i)("field3").ToString, dRows(i)("field4").ToString, dRows(i)("field5").ToString,
                                 formatDate(dRows(i)("field6").ToString), dRows(i)("field7").ToString,
                                 dRows(i)("field8").ToString, dRows(i)("field9").ToString, dRows(i)("field10").ToString}

                                ReDim Preserve comm(i)
                                comm(i) = New communication("response", "incident", com)
                            ' A transmitted response uses the same shape as an accepted or
                            ' declined one.
                            Case "transmitted"
                                Dim com As String() = {
                                 dRows(i)("field0").ToString, dRows(i)("field1").ToString, dRows(i)("field2").ToString,
                                 dRows(i)("field3").ToString, dRows(i)("field4").ToString, dRows(i)("field5").ToString,
                                 formatDate(dRows(i)("field6").ToString), Nothing,
                                 Nothing, dRows(i)("field9").ToString, Nothing}

                                ReDim Preserve comm(i)
                                comm(i) = New communication("response", "transmitted", com)
                            ' A cancelled response also drops field9, so only fields 0 to 6
                            ' remain.
                            Case "cancelled"
                                Dim com As String() = {
                                 dRows(i)("field0").ToString, dRows(i)("field1").ToString, dRows(i)("field2").ToString,
                                 dRows(i)("field3").ToString, dRows(i)("field4").ToString, dRows(i)("field5").ToString,
                                 formatDate(dRows(i)("field6").ToString), Nothing,
                                 Nothing, Nothing, Nothing}

                                ReDim Preserve comm(i)
                                comm(i) = New communication("response", "cancelled", com)
                        End Select

                    End If
                Next
            End If

        Catch ex As Exception
            ' Code 53000 marks failures here. The client ID goes in the message so the failing
            ' client can be found in the log.
            errorHandler.logServerError(ex, 53000, "getUpdate: clientID=" & clientID)
        Finally
            If Not IsNothing(dbCmd) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            If Not IsNothing(dB) Then
                dB = Nothing
            End If
            If Not IsNothing(dSet) Then
                dSet.Dispose()
                dSet = Nothing
            End If
        End Try

        ' comm is never assigned before the loop, so an empty or missing first table returns
        ' Nothing rather than an empty array.
        Return comm
    End Function

    ''' <summary>
    ''' Re-renders a date string as day, short month name, four-digit year and 24-hour time. Input
    ''' that cannot be parsed is swallowed by the empty Catch. The function result is then never
    ''' assigned, so it returns Nothing.
    ''' </summary>
    Private Function formatDate(ByVal dateString As String) As String

        Try
            ' Parsing and formatting both use the server's current culture, so the month
            ' abbreviation follows that culture.
            formatDate = Convert.ToDateTime(dateString).ToString("dd MMM yyyy HH:mm:ss")
        Catch ex As Exception

        End Try

    End Function

    ''' <summary>
    ''' Signs the device out of the area through mb_logoutDeviceNew. Failures are logged under 50400
    ''' and passed back to the caller as a False message.
    ''' </summary>
    <WebMethod()>
    Public Function resetArea(ByVal areaCode As String, ByVal deviceID As String) As boolMessage
        ' The Database object is only released here and not disposed. The command is the only
        ' resource disposed in Finally.
        Dim dB As Database = Nothing
        Dim dbCmd As DbCommand = Nothing

        Try
            dB = DatabaseFactory.CreateDatabase
            dbCmd = dB.GetStoredProcCommand("mb_logoutDeviceNew")
            dB.AddInParameter(dbCmd, "areaCode", DbType.String, areaCode)
            dB.AddInParameter(dbCmd, "deviceID", DbType.String, deviceID)
            dB.ExecuteNonQuery(dbCmd)
            resetArea = New boolMessage(True, "Successfully logged out")

        Catch ex As Exception
            errorHandler.logServerError(ex, 50400, "ResetArea: areaCode=" & areaCode & "; deviceID=" & deviceID)
            resetArea = New boolMessage(False, ex.Message)
        Finally
            If Not IsNothing(dbCmd) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            If Not IsNothing(dB) Then
                dB = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Records an error reported by a remote application through mb_LogError. It returns nothing
    ''' and swallows every failure, including a failed insert, so the caller never learns whether
    ''' the entry was stored.
    ''' </summary>
    <WebMethod()> _
    Public Sub logErrorNew(ByVal errMsg As String, <System.Xml.Serialization.XmlElement("errInnerEx")> ByVal innerExc As String, ByVal errStackTrace As String,
                           ByVal errID As Integer, ByVal application As String, ByVal clientID As Integer,
                           ByVal errorParams As String)
        Try

            If (clientID = 0) Then clientID = 0
            ' The parameters are appended to the message only when errorParams has text. The
            ' application name below is always appended to errorParams.
            If errorParams <> Nothing Then
                errMsg = errMsg & ". " & errorParams
            End If
            ' The extra-info column therefore holds the caller's parameters followed by ";
            ' Application: " and the application name.
            errorParams = errorParams & "; Application: " & application
            Dim dB As Database = Nothing
            Dim cmd As DbCommand = Nothing

            Try
                dB = DatabaseFactory.CreateDatabase
                cmd = dB.GetStoredProcCommand("mb_LogError")

                dB.AddInParameter(cmd, "errID", DbType.Int32, errID)
                dB.AddInParameter(cmd, "errMessage", DbType.String, errMsg)
                dB.AddInParameter(cmd, "errInnerException", DbType.String, innerExc)
                dB.AddInParameter(cmd, "errStackTrace", DbType.String, errStackTrace)
                ' The client ID is stored in the errCommsServer column of the error log.
                dB.AddInParameter(cmd, "errCommsServer", DbType.Int32, clientID)
                dB.AddInParameter(cmd, "extraInfo", DbType.String, errorParams)

                dB.ExecuteNonQuery(cmd)

            Catch ex As Exception

            Finally
                If Not IsNothing(cmd) Then
                    cmd.Dispose()
                    cmd = Nothing
                End If
                If Not IsNothing(dB) Then
                    dB = Nothing
                End If
            End Try
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Brings the client's mb_ClientUsers and mb_ClientVehicleAreas in line with the listener's
    ''' snapshot. Table 0 of dSet holds users and table 1 holds vehicle areas. Each set is cleared
    ''' to Updated = 'N', every snapshot row is upserted, and rows still marked 'N' are deleted. The
    ''' order must hold: deleting before the upserts would remove every row, and marking after them
    ''' would flag valid rows.
    ''' </summary>
    <WebMethod()> _
    Public Sub getListenerSystemInformation(ByVal dSet As DataSet, ByVal clientID As Integer)
        Dim dRows, aVRows As DataRow()
        Dim sqlConn As SqlClient.SqlConnection = Nothing

        Try
            ' The SQL statements here run on one connection and outside any transaction. A failure
            ' part way leaves earlier updates and deletes in place.
            sqlConn = New SqlClient.SqlConnection(ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            sqlConn.Open()
            Dim stmtu, sqlStmt1, sqlStmt2, stmt As String
            ' Marks every user of this client as not yet seen. It relies on
            ' mb_UpdateUserCredentials to set rows back to 'Y', as the delete comment below
            ' states.
            stmtu = "update mb_ClientUsers set Updated = 'N' where clientID=" & clientID
            Dim sqlCmdu As SqlClient.SqlCommand = New SqlClient.SqlCommand(stmtu, sqlConn)
            sqlCmdu.ExecuteNonQuery()
            sqlCmdu.Dispose()

            If dSet.Tables.Count > 0 Then
                ' With no rows, or no table at all, nothing is re-marked. The delete below then
                ' removes every user of the client.
                dRows = dSet.Tables(0).Select()
                If dRows.Length > 0 Then
                    For i = 0 To UBound(dRows)
                        'CALL THE STORED PROCEDURE/S THAT WILL UPDATE/S THE AREAS/VEH & USER INFO 
                        'USING Region, SA(Subarea), Emcall Supertype, TS, CAD, FDCL 
                        updateUserCredentials(dRows(i)("userID").ToString, dRows(i)("userPassword").ToString, dRows(i)("userType").ToString, dRows(i)("userGrade").ToString, CType(dRows(i)("UserNo").ToString, Integer), dRows(i)("Enabled").ToString, clientID)
                    Next
                End If
            End If

            'for items in mb_ClientUsers that were not set to Updated = 'Y' - delete rows --- these are the deleted ones in the listener

            sqlStmt1 = "delete  from mb_ClientUsers where Updated = 'N' and clientID=" & clientID
            ' If any upsert threw, execution jumps to the Catch and this delete never runs. The
            ' rows stay marked 'N' until the next successful sync.
            Dim sqlCmd1 As SqlClient.SqlCommand = New SqlClient.SqlCommand(sqlStmt1, sqlConn)
            sqlCmd1.ExecuteNonQuery()
            sqlCmd1.Dispose()

            ' The vehicle-area pass repeats the user pass: mark, upsert from table 1, then sweep.
            stmtu = "update mb_ClientVehicleAreas set Updated = 'N' where clientID=" & clientID
            Dim sqlCmd As SqlClient.SqlCommand = New SqlClient.SqlCommand(stmtu, sqlConn)
            sqlCmd.ExecuteNonQuery()
            sqlCmd.Dispose()

            ' A snapshot with only one table leaves every vehicle-area row at 'N', so all of the
            ' client's areas are deleted.
            If dSet.Tables.Count > 1 Then

                'use uDivision, uSubdivision, uMainArea, uSubArea, uVehCode, uCADVehicleID, uRegNo THESE ARE THE PARAMETERS FROM listener
                aVRows = dSet.Tables(1).Select()
                If aVRows.Length > 0 Then
                    'Update the mb_ClientAreas
                    For i = 0 To UBound(aVRows)
                        'CALL THE STORED PROCEDURE/S THAT WILL UPDATE/S THE AREAS/VEH & USER INFO 
                        'USING Region, SA(Subarea), Emcall Supertype, TS, CAD, FDCL
                        updateAreasVehicles(aVRows(i)("division").ToString, aVRows(i)("subDivision").ToString, aVRows(i)("mainArea").ToString, aVRows(i)("subArea").ToString, aVRows(i)("vehicleCode").ToString, CType(aVRows(i)("vehicleId").ToString, Integer), aVRows(i)("RegNo").ToString, clientID)
                    Next
                End If

            End If

            'for items in mb_ClientVehicleAreas that were not set to Updated = 'Y' - delete rows
            'delete them from the database so that rows which are no longer present are removed

            sqlStmt2 = "delete  from mb_ClientVehicleAreas where Updated = 'N' and clientID=" & clientID
            Dim sqlCmd2 As SqlClient.SqlCommand = New SqlClient.SqlCommand(sqlStmt2, sqlConn)
            sqlCmd2.ExecuteNonQuery()
            sqlCmd2.Dispose()

            ' The connection is closed here on success. Finally disposes it again, which also
            ' covers the failure path.
            sqlConn.Close()
            sqlConn.Dispose()

        Catch ex As Exception
            ' Any exception, including a non-numeric UserNo or vehicleId failing CType in the
            ' loops, stops the remaining steps. It is logged under 50050 without the client ID.
            errorHandler.logServerError(ex, 50050, "MobileEngine: getListenerSystemInformation")
            Return
        Finally
            ' Clearing dSet only drops this method's reference. The caller's DataSet is left as it
            ' was.
            If Not IsNothing(dSet) Then
                dSet = Nothing
            End If
            If Not IsNothing(sqlConn) Then
                sqlConn.Dispose()
                sqlConn = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Upserts one vehicle-area row for the client through mb_UpdateAreasVehicles.
    ''' </summary>
    Private Sub updateAreasVehicles(ByVal Division As String, _
                                    ByVal SubDivision As String, _
                                    ByVal MainArea As String, _
                                    ByVal SubArea As String, _
                                    ByVal vehicleCode As String, _
                                    ByVal vehicleId As Integer, _
                                    ByVal RegNo As String, _
                                    ByVal clientID As Integer)
        Dim dB As Database = Nothing
        Dim dbCmd As DbCommand = Nothing
        Try
            dB = DatabaseFactory.CreateDatabase
            dbCmd = dB.GetStoredProcCommand("mb_UpdateAreasVehicles")

            dB.AddInParameter(dbCmd, "division", DbType.String, Division)
            dB.AddInParameter(dbCmd, "subDivision", DbType.String, SubDivision)
            dB.AddInParameter(dbCmd, "mainArea", DbType.String, MainArea)
            dB.AddInParameter(dbCmd, "subArea", DbType.String, SubArea)
            dB.AddInParameter(dbCmd, "vehicleCode", DbType.String, vehicleCode)
            dB.AddInParameter(dbCmd, "vehicleId", DbType.Int32, vehicleId)
            dB.AddInParameter(dbCmd, "RegNo", DbType.String, RegNo)
            dB.AddInParameter(dbCmd, "clientID", DbType.Int32, clientID)
            dB.ExecuteNonQuery(dbCmd)

        Catch ex As Exception

            ' The exception is rethrown so that getListenerSystemInformation stops its pass and
            ' logs the failure once.
            Throw ex
        Finally
            If Not IsNothing(dbCmd) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            If Not IsNothing(dB) Then
                dB = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Upserts one user row for the client through mb_UpdateUserCredentials. The password is passed
    ''' to the procedure exactly as it arrived in the snapshot.
    ''' </summary>
    Private Sub updateUserCredentials(ByVal userID As String, _
                                      ByVal userPassword As String, _
                                      ByVal userType As String, _
                                      ByVal userGrade As String, _
                                      ByVal UserNo As Integer, _
                                      ByVal Enabled As String, _
                                      ByVal clientID As Integer)
        Dim dB As Database = Nothing
        Dim dbCmd As DbCommand = Nothing
        Try
            dB = DatabaseFactory.CreateDatabase
            dbCmd = dB.GetStoredProcCommand("mb_UpdateUserCredentials")

            dB.AddInParameter(dbCmd, "userID", DbType.String, userID)
            dB.AddInParameter(dbCmd, "userPassword", DbType.String, userPassword)
            dB.AddInParameter(dbCmd, "userType", DbType.String, userType)
            dB.AddInParameter(dbCmd, "userGrade", DbType.String, userGrade)
            dB.AddInParameter(dbCmd, "userNo", DbType.Int32, UserNo)
            dB.AddInParameter(dbCmd, "Enabled", DbType.String, Enabled)
            dB.AddInParameter(dbCmd, "clientID", DbType.Int32, clientID)
            dB.ExecuteNonQuery(dbCmd)
        Catch ex As Exception

            ' The exception is rethrown so that the caller's single Catch handles it, as in
            ' updateAreasVehicles.
            Throw ex
        Finally
            If Not IsNothing(dbCmd) Then
                dbCmd.Dispose()
                dbCmd = Nothing
            End If
            If Not IsNothing(dB) Then
                dB = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Reads one response row and forwards its current state to the listener. The time and
    ''' coordinates are chosen by status: start time and position for "en route", arrival time and
    ''' position for "On client premises", and end time for closed, declined and cancelled. A closed
    ''' response pairs the end time with the arrival position.
    ''' </summary>
    Private Sub updateResponseStat(ByVal responseID As Integer)
        Dim sqlConn As SqlConnection = Nothing
        Dim status As String = Nothing
        Dim report As String
        Dim statusTime As New DateTime
        Dim lat, [long] As String
        Try
            sqlConn = New SqlClient.SqlConnection(ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            sqlConn.Open()
            report = Nothing
            ' NOLOCK reads without waiting on other writers. Only the first row returned is used.
            Dim queryString As String = "SELECT * FROM mb_Responses with(NOLOCK) WHERE responseID=" & responseID
            Dim command As SqlCommand = New SqlCommand(queryString, sqlConn)
            Dim reader As SqlDataReader = command.ExecuteReader()

            ' When no row exists for the ID, nothing is sent and the method ends silently.
            If reader.HasRows Then
                reader.Read()
                If Not IsDBNull(reader("report")) Then
                    report = reader("report")
                Else
                    report = Nothing
                End If
                ' Any other status leaves status, lat and long as Nothing and statusTime at the
                ' default DateTime. That default is still formatted and sent with the document.
                Select Case reader("status")
                    Case "en route"
                        statusTime = CDate(reader("startTime"))
                        lat = reader("latitude")
                        [long] = reader("longitude")
                        status = "accepted"
                    ' Status words are mapped the same way as in getUpdate_NewVersion, so the
                    ' device and the listener see the same terms.
                    Case "On client premises"
                        statusTime = CDate(reader("arriveTime"))
                        lat = reader("arriveLat")
                        [long] = reader("arriveLong")
                        status = "arrived"
                    Case "closed"
                        statusTime = CDate(reader("endTime"))
                        lat = reader("arriveLat")
                        [long] = reader("arriveLong")
                        status = "closed"
                    Case "declined"
                        statusTime = CDate(reader("endTime"))
                        lat = reader("latitude")
                        [long] = reader("longitude")
                        status = "declined"
                    Case "cancelled"
                        statusTime = CDate(reader("endTime"))
                        lat = reader("latitude")
                        [long] = reader("longitude")
                        status = "cancelled"
                End Select
                ' statusTime is converted to a string and then re-parsed by formatDate, so the
                ' listener receives the same day-month-year text the device gets.
                updateResponseStatus(reader("responseID"), reader("listenerID"), reader("deviceID"), status, formatDate(statusTime), lat, [long], reader("barcode"), report)
            End If
        Catch ex As Exception
            ' Code 95 is logged with no context, so the response ID does not appear in the log
            ' entry.
            errorHandler.logServerError(ex, 95, Nothing)
        Finally
            If Not IsNothing(sqlConn) Then
                sqlConn.Dispose()
                sqlConn = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Builds the DESPATCH document element by element, inserting each value as given but the
    ''' barcode text, which is escaped (the report is stored as markup), and sends it as the single
    ''' input parameter.
    ''' </summary>
    Private Function updateResponseStatus(ByVal notifyID As String, _
                                          ByVal OBNumber As String, _
                                          ByVal mobileDevice As String, _
                                          ByVal status As String, _
                                          ByVal sendDate As String, _
                                          ByVal latitude As String, _
                                          ByVal longitude As String, _
                                          ByVal barcode As String, _
                                          ByVal report As String)
        Try
            Dim updateDoc As String
            updateDoc = "<DESPATCH>"
            updateDoc = updateDoc & "<NotifyId>" & notifyID & "</NotifyId>"
            updateDoc = updateDoc & "<OBNumber>" & OBNumber & "</OBNumber>"
            updateDoc = updateDoc & "<MobileDevice>" & mobileDevice & "</MobileDevice>"
            updateDoc = updateDoc & "<Status>" & status & "</Status>"
            updateDoc = updateDoc & "<SendDate>" & sendDate & "</SendDate>"
            updateDoc = updateDoc & "<latitude>" & latitude & "</latitude>"
            updateDoc = updateDoc & "<longitude>" & longitude & "</longitude>"
            ' SecurityElement.Escape replaces the five XML special characters in the barcode with
            ' entities, so a barcode containing angle brackets or ampersands cannot break the
            ' document.
            updateDoc = updateDoc & "<barcode>" & System.Security.SecurityElement.Escape(barcode) & "</barcode>"
            updateDoc = updateDoc & "<report>" & report & "</report></DESPATCH>"

            ' A one-element array because QueryExecuter takes its parameters as an array.
            Dim param(0) As SqlParameter

            ' A size of -1 makes the parameter VARCHAR(MAX), so a long report is not cut off. The
            ' direction is Input, which matters to QueryExecuter below.
            param(0) = New SqlParameter("@UpdateDoc", SqlDbType.VarChar, -1, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Current, updateDoc)

            ' The target connection string is picked per device by getConnectionString. The
            ' DataSet that QueryExecuter returns is ignored here.
            QueryExecuter("USP_MB_UPDATEOBSTATUS", param, getConnectionString(mobileDevice))
        Catch ex As Exception

            errorHandler.logServerError(ex, 77, Nothing)
        End Try
    End Function

    ''' <summary>
    ''' Runs a stored procedure with the given parameters and returns an output value as a DataSet.
    ''' outputParam keeps the index of the last Output parameter and defaults to 0. After execution,
    ''' that parameter's value is wrapped in a DATA root and read as XML. For example, the value
    ''' "&lt;Row&gt;&lt;A&gt;1&lt;/A&gt;&lt;/Row&gt;&lt;Row&gt;&lt;A&gt;2&lt;/A&gt;&lt;/Row&gt;"
    ''' yields a table named Row with two rows. With no Output parameter, param(0)'s own value is
    ''' parsed.
    ''' </summary>
    Public Function QueryExecuter(ByVal storedProc As String, ByVal param() As SqlParameter, Optional ByVal connStr As String = Nothing) As DataSet
        Dim sqlConn As New SqlConnection
        Dim outputParam As Integer = 0

        Try
            ' Comparing with Nothing treats Nothing and an empty string alike. Either one falls
            ' back to the Listener settings in appSettings.
            If connStr <> Nothing Then
                sqlConn.ConnectionString = connStr
            Else
                ' The fallback uses SQL Server authentication, with the user ID and password read
                ' from appSettings. A missing key makes ToString throw, which is caught below.
                sqlConn.ConnectionString = "Data Source=" & ConfigurationManager.AppSettings("ListenerServer").ToString() & _
                                ";Initial Catalog=" & ConfigurationManager.AppSettings("ListenerDatabase").ToString() & _
                                ";User ID=" & ConfigurationManager.AppSettings("ListenerUserID").ToString() & _
                                ";Password=" & ConfigurationManager.AppSettings("ListenerPassword").ToString() & ";"
            End If

            sqlConn.Open()
            Dim sqlCmd As SqlCommand = New SqlCommand
            sqlCmd.CommandText = storedProc
            sqlCmd.CommandType = CommandType.StoredProcedure
            sqlCmd.Connection = sqlConn 'Pass connection to the command

            'Pass parameters to the command
            For i = 0 To UBound(param)
                sqlCmd.Parameters.Add(param(i))
                ' If several parameters are Output, the later ones overwrite the index, so only
                ' the last one is read.
                If param(i).Direction = ParameterDirection.Output Then
                    outputParam = i
                End If

            Next

            sqlCmd.ExecuteNonQuery()

            Dim data As New DataSet
            ' The value must be a well-formed XML fragment. Plain text or a DBNull output makes
            ' ReadXml throw, and the method then returns Nothing even though the procedure has
            ' already run.
            Dim xmlSR As XmlReader = XmlReader.Create(New StringReader("<DATA>" & param(outputParam).Value & "</DATA>"))
            data.ReadXml(xmlSR)

            Return data
        Catch ex As Exception
            ' Each parameter's name and value are logged under 9401 as "name: value; " pairs, so
            ' the whole document sent is written to the error log.
            Dim prams As String = Nothing
            For i = 0 To UBound(param)
                prams = prams & param(i).ParameterName & ": " & param(i).Value & "; "
            Next

            errorHandler.logServerError(ex, 9401, prams)
            Return Nothing
        Finally
            If Not IsNothing(sqlConn) Then
                sqlConn.Dispose()
                sqlConn = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Builds a nullable SqlParameter with precision 10, scale 0 and no source column. It wraps the
    ''' long constructor so callers give only name, type, size, direction and value.
    ''' </summary>
    Private Function assignParam(ByVal paramName As String, ByVal paramType As SqlDbType, ByVal paramSize As Integer, ByVal paramDir As ParameterDirection, ByVal value As String) As SqlParameter
        Return New SqlParameter(paramName, paramType, paramSize, paramDir, True, 10, 0, Nothing, DataRowVersion.Current, value)
    End Function

#End Region

End Class
