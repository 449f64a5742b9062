Option Explicit On

Imports mobileEngine.errorHandler
Imports System.Web.Services
Imports System.Web.Services.Protocols

Imports System.Data.SqlClient
Imports System.Data.Common

Imports System.Configuration
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Common


Partial Public Class mobile
    Inherits System.Web.Services.WebService


#Region "app version 3.5.01"
    ''' <summary>
    ''' Records a panic for a device in two statements on one connection: it inserts a panic row,
    ''' then sets the device's status to 'Panic'. On success it returns True with the new panic ID
    ''' as the message text. The two statements are not in a transaction, so if the status update
    ''' fails, the inserted panic row stays and the caller still gets False with the exception text.
    ''' </summary>
    <WebMethod()> Public Function sendPanic_New(ByVal userID As String, ByVal deviceID As String, ByVal latitude As String, _
                                   ByVal longitude As String, ByVal vehicleID As String, _
                                   ByVal address As String, ByVal areaID As String) As boolMessage
        Dim conn As SqlConnection = Nothing
        Dim comm As SqlCommand = Nothing
        Try
            ' Each call opens its own connection from the "mainDBConnString" entry, and the
            ' Finally block below closes it.
            conn = New SqlConnection(ConfigurationManager.ConnectionStrings("mainDBConnString").ToString())
            conn.Open()
            Dim panicID As Integer = 0
            ' The batch inserts the row with done=0 and the server's current time as logDate. It
            ' then returns scope_identity() cast to int, which is the identity created by this
            ' insert in this scope, so a trigger inserting into another table doesn't change the
            ' value read back.
            Dim sql As String = "INSERT INTO mb_Panic (userID, deviceID, vehicleID, areaID, address, latitude, longitude, logDate, done) VALUES (@userID, @deviceID, @vehicleID, @areaID, @address, @latitude, @longitude, getDate(), 0); SELECT CAST(scope_identity() AS int);"
            comm = New SqlCommand(sql, conn)
            ' A Nothing argument becomes an empty string because a parameter whose value is
            ' Nothing is not sent, and the command would then fail for a missing parameter. The
            ' same substitution is applied to every parameter below.
            comm.Parameters.AddWithValue("@userID", If(userID, String.Empty))
            comm.Parameters.AddWithValue("@deviceID", If(deviceID, String.Empty))
            comm.Parameters.AddWithValue("@vehicleID", If(vehicleID, String.Empty))
            comm.Parameters.AddWithValue("@areaID", If(areaID, String.Empty))
            comm.Parameters.AddWithValue("@address", If(address, String.Empty))
            comm.Parameters.AddWithValue("@latitude", If(latitude, String.Empty))
            comm.Parameters.AddWithValue("@longitude", If(longitude, String.Empty))
            ' ExecuteScalar reads the single value the SELECT returns. If the new row's identity
            ' is 1057, the caller receives "1057" as the message text.
            panicID = CType(comm.ExecuteScalar, Integer)
            comm.Dispose()

            ' The device's status row is updated on the same open connection. If no row has this
            ' deviceID, zero rows are affected, no error is raised, and the method still reports
            ' success.
            sql = "UPDATE mb_deviceNumber SET status='Panic' WHERE deviceID=@deviceID"
            comm = New SqlCommand(sql, conn)
            comm.Parameters.AddWithValue("@deviceID", If(deviceID, String.Empty))
            comm.ExecuteNonQuery()
            comm.Dispose()

            ' The panic ID goes back as text, so the client has to parse it before passing it to
            ' updatePanic or updatePanic_New, which take an Integer.
            Return New boolMessage(True, CType(panicID, String))
        Catch ex As Exception
            ' The log context carries the identifying inputs but not the coordinates, and the
            ' caller gets only the exception message.
            errorHandler.logServerError(ex, 14, "userID=" & userID & "; deviceID=" & deviceID & "; vehicleID=" & vehicleID & "; areaID=" & areaID & ";address=" & address)
            Return New boolMessage(False, ex.Message)
        Finally
            ' Finally runs after the Return statements as well, so the connection is released on
            ' both the success path and the error path.
            If Not IsNothing(conn) Then
                conn.Close()
                conn.Dispose()
                conn = Nothing
            End If
            ' comm may already have been disposed after the second statement. Calling Dispose
            ' again on it has no further effect.
            If Not IsNothing(comm) Then
                comm.Dispose()
                comm = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Updates an existing panic through the mb_UpdatePanicStatus stored procedure, with status
    ''' always "update". Unlike updatePanic, it reads nothing beforehand, so any check on whether
    ''' the panic was cancelled is left to the procedure. Errors are returned to the caller but are
    ''' not passed to errorHandler.
    ''' </summary>
    <WebMethod()> Public Function updatePanic_New(ByVal panicID As Integer, ByVal latitude As String, ByVal longitude As String) As boolMessage
        Dim response As New boolMessage(False, Nothing)
        Dim db As Database = Nothing
        Dim comm As DbCommand = Nothing
        Try
            ' CreateDatabase with no name uses the default database from the Enterprise Library
            ' data configuration. That is configured separately from the "mainDBConnString" entry
            ' used by the SqlClient methods in this class.
            db = DatabaseFactory.CreateDatabase
            comm = db.GetStoredProcCommand("mb_UpdatePanicStatus")
            ' Parameter names are given without the "@" prefix. The Enterprise Library database
            ' adds the provider's prefix when it builds the command.
            db.AddInParameter(comm, "panicID", System.Data.DbType.Int32, panicID)
            db.AddInParameter(comm, "status", DbType.String, "update")
            db.AddInParameter(comm, "latitude", DbType.String, latitude)
            db.AddInParameter(comm, "longitude", DbType.String, longitude)

            db.ExecuteNonQuery(comm)
            ' Success means only that the procedure ran without raising an error. The number of
            ' affected rows is not checked, so an unknown panicID still returns True.
            response = New boolMessage(True, "Panic updated successfully")
        Catch ex As Exception
            response = New boolMessage(False, ex.Message)
        Finally
            If Not IsNothing(comm) Then
                comm.Dispose()
                comm = Nothing
            End If
            If Not IsNothing(db) Then
                db = Nothing
            End If
        End Try
        Return response
    End Function


    ''' <summary>
    ''' Refreshes a panic's coordinates, but only if the panic is still open. It reads the panic's
    ''' done value first: 2, 3 and -1 are refused as cancelled, and any other value has the
    ''' position, logDate and done overwritten. If no row has this panicID, response keeps its
    ''' initial False with a Nothing message.
    ''' </summary>
    <WebMethod()> Public Function updatePanic(ByVal panicID As Integer, ByVal latitude As String, ByVal longitude As String) As boolMessage
        Dim response As New boolMessage(False, Nothing)
        Dim conn As SqlConnection = Nothing
        Dim conn2 As SqlConnection = Nothing
        Try
            conn = New SqlConnection(ConfigurationManager.ConnectionStrings("mainDBConnString").ToString())
            conn.Open()

            ' A second connection is needed because the data reader opened on conn keeps that
            ' connection busy until it is closed. Running the UPDATE on conn while the reader is
            ' open would fail unless multiple active result sets are enabled.
            conn2 = New SqlConnection(ConfigurationManager.ConnectionStrings("mainDBConnString").ToString())
            conn2.Open()

            Dim sql As String
            ' panicID is an Integer, so the concatenated text is only an optional sign and digits.
            ' NOLOCK reads the row without waiting on other transactions' locks, so it may see a
            ' done value that has not been committed yet.
            sql = "SELECT * FROM mb_Panic with(NOLOCK) WHERE (panicID=" & panicID & ")"
            Dim comm As New SqlCommand(sql, conn)
            Dim dataReader As SqlDataReader = comm.ExecuteReader()
            ' Only the first returned row is read. The row is still held by the open reader while
            ' the update runs on conn2.
            If dataReader.HasRows Then
                dataReader.Read()
                ' done values 3, -1 and 2 block the update. For example, done=3 returns "Distress
                ' call already cancelled", while done=0 or done=1 lets the new coordinates
                ' through.
                If dataReader("done") <> 3 And dataReader("done") <> (-1) And dataReader("done") <> 2 Then
                    ' Setting done back to 0 and refreshing logDate makes the panic look newly
                    ' logged. Only latitude and longitude are parameters, and the ID is
                    ' concatenated as in the SELECT.
                    sql = "UPDATE mb_Panic SET latitude=@latitude, longitude=@longitude, logDate=getDate(), done=0 WHERE panicID=" & panicID
                    Dim comm2 As New SqlCommand(sql, conn2)
                    comm2.Parameters.AddWithValue("@latitude", If(latitude, String.Empty))
                    comm2.Parameters.AddWithValue("@longitude", If(longitude, String.Empty))
                    panicID = CType(comm2.ExecuteScalar, Int32)
                    comm2.Dispose()
                    ' The response text is fixed and does not depend on the value ExecuteScalar
                    ' returned above.
                    response = New boolMessage(True, "Distress call logged successfully")
                Else
                    response = New boolMessage(False, "Distress call already cancelled")
                End If
            End If
            ' The reader must be closed before conn can be reused or closed cleanly. The explicit
            ' closes here duplicate the Finally block on the success path.
            dataReader.Close()
            comm.Dispose()
            conn2.Close()
            conn.Close()

        Catch ex As Exception
            ' Errors are logged with code 141 and no input context, then returned as the message.
            errorHandler.logServerError(ex, 141, Nothing)
            response = New boolMessage(False, ex.Message)
        Finally
            ' If the Try already closed a connection, closing it again raises no exception. The
            ' Finally block therefore covers both the success path and the error path.
            If Not IsNothing(conn) Then conn.Close()
            If Not IsNothing(conn2) Then conn2.Close()
        End Try

        Return response
    End Function

#End Region

#Region "app version 3.5.02"
    ''' <summary>
    ''' Passes the device ID and message straight to TCPclient and returns its boolMessage
    ''' unchanged, with no checks here.
    ''' </summary>
    <WebMethod()> Public Function sendMsgToDevice(ByVal deviceID As String, ByVal msg As String) As boolMessage
        Return TCPclient(deviceID, msg)
    End Function
#End Region

#Region "app version 3.5.04"

    ''' <summary>
    ''' Returns its argument as given, Nothing included. Every value routed through clean reaches
    ''' the stored procedures unchanged.
    ''' </summary>
    Private Function clean(ByVal inputStr As String) As String
        Return inputStr
    End Function

    ''' <summary>
    ''' Logs a response call through mb_logResponseCall. The two string arrays are flattened into
    ''' semicolon-separated text, and the procedure's responseID output decides the reply: -1 gives
    ''' a False "no units on duty" message, anything else gives True. Database errors propagate to
    ''' the outer Catch, which logs them with code 50220.
    ''' </summary>
    <WebMethod()> Public Function logSimpleResponseCall(ByVal clientCode As Integer, ByVal OBNumber As String, ByVal deviceID As String, ByVal alarmType As String, _
                                              ByVal client As String, ByVal address As String, ByVal siteInfo As String, _
                                              ByVal barcode As String, ByVal latitude As String, ByVal longitude As String, _
                                              ByVal password As String, ByVal passwordOptions() As String, _
                                              ByVal keyHolders() As String) As boolMessage
        ' response is declared outside the inner Try so the outer Catch can log it. It is still 0
        ' if the failure happens before the output parameter is read.
        Dim response As Integer = 0
        Dim passwordOptionsStr As String = Nothing
        Dim keyHoldersStr As String = Nothing
        Try
            ' If either array is Nothing, UBound throws and the exception is swallowed, leaving
            ' that string as Nothing. Because both loops share this Try, a Nothing passwordOptions
            ' also skips the keyHolders loop, so both values are sent as Nothing.
            Try

                ' A semicolon goes only between items: {"1234","5678"} becomes "1234;5678". An
                ' empty array has UBound -1, so the loop never runs and the string stays Nothing
                ' rather than empty.
                For i As Integer = 0 To UBound(passwordOptions)
                    passwordOptionsStr = passwordOptionsStr & passwordOptions(i)
                    If i < UBound(passwordOptions) Then
                        passwordOptionsStr = passwordOptionsStr & ";"
                    End If
                Next

                ' The key holders are joined the same way. Concatenating onto a Nothing string
                ' treats it as empty, so the first item needs no special case.
                For i As Integer = 0 To UBound(keyHolders)
                    keyHoldersStr = keyHoldersStr & keyHolders(i)
                    If i < UBound(keyHolders) Then
                        keyHoldersStr = keyHoldersStr & ";"
                    End If
                Next
            Catch ex As Exception

            End Try

            Dim db As Database = Nothing
            Dim comm As DbCommand = Nothing
            Try
                db = DatabaseFactory.CreateDatabase
                comm = db.GetStoredProcCommand("mb_logResponseCall")
                ' The integer client code is sent as text, so 42 is passed as "42".
                db.AddInParameter(comm, "clientCode", DbType.String, clean(CType(clientCode, String)))
                ' The web-method names and procedure parameter names differ: OBNumber goes in as
                ' listenerID, client as controlMsg, and address as addressInfo.
                db.AddInParameter(comm, "listenerID", DbType.String, OBNumber)
                db.AddInParameter(comm, "deviceID", DbType.String, deviceID)
                db.AddInParameter(comm, "alarmType", DbType.String, clean(alarmType))
                db.AddInParameter(comm, "controlMsg", DbType.String, clean(client))
                db.AddInParameter(comm, "addressInfo", DbType.String, clean(address))
                db.AddInParameter(comm, "siteInfo", DbType.String, clean(siteInfo))
                db.AddInParameter(comm, "barcode", DbType.String, clean(barcode))
                db.AddInParameter(comm, "latitude", DbType.String, latitude)
                db.AddInParameter(comm, "longitude", DbType.String, longitude)
                db.AddInParameter(comm, "password", DbType.String, clean(password))
                db.AddInParameter(comm, "passwordOptions", DbType.String, clean(passwordOptionsStr))
                db.AddInParameter(comm, "keyHolders", DbType.String, clean(keyHoldersStr))
                ' The output parameter is seeded with -1. The value read afterwards is whatever
                ' the procedure assigns, or -1 if it leaves the parameter untouched.
                db.AddOutParameter(comm, "responseID", DbType.Int32, -1)
                db.ExecuteNonQuery(comm)

                ' The output value can only be read after ExecuteNonQuery has finished, because
                ' output parameters are filled once execution completes.
                response = CType(db.GetParameterValue(comm, "responseID"), Integer)

                ' -1 is the only value treated as failure. Any other ID, such as 0 or 317, reports
                ' that the call was posted.
                If response = -1 Then
                    Return New boolMessage(False, "There are no units in this area that are on duty. Please re-allocate this call")
                Else
                    Return New boolMessage(True, "The response call was posted successfully")
                End If
            Catch ex As Exception
                ' Rethrowing sends the error to the outer Catch for logging. This inner Finally
                ' runs first, so the command is already disposed when the error is logged.
                Throw ex
            Finally
                If Not IsNothing(comm) Then
                    comm.Dispose()
                    comm = Nothing
                End If
                If Not IsNothing(db) Then
                    db = Nothing
                End If
            End Try
        Catch ex As Exception
            ' The log context is just the responseID value, which is 0 when the error came before
            ' the output parameter was read.
            errorHandler.logServerError(ex, 50220, "responseID: " & CType(response, String))
            Return New boolMessage(False, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Does the same as logSimpleResponseCall but calls mb_logResponseCallFindU and returns its own
    ''' success text. It logs errors under the same code, 50220, so log entries from the two methods
    ''' are told apart only by the exception.
    ''' </summary>
    <WebMethod()> Public Function logSimpleResponseCallFindU(ByVal clientCode As Integer, ByVal OBNumber As String, ByVal deviceID As String, ByVal alarmType As String, _
                                                  ByVal client As String, ByVal address As String, ByVal siteInfo As String, _
                                                  ByVal barcode As String, ByVal latitude As String, ByVal longitude As String, _
                                                  ByVal password As String, ByVal passwordOptions() As String, _
                                                  ByVal keyHolders() As String) As boolMessage
        Dim response As Integer = 0
        Dim passwordOptionsStr As String = Nothing
        Dim keyHoldersStr As String = Nothing
        Try
            Try

                ' The flattening is the same as above: items are joined with ";", and a Nothing or
                ' empty array leaves the string as Nothing.
                For i As Integer = 0 To UBound(passwordOptions)
                    passwordOptionsStr = passwordOptionsStr & passwordOptions(i)
                    If i < UBound(passwordOptions) Then
                        passwordOptionsStr = passwordOptionsStr & ";"
                    End If
                Next

                For i As Integer = 0 To UBound(keyHolders)
                    keyHoldersStr = keyHoldersStr & keyHolders(i)
                    If i < UBound(keyHolders) Then
                        keyHoldersStr = keyHoldersStr & ";"
                    End If
                Next
            Catch ex As Exception

            End Try

            Dim db As Database = Nothing
            Dim comm As DbCommand = Nothing
            Try
                db = DatabaseFactory.CreateDatabase
                ' The parameters match logSimpleResponseCall exactly, including clientCode, so
                ' both procedures must accept the same parameter list.
                comm = db.GetStoredProcCommand("mb_logResponseCallFindU")
                db.AddInParameter(comm, "clientCode", DbType.String, clean(CType(clientCode, String)))
                db.AddInParameter(comm, "listenerID", DbType.String, OBNumber)
                db.AddInParameter(comm, "deviceID", DbType.String, deviceID)
                db.AddInParameter(comm, "alarmType", DbType.String, clean(alarmType))
                db.AddInParameter(comm, "controlMsg", DbType.String, clean(client))
                db.AddInParameter(comm, "addressInfo", DbType.String, clean(address))
                db.AddInParameter(comm, "siteInfo", DbType.String, clean(siteInfo))
                db.AddInParameter(comm, "barcode", DbType.String, clean(barcode))
                db.AddInParameter(comm, "latitude", DbType.String, latitude)
                db.AddInParameter(comm, "longitude", DbType.String, longitude)
                db.AddInParameter(comm, "password", DbType.String, clean(password))
                db.AddInParameter(comm, "passwordOptions", DbType.String, clean(passwordOptionsStr))
                db.AddInParameter(comm, "keyHolders", DbType.String, clean(keyHoldersStr))
                db.AddOutParameter(comm, "responseID", DbType.Int32, -1)
                db.ExecuteNonQuery(comm)

                ' This is read after execution. -1 below is the "no units on duty" case.
                response = CType(db.GetParameterValue(comm, "responseID"), Integer)

                If response = -1 Then
                    Return New boolMessage(False, "There are no units in this area that are on duty. Please re-allocate this call")
                Else
                    Return New boolMessage(True, "The responseFindU call was posted successfully")
                End If
            Catch ex As Exception
                Throw ex
            Finally
                If Not IsNothing(comm) Then
                    comm.Dispose()
                    comm = Nothing
                End If
                If Not IsNothing(db) Then
                    db = Nothing
                End If
            End Try
        Catch ex As Exception
            ' Error code 50220 is shared with logSimpleResponseCall.
            errorHandler.logServerError(ex, 50220, "responseID: " & CType(response, String))
            Return New boolMessage(False, ex.Message)
        End Try
    End Function

#End Region

#Region "app version 3.5.30"
    ''' <summary>
    ''' Like logSimpleResponseCall but calls mb_logResponseCall_New, which receives no clientCode;
    ''' the client code appears only in the error log. siteInfo is passed without going through
    ''' clean. Errors are logged under code 50221 with OBNumber, deviceID and clientCode rather than
    ''' the response ID.
    ''' </summary>
    <WebMethod()> Public Function logSimpleResponseCall_New(ByVal clientCode As Integer, ByVal OBNumber As String, ByVal deviceID As String, ByVal alarmType As String, _
                                           ByVal client As String, ByVal address As String, ByVal siteInfo As String, _
                                           ByVal barcode As String, ByVal latitude As String, ByVal longitude As String, _
                                           ByVal password As String, ByVal passwordOptions() As String, _
                                           ByVal keyHolders() As String) As boolMessage
        Dim passwordOptionsStr As String = Nothing
        Dim keyHoldersStr As String = Nothing
        Try
            ' Nothing arrays are handled as in the earlier methods: the exception is swallowed and
            ' the joined strings stay Nothing.
            Try

                For i As Integer = 0 To UBound(passwordOptions)
                    passwordOptionsStr = passwordOptionsStr & passwordOptions(i)
                    If i < UBound(passwordOptions) Then
                        passwordOptionsStr = passwordOptionsStr & ";"
                    End If
                Next

                For i As Integer = 0 To UBound(keyHolders)
                    keyHoldersStr = keyHoldersStr & keyHolders(i)
                    If i < UBound(keyHolders) Then
                        keyHoldersStr = keyHoldersStr & ";"
                    End If
                Next
            Catch ex As Exception

            End Try

            Dim db As Database = Nothing
            Dim comm As DbCommand = Nothing
            Try
                db = DatabaseFactory.CreateDatabase
                comm = db.GetStoredProcCommand("mb_logResponseCall_New")
                ' The parameter list starts at listenerID. Adding clientCode back would require
                ' the procedure to accept it.
                db.AddInParameter(comm, "listenerID", DbType.String, OBNumber)
                db.AddInParameter(comm, "deviceID", DbType.String, deviceID)
                db.AddInParameter(comm, "alarmType", DbType.String, clean(alarmType))
                db.AddInParameter(comm, "controlMsg", DbType.String, clean(client))
                db.AddInParameter(comm, "addressInfo", DbType.String, clean(address))
                db.AddInParameter(comm, "siteInfo", DbType.String, siteInfo)
                db.AddInParameter(comm, "barcode", DbType.String, clean(barcode))
                db.AddInParameter(comm, "latitude", DbType.String, latitude)
                db.AddInParameter(comm, "longitude", DbType.String, longitude)
                db.AddInParameter(comm, "password", DbType.String, clean(password))
                db.AddInParameter(comm, "passwordOptions", DbType.String, clean(passwordOptionsStr))
                db.AddInParameter(comm, "keyHolders", DbType.String, clean(keyHoldersStr))
                db.AddOutParameter(comm, "responseID", DbType.Int32, -1)
                db.ExecuteNonQuery(comm)

                ' response is local to this Try, so the outer Catch cannot log it and uses the
                ' inputs instead.
                Dim response As Integer = CType(db.GetParameterValue(comm, "responseID"), Integer)

                ' Same rule as before: -1 means no on-duty units, and any other value means the
                ' call was posted.
                If response = -1 Then
                    Return New boolMessage(False, "There are no units in this area that are on duty. Please re-allocate this call")
                Else
                    Return New boolMessage(True, "The response call was posted successfully")
                End If
            Catch ex As Exception
                Throw ex
            Finally
                If Not IsNothing(comm) Then
                    comm.Dispose()
                    comm = Nothing
                End If
                If Not IsNothing(db) Then
                    db = Nothing
                End If
            End Try
        Catch ex As Exception
            ' OBNumber and deviceID are concatenated as given. If either is Nothing, it adds
            ' nothing to the log text.
            errorHandler.logServerError(ex, 50221, "OBnumber: " & OBNumber & "; DeviceID=" & deviceID & "; ClientCode=" & CType(clientCode, String))
            Return New boolMessage(False, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as logSimpleResponseCall_New with one extra argument, showpassword, which goes to
    ''' mb_logResponseCall_Password through clean as a string.
    ''' </summary>
    <WebMethod()> Public Function logSimpleResponseCall_Password(ByVal clientCode As Integer, ByVal OBNumber As String, ByVal deviceID As String, ByVal alarmType As String, _
                                           ByVal client As String, ByVal address As String, ByVal siteInfo As String, _
                                           ByVal barcode As String, ByVal latitude As String, ByVal longitude As String, _
                                           ByVal password As String, ByVal passwordOptions() As String, _
                                           ByVal keyHolders() As String, ByVal showpassword As String) As boolMessage
        Dim passwordOptionsStr As String = Nothing
        Dim keyHoldersStr As String = Nothing
        Try
            Try

                ' The joining is identical to the other variants: {"a","b"} becomes "a;b", and an
                ' empty array leaves Nothing.
                For i As Integer = 0 To UBound(passwordOptions)
                    passwordOptionsStr = passwordOptionsStr & passwordOptions(i)
                    If i < UBound(passwordOptions) Then
                        passwordOptionsStr = passwordOptionsStr & ";"
                    End If
                Next

                For i As Integer = 0 To UBound(keyHolders)
                    keyHoldersStr = keyHoldersStr & keyHolders(i)
                    If i < UBound(keyHolders) Then
                        keyHoldersStr = keyHoldersStr & ";"
                    End If
                Next
            Catch ex As Exception

            End Try

            Dim db As Database = Nothing
            Dim comm As DbCommand = Nothing
            Try
                db = DatabaseFactory.CreateDatabase
                ' As in the _New variant, clientCode is not sent and siteInfo bypasses clean.
                comm = db.GetStoredProcCommand("mb_logResponseCall_Password")
                db.AddInParameter(comm, "listenerID", DbType.String, OBNumber)
                db.AddInParameter(comm, "deviceID", DbType.String, deviceID)
                db.AddInParameter(comm, "alarmType", DbType.String, clean(alarmType))
                db.AddInParameter(comm, "controlMsg", DbType.String, clean(client))
                db.AddInParameter(comm, "addressInfo", DbType.String, clean(address))
                db.AddInParameter(comm, "siteInfo", DbType.String, siteInfo)
                db.AddInParameter(comm, "barcode", DbType.String, clean(barcode))
                db.AddInParameter(comm, "latitude", DbType.String, latitude)
                db.AddInParameter(comm, "longitude", DbType.String, longitude)
                db.AddInParameter(comm, "password", DbType.String, clean(password))
                db.AddInParameter(comm, "passwordOptions", DbType.String, clean(passwordOptionsStr))
                db.AddInParameter(comm, "keyHolders", DbType.String, clean(keyHoldersStr))
                ' showpassword is sent as text exactly as received. Any meaning it has is decided
                ' inside the procedure.
                db.AddInParameter(comm, "showpassword", DbType.String, clean(showpassword))
                db.AddOutParameter(comm, "responseID", DbType.Int32, -1)
                db.ExecuteNonQuery(comm)

                Dim response As Integer = CType(db.GetParameterValue(comm, "responseID"), Integer)

                ' The reply messages match logSimpleResponseCall_New, so the caller cannot tell
                ' from the text which procedure handled the call.
                If response = -1 Then
                    Return New boolMessage(False, "There are no units in this area that are on duty. Please re-allocate this call")
                Else
                    Return New boolMessage(True, "The response call was posted successfully")
                End If
            Catch ex As Exception
                Throw ex
            Finally
                If Not IsNothing(comm) Then
                    comm.Dispose()
                    comm = Nothing
                End If
                If Not IsNothing(db) Then
                    db = Nothing
                End If
            End Try
        Catch ex As Exception
            ' This shares log code 50221 and the same context format with the _New and _NewFindU
            ' variants.
            errorHandler.logServerError(ex, 50221, "OBnumber: " & OBNumber & "; DeviceID=" & deviceID & "; ClientCode=" & CType(clientCode, String))
            Return New boolMessage(False, ex.Message)
        End Try
    End Function

    ''' <summary>
    ''' Same flow as logSimpleResponseCall_New but calls mb_logResponseCall_NewFindU. Here siteInfo
    ''' does go through clean, which returns it unchanged, so the value sent is the same. The
    ''' success text is the plain "response call" message rather than the FindU wording used by
    ''' logSimpleResponseCallFindU.
    ''' </summary>
    <WebMethod()> Public Function logSimpleResponseCall_NewFindU(ByVal clientCode As Integer, ByVal OBNumber As String, ByVal deviceID As String, ByVal alarmType As String, _
                                          ByVal client As String, ByVal address As String, ByVal siteInfo As String, _
                                          ByVal barcode As String, ByVal latitude As String, ByVal longitude As String, _
                                          ByVal password As String, ByVal passwordOptions() As String, _
                                          ByVal keyHolders() As String) As boolMessage
        Dim passwordOptionsStr As String = Nothing
        Dim keyHoldersStr As String = Nothing
        Try
            Try

                ' The arrays are joined with ";". Nothing or empty arrays leave the strings as
                ' Nothing.
                For i As Integer = 0 To UBound(passwordOptions)
                    passwordOptionsStr = passwordOptionsStr & passwordOptions(i)
                    If i < UBound(passwordOptions) Then
                        passwordOptionsStr = passwordOptionsStr & ";"
                    End If
                Next

                For i As Integer = 0 To UBound(keyHolders)
                    keyHoldersStr = keyHoldersStr & keyHolders(i)
                    If i < UBound(keyHolders) Then
                        keyHoldersStr = keyHoldersStr & ";"
                    End If
                Next
            Catch ex As Exception

            End Try

            Dim db As Database = Nothing
            Dim comm As DbCommand = Nothing
            Try
                db = DatabaseFactory.CreateDatabase
                comm = db.GetStoredProcCommand("mb_logResponseCall_NewFindU")
                db.AddInParameter(comm, "listenerID", DbType.String, OBNumber)
                db.AddInParameter(comm, "deviceID", DbType.String, deviceID)
                db.AddInParameter(comm, "alarmType", DbType.String, clean(alarmType))
                db.AddInParameter(comm, "controlMsg", DbType.String, clean(client))
                db.AddInParameter(comm, "addressInfo", DbType.String, clean(address))
                db.AddInParameter(comm, "siteInfo", DbType.String, clean(siteInfo))
                db.AddInParameter(comm, "barcode", DbType.String, clean(barcode))
                db.AddInParameter(comm, "latitude", DbType.String, latitude)
                db.AddInParameter(comm, "longitude", DbType.String, longitude)
                db.AddInParameter(comm, "password", DbType.String, clean(password))
                db.AddInParameter(comm, "passwordOptions", DbType.String, clean(passwordOptionsStr))
                db.AddInParameter(comm, "keyHolders", DbType.String, clean(keyHoldersStr))
                ' The output parameter is seeded with -1, as in the other variants. The
                ' procedure's value replaces it after ExecuteNonQuery.
                db.AddOutParameter(comm, "responseID", DbType.Int32, -1)
                db.ExecuteNonQuery(comm)

                Dim response As Integer = CType(db.GetParameterValue(comm, "responseID"), Integer)

                If response = -1 Then
                    Return New boolMessage(False, "There are no units in this area that are on duty. Please re-allocate this call")
                Else
                    Return New boolMessage(True, "The response call was posted successfully")
                End If
            Catch ex As Exception
                ' This rethrows to the outer Catch after the Finally below disposes the command.
                Throw ex
            Finally
                If Not IsNothing(comm) Then
                    comm.Dispose()
                    comm = Nothing
                End If
                If Not IsNothing(db) Then
                    db = Nothing
                End If
            End Try
        Catch ex As Exception
            ' The error is logged under code 50221 with the listener, device and client code, and
            ' the exception message is returned with False.
            errorHandler.logServerError(ex, 50221, "OBnumber: " & OBNumber & "; DeviceID=" & deviceID & "; ClientCode=" & CType(clientCode, String))
            Return New boolMessage(False, ex.Message)
        End Try
    End Function

#End Region

End Class
