' Serves mobile units: logging a device, user, area and vehicle in together, storing vehicle check
' reports, sending messages, and logging or updating technician calls. Login goes either through
' stored procedures on the Enterprise Library Database object or through inline SQL against
' mb_loginTable and mb_deviceNumber. The inline path moves the user's latest 'Login' row to
' 'shiftChange'. submitVehicleReport later moves rows in that state to 'Open', which is the state
' the inline login checks use to block a second user. Report builders turn a pipe-and-comma string
' from the device, or unprocessed mb_ActivityAudit rows, into SHIFTCHANGE XML, using
' getActivityName, getActivityValue and getImageString, and insert it into mb_vehicleReports.
' Failures are logged through errorHandler.logServerError and, in methods returning boolMessage,
' come back as a False result instead of an exception.
Imports System.Web.Services
Imports System.Xml
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.Common
Partial Public Class mobile
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Hands the whole login to the mb_combinedLoginIntoAreaAndVehicle stored procedure and reads
    ''' only the first row of its first result set. The procedure's feedback column becomes the
    ''' message on both success and failure. CreateDatabase() is called with no name, so the
    ''' Enterprise Library default database from configuration is used.
    ''' </summary>
    Private Function combinedLogin_New(ByVal deviceID As String, ByVal clientID As Integer, ByVal userID As String, ByVal areaID As String, ByVal vehicleID As String) As boolMessage

        Dim db As Database = Nothing
        Dim cmd As DbCommand = Nothing
        Dim ds As DataSet = New DataSet()
        Try
            db = DatabaseFactory.CreateDatabase()
            cmd = db.GetStoredProcCommand("mb_combinedLoginIntoAreaAndVehicle")
            ' Parameter names carry no @ prefix; for SQL Server the Enterprise Library Database
            ' adds it, so the names must match the procedure's parameters apart from that prefix.
            db.AddInParameter(cmd, "deviceID", DbType.String, deviceID)
            db.AddInParameter(cmd, "areaID", DbType.String, areaID)
            db.AddInParameter(cmd, "vehicleID", DbType.String, vehicleID)
            db.AddInParameter(cmd, "userID", DbType.String, userID)
            db.AddInParameter(cmd, "clientID", DbType.Int32, clientID)

            ds = db.ExecuteDataSet(cmd)

            ' An empty outcome is treated as a failed login with a fixed message rather than as an
            ' error. That covers no result table, or a table with no rows.
            If ds.Tables.Count > 0 Then
                Dim rows As DataRow()
                rows = ds.Tables(0).Select
                If rows.Length > 0 Then
                    ' The test is on text, so an integer 1 or the string "1" both count as
                    ' success, while 0 or a Boolean True (whose text is "True") count as failure.
                    If rows(0).Item("result").ToString = "1" Then
                        Return New boolMessage(True, rows(0).Item("feedback").ToString)
                    Else
                        Return New boolMessage(False, rows(0).Item("feedback").ToString)
                    End If
                Else
                    Return New boolMessage(False, "The unit could not be logged in successfully")
                End If
            Else
                Return New boolMessage(False, "The unit could not be logged in successfully")
            End If

        Catch ex As Exception
            ' In VB, + between a String and Nothing yields the string unchanged, so this log text
            ' still builds when any ID argument is Nothing; the exception text itself goes back to
            ' the caller.
            errorHandler.logServerError(ex, 330, "mobileEngine: CombinedLogin_New; deviceID=" + deviceID + "; AreaID=" + areaID + "; VehicleID=" + vehicleID + "; ClientID=" + CStr(clientID))
            Return New boolMessage(False, ex.Message)
        Finally
            ' Finally runs after each Return inside the Try has fixed the result, so the command
            ' and data set are disposed on every exit path.
            If Not IsNothing(cmd) Then
                cmd.Dispose()
                cmd = Nothing
            End If
            If Not IsNothing(db) Then
                db = Nothing
            End If
            If Not IsNothing(ds) Then
                ds.Dispose()
                ds = Nothing
            End If
        End Try


    End Function
    ''' <summary>
    ''' Same parameters, flow and result handling as combinedLogin_New, but calls a separate login
    ''' stored procedure, so any difference in login rules lives in that procedure.
    ''' </summary>
    Private Function TomTomLogin(ByVal deviceID As String, ByVal clientID As Integer, ByVal userID As String, ByVal areaID As String, ByVal vehicleID As String) As boolMessage

    Dim db As Database = Nothing
    Dim cmd As DbCommand = Nothing
    Dim ds As DataSet = New DataSet()
    Try
      db = DatabaseFactory.CreateDatabase()
      cmd = db.GetStoredProcCommand("mb_combinedLoginIntoAreaAndVehicleTomTom")
      db.AddInParameter(cmd, "deviceID", DbType.String, deviceID)
      db.AddInParameter(cmd, "areaID", DbType.String, areaID)
      db.AddInParameter(cmd, "vehicleID", DbType.String, vehicleID)
      db.AddInParameter(cmd, "userID", DbType.String, userID)
      db.AddInParameter(cmd, "clientID", DbType.Int32, clientID)

      ds = db.ExecuteDataSet(cmd)

      If ds.Tables.Count > 0 Then
        Dim rows As DataRow()
        rows = ds.Tables(0).Select
        If rows.Length > 0 Then
          If rows(0).Item("result").ToString = "1" Then
            Return New boolMessage(True, rows(0).Item("feedback").ToString)
          Else
            Return New boolMessage(False, rows(0).Item("feedback").ToString)
          End If
        Else
          Return New boolMessage(False, "The unit could not be logged in successfully")
        End If
      Else
        Return New boolMessage(False, "The unit could not be logged in successfully")
      End If

    Catch ex As Exception
      ' Logs with the same code 330 and the same CombinedLogin_New label as combinedLogin_New, so
      ' log text alone does not tell the two paths apart.
      errorHandler.logServerError(ex, 330, "mobileEngine: CombinedLogin_New; deviceID=" + deviceID + "; AreaID=" + areaID + "; VehicleID=" + vehicleID + "; ClientID=" + CStr(clientID))
      Return New boolMessage(False, ex.Message)
    Finally
      If Not IsNothing(cmd) Then
        cmd.Dispose()
        cmd = Nothing
      End If
      If Not IsNothing(db) Then
        db = Nothing
      End If
      If Not IsNothing(ds) Then
        ds.Dispose()
        ds = Nothing
      End If
    End Try


  End Function
  ''' <summary>
  ''' Writes one message through mb_WriteMessage and returns the new message ID as the boolMessage
  ''' payload. From here Discreet is always False and OBNumber always empty.
  ''' </summary>
  Private Function sendMessage(ByVal DeviceID As String, ByVal Message As String, ByVal ParentID As String, ByVal Destination As String, ByVal User As String) As boolMessage
        Dim db As Database = Nothing
        Dim cmd As DbCommand = Nothing
        Dim retVal As New boolMessage(False, Nothing)
        Try
            db = DatabaseFactory.CreateDatabase()
            cmd = db.GetStoredProcCommand("mb_WriteMessage")
            db.AddInParameter(cmd, "DeviceID", DbType.String, DeviceID)
            db.AddInParameter(cmd, "Message", DbType.String, Message)
            db.AddInParameter(cmd, "ParentID", DbType.String, ParentID)
            db.AddInParameter(cmd, "Destination", DbType.String, Destination)
            db.AddInParameter(cmd, "User", DbType.String, User)
            db.AddInParameter(cmd, "Discreet", DbType.Boolean, False)
            db.AddInParameter(cmd, "OBNumber", DbType.String, "")
            db.AddOutParameter(cmd, "msgID", DbType.Int32, -1)
            db.ExecuteNonQuery(cmd)
            ' The output value is read only after ExecuteNonQuery, because ADO.NET fills output
            ' parameters when the command completes.
            retVal = New boolMessage(True, db.GetParameterValue(cmd, "msgID"))


        Catch ex As Exception
            errorHandler.logServerError(ex, 1488, Nothing)
            ' On failure the payload is 0 rather than text, so a caller reading the payload as an
            ' ID gets 0 together with False.
            retVal = New boolMessage(False, 0)
        Finally
            If Not IsNothing(cmd) Then
                cmd.Dispose()
                cmd = Nothing
            End If
            If Not IsNothing(db) Then
                db = Nothing
            End If
        End Try

        Return retVal
    End Function
    ''' <summary>
    ''' Inline-SQL login checked against mb_deviceNumber. It refuses the login when another user
    ''' holds the same area, then when another user holds the same vehicle, on any device row not
    ''' Closed. Otherwise it moves this device row to 'shiftChange', then moves the user's latest
    ''' 'Login' row in mb_loginTable to 'shiftChange' with the new area and vehicle.
    ''' </summary>
    Private Function combinedLogin_New_Previous(ByVal deviceID As String, ByVal clientID As Integer, ByVal userID As String, ByVal areaID As String, ByVal vehicleID As String) As boolMessage

        Dim retVal As boolMessage
        Dim loginBlock As Boolean = False
        Dim sqlCon As SqlClient.SqlConnection
        Dim SqlConLogin As SqlClient.SqlConnection
        Dim sqlComm As SqlClient.SqlCommand
        Dim sqlDR As SqlClient.SqlDataReader
        Try
            Dim connString As String
            connString = System.Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString()
            sqlCon = New SqlClient.SqlConnection(connString)
            sqlCon.Open()
            ' A second connection is needed because the login row is updated while a data reader
            ' is still open on sqlCon. Without Multiple Active Result Sets, a SqlConnection cannot
            ' run another command while a reader is open.
            SqlConLogin = New SqlClient.SqlConnection(connString)
            SqlConLogin.Open()
            Dim SQLString As String

            ' A row blocks only when it has both a different user and a different device. Example:
            ' the same user on another device does not block, and another user on this same device
            ' does not block either.
            SQLString = "SELECT * FROM mb_deviceNumber with(NOLOCK) WHERE (areaID=@areaID) AND (clientID=@clientID) AND (userID <> @userID) AND (Status <> 'Closed') AND (deviceID <> @deviceID)"
            sqlComm = New SqlClient.SqlCommand(SQLString, sqlCon)
            ' Nothing arguments become empty strings because a parameter with a null value counts
            ' as not supplied and the command fails. With "", a missing area simply matches rows
            ' whose areaID is empty.
            sqlComm.Parameters.AddWithValue("@areaID", If(areaID, ""))
            sqlComm.Parameters.AddWithValue("@clientID", clientID)
            sqlComm.Parameters.AddWithValue("@userID", If(userID, ""))
            sqlComm.Parameters.AddWithValue("@deviceID", If(deviceID, ""))
            sqlDR = sqlComm.ExecuteReader
            If sqlDR.HasRows Then
                sqlDR.Read()
                retVal = New boolMessage(False, "Another user is already logged into this area. Only one response officer per area is allowed")
                loginBlock = True
            End If
            sqlDR.Close()
            sqlComm.Dispose()
            ' Returning inside the Try still runs Finally, which closes and disposes both
            ' connections.
            If loginBlock Then
                Return retVal
            End If
            SQLString = "SELECT * FROM mb_deviceNumber with(NOLOCK) WHERE (vehicleID=@vehicleID) AND (clientID=@clientID) AND (userID <> @userID) AND (Status <> 'Closed') AND (deviceID <> @deviceID)"
            sqlComm = New SqlClient.SqlCommand(SQLString, sqlCon)
            sqlComm.Parameters.AddWithValue("@vehicleID", If(vehicleID, ""))
            sqlComm.Parameters.AddWithValue("@clientID", clientID)
            sqlComm.Parameters.AddWithValue("@userID", If(userID, ""))
            sqlComm.Parameters.AddWithValue("@deviceID", If(deviceID, ""))
            sqlDR = sqlComm.ExecuteReader
            If sqlDR.HasRows Then
                sqlDR.Read()
                retVal = New boolMessage(False, "Another user is already logged into this vehicle. Only one response officer per vehicle is allowed")
                loginBlock = True
            End If
            sqlDR.Close()
            sqlComm.Dispose()
            If loginBlock Then
                Return retVal
            End If

            ' This UPDATE runs before the login row is looked up. The device row therefore stays
            ' in 'shiftChange' even when the lookup finds no 'Login' row and the method reports
            ' failure.
            SQLString = "UPDATE mb_deviceNumber SET status='shiftChange', userID=@userID, areaID=@areaID, vehicleID=@vehicleID WHERE deviceID=@deviceID"
            sqlComm = New SqlClient.SqlCommand(SQLString, SqlConLogin)
            sqlComm.Parameters.AddWithValue("@userID", If(userID, ""))
            sqlComm.Parameters.AddWithValue("@areaID", If(areaID, ""))
            sqlComm.Parameters.AddWithValue("@vehicleID", If(vehicleID, ""))
            sqlComm.Parameters.AddWithValue("@deviceID", If(deviceID, ""))
            sqlComm.ExecuteNonQuery()
            sqlComm.Dispose()

            ' Only the most recent 'Login' row for this device and user is taken; older ones are
            ' left untouched.
            SQLString = "SELECT TOP 1 * FROM mb_loginTable with(NOLOCK) WHERE deviceID=@deviceID AND userID=@userID AND status='Login' ORDER BY loginTime DESC"
            sqlComm = New SqlClient.SqlCommand(SQLString, sqlCon)
            sqlComm.Parameters.AddWithValue("@deviceID", If(deviceID, ""))
            sqlComm.Parameters.AddWithValue("@userID", If(userID, ""))
            sqlDR = sqlComm.ExecuteReader()
            If sqlDR.HasRows Then
                sqlDR.Read()
                SQLString = "UPDATE mb_loginTable SET areaID=@areaID, vehicleID=@vehicleID, status='shiftChange' WHERE logID=@logID"
                Dim UpdateComm As New SqlClient.SqlCommand(SQLString, SqlConLogin)
                UpdateComm.Parameters.AddWithValue("@areaID", If(areaID, ""))
                UpdateComm.Parameters.AddWithValue("@vehicleID", If(vehicleID, ""))
                ' logID is read from the reader, which is still open on sqlCon, so the update has
                ' to run on SqlConLogin.
                UpdateComm.Parameters.AddWithValue("@logID", sqlDR("logID"))
                UpdateComm.ExecuteNonQuery()
                UpdateComm.Dispose()
                sqlCon.Dispose()
                retVal = New boolMessage(True, "You have been logged in successfully")
            Else
                retVal = New boolMessage(False, "Cannot log you into the system. Please try login again")
            End If
            sqlDR.Close()
            sqlComm.Dispose()
        Catch ex As Exception
            errorHandler.logServerError(ex, 330, Nothing)
            retVal = New boolMessage(False, ex.Message)
        Finally
            If Not IsNothing(sqlCon) Then
                sqlCon.Close()
                sqlCon.Dispose()
                sqlCon = Nothing
            End If
            If Not IsNothing(SqlConLogin) Then
                SqlConLogin.Close()
                SqlConLogin.Dispose()
                SqlConLogin = Nothing
            End If
            If Not IsNothing(sqlComm) Then
                sqlComm.Dispose()
                sqlComm = Nothing
            End If
            If Not IsNothing(sqlDR) Then
                sqlDR = Nothing
            End If
        End Try

        Return retVal
    End Function

    ''' <summary>
    ''' Current inline-SQL login. Unlike combinedLogin_New_Previous, it checks mb_loginTable for
    ''' 'Open' logins by other users in the same client's area or vehicle, ignores deviceID in those
    ''' checks, and never touches mb_deviceNumber. If not blocked, the user's own latest 'Login' row
    ''' on this device becomes 'shiftChange'.
    ''' </summary>
    Private Function combinedLogin(ByVal deviceID As String, ByVal clientID As Integer, ByVal userID As String, ByVal areaID As String, ByVal vehicleID As String) As boolMessage
        Dim retVal As boolMessage
        Dim loginBlock As Boolean = False
        Dim sqlCon As SqlClient.SqlConnection
        Dim SqlConLogin As SqlClient.SqlConnection
        Dim sqlComm As SqlClient.SqlCommand
        Dim sqlDR As SqlClient.SqlDataReader
        Try
            Dim connString As String
            connString = System.Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString()
            sqlCon = New SqlClient.SqlConnection(connString)
            sqlCon.Open()
            ' As in combinedLogin_New_Previous, the second connection lets the final UPDATE run
            ' while the reader on sqlCon is still open.
            SqlConLogin = New SqlClient.SqlConnection(connString)
            SqlConLogin.Open()
            Dim SQLString As String

            ' TOP 1 and ORDER BY only limit what is read; a single Open row is enough to block.
            ' Example: user 5 asks for area A while user 9 has an Open row in area A for the same
            ' client. User 5 gets the area message and no row changes.
            SQLString = "SELECT top 1 * FROM mb_loginTable with(NOLOCK) WHERE (areaID=@areaID) AND (clientID=@clientID) AND (userID <> @userID) AND (Status='Open') order by loginTime DESC"
            sqlComm = New SqlClient.SqlCommand(SQLString, sqlCon)
            sqlComm.Parameters.AddWithValue("@areaID", If(areaID, ""))
            sqlComm.Parameters.AddWithValue("@clientID", clientID)
            sqlComm.Parameters.AddWithValue("@userID", If(userID, ""))
            sqlDR = sqlComm.ExecuteReader
            If sqlDR.HasRows Then
                sqlDR.Read()
                retVal = New boolMessage(False, "Another user is already logged into this area. Only one response officer per area is allowed")
                loginBlock = True
            End If
            sqlDR.Close()
            sqlComm.Dispose()
            If loginBlock Then
                Return retVal
            End If
            ' The vehicle check runs only after the area check passes, so when both are taken the
            ' caller sees only the area message.
            SQLString = "SELECT top 1 * FROM mb_loginTable with(NOLOCK) WHERE (vehicleID=@vehicleID) AND (clientID=@clientID) AND (userID <> @userID) AND (Status='Open') order by loginTime DESC"
            sqlComm = New SqlClient.SqlCommand(SQLString, sqlCon)
            sqlComm.Parameters.AddWithValue("@vehicleID", If(vehicleID, ""))
            sqlComm.Parameters.AddWithValue("@clientID", clientID)
            sqlComm.Parameters.AddWithValue("@userID", If(userID, ""))
            sqlDR = sqlComm.ExecuteReader
            If sqlDR.HasRows Then
                sqlDR.Read()
                retVal = New boolMessage(False, "Another user is already logged into this vehicle. Only one response officer per vehicle is allowed")
                loginBlock = True
            End If
            sqlDR.Close()
            sqlComm.Dispose()
            If loginBlock Then
                Return retVal
            End If

            ' The user must already have a 'Login' row for this device; if there is none, the
            ' method fails with the retry message and nothing is updated.
            SQLString = "SELECT TOP 1 * FROM mb_loginTable with(NOLOCK) WHERE deviceID=@deviceID AND userID=@userID AND status='Login' ORDER BY loginTime DESC"
            sqlComm = New SqlClient.SqlCommand(SQLString, sqlCon)
            sqlComm.Parameters.AddWithValue("@deviceID", If(deviceID, ""))
            sqlComm.Parameters.AddWithValue("@userID", If(userID, ""))
            sqlDR = sqlComm.ExecuteReader()
            If sqlDR.HasRows Then
                sqlDR.Read()
                ' A 'shiftChange' row does not match the 'Open' checks above. It starts blocking
                ' other users only after submitVehicleReport marks it 'Open' once the vehicle
                ' report arrives.
                SQLString = "UPDATE mb_loginTable SET areaID=@areaID, vehicleID=@vehicleID, status='shiftChange' WHERE logID=@logID"
                Dim UpdateComm As New SqlClient.SqlCommand(SQLString, SqlConLogin)
                UpdateComm.Parameters.AddWithValue("@areaID", If(areaID, ""))
                UpdateComm.Parameters.AddWithValue("@vehicleID", If(vehicleID, ""))
                UpdateComm.Parameters.AddWithValue("@logID", sqlDR("logID"))
                UpdateComm.ExecuteNonQuery()
                UpdateComm.Dispose()
                sqlCon.Dispose()
                retVal = New boolMessage(True, "You have been logged in successfully")
            Else
                retVal = New boolMessage(False, "Cannot log you into the system. Please try login again")
            End If
            sqlDR.Close()
            sqlComm.Dispose()
        Catch ex As Exception
            errorHandler.logServerError(ex, 330, Nothing)
            retVal = New boolMessage(False, ex.Message)
        Finally
            If Not IsNothing(sqlCon) Then
                sqlCon.Close()
                sqlCon.Dispose()
                sqlCon = Nothing
            End If
            If Not IsNothing(SqlConLogin) Then
                SqlConLogin.Close()
                SqlConLogin.Dispose()
                SqlConLogin = Nothing
            End If
            If Not IsNothing(sqlComm) Then
                sqlComm.Dispose()
                sqlComm = Nothing
            End If
            If Not IsNothing(sqlDR) Then
                sqlDR = Nothing
            End If
        End Try

        Return retVal
    End Function
    ''' <summary>
    ''' Turns a report string from the device into SHIFTCHANGE XML, stores it, and then reopens the
    ''' device and the matching login rows. Rows are separated by "|" and fields by ",". Field 0 is
    ''' an activity ID, field 1 a language string ID for the value, and field 2 an optional
    ''' mb_Documents ID for an image.
    ''' </summary>
    Private Function submitVehicleReport(ByVal userID As String, ByVal clientID As Integer, ByVal vehicleID As String, ByVal deviceID As String, ByVal xmlReport As String) As boolMessage
        Dim sqlCon As SqlClient.SqlConnection
        Dim sqlComm As SqlClient.SqlCommand
        Dim reportXML As String = Nothing
        Try
            ' SecurityElement.Escape replaces characters such as < and & in the user and vehicle
            ' IDs so they cannot break the XML.
            reportXML = "<SHIFTCHANGE><USERID>" + System.Security.SecurityElement.Escape(userID) + "</USERID><VEHICLEID>" + System.Security.SecurityElement.Escape(vehicleID) + "</VEHICLEID><ITEMS>"
            Dim reportRows() As String
            ' Example: "12,40,7|15,41,|" splits into "12,40,7", "15,41," and "". The first becomes
            ' an ITEM with the name of activity 12, the value of string 40 and the image of
            ' document 7. The second has an empty third field and gets no IMAGE. The empty last
            ' row is skipped.
            reportRows = Split(xmlReport, "|")
            For c As Integer = 0 To UBound(reportRows)
                If Not (reportRows(c) = "") Then
                    Dim reportCols() As String
                    reportCols = Split(reportRows(c), ",")
                    ' Each row needs three fields. A row like "12,40", or a non-numeric ID, throws
                    ' below, and the Catch returns failure before anything is written to the
                    ' database.
                    If reportCols.Length > 0 Then
                        reportXML = reportXML + "<ITEM>"
                        ' AUDITID is 0 because these items come from the device string, not from
                        ' mb_ActivityAudit. ITEMDATE is the server time when the report is built.
                        reportXML = reportXML + "<AUDITID>0</AUDITID>"
                        reportXML = reportXML + "<ITEMDATE>" + formatDate(Now()) + "</ITEMDATE>"
                        reportXML = reportXML + "<ITEMNAME>" + getActivityName(CInt(reportCols(0))) + "</ITEMNAME>"
                        reportXML = reportXML + "<VALUE>" + getActivityValue(CInt(reportCols(1)), 1) + "</VALUE>"
                        If Not reportCols(2) = "" Then
                            ' When the document is missing, NULL or unreadable, getImageString
                            ' returns Nothing and the IMAGE element is written empty.
                            reportXML = reportXML + "<IMAGE>" + getImageString(CInt(reportCols(2))) + "</IMAGE>"
                        End If
                        reportXML = reportXML + "</ITEM>"
                    End If
                End If
            Next
            reportXML = reportXML + "</ITEMS></SHIFTCHANGE>"

            sqlCon = New SqlClient.SqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString())
            sqlCon.Open()

            Dim SQLString As String

            ' The report is stored with done=0 and the database's getDate() as its date. The three
            ' statements share one connection but no transaction, so a failure after this insert
            ' leaves the report stored without the status updates below.
            SQLString = "INSERT INTO mb_vehicleReports (vehicleReport, reportDate, clientID, deviceID, done) " + _
                        "VALUES (@vehicleReport, getDate(), @clientID, @deviceID, 0)"
            sqlComm = New SqlClient.SqlCommand(SQLString, sqlCon)
            sqlComm.Parameters.AddWithValue("@vehicleReport", reportXML)
            sqlComm.Parameters.AddWithValue("@clientID", clientID)
            sqlComm.Parameters.AddWithValue("@deviceID", If(deviceID, ""))
            sqlComm.ExecuteNonQuery()
            sqlComm.Dispose()

            ' Puts the device row back to 'Open' once its report is stored.
            SQLString = "UPDATE mb_deviceNumber " + _
                        "SET status='Open', done=0 " + _
                        "WHERE deviceID=@deviceID"
            sqlComm = New SqlClient.SqlCommand(SQLString, sqlCon)
            sqlComm.Parameters.AddWithValue("@deviceID", If(deviceID, ""))
            sqlComm.ExecuteNonQuery()
            sqlComm.Dispose()

            ' Only login rows still in 'shiftChange' for this user, device and vehicle become
            ' 'Open', completing the login begun by combinedLogin. From then on, combinedLogin's
            ' checks treat them as occupying the area and vehicle.
            SQLString = "UPDATE mb_loginTable " + _
                        "SET status='Open', done=0 " + _
                        "WHERE (userID=@userID) AND (deviceID=@deviceID) AND (vehicleID=@vehicleID) AND (status='shiftChange')"
            sqlComm = New SqlClient.SqlCommand(SQLString, sqlCon)
            sqlComm.Parameters.AddWithValue("@userID", If(userID, ""))
            sqlComm.Parameters.AddWithValue("@deviceID", If(deviceID, ""))
            sqlComm.Parameters.AddWithValue("@vehicleID", If(vehicleID, ""))
            sqlComm.ExecuteNonQuery()
            sqlComm.Dispose()
            Return New boolMessage(True, "The report was saved successfully")
        Catch ex As Exception
            errorHandler.logServerError(ex, 331, Nothing)
            Return New boolMessage(False, ex.Message)
        Finally
            If Not (sqlCon Is Nothing) Then
                sqlCon.Close()
                sqlCon.Dispose()
                sqlCon = Nothing
            End If
            If Not IsNothing(sqlComm) Then
                sqlComm.Dispose()
                sqlComm = Nothing
            End If
        End Try


    End Function

    ''' <summary>
    ''' Builds a report from this user's unprocessed mb_ActivityAudit rows (done IS NULL) for the
    ''' device, vehicle and client, and stores it in mb_vehicleReports. It then sets done=1 on those
    ''' audit rows so the next call does not report them again.
    ''' </summary>
    Private Function vehicleCheckReport(ByVal userID As String, ByVal clientID As Integer, ByVal vehicleID As String, ByVal deviceID As String) As boolMessage
        Try
            Dim reportXML As String = Nothing
            Dim sqlConn As SqlClient.SqlConnection
            sqlConn = New SqlClient.SqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString())
            sqlConn.Open()

            Dim SQLString As String
            Dim sqlComm As SqlClient.SqlCommand
            Dim sqlDR As SqlClient.SqlDataReader
            Dim auditIDs As New ArrayList
            '' get unprocessed records
            SQLString = "Select * from mb_ActivityAudit with(NOLOCK) WHERE (DeviceID=@deviceID) AND (UserID=@userID) AND (vehicleID=@vehicleID) AND (clientID=@clientID) AND (done IS NULL)"
            sqlComm = New SqlClient.SqlCommand(SQLString, sqlConn)
            sqlComm.Parameters.AddWithValue("@deviceID", If(deviceID, ""))
            sqlComm.Parameters.AddWithValue("@userID", If(userID, ""))
            sqlComm.Parameters.AddWithValue("@vehicleID", If(vehicleID, ""))
            sqlComm.Parameters.AddWithValue("@clientID", clientID)
            sqlDR = sqlComm.ExecuteReader()
            If sqlDR.HasRows Then '' a report is to be sent with what has been found
                ' Element names here are mixed case (UserID, Items, Item), unlike the upper-case
                ' names written by submitVehicleReport, so mb_vehicleReports holds both spellings.
                reportXML = "<SHIFTCHANGE><UserID>" + System.Security.SecurityElement.Escape(userID) + "</UserID><VehicleID>" + System.Security.SecurityElement.Escape(vehicleID) + "</VehicleID><Items>"
                While sqlDR.Read
                    '' build the report
                    reportXML = reportXML & ("<Item><AuditId>" & sqlDR("AuditId") & "</AuditId>")
                    ' Unlike the device-string path, each item keeps its real audit ID and the
                    ' recorded ActivityDate instead of the current time.
                    reportXML = reportXML + "<ItemDate>" + formatDate(sqlDR("ActivityDate")) + "</ItemDate>"
                    reportXML = reportXML + "<ItemName>" + getActivityName(CInt(sqlDR("ActivityID"))) + "</ItemName>"
                    reportXML = reportXML + "<Value>" + getActivityValue(CInt(sqlDR("ActivityValue")), 1) + "</Value>"
                    If Not IsDBNull(sqlDR("tableID")) Then
                        reportXML = reportXML + "<Image>" + getImageString(CInt(sqlDR("tableID"))) + "</Image>"
                    End If
                    reportXML = reportXML + " </Item>"
                    ' IDs are collected now and updated only after the reader is closed, because
                    ' the same connection cannot run the UPDATEs while the reader is open.
                    auditIDs.Add(sqlDR("auditID"))
                End While
                '' Add final part of xml
                reportXML = reportXML + "</Items></SHIFTCHANGE>"
            End If
            sqlDR.Close()
            sqlComm.Dispose()
            Dim reportString As String
            ' The insert runs even when no audit rows were found. reportXML is then still Nothing,
            ' so an empty string is stored as the report.
            reportString = "INSERT INTO mb_vehicleReports (vehicleReport, reportDate, clientID, deviceID, done) " + _
                        "VALUES (@vehicleReport, getDate(), @clientID, @deviceID, 0)"
            sqlComm = New SqlClient.SqlCommand(reportString, sqlConn)
            sqlComm.Parameters.AddWithValue("@vehicleReport", If(reportXML, ""))
            sqlComm.Parameters.AddWithValue("@clientID", clientID)
            sqlComm.Parameters.AddWithValue("@deviceID", If(deviceID, ""))
            sqlComm.ExecuteNonQuery()
            sqlComm.Dispose()
            '' update the records as processed, only once the report holding them is inserted
            For Each auditID As Object In auditIDs
                Dim UpdateString As String = "UPDATE mb_ActivityAudit SET done=1 WHERE auditID=@auditID"
                Dim sqlCommUpdate As New SqlClient.SqlCommand(UpdateString, sqlConn)
                ' Each row is updated separately by its own ID. A failure part way through the
                ' loop leaves the earlier rows marked done and the later ones unmarked.
                sqlCommUpdate.Parameters.AddWithValue("@auditID", auditID)
                sqlCommUpdate.ExecuteNonQuery()
                sqlCommUpdate.Dispose()
            Next
            sqlConn.Dispose()

            Return New boolMessage(True, "The report was saved successfully")
        Catch ex As Exception
            ' Assigning to the function name sets the return value. The error is then logged, and
            ' the function ends returning that False result.
            vehicleCheckReport = New boolMessage(False, ex.Message)
            errorHandler.logServerError(ex, 141, Nothing)
        End Try
    End Function
    ''' <summary>
    ''' Returns the docData column of the mb_Documents row whose docID equals tableID, converted to
    ''' text. It returns Nothing when there is no row, when the column is NULL, or when the query
    ''' fails.
    ''' </summary>
    Private Function getImageString(ByVal tableID As Integer) As String
        Dim retVal As String = Nothing
        Try
            Dim sqlConn As SqlClient.SqlConnection
            sqlConn = New SqlClient.SqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString())
            sqlConn.Open()

            Dim SQLString As String = "SELECT docData FROM mb_Documents with(NOLOCK) WHERE docID=@tableID"
            Dim sqlComm As New SqlClient.SqlCommand(SQLString, sqlConn)
            sqlComm.Parameters.AddWithValue("@tableID", tableID)
            Dim sqlDR As SqlClient.SqlDataReader

            sqlDR = sqlComm.ExecuteReader()
            If sqlDR.HasRows Then
                sqlDR.Read()
                If Not IsDBNull(sqlDR("docData")) Then
                    retVal = CStr(sqlDR("docData"))
                End If
            End If
            sqlDR.Close()
            sqlComm.Dispose()
            sqlConn.Dispose()
        Catch ex As Exception
            errorHandler.logServerError(ex, 142, Nothing)
            retVal = Nothing
        End Try

        Return retVal
    End Function
    ''' <summary>
    ''' Looks up a localized text in mb_LanguageEntries by string ID and language ID; both callers
    ''' in this file pass langID 1. With no row, or on an error (which is only logged), the result
    ''' is Nothing.
    ''' </summary>
    Private Function getActivityValue(ByVal stringID As Integer, ByVal langID As Integer) As String
        Dim retVal As String = Nothing
        Try
            Dim sqlConn As SqlClient.SqlConnection
            sqlConn = New SqlClient.SqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString())
            sqlConn.Open()

            Dim SQLString As String
            Dim sqlComm As SqlClient.SqlCommand
            Dim sqlDR As SqlClient.SqlDataReader

            SQLString = "SELECT value From mb_LanguageEntries with(NOLOCK) WHERE stringID=@stringID AND langID=@langID"

            sqlComm = New SqlClient.SqlCommand(SQLString, sqlConn)
            sqlComm.Parameters.AddWithValue("@stringID", stringID)
            sqlComm.Parameters.AddWithValue("@langID", langID)
            sqlDR = sqlComm.ExecuteReader()
            If sqlDR.HasRows Then
                sqlDR.Read()
                retVal = sqlDR("value")
            Else
                retVal = Nothing
            End If
            sqlDR.Close()
            sqlComm.Dispose()
            sqlConn.Close()
            sqlConn.Dispose()
        Catch ex As Exception
            errorHandler.logServerError(ex, 140, Nothing)
        End Try
        Return retVal

    End Function
    Private Sub updateTechStatus(ByVal apptID As Integer, ByVal jobID As Integer, ByVal deviceID As String, ByVal status As String, ByVal sendDate As String, ByVal latitude As String, ByVal longitude As String, ByVal barcode As String, ByVal report As String, ByVal invoiceAmt As String)
        Try
            Dim reportXML As String = "<TECHCALL>"
            ' The integer IDs need no escaping; every string field goes through
            ' SecurityElement.Escape so its text cannot break the XML.
            reportXML = reportXML + "<NotifyId>" + CStr(apptID) + "</NotifyId>"
            reportXML = reportXML + "<JobLink>" + CStr(jobID) + "</JobLink>"
            reportXML = reportXML + "<MobileDevice>" + System.Security.SecurityElement.Escape(deviceID) + "</MobileDevice>"
            reportXML = reportXML + "<Status>" + System.Security.SecurityElement.Escape(status) + "</Status>"
            reportXML = reportXML + "<SendDate>" + System.Security.SecurityElement.Escape(sendDate) + "</SendDate>"
            reportXML = reportXML + "<latitude>" + System.Security.SecurityElement.Escape(latitude) + "</latitude>"
            reportXML = reportXML + "<longitude>" + System.Security.SecurityElement.Escape(longitude) + "</longitude>"
            reportXML = reportXML + "<barcode>" + System.Security.SecurityElement.Escape(barcode) + "</barcode>"
            reportXML = reportXML + "<report>" + System.Security.SecurityElement.Escape(report) + "</report>"
            reportXML = reportXML + "<invoiceAmount>" + System.Security.SecurityElement.Escape(invoiceAmt) + "</invoiceAmount></TECHCALL>"

            Dim cmdParams(0) As SqlClient.SqlParameter
            ' A size of -1 with SqlDbType.VarChar means varchar(max), so a long report text is not
            ' cut off. The final argument carries the XML as the parameter value.
            cmdParams(0) = New SqlClient.SqlParameter("@UpdateDoc", SqlDbType.VarChar, -1, ParameterDirection.Input, False, 10, 0, "", DataRowVersion.Current, reportXML)
            QueryExecuter("USP_MB_UPDATESERVICESTATUS", cmdParams, Nothing)
        Catch ex As Exception
            errorHandler.logServerError(ex, 96, Nothing)
        End Try


    End Sub
    ''' <summary>
    ''' The only public web method here. It records a new appointment in mb_Appointments for the
    ''' device with status 'new' and done 0. The user comes from the device's 'Open' login row. If
    ''' there is none, userID stays 0 and the appointment is still inserted.
    ''' </summary>
    <WebMethod()> _
    Public Function logTechCall(ByVal deviceID As String, ByVal apptDate As String, ByVal address As String, ByVal faultType As String, ByVal jobID As Integer, ByVal notes As String, ByVal latitude As String, ByVal longitude As String, ByVal barcode As String, ByVal custCode As String) As boolMessage
        Dim retVal As boolMessage
        Dim userID As Integer = 0
        Try
            Dim sqlCon As SqlClient.SqlConnection
            sqlCon = New SqlClient.SqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString())
            sqlCon.Open()

            Dim SQLString As String
            Dim sqlComm As SqlClient.SqlCommand
            Dim sqlDR As SqlClient.SqlDataReader
            ' With several 'Open' rows for the device, the user comes from whichever row the
            ' reader returns first, since the query has no ORDER BY.
            SQLString = "SELECT * FROM mb_loginTable with(NOLOCK) WHERE deviceID=@deviceID AND status='Open'"
            sqlComm = New SqlClient.SqlCommand(SQLString, sqlCon)
            sqlComm.Parameters.AddWithValue("@deviceID", If(deviceID, ""))
            sqlDR = sqlComm.ExecuteReader()
            If sqlDR.HasRows Then
                sqlDR.Read()
                ' CInt needs the userID column to hold a value convertible to an integer. A NULL
                ' or non-numeric value throws, and the call fails with the exception text.
                userID = CInt(sqlDR("userID"))
            End If
            sqlDR.Close()
            sqlComm.Dispose()
            Dim unitappDate As String = formatDate(apptDate)

            ' The appointment is inserted on the same connection after the reader is closed; the
            ' lookup and insert are not in a transaction.
            SQLString = "INSERT INTO mb_Appointments (userID, deviceID, apptDate, address, faultType, jobID, notes, latitude, longitude, barcode, status, done, custCode) " + _
                        "VALUES (@userID, @deviceID, @apptDate, @address, @faultType, @jobID, @notes, @latitude, @longitude, @barcode, 'new',0, @custCode)"
            sqlComm = New SqlClient.SqlCommand(SQLString, sqlCon)
            sqlComm.Parameters.AddWithValue("@userID", userID)
            sqlComm.Parameters.AddWithValue("@deviceID", If(deviceID, ""))
            sqlComm.Parameters.AddWithValue("@apptDate", If(unitappDate, ""))
            sqlComm.Parameters.AddWithValue("@address", If(address, ""))
            sqlComm.Parameters.AddWithValue("@faultType", If(faultType, ""))
            sqlComm.Parameters.AddWithValue("@jobID", jobID)
            sqlComm.Parameters.AddWithValue("@notes", If(notes, ""))
            sqlComm.Parameters.AddWithValue("@latitude", If(latitude, ""))
            sqlComm.Parameters.AddWithValue("@longitude", If(longitude, ""))
            sqlComm.Parameters.AddWithValue("@barcode", If(barcode, ""))
            sqlComm.Parameters.AddWithValue("@custCode", If(custCode, ""))
            sqlComm.ExecuteNonQuery()
            sqlComm.Dispose()
            retVal = New boolMessage(True, "Call logged successfully")
            sqlCon.Close()
            sqlCon.Dispose()
        Catch ex As Exception
            errorHandler.logServerError(ex, 92, Nothing)
            retVal = New boolMessage(False, ex.Message)
        End Try
        Return retVal
    End Function


End Class
