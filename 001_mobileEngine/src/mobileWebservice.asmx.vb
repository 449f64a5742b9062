Imports System.Web.Services
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports System.Data.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Data.Sql
Imports System.Configuration
Imports System.Text
Imports System.Net.Sockets

Partial Public Class mobile
    Inherits System.Web.Services.WebService

#Region "Tour API"

#Region "Take a break"

    ''' <summary>
    ''' Exposes mobile-device operations as SOAP web methods: administering breaks, answering call
    ''' responses in two parallel variants, filing decline reasons, resetting a device's login
    ''' status, and pushing a text message to a device over TCP. Most methods either run a stored
    ''' procedure through the Enterprise Library default database or run SQL directly on a
    ''' connection built from the "mainDBConnString" setting. Each method opens and releases its own
    ''' command and connection, so calls share no state and need no particular order. Failures are
    ''' passed to logServerError with a numeric code and reported through boolMessage or intMessage
    ''' objects. TCPclient relies on getIPaddress to turn a deviceID into the host it connects to.
    ''' </summary>
    <WebMethod()> _
    Public Function administerBreak(ByVal breakID As Integer, ByVal instruction As String, ByVal reason As String, ByVal timeLimit As Decimal, ByVal deviceID As String) As boolMessage
        Dim db As Database = Nothing
        Dim cmd As DbCommand = Nothing
        Dim rec As Integer = 0
        ' Defaults to "." so the stored procedure always receives a non-null reason when the
        ' caller omits one.
        Dim r As String = "."
        If Not reason Is Nothing Then
            r = reason
        End If
        Try
            db = DatabaseFactory.CreateDatabase()
            cmd = db.GetStoredProcCommand("mb_administerBreak")
            db.AddInParameter(cmd, "breakID", DbType.Int32, breakID)
            db.AddInParameter(cmd, "instruction", DbType.String, instruction)
            db.AddInParameter(cmd, "reason", DbType.String, r)
            db.AddInParameter(cmd, "timeLimit", DbType.Decimal, timeLimit)
            db.AddInParameter(cmd, "deviceID", DbType.String, deviceID)

            ' The procedure's scalar result is read as a status code: -1 maps to a failure message
            ' and 0 to success.
            rec = CInt(db.ExecuteScalar(cmd))
            If rec <> -1 Then
                If rec = 0 Then
                    Return New boolMessage(True, "Successful")
                End If
            Else
                Return New boolMessage(False, "An error occured while administering the break")
            End If
        Catch ex As Exception
            ' Assigning to the function name sets the return value while still letting the error
            ' be logged afterwards.
            administerBreak = New boolMessage(False, ex.Message)
            Call logServerError(ex, 53, Nothing)
        Finally
            ' The Finally block runs on every path, including the early Returns, so the command is
            ' always disposed.
            If Not IsNothing(cmd) Then
                cmd.Dispose()
                cmd = Nothing
            End If
            If Not IsNothing(db) Then
                db = Nothing
            End If
        End Try
    End Function

#End Region

#Region "TCPclient"

    ''' <summary>
    ''' Has no WebMethod attribute, so SOAP clients cannot call it. It is reachable only from code
    ''' in this class or its other parts.
    ''' </summary>
    Public Function TCPclient(ByVal deviceID As String, ByVal msg As String) As boolMessage
        Dim client As TcpClient = Nothing
        Try
            ' Create a TcpClient object at the IP and port no
            client = New TcpClient()
            ' The device's host comes from the mb_DeviceNumber table and the port is fixed at
            ' 8080. If the lookup returns Nothing, Connect throws and the Catch block reports the
            ' error.
            client.Connect(getIPaddress(deviceID), 8080)
            Dim networkStream As NetworkStream = client.GetStream()
            ' Writing and reading both happen on one stream, so both capabilities must be present
            ' before the exchange starts.
            If networkStream.CanWrite And networkStream.CanRead Then
                ' Convert the passed statement to a array of bytes.
                Dim sendBytes As [Byte]() = Encoding.ASCII.GetBytes(msg + "<EOF>")

                ' Write the bytes to the network stream
                networkStream.Write(sendBytes, 0, sendBytes.Length)

                ' Buffer to store the response bytes.
                Dim bytesToRead As [Byte]() = New [Byte](client.ReceiveBufferSize) {}
                ' A single Read returns whatever has arrived, up to ReceiveBufferSize bytes, so a
                ' longer reply, or one that arrives in pieces, comes back truncated. The VB array
                ' bound is an upper index, so the buffer holds ReceiveBufferSize + 1 bytes.
                Dim bytesRead As Integer = networkStream.Read(bytesToRead, 0, Convert.ToInt32(client.ReceiveBufferSize))
                ' Return the response message
                Return New boolMessage(True, Encoding.ASCII.GetString(bytesToRead, 0, bytesRead))
            Else
                ' Only reached when at least one of CanRead or CanWrite is false.
                If Not networkStream.CanRead Then
                    client.Close()
                    Return New boolMessage(False, "Cannot not write data to this stream")
                ElseIf Not networkStream.CanWrite Then
                    client.Close()
                    Return New boolMessage(False, "Cannot read data from this stream")
                End If
            End If
        Catch ex As Exception
            ' The error is logged before returning, so callers see only ex.Message while the
            ' server log keeps the full exception.
            Call logServerError(ex, 35, Nothing)
            Return New boolMessage(False, ex.Message)
        Finally
            ' Closes the client on every path. Closing it again after the explicit Close calls
            ' above has no further effect.
            If Not IsNothing(client) Then client.Close()
        End Try

    End Function

#Region "getIPaddress"

    ''' <summary>
    ''' Returns the IPaddress column of the first matching row. It returns Nothing when no row
    ''' matches or when any error occurs, and the error is logged with code 50216.
    ''' </summary>
    Private Function getIPaddress(ByVal deviceID As String) As String
        Dim result As String = Nothing
        Dim mainDBConn As SqlConnection = Nothing
        Try

            mainDBConn = New SqlConnection(ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            mainDBConn.Open()

            Dim str As String = "SELECT * FROM mb_DeviceNumber with(NOLOCK) WHERE deviceID=@deviceID"

            Dim command3 As New System.Data.SqlClient.SqlCommand(str, mainDBConn)
            ' A null deviceID is sent as an empty string, so the query simply finds no row instead
            ' of failing on a null parameter.
            command3.Parameters.AddWithValue("@deviceID", If(deviceID, String.Empty))
            Dim reader As System.Data.SqlClient.SqlDataReader = command3.ExecuteReader
            If reader.HasRows Then
                reader.Read()
                ' Only the first row is read. If duplicate deviceIDs exist, the row the server
                ' returns first wins.
                result = reader("IPaddress")
            End If
            reader.Close()
            command3.Dispose()
        Catch ex As Exception
            Call logServerError(ex, 50216, Nothing)
            result = Nothing
        Finally
            ' The connection is closed even when the query throws, so no connection is left open.
            If Not IsNothing(mainDBConn) Then mainDBConn.Close()
        End Try
        Return result

    End Function

#End Region

#End Region

#Region "respondToCall"
    ''' <summary>
    ''' Returns the status code and text that the mb_RespondToCall procedure writes to its two
    ''' output parameters.
    ''' </summary>
    <WebMethod()> _
    Public Function respondToCall(ByVal responseID As Integer, ByVal deviceID As String, ByVal vehicleID As String, ByVal userID As String, ByVal action As String) As intMessage
        Dim db As Database = Nothing
        Dim cmd As DbCommand = Nothing
        Dim ds As New DataSet
        Dim retStr As String = Nothing
        Dim retInt As Integer = 0

        Try

            ' userID is split on "|" and the second segment becomes the report. For example,
            ' "17|On my way" gives the report "On my way", while a value with no "|" sends a null
            ' report.
            Dim parseArr() As String = Split(userID, "|")
            Dim report As String = Nothing
            If parseArr.Length > 1 Then
                report = parseArr(1)
            End If
            'If the response is zero control has reached the firm
            db = DatabaseFactory.CreateDatabase()
            cmd = db.GetStoredProcCommand("mb_RespondToCall")
            db.AddInParameter(cmd, "responseID", DbType.Int32, responseID)
            db.AddInParameter(cmd, "deviceID", DbType.String, deviceID)
            db.AddInParameter(cmd, "action", DbType.String, action)
            db.AddInParameter(cmd, "report", DbType.String, report)
            ' A size of -1 lets the string output parameter hold text of any length.
            db.AddOutParameter(cmd, "retStr", DbType.String, -1)
            db.AddOutParameter(cmd, "retInt", DbType.Int32, -1)

            ' The output parameters are filled only after the procedure runs, so they must be read
            ' after ExecuteNonQuery.
            db.ExecuteNonQuery(cmd)

            retStr = db.GetParameterValue(cmd, "retStr")
            retInt = db.GetParameterValue(cmd, "retInt")

            Return New intMessage(retInt, retStr)

        Catch ex As Exception
            ' The Catch block only logs the error, with the responseID added for context. It
            ' contains no Return.
            Call logServerError(ex, 50102, ";respondToCall. responseID=" & responseID)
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

#End Region

#Region "respondToCallFindU"
    ''' <summary>
    ''' Matches respondToCall step for step but calls the mb_RespondToCallFindU procedure, and its
    ''' log entry names this method.
    ''' </summary>
    <WebMethod()> _
    Public Function respondToCallFindU(ByVal responseID As Integer, ByVal deviceID As String, ByVal vehicleID As String, ByVal userID As String, ByVal action As String) As intMessage
        Dim db As Database = Nothing
        Dim cmd As DbCommand = Nothing
        Dim ds As New DataSet
        Dim retStr As String = Nothing
        Dim retInt As Integer = 0

        Try

            Dim parseArr() As String = Split(userID, "|")
            Dim report As String = Nothing
            If parseArr.Length > 1 Then
                report = parseArr(1)
            End If
            'If the response is zero control has reached the firm
            db = DatabaseFactory.CreateDatabase()
            cmd = db.GetStoredProcCommand("mb_RespondToCallFindU")
            db.AddInParameter(cmd, "responseID", DbType.Int32, responseID)
            db.AddInParameter(cmd, "deviceID", DbType.String, deviceID)
            db.AddInParameter(cmd, "action", DbType.String, action)
            db.AddInParameter(cmd, "report", DbType.String, report)
            db.AddOutParameter(cmd, "retStr", DbType.String, -1)
            db.AddOutParameter(cmd, "retInt", DbType.Int32, -1)

            db.ExecuteNonQuery(cmd)

            retStr = db.GetParameterValue(cmd, "retStr")
            retInt = db.GetParameterValue(cmd, "retInt")

            Return New intMessage(retInt, retStr)

        Catch ex As Exception
            Call logServerError(ex, 50102, ";respondToCallFindU. responseID=" & responseID)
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

#End Region

#Region "fileReasonForDecline"

    ''' <summary>
    ''' Stores the decline reason on the mb_Responses row and resets its done flag to 0. A null
    ''' reason is stored as an empty string.
    ''' </summary>
    <WebMethod()> _
    Public Function fileReasonForDecline(ByVal responseID As Integer, ByVal reason As String, ByVal latitude As String, ByVal longitude As String) As boolMessage
        Dim mainDBConn As SqlConnection = Nothing
        Try

            mainDBConn = New SqlConnection(ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            mainDBConn.Open()
            ' responseID is an Integer, so joining it into the SQL text can only add digits. The
            ' reason text is passed as a parameter.
            Dim strCommand As String = "UPDATE mb_Responses SET report=@reason, done=0 WHERE responseID=" & responseID
            Dim comm As New SqlClient.SqlCommand(strCommand, mainDBConn)
            comm.Parameters.AddWithValue("@reason", If(reason, String.Empty))
            comm.ExecuteNonQuery()
            comm.Dispose()
            ' Reports success even when no row has that responseID, because the number of affected
            ' rows is not checked.
            Return New boolMessage(True, "Successfully recorded reason")
        Catch ex As Exception
            Call logServerError(ex, 50200, Nothing)
            Return New boolMessage(False, ex.Message)
        Finally
            If Not IsNothing(mainDBConn) Then mainDBConn.Close()
        End Try
    End Function

    ''' <summary>
    ''' Works the same way as fileReasonForDecline but updates mb_ResponsesFindU and logs errors
    ''' with code 50205.
    ''' </summary>
    <WebMethod()> _
    Public Function fileReasonForDeclineFindU(ByVal responseID As Integer, ByVal reason As String, ByVal latitude As String, ByVal longitude As String) As boolMessage
        Dim mainDBConn As SqlConnection = Nothing
        Try

            mainDBConn = New SqlConnection(ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            mainDBConn.Open()
            Dim strCommand As String = "UPDATE mb_ResponsesFindU SET report=@reason, done=0 WHERE responseID=" & responseID
            Dim comm As New SqlClient.SqlCommand(strCommand, mainDBConn)
            comm.Parameters.AddWithValue("@reason", If(reason, String.Empty))
            comm.ExecuteNonQuery()
            comm.Dispose()
            Return New boolMessage(True, "Successfully recorded reason")
        Catch ex As Exception
            Call logServerError(ex, 50205, Nothing)
            Return New boolMessage(False, ex.Message)
        Finally
            If Not IsNothing(mainDBConn) Then mainDBConn.Close()
        End Try
    End Function
#End Region

#Region "Reset Device Status"
    ''' <summary>
    ''' Changes the status on the device's most recent open login: logoutTime must be null and both
    ''' areaID and vehicleID must be set. Rows with status "Closed" or "Login" count as logged out
    ''' and are left unchanged.
    ''' </summary>
    <WebMethod()> _
    Public Function resetDeviceStatus(ByVal deviceID As String, ByVal clientID As Integer, ByVal newStatus As String, ByVal areaID As String, ByVal vehicleID As String) As boolMessage
        Try

            Dim mainDBConn As New SqlConnection(ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            mainDBConn.Open()
            ' TOP 1 with ORDER BY loginTime DESC picks the newest matching login when a device has
            ' several open sessions.
            Dim strThird As String = "SELECT TOP 1 * FROM mb_loginTable with(NOLOCK) WHERE deviceID=@deviceID AND (areaID IS NOT NULL) AND (vehicleID IS NOT NULL) AND (logoutTime IS NULL) ORDER BY loginTime DESC"
            Dim command2 As New System.Data.SqlClient.SqlCommand(strThird, mainDBConn)
            command2.Parameters.AddWithValue("@deviceID", If(deviceID, String.Empty))
            Dim reader2 As System.Data.SqlClient.SqlDataReader = command2.ExecuteReader
            If reader2.HasRows Then
                reader2.Read()
                ' A status of "Closed" or "Login" is treated as logged out, so the update is
                ' skipped.
                If reader2("status") = "Closed" Or reader2("status") = "Login" Then
                    resetDeviceStatus = New boolMessage(False, "This user is currently logged out")
                Else
                    ' A second connection is opened because reader2 keeps the first connection
                    ' busy until it is closed. The UPDATE cannot run on that connection while the
                    ' reader is open.
                    Dim mainDBConn3 As New SqlConnection(ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
                    mainDBConn3.Open()
                    Dim strCommand As String = "UPDATE mb_loginTable SET status=@newStatus WHERE logID=@logID"
                    Dim comm As New SqlClient.SqlCommand(strCommand, mainDBConn3)
                    comm.Parameters.AddWithValue("@newStatus", If(newStatus, String.Empty))
                    ' The update targets the exact row that the query found, by its logID, rather
                    ' than matching on deviceID again.
                    comm.Parameters.AddWithValue("@logID", reader2("logID"))
                    comm.ExecuteNonQuery()
                    comm.Dispose()
                    mainDBConn3.Close()
                    mainDBConn3.Dispose()
                    resetDeviceStatus = New boolMessage(True, "Status changed successfully")
                End If
            Else
                resetDeviceStatus = New boolMessage(False, "This user is currently logged out")
            End If
            ' The reader, command and first connection are released only here, after a result has
            ' been chosen, so this happens only on the normal path.
            reader2.Close()
            command2.Dispose()
            mainDBConn.Close()
            mainDBConn.Dispose()

        Catch ex As Exception
            Call logServerError(ex, 310, Nothing)
            Return New boolMessage(False, ex.Message)
        End Try

    End Function

    ''' <summary>
    ''' Has no WebMethod attribute, so SOAP clients cannot call it. It hands the login check and the
    ''' status update to the mb_ResetDeviceStatus procedure.
    ''' </summary>
    Public Function resetDeviceStatus_New(ByVal deviceID As String, ByVal clientID As Integer, ByVal newStatus As String, ByVal areaID As String, ByVal vehicleID As String) As boolMessage
        Dim db As Database = Nothing
        Dim cmd As DbCommand = Nothing
        Dim ds As New DataSet

        Try
            db = DatabaseFactory.CreateDatabase()
            cmd = db.GetStoredProcCommand("mb_ResetDeviceStatus")
            db.AddInParameter(cmd, "deviceID", DbType.String, deviceID)
            db.AddInParameter(cmd, "newStatus", DbType.String, newStatus)
            ds = db.ExecuteDataSet(cmd)
            If ds.Tables.Count > 0 Then
                ' Success depends on the "result" column of the first row being 1. A first table
                ' with no rows makes the indexing throw, which sends control to the Catch block.
                If ds.Tables(0).Select()(0)("result") = 1 Then
                    Return New boolMessage(True, "The device was reset successfully")
                Else
                    Return New boolMessage(False, "The device is not currently logged in")
                End If
            Else
                ' Reached when the procedure returns no result set at all.
                Return New boolMessage(False, "The device was not reset")
            End If
        Catch ex As Exception
            ' Logs the deviceID with the error. The Catch block has no Return.
            Call logServerError(ex, 3100, "Reset device status: deviceID=" + deviceID)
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

#End Region

#End Region

End Class
