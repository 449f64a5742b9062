Imports System.Web.Services
Imports System.IO.Ports
Imports System.IO
Imports System.Web.Services.Protocols
Imports System.Data
Imports System.Net.Mail
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql
Imports Configuration = System.Configuration


Partial Public Class mobile
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Writes one event-log row through the USP_AD_AddLHEventLog_1 stored procedure, passing all
    ''' four values as strings. It never throws: any failure comes back as a boolMessage with False
    ''' and the exception text, and it is not logged here. getDeviceUpdate calls it with the
    ''' response ID, 'ADRES' and 'TRAN' after marking a response transmitted, and ignores the
    ''' result.
    ''' </summary>
    <WebMethod()> _
    Public Function ADLHEventLog(ByVal LinkID As String, _
                                 ByVal EventCode As String, _
                                 ByVal EventResult As String, _
                                 ByVal DeviceID As String) As boolMessage

        Dim db As Database = Nothing
        Dim cmd As DbCommand = Nothing
        Try
            db = DatabaseFactory.CreateDatabase()
            cmd = db.GetStoredProcCommand("USP_AD_AddLHEventLog_1")
            db.AddInParameter(cmd, "LinkId", DbType.String, LinkID)
            db.AddInParameter(cmd, "EventCode", DbType.String, EventCode)
            db.AddInParameter(cmd, "EventResult", DbType.String, EventResult)
            db.AddInParameter(cmd, "DeviceID", DbType.String, DeviceID)
            db.ExecuteNonQuery(cmd)
            Return New boolMessage(True, "")
        Catch ex As Exception
            Return New boolMessage(False, ex.Message)
        Finally
            ' The Finally runs after either Return. It disposes the command; clearing db only
            ' drops the local reference.
            If (Not IsNothing(cmd)) Then
                cmd.Dispose()
                cmd = Nothing
            End If

            If (Not IsNothing(db)) Then
                db = Nothing
            End If
        End Try
    End Function

    'Adds a row to the event log of a despatch, as ADLHEventLog does
    Private Sub BRIROTOEventLog(ByVal ReferenceID1 As String, ByVal requestName As String, ByVal responseName As String, ByVal ReferenceID2 As String)
        ' Arguments map by position: ReferenceID1 to LinkID, requestName to EventCode,
        ' responseName to EventResult, and ReferenceID2 to DeviceID. The boolMessage result is
        ' discarded, so callers can't see a failure.
        ADLHEventLog(ReferenceID1, requestName, responseName, ReferenceID2)
    End Sub

    ''' <summary>
    ''' Passes the response ID, device ID and action to the mb_LogMessageToLSN stored procedure.
    ''' Like ADLHEventLog, it reports a failure only through the returned boolMessage and does not
    ''' log it.
    ''' </summary>
    <WebMethod()> _
    Public Function LogMessageToLSN(ByVal ResponseID As String, _
                                    ByVal DeviceID As String, _
                                    ByVal Action As String) As boolMessage

        Dim db As Database = Nothing
        Dim cmd As DbCommand = Nothing
        Try
            db = DatabaseFactory.CreateDatabase()
            cmd = db.GetStoredProcCommand("mb_LogMessageToLSN")
            db.AddInParameter(cmd, "ResponseID", DbType.String, ResponseID)
            db.AddInParameter(cmd, "DeviceID", DbType.String, DeviceID)
            db.AddInParameter(cmd, "Action", DbType.String, Action)
            db.ExecuteNonQuery(cmd)
            Return New boolMessage(True, "")
        Catch ex As Exception
            Return New boolMessage(False, ex.Message)
        Finally
            If (Not IsNothing(cmd)) Then
                cmd.Dispose()
                cmd = Nothing
            End If

            If (Not IsNothing(db)) Then
                db = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Queues a row in mb_Tasks with taskComplete=0 and the current time. sendEmail later sets
    ''' taskComplete to 1 or -1 on the task whose taskID it receives. This method has no Try, so any
    ''' failure propagates to the caller.
    ''' </summary>
    Private Sub insertTaskIntoQueue(ByVal taskType As String, ByVal tableID As Integer)
        Dim connTask As New SqlClient.SqlConnection(Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
        connTask.Open()
        Dim sqlQueryString As String = "INSERT INTO mb_Tasks (taskType, tableID, taskDate, taskComplete) " & _
                                       "VALUES (@taskType, " & tableID & ",getDate(), 0)"
        Dim commCommand As New SqlClient.SqlCommand(sqlQueryString, connTask)
        commCommand.Parameters.AddWithValue("@taskType", If(taskType, ""))
        commCommand.ExecuteNonQuery()
        commCommand.Dispose()
        connTask.Dispose()
    End Sub

    ''' <summary>
    ''' Stores an email as a document row and queues it for sending. The client is looked up from
    ''' the device, the subject and body are built from the mail template, and the row goes into
    ''' mb_Documents with attach as docData. An 'emailDoc' task is then queued for the new docID.
    ''' sendEmail later passes docData through FromBase64 to get the attachment bytes. The returned
    ''' intMessage carries the docID, or 0 with the error text.
    ''' </summary>
    <WebMethod()> _
    Function queueEmail(ByVal templateID As Integer, ByVal deviceID As String, ByVal notes As String, ByVal attach As String, ByVal userID As String, ByVal ext As String, ByVal special As String) As intMessage
        Dim clientID As Integer = 0
        Dim conn As SqlClient.SqlConnection = Nothing
        Try
            Dim docID As Integer = 0
            conn = New SqlClient.SqlConnection(Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            conn.Open()
            Dim sqlQueryString As String = "SELECT clientID FROM mb_deviceNumber with(NOLOCK) WHERE deviceID=@deviceID"
            Dim commCommand As New SqlClient.SqlCommand(sqlQueryString, conn)
            commCommand.Parameters.AddWithValue("@deviceID", If(deviceID, ""))
            Dim readData As SqlClient.SqlDataReader = commCommand.ExecuteReader
            ' An unknown device leaves clientID at 0, and the document is still inserted under
            ' client 0. If several rows match, only the first one read is used.
            If readData.HasRows Then
                readData.Read()
                clientID = readData("clientID")
            End If
            readData.Close()
            readData.Dispose()
            Dim mailBody As String = Nothing
            Dim mailSubject As String = Nothing
            ' getText is called once for each part, so the user's open login row and the template
            ' are each read twice. getText returns Nothing on failure, which the parameters below
            ' turn into an empty string.
            mailBody = getText("body", templateID, userID, notes, special)
            mailSubject = getText("subject", templateID, userID, notes, special)
            ' In VB a Nothing string compares equal to "", so a missing special takes the Else
            ' branch. A non-empty special is stored as imageName, which sendEmail uses as the
            ' attachment's base name.
            If special <> "" Then
                ' SELECT CAST(scope_identity() AS int) in the same batch returns the identity
                ' created by this INSERT, which ExecuteScalar hands back as docID.
                sqlQueryString = "INSERT INTO mb_Documents (clientID, userID, docDate, docData, docReference, docNotes, docExtension, imageName) " & _
                                      "VALUES (" & clientID & ",@userID, getDate(),@attach,@docReference, @docNotes,@ext, @special); SELECT CAST(scope_identity() AS int);"
            Else
                sqlQueryString = "INSERT INTO mb_Documents (clientID, userID, docDate, docData, docReference, docNotes, docExtension) " & _
                                      "VALUES (" & clientID & ",@userID, getDate(),@attach,@docReference, @docNotes,@ext); SELECT CAST(scope_identity() AS int);"
            End If

            Dim commCommand2 As New SqlClient.SqlCommand(sqlQueryString, conn)
            commCommand2.Parameters.AddWithValue("@userID", If(userID, ""))
            commCommand2.Parameters.AddWithValue("@attach", If(attach, ""))
            commCommand2.Parameters.AddWithValue("@docReference", If(mailSubject, ""))
            commCommand2.Parameters.AddWithValue("@docNotes", If(mailBody, ""))
            commCommand2.Parameters.AddWithValue("@ext", If(ext, ""))
            If special <> "" Then
                commCommand2.Parameters.AddWithValue("@special", special)
            End If
            docID = commCommand2.ExecuteScalar
            commCommand2.Dispose()
            ' The task is queued only after the document insert succeeded, with the new docID as
            ' its tableID.
            insertTaskIntoQueue("emailDoc", docID)
            Return New intMessage(docID, "The email was successfully queued for sending")
        Catch ex As Exception
            ' Assigning to the function name sets the return value; the Finally still closes the
            ' connection before it is returned.
            queueEmail = New intMessage(0, ex.Message)
            errorHandler.logServerError(ex, 23, Nothing)
        Finally
            If Not IsNothing(conn) Then conn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Runs the mb_LogOut stored procedure for the device. The XmlElement attribute makes the SOAP
    ''' request carry the device ID in an element named mobileDeviceID, so clients must use that
    ''' name rather than deviceID.
    ''' </summary>
    <WebMethod()> _
    Public Function logout(ByVal userID As String, _
                           <System.Xml.Serialization.XmlElement("mobileDeviceID")> ByVal deviceID As String, _
                           ByVal vehicleID As String) As boolMessage

        Dim db As Database = Nothing
        Dim cmd As DbCommand = Nothing
        Try
            db = DatabaseFactory.CreateDatabase()
            cmd = db.GetStoredProcCommand("mb_LogOut")
            db.AddInParameter(cmd, "deviceID", DbType.String, deviceID)
            db.ExecuteNonQuery(cmd)
            Return New boolMessage(True, "Successfully logged out")
        Catch ex As Exception
            logout = New boolMessage(False, ex.Message)
            errorHandler.logServerError(ex, 41, Nothing)
        Finally
            If (Not IsNothing(cmd)) Then
                cmd.Dispose()
                cmd = Nothing
            End If

            If (Not IsNothing(db)) Then
                db = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Closes the device's newest login row (by loginTime), setting the current logout time and
    ''' done=0. It then marks the device's mb_deviceNumber row Closed.
    ''' </summary>
    <WebMethod()> _
    Public Function logOut_old(ByVal userID As String, ByVal deviceID As String, ByVal vehicleID As String) As boolMessage
        Dim conn As SqlClient.SqlConnection = Nothing
        Dim cmd As SqlClient.SqlCommand = Nothing
        Try
            conn = New SqlClient.SqlConnection(Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            conn.Open()
            cmd = New SqlClient.SqlCommand("UPDATE mb_loginTable SET status='Closed', logoutTime=getDate(), done=0 WHERE logID=(SELECT TOP 1 logID FROM mb_loginTable NOLOCK WHERE deviceID=@deviceID ORDER BY loginTime DESC)", conn)
            cmd.Parameters.AddWithValue("@deviceID", If(deviceID, ""))
            cmd.ExecuteNonQuery()
            cmd.Dispose()
            cmd = New SqlClient.SqlCommand("UPDATE mb_deviceNumber SET status='Closed', done=0 WHERE (deviceID=@deviceID);", conn)
            cmd.Parameters.AddWithValue("@deviceID", If(deviceID, ""))
            cmd.ExecuteNonQuery()
            cmd.Dispose()
            Return New boolMessage(True, "Successfully logged out")
        Catch ex As Exception
            logOut_old = New boolMessage(False, ex.Message)
            errorHandler.logServerError(ex, 41, Nothing)
        Finally
            If Not IsNothing(cmd) Then
                cmd.Dispose()
                cmd = Nothing
            End If
            If Not IsNothing(conn) Then
                conn.Close()
                conn.Dispose()
                conn = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Builds one part of a templated email; category 'body' or 'subject' picks the column. It
    ''' first reads the user's open login row for the device, vehicle and area, then loads the
    ''' template whose mailID equals templateID and replaces the bracketed placeholders. If the
    ''' template doesn't exist the notes come back unchanged, and any exception gives Nothing.
    ''' </summary>
    Private Function getText(ByVal category As String, ByVal templateID As Integer, ByVal userID As String, ByVal notes As String, ByVal special As String) As String
        Dim deviceID As String = Nothing
        Dim vehicleID As String = Nothing
        Dim areaID As String = Nothing
        Dim testString As String = Nothing
        Try
            Dim conn As SqlClient.SqlConnection
            conn = New SqlClient.SqlConnection(Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            conn.Open()
            Dim sqlQueryString As String = "SELECT * FROM mb_loginTable with(NOLOCK) WHERE (userID=@userID) AND (status='Open')"
            Dim commCommand As New SqlClient.SqlCommand(sqlQueryString, conn)
            commCommand.Parameters.AddWithValue("@userID", If(userID, ""))
            Dim readData As SqlClient.SqlDataReader = commCommand.ExecuteReader
            ' Only the first open login row for the user is used. With no open login, deviceID,
            ' vehicleID and areaID all stay Nothing.
            If readData.HasRows Then
                readData.Read()
                deviceID = readData("deviceID")
                ' vehicleID and areaID are taken only when both are non-NULL. Otherwise both stay
                ' Nothing, and getRegistrationNumber then returns Nothing for the vehicle.
                If Not (IsDBNull(readData("vehicleID"))) And Not (IsDBNull(readData("areaID"))) Then
                    vehicleID = readData("vehicleID")
                    areaID = readData("areaID")
                End If
            End If
            readData.Close()
            sqlQueryString = "SELECT * FROM mb_mailTemplates with(NOLOCK) WHERE mailID=" & templateID
            commCommand = New SqlClient.SqlCommand(sqlQueryString, conn)
            readData = commCommand.ExecuteReader
            If readData.HasRows Then
                readData.Read()
                Dim mailText As String = Nothing
                If category = "body" Then
                    mailText = readData("body")
                ElseIf category = "subject" Then
                    mailText = readData("subject")
                End If
                ' Replacements run in order over the whole text. For example, 'Sent by
                ' [userName][BR]' with userID 'u7' becomes 'Sent by u7<BR>'.
                mailText = Replace(mailText, "[BR]", "<BR>")
                mailText = Replace(mailText, "[userName]", userID)
                mailText = Replace(mailText, "[vehicleRegistration]", getRegistrationNumber(vehicleID, deviceID))
                mailText = Replace(mailText, "[areaName]", areaID)
                mailText = Replace(mailText, "[deviceID]", deviceID)
                mailText = Replace(mailText, "[date]", formatDate(Now))
                mailText = Replace(mailText, "[notes]", notes)
                mailText = Replace(mailText, "[special]", special)
                testString = mailText
            Else
                testString = notes
            End If
            readData.Close()
            commCommand.Dispose()
            conn.Close()
            conn.Dispose()
        Catch ex As Exception
            errorHandler.logServerError(ex, 50212, Nothing)
            testString = Nothing
        End Try
        Return testString
    End Function

    ''' <summary>
    ''' Looks up a registration number through the mb_getVehicles stored procedure, and only when
    ''' vehicleID is given; the connection string comes from getConnectionString for the device. It
    ''' returns RegNo from the first row, 'not specified' when the first table is empty, and Nothing
    ''' when vehicleID is Nothing, no table comes back or the call fails.
    ''' </summary>
    Private Function getRegistrationNumber(ByVal vehicleID As String, ByVal deviceID As String) As String
        Dim vehicleReg As String = Nothing
        Try
            Dim retrievedData As New DataSet
            If vehicleID IsNot Nothing Then
                ' sqlParams(2) declares three elements, indexes 0 to 2: vehicleCode (VarChar 5),
                ' workingArea sent as NULL, and the outputString output.
                Dim sqlParams(2) As SqlClient.SqlParameter
                sqlParams(0) = New SqlClient.SqlParameter("vehicleCode", SqlDbType.VarChar, 5, ParameterDirection.Input, True, 10, 0, Nothing, DataRowVersion.Current, vehicleID)
                sqlParams(1) = New SqlClient.SqlParameter("workingArea", SqlDbType.VarChar, 5, ParameterDirection.Input, True, 10, 0, Nothing, DataRowVersion.Current, Nothing)
                sqlParams(2) = New SqlClient.SqlParameter("outputString", SqlDbType.VarChar, -1, ParameterDirection.Output, True, 10, 0, Nothing, DataRowVersion.Current, Nothing)
                retrievedData = QueryExecuter("mb_getVehicles", sqlParams, getConnectionString(deviceID))
                If retrievedData.Tables.Count > 0 Then
                    Dim rowSelect() As DataRow = retrievedData.Tables(0).Select()
                    If rowSelect.Length > 0 Then
                        vehicleReg = rowSelect(0).Item("RegNo").ToString
                    Else
                        vehicleReg = "not specified"
                    End If
                End If
                retrievedData.Dispose()
            End If
        Catch ex As Exception
            vehicleReg = Nothing
            errorHandler.logServerError(ex, 145, Nothing)
        End Try
        Return vehicleReg
    End Function

    ''' <summary>
    ''' Sends the document stored by queueEmail, then records the outcome on the task row:
    ''' taskComplete becomes 1 if the mail was sent and -1 on any failure, including a missing
    ''' document. Recipients are the addresses stored for the document's user or, if there are none,
    ''' all addresses of its client.
    ''' </summary>
    <WebMethod()> _
    Function sendEmail(ByVal docID As Integer, ByVal taskID As Integer) As boolMessage
        Dim fileData As Byte()
        Dim returnMessage As boolMessage
        Dim sendUserID As String = Nothing
        Dim sendClientID As Integer = 0
        Dim conn As SqlClient.SqlConnection = Nothing
        Try
            conn = New SqlClient.SqlConnection(Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            conn.Open()
            Dim sqlQueryString As String = "SELECT * FROM mb_Documents with(NOLOCK) WHERE docID=" & docID
            Dim commCommand As New SqlClient.SqlCommand(sqlQueryString, conn)
            ' readData stays open on conn until the message is fully built, because its columns
            ' are read again after the recipient lookups. That is why the address queries run on
            ' conn2 and conn3.
            Dim readData As SqlClient.SqlDataReader = commCommand.ExecuteReader
            If readData.HasRows Then
                readData.Read()
                sendUserID = readData("userID")
                sendClientID = readData("clientID")
                ' FromBase64 turns the stored docData into the byte array that later feeds the
                ' attachment stream.
                fileData = FromBase64(readData("docData"))
                Dim message As New System.Net.Mail.MailMessage
                Dim sender As New System.Net.Mail.MailAddress(Configuration.ConfigurationManager.AppSettings("adminEmailAddress").ToString, Configuration.ConfigurationManager.AppSettings("adminEmailName").ToString)
                message.From = sender
                Dim conn2 As SqlClient.SqlConnection
                conn2 = New SqlClient.SqlConnection(Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
                conn2.Open()
                sqlQueryString = "SELECT * FROM mb_Emails with(NOLOCK) WHERE userID=@userID"
                Dim commCommand2 As New SqlClient.SqlCommand(sqlQueryString, conn2)
                commCommand2.Parameters.AddWithValue("@userID", If(sendUserID, ""))
                Dim readData2 As SqlClient.SqlDataReader = commCommand2.ExecuteReader
                ' If the user has no rows in mb_Emails, the client's addresses are used instead.
                ' When neither has any, the To list stays empty, SmtpClient.Send throws, and the
                ' task is marked -1.
                If readData2.HasRows Then
                    While readData2.Read()
                        message.To.Add(readData2("emailAddress"))
                    End While
                Else
                    Dim conn3 As SqlClient.SqlConnection
                    conn3 = New SqlClient.SqlConnection(Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
                    conn3.Open()
                    Dim sqlQueryStringClient As String = "SELECT emailAddress FROM mb_Emails with(NOLOCK) WHERE clientID=" & sendClientID
                    Dim commCommandMailing As New SqlClient.SqlCommand(sqlQueryStringClient, conn3)
                    Dim readDataMailing As SqlClient.SqlDataReader = commCommandMailing.ExecuteReader
                    If readDataMailing.HasRows Then
                        While readDataMailing.Read()
                            message.To.Add(readDataMailing("emailAddress"))
                        End While
                    End If
                    readDataMailing.Close()
                    commCommandMailing.Dispose()
                    conn3.Close()
                    conn3.Dispose()
                End If
                readData2.Close()
                commCommand2.Dispose()
                conn2.Close()
                message.Subject = readData("docReference")
                Dim messageBody As String = Nothing
                messageBody = "<HEAD><STYLE type=""text/css"">body {font-family: calibri, arial, helvetica; font-size: 14px; color:#000000; }</STYLE></HEAD><BODY>" & readData("docNotes") & "</BODY></HTML>"
                message.Body = messageBody
                ' The SendHTMLMail setting is converted from text to Boolean, so 'True' or 'False'
                ' in any letter case works. A value that can't be converted throws and the mail
                ' fails.
                message.IsBodyHtml = Configuration.ConfigurationManager.AppSettings("SendHTMLMail").ToString()
                message.Priority = MailPriority.High
                Dim attachment_stream As New MemoryStream(fileData)
                Dim attach_file As String = Nothing
                ' The attachment is named imageName plus docExtension when imageName is set,
                ' otherwise the subject plus docExtension; imageName 'site4' with '.jpg' gives
                ' 'site4.jpg'.
                If Not (IsDBNull(readData("imageName"))) Then
                    attach_file = readData("imageName") & readData("docExtension")
                Else
                    attach_file = readData("docReference") & readData("docExtension")
                End If
                Dim attach As New System.Net.Mail.Attachment(attachment_stream, attach_file)
                message.Attachments.Add(attach)
                Dim client As New System.Net.Mail.SmtpClient((Configuration.ConfigurationManager.AppSettings("smtpServer").ToString))
                client.UseDefaultCredentials = False
                Dim NC As System.Net.NetworkCredential = New System.Net.NetworkCredential(Configuration.ConfigurationManager.AppSettings("adminUsername").ToString, _
                                                                                           Configuration.ConfigurationManager.AppSettings("adminPassword").ToString, _
                                                                                           Configuration.ConfigurationManager.AppSettings("mailDomain").ToString)
                client.Credentials = NC
                client.Send(message)
                returnMessage = New boolMessage(True, "Mail sent successfully")
            Else
                ' Thrown so that the catch below returns False and the task is then marked -1.
                Throw New Exception("The document you called (docID=" & docID & ") does not exist in the database.")
            End If
            readData.Close()
            commCommand.Dispose()
            conn.Close()
            conn.Dispose()

        Catch ex As Exception
            errorHandler.logServerError(ex, 24, Nothing)
            returnMessage = New boolMessage(False, ex.Message)
        Finally
            If Not IsNothing(conn) Then conn.Close()
        End Try
        ' This second Try always runs, because returnMessage is set on both paths of the first
        ' one. A failure to update mb_Tasks is only logged and doesn't change the returned result.
        Try
            Dim sqlString As String = Nothing
            Select Case returnMessage.booleanValue
                Case True
                    sqlString = "UPDATE mb_Tasks SET taskComplete=1, completeDate=getDate() WHERE taskID=" & taskID
                Case False
                    sqlString = "UPDATE mb_Tasks SET taskComplete=-1, completeDate=getDate() WHERE taskID=" & taskID
            End Select
            Dim conn4 As SqlClient.SqlConnection
            conn4 = New SqlClient.SqlConnection(Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            conn4.Open()
            Dim commCommand4 As New SqlClient.SqlCommand(sqlString, conn4)
            commCommand4.ExecuteNonQuery()
            commCommand4.Dispose()
            conn4.Dispose()
        Catch ex As Exception
            errorHandler.logServerError(ex, 26, Nothing)
        End Try

        Return returnMessage
    End Function

    ''' <summary>
    ''' Builds the same high-priority, HTML-wrapped message with a single attachment as sendEmail,
    ''' but from its arguments and without any database access; the attachment is named exactly
    ''' fileNm.
    ''' </summary>
    Private Function testSendMail(ByVal recipient As String, ByVal attachDoc As Byte(), ByVal subject As String, ByVal body As String, ByVal fileNm As String) As boolMessage
        Try
            Dim message As New System.Net.Mail.MailMessage
            Dim sender As New System.Net.Mail.MailAddress(Configuration.ConfigurationManager.AppSettings("adminEmailAddress").ToString, Configuration.ConfigurationManager.AppSettings("adminEmailName").ToString)
            message.From = sender
            message.Subject = subject
            Dim messageBody As String = Nothing
            messageBody = "<HEAD><STYLE type=""text/css"">body {font-family: calibri, arial, helvetica; font-size: 14px; color:#000000; }</STYLE></HEAD><BODY>" & body & "</BODY></HTML>"
            message.Body = messageBody
            message.IsBodyHtml = Configuration.ConfigurationManager.AppSettings("SendHTMLMail").ToString()
            message.Priority = MailPriority.High
            Dim attachment_stream As New MemoryStream(attachDoc)
            Dim attach_file As String = fileNm
            Dim attach As New System.Net.Mail.Attachment(attachment_stream, attach_file)
            message.Attachments.Add(attach)
            Dim client As New System.Net.Mail.SmtpClient((Configuration.ConfigurationManager.AppSettings("smtpServer").ToString))
            client.UseDefaultCredentials = False
            Dim NC As System.Net.NetworkCredential = New System.Net.NetworkCredential(Configuration.ConfigurationManager.AppSettings("adminUsername").ToString, _
                                                                                       Configuration.ConfigurationManager.AppSettings("adminPassword").ToString, _
                                                                                       Configuration.ConfigurationManager.AppSettings("mailDomain").ToString)
            client.Credentials = NC
            client.Send(message)
            Return New boolMessage(True, "Mail sent successfully")
        Catch ex As Exception
            errorHandler.logServerError(ex, 24, Nothing)
            Return New boolMessage(False, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Cancels the device's panic through the mb_CancelPanic stored procedure. The inner catch
    ''' rethrows, so the outer catch logs the error with the device ID and returns False; the inner
    ''' Finally still disposes the command first.
    ''' </summary>
    Public Function cancelPanic_New(ByVal deviceID As String) As boolMessage
        Try
            Dim db As Database = Nothing
            Dim cmd As DbCommand = Nothing
            Try
                db = DatabaseFactory.CreateDatabase()
                cmd = db.GetStoredProcCommand("mb_CancelPanic")
                db.AddInParameter(cmd, "deviceID", DbType.String, deviceID)
                db.ExecuteNonQuery(cmd)
                Return New boolMessage(True, "Was successfully cancelled")
            Catch ex As Exception
                Throw ex
            Finally
                If (Not IsNothing(cmd)) Then
                    cmd.Dispose()
                    cmd = Nothing
                End If

                If (Not IsNothing(db)) Then
                    db = Nothing
                End If
            End Try
        Catch ex As Exception
            errorHandler.logServerError(ex, 146, "Panic cancelled. DeviceID=" & deviceID)
            Return New boolMessage(False, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Sets done=2 on the device's newest panic row (highest panicID), which lets getDeviceUpdate
    ''' send a panic message for it if it was logged within the last 60 seconds. It then sets the
    ''' device's mb_deviceNumber status to Open.
    ''' </summary>
    <WebMethod()> _
    Public Function cancelPanic(ByVal deviceID As String) As boolMessage
        Dim conn As SqlClient.SqlConnection = Nothing
        Dim conn2 As SqlClient.SqlConnection = Nothing
        Dim cmd As SqlClient.SqlCommand = Nothing
        Dim cmd2 As SqlClient.SqlCommand = Nothing
        Dim readData As SqlClient.SqlDataReader = Nothing
        Try
            conn = New SqlClient.SqlConnection(Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            conn.Open()
            ' conn2 is needed because readData is still open on conn while the panic row is
            ' updated.
            conn2 = New SqlClient.SqlConnection(Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            conn2.Open()
            Dim sqlQueryString As String = "SELECT panicID FROM mb_Panic with(NOLOCK) WHERE deviceID=@deviceID ORDER BY panicID DESC"
            cmd = New SqlClient.SqlCommand(sqlQueryString, conn)
            cmd.Parameters.AddWithValue("@deviceID", If(deviceID, ""))
            readData = cmd.ExecuteReader
            ' Only the first row read is updated. With no panic rows nothing changes here, but the
            ' device is still set to Open below.
            If readData.HasRows Then
                readData.Read()
                cmd2 = New SqlClient.SqlCommand("UPDATE mb_Panic SET done=2 WHERE panicID=" & readData("panicID"), conn2)
                cmd2.ExecuteNonQuery()
                cmd2.Dispose()
            End If
            readData.Close()
            readData = Nothing
            cmd.Dispose()
            cmd = Nothing
            ' conn can be reused here because readData was closed above.
            cmd = New SqlClient.SqlCommand("UPDATE mb_deviceNumber SET status='Open' WHERE deviceID=@deviceID", conn)
            cmd.Parameters.AddWithValue("@deviceID", If(deviceID, ""))
            cmd.ExecuteNonQuery()
            cmd.Dispose()
            cmd = Nothing
            Return New boolMessage(True, "Cancelled successfully")
        Catch ex As Exception
            errorHandler.logServerError(ex, 146, Nothing)
            Return New boolMessage(False, ex.Message)
        Finally
            If Not IsNothing(conn) Then
                conn.Close()
                conn.Dispose()
                conn = Nothing
            End If
            If Not IsNothing(conn2) Then
                conn2.Close()
                conn2.Dispose()
                conn2 = Nothing
            End If
            If Not IsNothing(cmd) Then
                cmd.Dispose()
                cmd = Nothing
            End If
            If Not IsNothing(cmd2) Then
                cmd2.Dispose()
                cmd2 = Nothing
            End If
            If Not IsNothing(readData) Then
                readData = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Records a panic through the mb_SendPanic stored procedure, passing the coordinates and the
    ''' other values as strings. The stored procedure's output panicID becomes the second argument
    ''' of the returned boolMessage. On failure the error is logged with the user, device, vehicle,
    ''' area and address, and 0 is passed there instead.
    ''' </summary>
    <WebMethod()> _
    Function sendPanic(ByVal userID As String, ByVal deviceID As String, ByVal latitude As String, ByVal longitude As String, ByVal vehicleID As String, ByVal address As String, ByVal areaID As String) As boolMessage
        Dim db As Database = Nothing
        Dim cmd As DbCommand = Nothing
        Try
            db = DatabaseFactory.CreateDatabase()
            cmd = db.GetStoredProcCommand("mb_SendPanic")
            db.AddInParameter(cmd, "deviceID", DbType.String, deviceID)
            db.AddInParameter(cmd, "userID", DbType.String, userID)
            db.AddInParameter(cmd, "vehicleID", DbType.String, vehicleID)
            db.AddInParameter(cmd, "areaID", DbType.String, areaID)
            db.AddInParameter(cmd, "address", DbType.String, address)
            db.AddInParameter(cmd, "latitude", DbType.String, latitude)
            db.AddInParameter(cmd, "longitude", DbType.String, longitude)
            db.AddOutParameter(cmd, "panicID", DbType.Int32, -1)
            db.ExecuteNonQuery(cmd)
            Return New boolMessage(True, db.GetParameterValue(cmd, "panicID"))
        Catch ex As Exception
            errorHandler.logServerError(ex, 14, "userID=" & userID & "; deviceID=" & deviceID & "; vehicleID=" & vehicleID & "; areaID=" & areaID & ";address=" & address)
            Return New boolMessage(False, 0)
        Finally
            If (Not IsNothing(cmd)) Then
                cmd.Dispose()
                cmd = Nothing
            End If

            If (Not IsNothing(db)) Then
                db = Nothing
            End If
        End Try
    End Function

End Class
