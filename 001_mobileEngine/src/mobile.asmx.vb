Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Web
Imports System.Configuration
Imports System.Web.Mail
Imports System.Web.UI
Imports System.Text
Imports System.IO
Imports System.Drawing
Imports System.Data.SqlClient
Imports System.Math
Imports System.Drawing.Imaging
Imports System.Security.Cryptography

Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports System.Data.Common
Imports System.Xml

Partial Public Class mobile
    Inherits System.Web.Services.WebService


#Region "Login functions"


#Region "MIME encrypt and decrypt calls"

    'This function is responible for calling the extension library to encrypt MIME file streams
    'from the UIS
    <System.Runtime.InteropServices.DllImport("DMime.dll")> _
    Public Shared Function MimeEncript(ByVal instr As String) As String
    End Function

    'This function is responsible for calling the extension libarary to decrpt files from the UIS
    <System.Runtime.InteropServices.DllImport("DMime.dll")> _
    Public Shared Function MimeDecript(ByVal instr As String) As String
    End Function

#End Region

#Region "Login function that uses the listener instance table"

#Region "Login function"

    ''' <summary>
    ''' Stored Procedure login performed at the Service provider (SP) where the procedure does the following actions
    ''' a. Helps the member or officer to login or sign into the system
    ''' b. This procedure does not login the user. It only performs system checks for the existence of the user, password and 
    '''    other credential parameters.
    ''' c. If the username and password exist on the database, then the SP saves the login detail parameters as below 
    '''    to the loginTable and returns a session loginID in order to track this activity.
    ''' PARAMETERS: Procedure accepts Username, Password and the mobileDevice Identifier.
    ''' RETURNS: 1. LoginID (Will be null if could not create a session in the loginTable)
    '''          2. successfullogin (boolean which is a ByRef and is False if the login failed but was not a process error)
    '''          3. number of login attempts
    ''' RAISES: a. error on the error log if the login failed due to a system error.
    '''         b. Including detail to the loginTable of the session login with the following details.
    '''            4 A session unique identifier for the login
    '''            5. MobileIdentifier
    '''            6. clientID
    '''            7. activityID (Login action 1)
    '''            8. The name of the officer logging into the system
    ''' </summary>
    ''' <param name="username"></param>
    ''' <param name="password"></param>
    ''' <param name="mobileDeviceID"></param>
    ''' <returns> 1. LoginID (Will be null if could not create a session in the loginTable)
    '''          2. successfullogin (boolean which is a ByRef and is False if the login failed but was not a process error)
    '''          3. number of login attempts </returns>
    ''' <remarks>
    ''' </remarks>
    <WebMethod()> _
    Public Function login_new_1(ByVal username As String, _
                                ByVal password As String, _
                                ByVal mobileDeviceID As String _
                                ) As loginItem

        Dim mySqlConn As SqlClient.SqlConnection
        Dim sqlCmd As SqlClient.SqlCommand

        Dim clientID As Integer = 0
        Dim languageID As Integer = 1
        Dim clientConnString As String = Nothing
        Dim loginResults As New loginItem
        Dim userType As String = Nothing
        Dim userGrade As String = Nothing

        Dim clientDatabase As Database = Nothing
        Dim sqlCommandSP As DbCommand = Nothing

        Try

            If username <> "" And password <> "" Then

                'Create the parameters from the SP that will login the user
                'FIRST: I need to get clientID and languageID dependant on the device id
                Dim paramValues(3) As SqlParameter

                'deviceID
                paramValues(0) = assignParam("deviceID", SqlDbType.VarChar, -1, ParameterDirection.Input, mobileDeviceID)
                'LanguageID
                paramValues(1) = New SqlParameter("languageID", SqlDbType.Int, 3, ParameterDirection.Output, False, 10, 0, Nothing, DataRowVersion.Current, 0)
                'ClientID
                paramValues(2) = New SqlParameter("clientID", SqlDbType.Int, 3, ParameterDirection.Output, False, 10, 0, Nothing, DataRowVersion.Current, 0)
                'connectionString
                paramValues(3) = New SqlParameter("connStr", SqlDbType.VarChar, -1, ParameterDirection.Output, False, 10, 0, Nothing, DataRowVersion.Current, Nothing)
                'Execute the sp that retrieves the clientID, db connection string and the languageID
                ExecuteSP("getListenerInstance", paramValues, ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)

                'First Check if there was an error on the client database retrieval from the manaement database
                If IsDBNull(paramValues(3).Value) = False Then
                    languageID = paramValues(1).Value
                    clientID = paramValues(2).Value
                    clientConnString = paramValues(3).Value

                    'Setup the necessary connections to the client database
                    mySqlConn = New SqlClient.SqlConnection(clientConnString)

                    mySqlConn.Open()

                    Dim paramValuesUser(5) As SqlClient.SqlParameter

                    paramValuesUser(0) = New SqlParameter("username", SqlDbType.VarChar, 200, ParameterDirection.Input, False, 10, 0, Nothing, DataRowVersion.Current, username)
                    paramValuesUser(1) = New SqlParameter("password", SqlDbType.VarChar, 200, ParameterDirection.Input, False, 10, 0, Nothing, DataRowVersion.Current, password)
                    paramValuesUser(2) = New SqlParameter("outputString", SqlDbType.VarChar, -1, ParameterDirection.Output, True, 10, 0, Nothing, DataRowVersion.Current, Nothing)
                    paramValuesUser(3) = New SqlParameter("outputInt", SqlDbType.Int, 5, ParameterDirection.Output, True, 10, 0, Nothing, DataRowVersion.Current, 0)
                    paramValuesUser(4) = New SqlParameter("division", SqlDbType.VarChar, 30, ParameterDirection.Input, False, 10, 0, Nothing, DataRowVersion.Current, getDivision(mobileDeviceID))
                    paramValuesUser(5) = New SqlParameter("ClientId", SqlDbType.Int, 5, ParameterDirection.Input, False, 10, 0, Nothing, DataRowVersion.Current, clientID)

                    'Create new Sql command and push the parameters into the stored procedure
                    sqlCmd = New SqlClient.SqlCommand
                    sqlCmd.CommandText = "mob_ListenerMobileLogin_1"
                    sqlCmd.CommandType = CommandType.StoredProcedure
                    sqlCmd.Connection = mySqlConn
                    For i As Integer = 0 To UBound(paramValuesUser)
                        sqlCmd.Parameters.Add(paramValuesUser(i))
                    Next
                    sqlCmd.ExecuteNonQuery()
                    sqlCmd.Dispose()

                    'Load the login results from the sp and place into a loginItem class so as to return a meaningful login message
                    'to the client
                    Select Case paramValuesUser(3).Value
                        Case 0 '<------------ user login is successful

                            Dim tmpDataset As New DataSet
                            Dim resultReader As XmlReader = XmlReader.Create(New StringReader(paramValuesUser(2).Value))
                            tmpDataset.ReadXml(resultReader)

                            Dim foundRows As DataRow() = tmpDataset.Tables(0).Select

                            If foundRows.Length > 0 Then
                                userType = foundRows(0)("userType").ToString
                                userGrade = foundRows(0)("userGrade").ToString
                                Dim userID As String = foundRows(0)("userID").ToString
                            End If

                            'Do the user login with the database
                            Try

                                'Create a variable that will hold the loginID
                                Dim loginID As Integer = 0

                                'Connect to the database
                                clientDatabase = DatabaseFactory.CreateDatabase()

                                sqlCommandSP = clientDatabase.GetStoredProcCommand("mb_LogIn")

                                clientDatabase.AddInParameter(sqlCommandSP, "deviceID", DbType.String, mobileDeviceID)
                                clientDatabase.AddInParameter(sqlCommandSP, "userID", DbType.String, username)
                                clientDatabase.AddInParameter(sqlCommandSP, "clientID", DbType.Int32, clientID)

                                loginID = clientDatabase.ExecuteScalar(sqlCommandSP)

                                Return New loginItem With {.successfulLogin = True, _
                                                           .loginMessage = "You were logged in successfully", _
                                                           .clientID = clientID, _
                                                           .userFile = Nothing, _
                                                           .userID = username, _
                                                           .loginID = loginID, _
                                                           .languageID = languageID, _
                                                           .userType = userType, _
                                                           .userGrade = userGrade}

                            Catch ex As Exception
                                errorHandler.logServerError(ex, 41)
                                Return New loginItem(False, "The user was not logged in due to a system error. Please try and login again: " & ex.Message, 0, Nothing, clientID, 0, 1)
                            Finally

                                If IsNothing(sqlCommandSP) = False Then
                                    sqlCommandSP.Dispose()
                                    sqlCommandSP = Nothing
                                End If

                                If IsNothing(clientDatabase) = False Then
                                    clientDatabase = Nothing
                                End If


                            End Try

                        Case -5 '<-------------- unable to loginn due to an invalid username
                            Return New loginItem(False, "You have provided an invalid username. Please try again", 0, Nothing, clientID, 0, 1)
                        Case -6 '<------------ password is incorrect
                            Return New loginItem(False, "You have given an incorrect password. Please try login again", 0, Nothing, clientID, 0, 1)
                    End Select

                Else

                    Dim errorMSG As String = Nothing

                    'The message must start with a message from the server
                    errorMSG = "Device not registered"

                    errorHandler.logServerError(New Exception(errorMSG), 8, "Username:" & username & "; deviceID=" & mobileDeviceID)

                    'Ensure the client is asked to register on the database
                    Return New loginItem(False, "Your device was not successfully registered on the system. Please ensure your device cell signal is enabled and then shut your device down and try login again", Nothing, Nothing, 0, 0, 1)

                End If

            ElseIf username = Nothing Then
                Return New loginItem(False, "You must provide a valid username", 0, Nothing, 0, 0, 1)
            ElseIf password = Nothing Then
                Return New loginItem(False, "You must provide a valid password", 0, Nothing, 0, 0, 1)
            End If

        Catch ex As Exception
            errorHandler.logServerError(ex, 8, "Username=" & username & "; deviceID=" & mobileDeviceID & ";")
            Return New loginItem(False, "The user was not logged in due to a system error. Please try and login again: " & ex.Message, 0, Nothing, 0, 0, 1)
        Finally

            If mySqlConn IsNot Nothing Then
                mySqlConn.Close()
                mySqlConn.Dispose()
                mySqlConn = Nothing
            End If

            If sqlCmd IsNot Nothing Then
                sqlCmd.Dispose()
                sqlCmd = Nothing
            End If


        End Try

    End Function

#End Region

    <WebMethod()> _
    Public Function getClientID( _
                                ByVal deviceID As String _
                               ) As boolMessage

        Try
            'Setup SQL server connections
            Dim mySqlConn As New SqlClient.SqlConnection(ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            mySqlConn.Open()
            Dim sqlString As String = "SELECT * FROM mb_deviceNumber with(NOLOCK) WHERE deviceID=@deviceID"
            Dim sqlCmd As New SqlClient.SqlCommand(sqlString, mySqlConn)
            sqlCmd.Parameters.AddWithValue("@deviceID", If(deviceID, String.Empty))
            Dim sqlread As SqlClient.SqlDataReader = sqlCmd.ExecuteReader

            If sqlread.HasRows Then
                sqlread.Read()
                If Not IsDBNull(sqlread("clientID")) Then
                    getClientID = New boolMessage(True, CStr(sqlread("clientID")))
                Else
                    getClientID = New boolMessage(False, "Device is not yet assigned to a region" & vbNewLine & "Your system administrator will need to register this device on the database server")
                End If
            Else
                getClientID = New boolMessage(False, "Device is not yet assigned to a region" & vbNewLine & "Your system administrator will need to register this device on the database server")
            End If

            sqlread.Close()
            sqlCmd.Dispose()
            mySqlConn.Close()
            mySqlConn.Dispose()

        Catch ex As Exception
            errorHandler.logServerError(ex, 150)
            Return New boolMessage(False, ex.Message)
        End Try

    End Function

    <WebMethod()> _
    Public Function getNoLoginAttempts( _
                                      ByVal userID As String _
                                     ) As Integer

        Try
            'Setup SQL server connections
            Dim mySqlConn As New SqlClient.SqlConnection(ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            mySqlConn.Open()
            Dim sqlString As String = "SELECT DISTINCT mb_MobileManagement.NoOfLoginAttempts FROM mb_MobileManagement with(NOLOCK) INNER JOIN mb_Clients ON mb_Clients.clientID = mb_MobileManagement.clientID INNER JOIN mb_Users ON mb_Users.clientID = mb_Clients.clientID WHERE mb_Users.userID=@userID"
            Dim sqlCmd As New SqlClient.SqlCommand(sqlString, mySqlConn)
            sqlCmd.Parameters.AddWithValue("@userID", If(userID, String.Empty))
            Dim sqlread As SqlClient.SqlDataReader = sqlCmd.ExecuteReader

            If sqlread.HasRows Then
                sqlread.Read()
                getNoLoginAttempts = CInt(sqlread("NoOfLoginAttempts"))
            End If

            sqlread.Close()
            sqlCmd.Dispose()
            mySqlConn.Dispose()

        Catch ex As Exception
            errorHandler.logServerError(ex, 100)
        End Try

    End Function

    ''' <summary>
    ''' User categoryID 1 = admin
    ''' User categoryID 2 = registrar
    ''' </summary>
    ''' <param name="usernm"></param>
    ''' <param name="passwrd"></param>
    ''' <param name="clntID"></param>
    ''' <param name="usrCategory"></param>
    ''' <param name="firstname"></param>
    ''' <param name="surname"></param>
    ''' <param name="langID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    <WebMethod()> _
    Public Function registerUser(ByVal usernm As String, _
                                 ByVal passwrd As String, _
                                 ByVal clntID As Integer, _
                                 ByVal usrCategory As Integer, _
                                 ByVal firstname As String, _
                                 ByVal surname As String, _
                                 ByVal langID As Integer, _
                                 ByVal jobID As Integer, _
                                 ByVal email As String) As boolMessage
        Try

            If usernm = Nothing Then Return New boolMessage(False, messages.getMessage(6))
            If passwrd = Nothing Then Return New boolMessage(False, messages.getMessage(7))

            'Setup SQL server connections
            Dim mySqlConn As New SqlClient.SqlConnection(ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            mySqlConn.Open()
            Dim sqlString As String = "SELECT * FROM mb_Users with(NOLOCK) WHERE username=@username"
            Dim sqlCmd As New SqlClient.SqlCommand(sqlString, mySqlConn)
            sqlCmd.Parameters.AddWithValue("@username", usernm)
            Dim sqlread As SqlClient.SqlDataReader = sqlCmd.ExecuteReader

            If sqlread.HasRows Then
                sqlread.Read()
                sqlread.Close()
                sqlCmd.Dispose()
                mySqlConn.Dispose()
                Return New boolMessage(False, messages.getMessage(9) & vbNewLine & vbNewLine & "The closest available username is '" & suggestedUsername(usernm) & "'")
            End If

            'Encrypt the username and the password
            Dim secure As New encryption

            'Inserting information into mb_Users
            Dim sqlstring2 As String = Nothing
            Dim encryptedPassword As String = secure.encryptString(passwrd)
            If email IsNot Nothing Then
                sqlstring2 = "INSERT INTO mb_Users (username, password, clientID, userCategoryID, jobID, firstName, surname, langID, email, enabled) VALUES (@username,@password," & clntID & "," & usrCategory & "," & jobID & ",@firstName,@surname," & langID & ",@email,1)"
            Else
                sqlstring2 = "INSERT INTO mb_Users (username, password, clientID, userCategoryID, jobID, firstName, surname, langID, enabled) VALUES (@username,@password," & clntID & "," & usrCategory & "," & jobID & ",@firstName,@surname," & langID & ",1)"
            End If

            Dim mySqlConn2 As New SqlClient.SqlConnection(ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            mySqlConn2.Open()
            Dim sqlCommand2 As New SqlClient.SqlCommand(sqlstring2, mySqlConn2)
            sqlCommand2.Parameters.AddWithValue("@username", usernm)
            sqlCommand2.Parameters.AddWithValue("@password", If(encryptedPassword, String.Empty))
            sqlCommand2.Parameters.AddWithValue("@firstName", If(firstname, String.Empty))
            sqlCommand2.Parameters.AddWithValue("@surname", If(surname, String.Empty))
            If email IsNot Nothing Then
                sqlCommand2.Parameters.AddWithValue("@email", email)
            End If
            sqlCommand2.ExecuteNonQuery()

            'Clean up
            sqlCommand2.Dispose()
            mySqlConn2.Dispose()

            registerUser = New boolMessage(True, messages.getMessage(8))

            'Clean up
            sqlCmd.Dispose()
            mySqlConn.Dispose()

        Catch ex As Exception
            errorHandler.logServerError(ex, 9)
            Return New boolMessage(False, ex.Message)
        End Try

    End Function

    Private Function suggestedUsername(ByVal userNm As String) As String

        Try
            'Setup SQL server connections
            Dim mySqlConn As New SqlClient.SqlConnection(ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            mySqlConn.Open()

            Dim looking As Boolean = True, x As Integer = 1
            Dim outputString As String = Nothing, foundString As String = Nothing
            Dim oldNumb As Integer = 0, getCounter As Boolean = True, oldCounter As Integer = 0
            outputString = userNm

            'This next code tests to see if the username exists. If it does, then the username is continually numerically modified
            'if the original username is not available
            While looking = True

                Dim sqlString As String = "SELECT * FROM mb_Users with(NOLOCK) WHERE username=@username"
                Dim sqlCmd As New SqlClient.SqlCommand(sqlString, mySqlConn)
                sqlCmd.Parameters.AddWithValue("@username", If(outputString, String.Empty))
                Dim sqlread As SqlClient.SqlDataReader = sqlCmd.ExecuteReader

                'No user has this username, so it is available
                If Not sqlread.HasRows Then
                    looking = False
                    foundString = outputString
                Else 'If the username is already taken

                    oldCounter = 0
                    getCounter = True

                    'Take the userName and numerically modify it
                    While getCounter

                        'We are picking the last character in the string going backwards for each loop
                        If IsNumeric(Mid(outputString, outputString.Length - oldCounter, 1)) = False Then

                            getCounter = False

                            'If oldCounter is 0, then we assume that none of the characters was an integer so we need to add 1 to the
                            'outputString
                            If oldCounter > 0 Then
                                oldNumb = CInt(Mid(outputString, outputString.Length - (oldCounter - 1), oldCounter))
                                outputString = Mid(outputString, 1, outputString.Length - oldCounter) & (oldNumb + 1)
                            Else
                                outputString = userNm & "1"
                            End If

                        Else
                            getCounter = True
                            oldCounter += 1
                        End If

                    End While

                    looking = True
                    x += 1

                End If

                'Clean up
                sqlread.Close()
                sqlCmd.Dispose()

            End While

            'Clean up
            mySqlConn.Dispose()

            Return foundString

        Catch ex As Exception
            errorHandler.logServerError(ex, 101)
            Return Nothing
        End Try

    End Function

#Region "Method that logs a client error"

    Public Sub logError( _
                        ByVal ex As Exception, _
                        ByVal errID As Integer _
                       )

        errorHandler.logServerError(ex, errID)

    End Sub
#End Region

#Region "Legacy Login functions"

#Region "Check to see if vehicle has been booked out already"
    Private Function vehicleLogin( _
                                  ByVal userID As String, _
                                  ByVal deviceID As String, _
                                  ByVal activityID As Integer, _
                                  ByVal carID As String, _
                                  ByVal areaID As String, _
                                  ByVal logID As Integer _
                                 ) As boolMessage

        Dim alreadyBooked As Boolean = False
        Dim clientID As String = Nothing

        Try
            'Setup SQL server connections
            Dim mySqlConn As New SqlClient.SqlConnection(ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            mySqlConn.Open()

            'First check to identify the clientID associated with the deviceID
            Dim sqlString As String = "SELECT * FROM mb_deviceNumber with(NOLOCK) WHERE deviceID=@deviceID"
            Dim sqlCmd As New SqlClient.SqlCommand(sqlString, mySqlConn)
            sqlCmd.Parameters.AddWithValue("@deviceID", If(deviceID, String.Empty))
            Dim sqlread As SqlClient.SqlDataReader = sqlCmd.ExecuteReader

            If sqlread.HasRows Then
                sqlread.Read()

                clientID = sqlread("clientID").ToString

            End If

            'Clean up from the first connection
            sqlread.Close()
            sqlCmd.Dispose()

            'Proceed to see if the officer is already logged into a car
            Dim sqlString2 As String = "SELECT * FROM mb_loginTable with(NOLOCK) WHERE (vehicleID=@vehicleID) AND (clientID=@clientID) AND (status='Open')"
            Dim sqlCommand2 As New SqlClient.SqlCommand(sqlString2, mySqlConn)
            sqlCommand2.Parameters.AddWithValue("@vehicleID", If(carID, String.Empty))
            sqlCommand2.Parameters.AddWithValue("@clientID", If(clientID, String.Empty))
            Dim sqlread2 As SqlClient.SqlDataReader = sqlCommand2.ExecuteReader

            If sqlread2.HasRows Then
                sqlread2.Read()

                vehicleLogin = New boolMessage(False, "Another officer is already signed into this vehicle. Please select another vehicle")
                alreadyBooked = True

            End If

            'Clean up from the second connection
            sqlread2.Close()
            sqlCommand2.Dispose()

            'If the vehicle is not already booked then log into the new vehicle
            If alreadyBooked = True Then
                mySqlConn.Close()
                mySqlConn.Dispose()
                Exit Function
            Else

                'Update the login instance with the vehicle
                Dim sqlstring3 As String = "UPDATE mb_loginTable SET vehicleID=@vehicleID, status='Open' WHERE logID=" & logID

                Dim sqlCommand3 As New SqlClient.SqlCommand(sqlstring3, mySqlConn)
                sqlCommand3.Parameters.AddWithValue("@vehicleID", If(carID, String.Empty))
                sqlCommand3.ExecuteNonQuery()

                sqlCommand3.Dispose()
                mySqlConn.Close()
                mySqlConn.Dispose()

                vehicleLogin = New boolMessage(True, "Vehicle logged in successfully")

            End If

        Catch ex As Exception

            errorHandler.logServerError(ex, 20)
            vehicleLogin = New boolMessage(False, ex.Message)

        End Try

    End Function

#End Region

#End Region

#End Region


#End Region

#Region "Server data file functions"

#Region "createAndSendDataFile"

    ''' <summary>
    ''' This Web Service function is responsible for creating a mobile instance of data entry envirinment
    ''' Returns a Byte Array for the server to decode and use as an XML file.
    ''' </summary>
    ''' <returns> Returns a Byte Array for the server to decode and use as an XML file.</returns>
    ''' <remarks></remarks>
    <WebMethod()> _
    Public Function createDataFile(ByVal userType As String, _
                                   ByVal userGrade As String _
                                   ) As Byte()

        Dim errormsg As String = ""

        Try

#Region "Create XML Document and write all the activitities attached to a user to the document"
            Dim DocMemStr As MemoryStream = New MemoryStream()
            Dim objxmlout As XmlTextWriter = New XmlTextWriter(DocMemStr, System.Text.Encoding.UTF8)

            objxmlout.Formatting = Formatting.Indented

            objxmlout.WriteStartDocument(False)

            objxmlout.WriteStartElement("Forms")

            'Setup SQL server connections
            Dim mySqlConn As New SqlClient.SqlConnection(ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            mySqlConn.Open()

            'Create SQL command
            Dim sqlString As String = "Select * FROM mb_Activity with(NOLOCK) INNER JOIN mb_JobActivity ON mb_JobActivity.activityID = mb_Activity.activityID INNER JOIN mb_jobDefinition ON mb_jobDefinition.jobID = mb_JobActivity.jobID WHERE mb_jobDefinition.UserType=@userType AND mb_jobDefinition.UserGrade=@userGrade ORDER BY mb_JobActivity.activitySequence ASC"
            Dim sqlCmd As New SqlClient.SqlCommand(sqlString, mySqlConn)
            sqlCmd.Parameters.AddWithValue("@userType", If(userType, String.Empty))
            sqlCmd.Parameters.AddWithValue("@userGrade", If(userGrade, String.Empty))

            Dim sqlread As SqlClient.SqlDataReader = sqlCmd.ExecuteReader

            Dim formID As Integer = 0

            'Write the basic structure for the client login
            If sqlread.HasRows Then
                While sqlread.Read

                    formID = formID + 1
                    addForm(objxmlout, formID, CInt(sqlread("activityID")), CStr(sqlread("activityName")), CInt(sqlread("parentID")))

                End While
            End If

            'Clean up
            sqlread.Close()
            sqlCmd.Dispose()
            mySqlConn.Dispose()

            objxmlout.WriteEndElement()      'Forms Agency
            objxmlout.Flush()

            objxmlout.WriteEndDocument()    'Whole doc
            objxmlout.Flush()

            Dim arrImage(CInt(DocMemStr.Length) - 1) As Byte

            objxmlout.BaseStream.Position = 0
            DocMemStr.Position = 0

            'Move the contents to a byte array
            DocMemStr.Read(arrImage, 0, DocMemStr.Length)
            System.Threading.Thread.Sleep(100)

            'Clean up
            objxmlout.Close()

            Return arrImage

#End Region

        Catch ex As Exception
            errorHandler.logServerError(ex, 102)
        End Try

    End Function

    Private Sub addForm(ByVal formWriter As XmlWriter, _
                        ByVal formNo As Integer, _
                        ByVal activityID As Integer, _
                        ByVal activityName As String, _
                        ByVal parentID As Integer)

        Try

            formWriter.WriteStartElement("Form")

            formWriter.WriteStartElement("formID")
            formWriter.WriteString(CStr(formNo))
            formWriter.WriteEndElement()
            formWriter.Flush()

            formWriter.WriteStartElement("formName")
            formWriter.WriteString(activityName)
            formWriter.WriteEndElement()
            formWriter.Flush()

            formWriter.WriteStartElement("formOrder")
            formWriter.WriteString(CStr(formNo))
            formWriter.WriteEndElement()
            formWriter.Flush()

            'Close the form element
            formWriter.WriteEndElement()
            formWriter.Flush()

            'Setup SQL server connections
            Dim mySqlConn As New SqlClient.SqlConnection(ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            mySqlConn.Open()

            'Create SQL command
            Dim sqlString As String = "SELECT * FROM mb_Controls WITH(NOLOCK) INNER JOIN mb_ActivityControls ON mb_ActivityControls.controlID = mb_Controls.controlID WHERE mb_ActivityControls.activityID=" & activityID & " ORDER BY mb_ActivityControls.ActionSequence ASC"

            Dim sqlCmd As New SqlClient.SqlCommand(sqlString, mySqlConn)
            Dim sqlread As SqlClient.SqlDataReader = sqlCmd.ExecuteReader

            If sqlread.HasRows Then
                While sqlread.Read

                    formWriter.WriteStartElement("Controls")

                    formWriter.WriteStartElement("controlID")
                    If Not IsDBNull(sqlread("controlID")) Then
                        formWriter.WriteString(CStr(sqlread("controlID")))
                    End If
                    formWriter.WriteEndElement()
                    formWriter.Flush()

                    formWriter.WriteStartElement("formID")
                    formWriter.WriteString(CStr(formNo))
                    formWriter.WriteEndElement()
                    formWriter.Flush()

                    formWriter.WriteStartElement("controlType")
                    If Not IsDBNull(sqlread("controlType")) Then
                        formWriter.WriteString(CStr(sqlread("controlType")))
                    End If
                    formWriter.WriteEndElement()
                    formWriter.Flush()

                    formWriter.WriteStartElement("controlName")
                    If Not IsDBNull(sqlread("controlName")) Then
                        formWriter.WriteString(CStr(sqlread("controlName")))
                    End If
                    formWriter.WriteEndElement()
                    formWriter.Flush()

                    formWriter.WriteStartElement("controlColor")
                    If Not IsDBNull(sqlread("controlColor")) Then
                        formWriter.WriteString(CStr(sqlread("controlColor")))
                    End If
                    formWriter.WriteEndElement()
                    formWriter.Flush()

                    formWriter.WriteStartElement("controlFont")
                    If Not IsDBNull(sqlread("controlFont")) Then
                        formWriter.WriteString(CStr(sqlread("controlFont")))
                    End If
                    formWriter.WriteEndElement()
                    formWriter.Flush()

                    formWriter.WriteStartElement("controlImage")
                    If Not IsDBNull(sqlread("controlImage")) Then
                        formWriter.WriteString(CStr(sqlread("controlImage")))
                    End If
                    formWriter.WriteEndElement()
                    formWriter.Flush()

                    formWriter.WriteStartElement("x")
                    If Not IsDBNull(sqlread("defaultX")) Then
                        formWriter.WriteString(CStr(sqlread("defaultX")))
                    End If
                    formWriter.WriteEndElement()
                    formWriter.Flush()

                    formWriter.WriteStartElement("y")
                    If Not IsDBNull(sqlread("defaultY")) Then
                        formWriter.WriteString(CStr(sqlread("defaultY")))
                    End If
                    formWriter.WriteEndElement()
                    formWriter.Flush()

                    formWriter.WriteStartElement("w")
                    If Not IsDBNull(sqlread("width")) Then
                        formWriter.WriteString(CStr(sqlread("width")))
                    End If
                    formWriter.WriteEndElement()
                    formWriter.Flush()

                    formWriter.WriteStartElement("h")
                    If Not IsDBNull(sqlread("height")) Then
                        formWriter.WriteString(CStr(sqlread("height")))
                    End If
                    formWriter.WriteEndElement()
                    formWriter.Flush()

                    formWriter.WriteStartElement("actID")
                    formWriter.WriteString(CStr(activityID))
                    formWriter.WriteEndElement()
                    formWriter.Flush()

                    formWriter.WriteStartElement("parentID")
                    formWriter.WriteString(CStr(parentID))
                    formWriter.WriteEndElement()
                    formWriter.Flush()

                    formWriter.WriteStartElement("controlValue")
                    If IsDBNull(sqlread("controlValue")) = False Then
                        formWriter.WriteString(CStr(sqlread("controlValue")))
                    End If
                    formWriter.WriteEndElement()
                    formWriter.Flush()

                    formWriter.WriteStartElement("returnFunction")
                    If Not IsDBNull(sqlread("returnFunction")) Then
                        formWriter.WriteString(CStr(sqlread("returnFunction")))
                    End If
                    formWriter.WriteEndElement()
                    formWriter.Flush()

                    formWriter.WriteStartElement("return")
                    If Not IsDBNull(sqlread("returnVal")) Then
                        formWriter.WriteString(CStr(sqlread("returnVal")))
                    End If
                    formWriter.WriteEndElement()
                    formWriter.Flush()

                    formWriter.WriteStartElement("returnType")
                    If Not IsDBNull(sqlread("returnType")) Then
                        formWriter.WriteString(CStr(sqlread("returnType")))
                    End If
                    formWriter.WriteEndElement()
                    formWriter.Flush()

                    formWriter.WriteEndElement()
                    formWriter.Flush()

                End While
            End If

            'Clean up
            sqlread.Close()
            sqlCmd.Dispose()
            mySqlConn.Close()
            mySqlConn.Dispose()
        Catch ex As Exception
            errorHandler.logServerError(ex, 103)
        End Try

    End Sub

#End Region

#End Region

End Class
