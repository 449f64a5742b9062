Imports System
Imports System.Data.OleDb
Imports System.Data.sql
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Web.Mail
Imports System.Configuration
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.Common

Partial Public Class mobile
    Inherits System.Web.Services.WebService

#Region " CancelJob subs"


    ''' <summary>
    ''' Cancels the device's current dispatch. It first needs a logged-in row in mb_loginTable for
    ''' the device with status 'response' or 'Open'. It then looks in mb_responses for a row that is
    ''' not closed and whose listenerID equals OBNumber. Only when both rows exist does it reopen
    ''' the login and mark the response cancelled; otherwise it returns false with a message saying
    ''' which lookup failed. clientCode appears only in the error log text.
    ''' </summary>
    <WebMethod()> _
      Public Function cancelDespatch(ByVal clientCode As Integer, ByVal OBNumber As String, ByVal deviceID As String) As boolMessage
        ' Three separate connections are used. A SqlConnection carries only one open data reader
        ' at a time, and both readers are still open while the two updates run on the third
        ' connection.
        Dim o_dbOBMainConn As SqlClient.SqlConnection = Nothing
        Dim o_dbConnection_Conf As SqlClient.SqlConnection = Nothing
        Dim cancel_dbconn As SqlClient.SqlConnection = Nothing

        Try
            o_dbOBMainConn = New SqlClient.SqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            o_dbOBMainConn.Open()

            o_dbConnection_Conf = New SqlClient.SqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            o_dbConnection_Conf.Open()


            ' Stays 0 unless a matching response row is read below; the cancel update only runs
            ' after that read.
            Dim responseID As Integer = 0


            ' TOP 1 with ORDER BY loginTime DESC picks the most recent session still logged in
            ' (logoutTime null) when a device has several open login rows.
            Dim loginStmt As String = "SELECT TOP 1 * FROM mb_loginTable with(NOLOCK) WHERE (deviceID=@deviceID) AND (logoutTime Is Null) AND ((status='response') OR (status='Open')) ORDER BY loginTime DESC"
            Dim loginCmd As New SqlCommand(loginStmt, o_dbOBMainConn)
            ' A Nothing deviceID is sent as an empty string. AddWithValue with Nothing would leave
            ' the parameter without a value, and SqlCommand then fails with a missing-parameter
            ' error.
            loginCmd.Parameters.AddWithValue("@deviceID", If(deviceID, ""))
            Dim loginRdr As SqlDataReader = loginCmd.ExecuteReader()

            If loginRdr.HasRows Then
                loginRdr.Read()
                If IsDBNull(loginRdr("userID")) = False Then
                    Dim userID As String = loginRdr("userID")
                End If
                Dim vehicleID As String
                If IsDBNull(loginRdr("vehicleID")) = False Then
                    vehicleID = loginRdr("vehicleID")
                End If

                '' changed 20100322, changed areaID to deviceID
                Dim responseStmt As String = "SELECT TOP 1 * FROM mb_responses with(NOLOCK) WHERE (deviceID=@deviceID) AND (status <> 'closed') AND (listenerID=@OBNumber) ORDER BY requestTime DESC"
                ' Runs on the second connection because loginRdr is still open on the first and is
                ' read again for logID below.
                Dim oCmd1 As New SqlCommand(responseStmt, o_dbConnection_Conf)
                oCmd1.Parameters.AddWithValue("@deviceID", If(deviceID, ""))
                oCmd1.Parameters.AddWithValue("@OBNumber", If(OBNumber, ""))
                Dim resp1DR As SqlDataReader = oCmd1.ExecuteReader

                If resp1DR.HasRows Then
                    resp1DR.Read()
                    ' The response key is kept in an Integer and concatenated into the cancel
                    ' update on the third connection.
                    responseID = resp1DR("responseID")

                    cancel_dbconn = New SqlClient.SqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
                    cancel_dbconn.Open()
                    ' logID is read from the still-open login reader. Setting the session back to
                    ' 'Open' frees the device after its response is cancelled.
                    Dim stmt1 As String = "UPDATE mb_loginTable SET status='Open' WHERE logID=" & loginRdr("logID")
                    Dim cmd1 As New SqlCommand(stmt1, cancel_dbconn)
                    cmd1.ExecuteNonQuery()

                    ' A cancelled response is recorded with done=2 and retry=0 and stamped with
                    ' the server time. The two updates are separate statements with no
                    ' transaction, so an exception here leaves the login already reopened and
                    ' returns false through the Catch.
                    Dim stmt2 As String = "UPDATE mb_Responses SET status='cancelled', endTime=getDate(), done=2, retry=0 WHERE responseID=" & responseID
                    Dim oCmd_1 As New SqlCommand(stmt2, cancel_dbconn)
                    oCmd_1.ExecuteNonQuery()

                    oCmd_1.Dispose()
                    cancel_dbconn.Close()
                    oCmd1.Dispose()


                    ' Assigning to the function name sets the return value without leaving. The
                    ' readers and connections are still closed below before the function returns.
                    cancelDespatch = New boolMessage(True, "The response call was cancelled")
                Else
                    cancelDespatch = New boolMessage(False, "The response call does not exist for this device")
                End If
                resp1DR.Close()
            Else 'end If loginRdr.HasRows Then
                ' No open or responding login was found for the device, so the responses table is
                ' never queried.
                cancelDespatch = New boolMessage(False, "This unit is not available for cancelling")
            End If
            ' This cleanup runs only on the normal path. The Finally block closes the connections
            ' again, which a SqlConnection allows, and closing a connection also ends any reader
            ' left open on it.
            loginRdr.Close()
            loginCmd.Dispose()
            o_dbOBMainConn.Close()
            o_dbOBMainConn.Dispose()
            o_dbConnection_Conf.Close()
            o_dbConnection_Conf.Dispose()
        Catch ex As Exception
            ' Every failure, including a failed open, is logged under code 50222 and written to
            ' the text log with all three inputs. ex.Message then goes back to the caller as a
            ' false result.
            errorHandler.logServerError(ex, 50222, Nothing)
            textFiles.SaveTextToFile(Now & ": Errormsg: " & ex.Message & "; variables: clientCode=" & clientCode & ";OBnumber=" & OBNumber & ";deviceID=" & deviceID, settings.logFile, True, "")
            Return New boolMessage(False, ex.Message)
        Finally
            ' Each connection is closed only if it was created, because an exception can occur
            ' before the later ones are assigned.
            If Not IsNothing(o_dbOBMainConn) Then o_dbOBMainConn.Close()
            If Not IsNothing(o_dbConnection_Conf) Then o_dbConnection_Conf.Close()
            If Not IsNothing(cancel_dbconn) Then cancel_dbconn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Follows the same steps as cancelDespatch, including the same login rules in the shared
    ''' mb_loginTable. The response is looked up in and cancelled in mb_responsesFindU instead.
    ''' Errors are logged under the same code 50222, so the log text is the only way to tell the two
    ''' calls apart.
    ''' </summary>
    <WebMethod()> _
          Public Function cancelDespatchFindU(ByVal clientCode As Integer, ByVal OBNumber As String, ByVal deviceID As String) As boolMessage
        Dim o_dbOBMainConn As SqlClient.SqlConnection = Nothing
        Dim o_dbConnection_Conf As SqlClient.SqlConnection = Nothing
        Dim cancel_dbconn As SqlClient.SqlConnection = Nothing

        Try
            o_dbOBMainConn = New SqlClient.SqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            o_dbOBMainConn.Open()

            o_dbConnection_Conf = New SqlClient.SqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            o_dbConnection_Conf.Open()


            Dim responseID As Integer = 0


            Dim loginStmt As String = "SELECT TOP 1 * FROM mb_loginTable with(NOLOCK) WHERE (deviceID=@deviceID) AND (logoutTime Is Null) AND ((status='response') OR (status='Open')) ORDER BY loginTime DESC"
            Dim loginCmd As New SqlCommand(loginStmt, o_dbOBMainConn)
            loginCmd.Parameters.AddWithValue("@deviceID", If(deviceID, ""))
            Dim loginRdr As SqlDataReader = loginCmd.ExecuteReader()

            If loginRdr.HasRows Then
                loginRdr.Read()
                If IsDBNull(loginRdr("userID")) = False Then
                    Dim userID As String = loginRdr("userID")
                End If
                Dim vehicleID As String
                If IsDBNull(loginRdr("vehicleID")) = False Then
                    vehicleID = loginRdr("vehicleID")
                End If

                '' changed 20100322, changed areaID to deviceID
                Dim responseStmt As String = "SELECT TOP 1 * FROM mb_responsesFindU with(NOLOCK) WHERE (deviceID=@deviceID) AND (status <> 'closed') AND (listenerID=@OBNumber) ORDER BY requestTime DESC"
                ' As in cancelDespatch, this runs on the second connection because loginRdr stays
                ' open for logID.
                Dim oCmd1 As New SqlCommand(responseStmt, o_dbConnection_Conf)
                oCmd1.Parameters.AddWithValue("@deviceID", If(deviceID, ""))
                oCmd1.Parameters.AddWithValue("@OBNumber", If(OBNumber, ""))
                Dim resp1DR As SqlDataReader = oCmd1.ExecuteReader

                If resp1DR.HasRows Then
                    resp1DR.Read()
                    responseID = resp1DR("responseID")

                    cancel_dbconn = New SqlClient.SqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
                    cancel_dbconn.Open()
                    ' Reopens the login session before the FindU response is cancelled.
                    Dim stmt1 As String = "UPDATE mb_loginTable SET status='Open' WHERE logID=" & loginRdr("logID")
                    Dim cmd1 As New SqlCommand(stmt1, cancel_dbconn)
                    cmd1.ExecuteNonQuery()

                    ' Uses the same cancelled markers as mb_Responses: done=2 and retry=0.
                    Dim stmt2 As String = "UPDATE mb_ResponsesFindU SET status='cancelled', endTime=getDate(), done=2, retry=0 WHERE responseID=" & responseID
                    Dim oCmd_1 As New SqlCommand(stmt2, cancel_dbconn)
                    oCmd_1.ExecuteNonQuery()

                    oCmd_1.Dispose()
                    cancel_dbconn.Close()
                    oCmd1.Dispose()


                    cancelDespatchFindU = New boolMessage(True, "The response call was cancelled")
                Else
                    cancelDespatchFindU = New boolMessage(False, "The response call does not exist for this device")
                End If
                resp1DR.Close()
            Else 'end If loginRdr.HasRows Then
                cancelDespatchFindU = New boolMessage(False, "This unit is not available for cancelling")
            End If
            loginRdr.Close()
            loginCmd.Dispose()
            o_dbOBMainConn.Close()
            o_dbOBMainConn.Dispose()
            o_dbConnection_Conf.Close()
            o_dbConnection_Conf.Dispose()
        Catch ex As Exception
            ' The error code is the same as in cancelDespatch; the behaviour on failure is
            ' identical.
            errorHandler.logServerError(ex, 50222, Nothing)
            textFiles.SaveTextToFile(Now & ": Errormsg: " & ex.Message & "; variables: clientCode=" & clientCode & ";OBnumber=" & OBNumber & ";deviceID=" & deviceID, settings.logFile, True, "")
            Return New boolMessage(False, ex.Message)
        Finally
            If Not IsNothing(o_dbOBMainConn) Then o_dbOBMainConn.Close()
            If Not IsNothing(o_dbConnection_Conf) Then o_dbConnection_Conf.Close()
            If Not IsNothing(cancel_dbconn) Then cancel_dbconn.Close()
        End Try
    End Function


    ''' <summary>
    ''' Leaves the whole cancel to the stored procedure mb_CancelDispatch and only interprets its
    ''' scalar result. A result of -1 means not cancelled, and every other value is reported as
    ''' success. clientCode is not passed to the procedure.
    ''' </summary>
    <WebMethod()> _
   Public Function cancelDespatch_New(ByVal clientCode As Integer, ByVal OBNumber As String, ByVal deviceID As String) As boolMessage
        Dim oDatabase As Database = Nothing
        Dim oCommand As DbCommand = Nothing

        Try
            ' CreateDatabase with no name returns the default database set in the Enterprise
            ' Library configuration, so this call can target a different store than
            ' mainDBConnString.
            oDatabase = DatabaseFactory.CreateDatabase
            oCommand = oDatabase.GetStoredProcCommand("mb_CancelDispatch")


            Call oDatabase.AddInParameter(oCommand, "deviceID", DbType.String, deviceID)
            Call oDatabase.AddInParameter(oCommand, "OBnumber", DbType.String, OBNumber)


            ' ExecuteScalar returns the first column of the first row. If the procedure returns no
            ' row, Nothing converts to 0 and falls to Case Else, which reports success. A DBNull
            ' result throws when converted and is caught below.
            Dim result As Integer = oDatabase.ExecuteScalar(oCommand)

            ' Case 1 and Case Else return the same message. For example, a result of 0 or 5 still
            ' reports success; only -1 reports failure.
            Select Case result
                Case -1
                    Return New boolMessage(False, "Response was not cancelled")
                Case 1
                    Return New boolMessage(True, "Response cancelled successfully")
                Case Else
                    Return New boolMessage(True, "Response cancelled successfully")
            End Select


        Catch ex As Exception
            ' The OBNumber is included in the log context so a failed cancel can be traced to its
            ' job.
            errorHandler.logServerError(ex, 50223, "Cancel Dispatch: " & OBNumber)
            Return New boolMessage(False, ex.Message)

        Finally
            ' Only the command is disposed. The Database reference is just cleared.
            If (Not IsNothing(oCommand)) Then
                oCommand.Dispose()
                oCommand = Nothing
            End If

            If (Not IsNothing(oDatabase)) Then
                oDatabase = Nothing
            End If

        End Try

    End Function

    ''' <summary>
    ''' The same stored-procedure pattern as cancelDespatch_New, calling mb_CancelDispatchFindU. The
    ''' -1 rule is the same, the messages say ResponseFU, and errors are logged under code 50423.
    ''' </summary>
    <WebMethod()> _
   Public Function cancelDespatch_NewFindU(ByVal clientCode As Integer, ByVal OBNumber As String, ByVal deviceID As String) As boolMessage
        Dim oDatabase As Database = Nothing
        Dim oCommand As DbCommand = Nothing

        Try
            oDatabase = DatabaseFactory.CreateDatabase
            oCommand = oDatabase.GetStoredProcCommand("mb_CancelDispatchFindU")


            Call oDatabase.AddInParameter(oCommand, "deviceID", DbType.String, deviceID)
            Call oDatabase.AddInParameter(oCommand, "OBnumber", DbType.String, OBNumber)


            Dim result As Integer = oDatabase.ExecuteScalar(oCommand)

            Select Case result
                Case -1
                    Return New boolMessage(False, "ResponseFU was not cancelled")
                Case 1
                    Return New boolMessage(True, "ResponseFU cancelled successfully")
                Case Else
                    Return New boolMessage(True, "ResponseFU cancelled successfully")
            End Select


        Catch ex As Exception
            errorHandler.logServerError(ex, 50423, "Cancel DispatchFU: " & OBNumber)
            Return New boolMessage(False, ex.Message)

        Finally
            If (Not IsNothing(oCommand)) Then
                oCommand.Dispose()
                oCommand = Nothing
            End If

            If (Not IsNothing(oDatabase)) Then
                oDatabase = Nothing
            End If

        End Try
    End Function

#End Region

    ''' <summary>
    ''' Records a communication failure as a row in mb_tcpErrors with done=0 and the server date.
    ''' Any exception is logged with code 80 and swallowed, so a caller never sees a failure from
    ''' this routine.
    ''' </summary>
    Private Sub catchTCPerror(ByVal commType As String, ByVal tableID As Integer, ByVal errorMsg As String)
        Try
            Dim dbconn As New SqlClient.SqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            dbconn.Open()
            ' tableID is an Integer and is concatenated into the SQL text, while the two string
            ' values go in as parameters.
            Dim stmt As String = "INSERT INTO mb_tcpErrors (commType, tableID, errorMsg, done, errDate) VALUES (@commType," & tableID & ",@errorMsg,0, getDate())"
            Dim cmd As New SqlCommand(stmt, dbconn)
            cmd.Parameters.AddWithValue("@commType", If(commType, ""))
            cmd.Parameters.AddWithValue("@errorMsg", If(errorMsg, ""))
            cmd.ExecuteNonQuery()
            cmd.Dispose()
            dbconn.Dispose()
        Catch ex As Exception
            errorHandler.logServerError(ex, 80, Nothing)
        End Try

    End Sub

    ''' <summary>
    ''' Returns the device's open response, meaning a row with endTime still null. mb_Responses is
    ''' checked first and mb_ResponsesFindU second. The second table is only queried when the first
    ''' has no such row or its lookup throws. If neither table has one, the result is Nothing.
    ''' </summary>
    <WebMethod()> _
Public Function getResponseInfo(ByVal deviceID As String) As responseInfo


        Try
            Dim o_dbOBMainConn As New SqlClient.SqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            o_dbOBMainConn.Open()

            ' Without TOP or ORDER BY, only the first row returned is used when a device has
            ' several open responses, and the query sets no order among them.
            Dim retStmt As String = "SELECT * FROM mb_Responses with(NOLOCK) WHERE (deviceID=@deviceID) AND (endTime is null)"
            Dim retCmd As New SqlCommand(retStmt, o_dbOBMainConn)
            retCmd.Parameters.AddWithValue("@deviceID", If(deviceID, ""))
            Dim retRdr As SqlDataReader = retCmd.ExecuteReader

            Dim respInfo As responseInfo
            If retRdr.HasRows Then
                retRdr.Read()
                ' The fifth constructor argument is always Nothing. The device ID is taken from
                ' the input rather than from the row.
                respInfo = New responseInfo(retRdr("responseID"), retRdr("addressInfo"), retRdr("siteInfo"), retRdr("controlMessage"), Nothing, retRdr("clientCode"), deviceID)
            Else 'end if retRdr.HasRows Then
                respInfo = Nothing
            End If
            retRdr.Dispose()
            retCmd.Dispose()
            o_dbOBMainConn.Dispose()
            ' Returns only when a row was found; otherwise execution continues to the FindU lookup
            ' below.
            If Not IsNothing(respInfo) Then Return respInfo


        Catch ex As Exception
            ' An error in the first lookup is logged under code 50224 and is not rethrown. It does
            ' not stop the FindU lookup.
            errorHandler.logServerError(ex, 50224, "getResponseInfo: deviceID=" & deviceID)
        End Try

        Try
            Dim o_dbOBMainConn As New SqlClient.SqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            o_dbOBMainConn.Open()

            Dim retStmt As String = "SELECT * FROM mb_ResponsesFindU with(NOLOCK) WHERE (deviceID=@deviceID) AND (endTime is null)"
            Dim retCmd As New SqlCommand(retStmt, o_dbOBMainConn)
            retCmd.Parameters.AddWithValue("@deviceID", If(deviceID, ""))
            Dim retRdr As SqlDataReader = retCmd.ExecuteReader

            Dim respInfo As responseInfo
            If retRdr.HasRows Then
                retRdr.Read()
                respInfo = New responseInfo(retRdr("responseID"), retRdr("addressInfo"), retRdr("siteInfo"), retRdr("controlMessage"), Nothing, retRdr("clientCode"), deviceID)
            Else 'end if retRdr.HasRows Then
                respInfo = Nothing
            End If
            retRdr.Dispose()
            retCmd.Dispose()
            o_dbOBMainConn.Dispose()
            ' Nothing is returned here when neither table holds an open response for the device.
            Return respInfo


        Catch ex As Exception
            errorHandler.logServerError(ex, 50225, "getResponseInfo FindU: deviceID=" & deviceID)
            ' Unlike the first lookup, a failure here is rethrown after logging with code 50225,
            ' so the web method call fails rather than returning Nothing.
            Throw
        End Try

    End Function


#Region "Break function"


    ''' <summary>
    ''' Starts or ends a break through the stored procedure mb_requestBreak, passing the device, the
    ''' action and the break ID. requestID defaults to 0 when only a start is requested. The scalar
    ''' result comes back as the integer of a one-element array, with a message chosen by the
    ''' action.
    ''' </summary>
    Private Function requestBreak(ByVal mobileDeviceID As String, ByVal action As String, Optional ByVal requestID As Integer = 0) As intMessage()
        Dim oDatabase As Database = Nothing
        Dim oCommand As DbCommand = Nothing
        Dim return_value As Integer = 0

        Try
            oDatabase = DatabaseFactory.CreateDatabase
            oCommand = oDatabase.GetStoredProcCommand("mb_requestBreak")


            Call oDatabase.AddInParameter(oCommand, "deviceID", DbType.String, mobileDeviceID)
            Call oDatabase.AddInParameter(oCommand, "action", DbType.String, action)
            Call oDatabase.AddInParameter(oCommand, "breakID", DbType.Int32, requestID)


            ' The scalar is stored in an Integer. A Nothing result becomes 0, while a DBNull
            ' result throws and is reported by the Catch as 0 with the error text.
            return_value = oDatabase.ExecuteScalar(oCommand)

            ' Only "start" and "end" build a reply. Any other action leaves the Select without a
            ' Return, so the function returns Nothing.
            Select Case action
                Case "start"
                    Dim toReturn(0) As intMessage
                    toReturn(0) = New intMessage(return_value, "The request was made successfully and approval is pending")
                    Return toReturn
                Case "end"
                    Dim toReturn(0) As intMessage
                    toReturn(0) = New intMessage(return_value, "Your break end was recorded successfully")
                    Return toReturn
            End Select


        Catch ex As Exception
            ' On failure the caller still receives a one-element array with 0 and the exception
            ' message. The error is logged under code 31.
            Dim toReturn(0) As intMessage
            toReturn(0) = New intMessage(0, ex.Message)
            errorHandler.logServerError(ex, 31, Nothing)
            Return toReturn

        Finally
            If (Not IsNothing(oCommand)) Then
                oCommand.Dispose()
                oCommand = Nothing
            End If

            If (Not IsNothing(oDatabase)) Then
                oDatabase = Nothing
            End If

        End Try

    End Function

    ''' <summary>
    ''' Does the break workflow with inline SQL instead of the stored procedure. "start" inserts a
    ''' requested break built from the device's latest open login. "end" closes a break by ID and
    ''' moves the device's logins from 'On Break' back to 'Open'. Any other action returns 0 with an
    ''' explanatory message.
    ''' </summary>
    Private Function requestBreak_old(ByVal mobileDeviceID As String, ByVal action As String, Optional ByVal requestID As Integer = 0) As intMessage()
        Try
            Dim dbConnection As New SqlClient.SqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            dbConnection.Open()

            Dim userID As String
            Dim vehicleID As String
            Dim areaID As String

            Select Case action
                Case "start"
                    Dim new_returnValue As Integer = 0
                    ' Only logins in 'Open' status count here. A device that is responding or
                    ' already on break has no matching row.
                    Dim loginStmt As String = "SELECT TOP 1 * FROM mb_loginTable with(NOLOCK) WHERE (deviceID=@deviceID) AND (status='Open') ORDER BY loginTime DESC"
                    Dim loginCmd As New SqlCommand(loginStmt, dbConnection)
                    loginCmd.Parameters.AddWithValue("@deviceID", If(mobileDeviceID, ""))
                    Dim loginRdr As SqlDataReader = loginCmd.ExecuteReader()
                    If loginRdr.HasRows Then
                        loginRdr.Read()
                        userID = loginRdr("userID")
                        If IsDBNull(loginRdr("vehicleID")) = False Then
                            vehicleID = loginRdr("vehicleID")
                        End If
                        If IsDBNull(loginRdr("areaID")) = False Then
                            areaID = loginRdr("areaID")
                        End If

                    Else
                        ' With no open login, all three values become Nothing and are inserted as
                        ' empty strings below, so a break row is still created.
                        userID = Nothing
                        vehicleID = Nothing
                        areaID = Nothing
                    End If
                    loginRdr.Close()
                    loginCmd.Dispose()

                    ''' changed 20100322, changed areaID to deviceID
                    Dim insStmt As String = "INSERT INTO mb_Breaks (vehicleID, userID, areaID, deviceID, status, requestDate, done) VALUES (@vehicleID,@userID,@areaID,@deviceID,'requested', getDate(),0); SELECT CAST(scope_identity() AS int);"
                    ' The batch inserts the break and then selects SCOPE_IDENTITY cast to int.
                    ' ExecuteScalar therefore returns the new breakID, which becomes the reply's
                    ' integer.
                    Dim insCmd As New SqlCommand(insStmt, dbConnection)
                    insCmd.Parameters.AddWithValue("@vehicleID", If(vehicleID, ""))
                    insCmd.Parameters.AddWithValue("@userID", If(userID, ""))
                    insCmd.Parameters.AddWithValue("@areaID", If(areaID, ""))
                    insCmd.Parameters.AddWithValue("@deviceID", If(mobileDeviceID, ""))
                    new_returnValue = insCmd.ExecuteScalar
                    insCmd.Dispose()

                    Dim toReturn(0) As intMessage
                    toReturn(0) = New intMessage(new_returnValue, "The request was made successfully and approval is pending")
                    requestBreak_old = toReturn
                Case "end"
                    Dim deviceID As String = Nothing
                    ' requestID is concatenated directly. If the caller leaves it at the default
                    ' 0, both this update and the read below target breakID 0.
                    Dim endStmt As String = "UPDATE mb_Breaks SET endTime=getDate(), done=0, status='break ended' WHERE breakID=" & requestID
                    Dim endCmd As New SqlCommand(endStmt, dbConnection)
                    endCmd.ExecuteNonQuery()
                    endCmd.Dispose()

                    ' The break row is read back after the update to learn which device it belongs
                    ' to, because the caller supplies only the break ID.
                    Dim retStmt As String = "SELECT * FROM mb_Breaks with(NOLOCK) WHERE breakID=" & requestID
                    Dim retCmd As New SqlCommand(retStmt, dbConnection)
                    Dim retRdr As SqlDataReader = retCmd.ExecuteReader
                    If retRdr.HasRows Then
                        retRdr.Read()
                        userID = retRdr("userID")
                        vehicleID = retRdr("vehicleID")
                        deviceID = retRdr("deviceID")

                        '' now the break has ended, set the logins of this device
                        'that are on break back to open


                        Dim o_dbConnection2 As New SqlClient.SqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
                        ' A second connection is opened because retRdr is still open on
                        ' dbConnection.
                        o_dbConnection2.Open()


                        ' This reverses the 'On Break' status that the allow branch of
                        ' administerBreak_Old sets on the device's login rows.
                        Dim stmt2 As String = "UPDATE mb_loginTable SET status='Open' WHERE deviceID=@deviceID AND status='On Break'"
                        Dim cmd2 As New SqlCommand(stmt2, o_dbConnection2)
                        cmd2.Parameters.AddWithValue("@deviceID", If(deviceID, ""))
                        cmd2.ExecuteNonQuery()
                        cmd2.Dispose()

                        o_dbConnection2.Dispose()
                    End If
                    retRdr.Close()
                    retCmd.Dispose()
                    Dim toReturn(0) As intMessage
                    ' The reply echoes requestID even when no break row with that ID was found.
                    toReturn(0) = New intMessage(requestID, "Your break end was recorded successfully")
                    requestBreak_old = toReturn
                Case Else
                    Dim toReturn(0) As intMessage
                    toReturn(0) = New intMessage(0, "Action parameter '" & action & "' was not recognised. Accepted actions are 'start', 'end' and 'update'.")
                    requestBreak_old = toReturn
            End Select

            dbConnection.Close()
            dbConnection.Dispose()


        Catch ex As Exception
            Dim toReturn(0) As intMessage
            toReturn(0) = New intMessage(0, ex.Message)
            errorHandler.logServerError(ex, 31, Nothing)
            Return toReturn
        End Try
    End Function

    ''' <summary>
    ''' Lets an operator approve or decline a device's pending break. The instruction is compared in
    ''' lower case. "allow" approves every requested break for the device and marks its login and
    ''' device rows 'On Break'. "decline" reopens those rows and denies the latest requested or
    ''' approved break. Any other instruction returns "Unrecognised command".
    ''' </summary>
    <WebMethod()> _
    Public Function administerBreak_Old(ByVal breakID As Integer, ByVal instruction As String, ByVal reason As String, ByVal timeLimit As Decimal, ByVal deviceID As String) As boolMessage

        Dim o_dbConnection1 As SqlClient.SqlConnection = Nothing
        Dim o_dbConnection2 As SqlClient.SqlConnection = Nothing
        Dim oCmd1 As SqlClient.SqlCommand = Nothing
        Dim oCmd2 As SqlClient.SqlCommand = Nothing

        Try
            ' Connection 1 carries the break readers and connection 2 runs the updates, because
            ' the reader is still open while each update executes.
            o_dbConnection1 = New SqlClient.SqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            o_dbConnection1.Open()

            o_dbConnection2 = New SqlClient.SqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            o_dbConnection2.Open()


            Dim stmt As String
            Dim cmd As SqlClient.SqlCommand

            ' Because of LCase, "Allow" and "ALLOW" both match. A Nothing instruction compares as
            ' an empty string and falls to Case Else.
            Select Case LCase(instruction)
                Case "allow"
                    Dim timeLimitDouble As Double
                    Dim increment As Integer
                    Dim dateDiff As Integer
                    Dim limitDate As DateTime
                    Dim startRdr As SqlDataReader

                    Try
                        ' The break length in seconds is timeLimit times 60, rounded to a whole
                        ' second. For 2.25, CInt gives 2, increment is 15 and the total is 15 +
                        ' 120 = 135. For 1.5, CInt rounds to the even number 2, increment is -30
                        ' and the total is -30 + 120 = 90.
                        timeLimitDouble = Convert.ToDouble(timeLimit)
                        increment = (timeLimitDouble - CInt(timeLimitDouble)) * 60
                        dateDiff = CInt(timeLimitDouble)
                        timeLimitDouble = increment + dateDiff * 60

                        ' authorisedEnd is the current server time plus that many seconds.
                        limitDate = DateAdd(DateInterval.Second, timeLimitDouble, Now)


                        ' Every row still in 'requested' status for the device is approved, not
                        ' only the newest.
                        Dim startStmt As String = "SELECT * FROM mb_Breaks with(NOLOCK) WHERE (deviceID=@deviceID) AND (status='requested')"
                        Dim startCmd As New SqlCommand(startStmt, o_dbConnection1)
                        startCmd.Parameters.AddWithValue("@deviceID", If(deviceID, ""))
                        startRdr = startCmd.ExecuteReader()

                        ''' changed 20100322, changed areaID to deviceID
                        If startRdr.HasRows = True Then
                            While startRdr.Read()
                                ' startTime and authorisedEnd are written as text from formatDate.
                                ' The original timeLimit value is stored as given, not the
                                ' computed seconds.
                                stmt = "UPDATE mb_Breaks SET status='approved', done=0, startTime='" & formatDate(Now) & "', reason=@reason, timeLimit='" & timeLimit & "', authorisedEnd='" & formatDate(limitDate) & "', retry=0 WHERE breakID=" & startRdr("breakID")
                                cmd = New SqlCommand(stmt, o_dbConnection2)
                                cmd.Parameters.AddWithValue("@reason", If(reason, ""))
                                cmd.ExecuteNonQuery()
                                cmd.Dispose()

                                ' The parameter comes from the row, which matches the input device
                                ' through the WHERE clause. After the first pass no login is still
                                ' 'Open', so later passes change no login rows.
                                stmt = "UPDATE mb_loginTable SET status='On Break' WHERE deviceID=@deviceID AND status='Open'"
                                cmd = New SqlCommand(stmt, o_dbConnection2)
                                cmd.Parameters.AddWithValue("@deviceID", startRdr("deviceID"))
                                cmd.ExecuteNonQuery()
                                cmd.Dispose()

                                stmt = "UPDATE mb_deviceNumber SET status='On Break' WHERE deviceID=@deviceID"
                                cmd = New SqlCommand(stmt, o_dbConnection2)
                                cmd.Parameters.AddWithValue("@deviceID", startRdr("deviceID"))
                                cmd.ExecuteNonQuery()
                                cmd.Dispose()

                            End While
                            ' Success is reported as soon as at least one requested break was
                            ' approved.
                            administerBreak_Old = New boolMessage(True, "The break request was approved successfully")
                        Else
                            administerBreak_Old = New boolMessage(False, "The break to be approved was not found in the database")
                        End If
                        startCmd.Dispose()
                    Catch ex As Exception
                        administerBreak_Old = New boolMessage(False, ex.Message)
                        errorHandler.logServerError(ex, 50214, Nothing)
                    Finally
                        startRdr.Close()
                    End Try
                Case "decline"
                    ' The decline path reopens the login and device status before looking for the
                    ' break. These two updates stay in place even when no break is found.
                    Dim stmt2 As String = "UPDATE mb_loginTable SET status='Open' WHERE deviceID=@deviceID AND status='On Break'"
                    Dim cmd2 As New SqlCommand(stmt2, o_dbConnection2)
                    cmd2.Parameters.AddWithValue("@deviceID", If(deviceID, ""))
                    cmd2.ExecuteNonQuery()
                    cmd2.Dispose()

                    Dim stmt3 As String = "UPDATE mb_deviceNumber SET status='Open' WHERE deviceID=@deviceID"
                    Dim oCmd_3 As New SqlCommand(stmt3, o_dbConnection2)
                    oCmd_3.Parameters.AddWithValue("@deviceID", If(deviceID, ""))
                    oCmd_3.ExecuteNonQuery()
                    oCmd_3.Dispose()

                    Dim endRdr As SqlDataReader
                    Try
                        ' An 'approved' row also matches, so declining can deny a break that is
                        ' already running. Only the newest such row by requestDate is changed.
                        Dim endStmt As String = "SELECT TOP 1 * FROM mb_Breaks with(NOLOCK) WHERE (deviceID=@deviceID) AND ((status='requested') OR (status='approved')) ORDER BY requestDate DESC"
                        Dim endCmd As New SqlCommand(endStmt, o_dbConnection1)
                        endCmd.Parameters.AddWithValue("@deviceID", If(deviceID, ""))
                        endRdr = endCmd.ExecuteReader

                        If endRdr.HasRows Then
                            endRdr.Read()
                            ' A denied break gets the current time as its startTime and carries
                            ' the operator's reason.
                            cmd = New SqlCommand("UPDATE mb_Breaks SET status='denied', done=0, startTime=getDate(), reason=@reason, retry=0 WHERE breakID=" & endRdr("breakID"), o_dbConnection2)
                            cmd.Parameters.AddWithValue("@reason", If(reason, ""))
                            cmd.ExecuteNonQuery()
                            cmd.Dispose()

                            administerBreak_Old = New boolMessage(True, "The break request was denied")
                        Else
                            administerBreak_Old = New boolMessage(False, "The break request could not be located")
                        End If
                        ' The Finally below closes this reader again; a second Close on a
                        ' SqlDataReader has no further effect.
                        endRdr.Close()
                        endCmd.Dispose()


                    Catch ex As Exception
                        administerBreak_Old = New boolMessage(False, ex.Message)
                        errorHandler.logServerError(ex, 50215, Nothing)
                    Finally
                        endRdr.Close()
                    End Try
                Case Else
                    ' Returning from inside the Try still runs the outer Finally, so both
                    ' connections are closed on this path too.
                    Return New boolMessage(False, "Unrecognised command")
            End Select

        Catch ex As Exception
            ' Covers failures outside the inner blocks, such as opening a connection or the two
            ' status updates in the decline path. These are logged under code 53.
            administerBreak_Old = New boolMessage(False, ex.Message)
            errorHandler.logServerError(ex, 53, Nothing)
        Finally
            ' Both connections are closed and disposed on every path, including the inner Catch
            ' paths and the early Return.
            If Not IsNothing(o_dbConnection1) Then
                o_dbConnection1.Close()
                o_dbConnection1.Dispose()
                o_dbConnection1 = Nothing
            End If

            If Not IsNothing(o_dbConnection2) Then
                o_dbConnection2.Close()
                o_dbConnection2.Dispose()
                o_dbConnection2 = Nothing
            End If

            If Not IsNothing(oCmd1) Then
                oCmd1.Dispose()
                oCmd1 = Nothing
            End If

            If Not IsNothing(oCmd2) Then
                oCmd2.Dispose()
                oCmd2 = Nothing
            End If

        End Try

    End Function

#End Region

End Class
