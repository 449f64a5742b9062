' Holds a web service's stored-procedure runner and its command numbers, a set of plain record
' classes for updates, logins, members, devices, messages, screen controls, communications, areas
' and responses, and two modules for error logging and settings lookup. Failures in ExecuteSP and
' getSettings flow into logServerError, which inserts a row through ExecuteSP with the stored
' procedure mb_logError and falls back to an XML file when that fails. The per-thread flag
' loggingToDB ties the two together, so an insert that fails inside ExecuteSP lands in the file
' instead of calling the database again. Settings come from config.ini, read as XML on every call,
' while the logger takes its own connection string from the application settings.
Option Strict Off
Option Explicit On

Imports System.IO

Partial Public Class mobile
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' Runs a stored procedure that returns no rows. Every exception is caught and logged with code
    ''' 9402, so callers never see a failure and cannot tell whether the procedure ran; only the
    ''' error logger's own insert gets its failure back, thrown from logServerError.
    ''' </summary>
    Public Sub ExecuteSP(ByVal storedProc As String, ByVal param() As SqlClient.SqlParameter, Optional ByVal connStr As String = Nothing)
        ' Created before the Try so the Finally can always close and dispose it, whatever step
        ' fails.
        Dim conn As New SqlClient.SQLConnection()
        Try
            ' VB compares strings so that Nothing equals an empty string, so an empty connStr is
            ' also treated as not given; without a connection string, Open throws and the failure
            ' is logged like any other.
            If connStr <> Nothing Then
                conn.ConnectionString = connStr
            End If
            conn.Open()
            Dim cmd As New SqlClient.SQLCommand
            cmd.CommandText = storedProc
            cmd.CommandType = CommandType.StoredProcedure
            cmd.Connection = conn
            Dim i As Integer
            ' Adds indexes 0 through the last one; an empty array adds no parameters, and a
            ' Nothing array makes UBound throw, which lands in the Catch.
            For i = 0 To UBound(param)
                ' A SqlParameter can sit in only one command's collection at a time, so the same
                ' array can't be passed to a second call while this command still holds its
                ' parameters.
                cmd.Parameters.Add(param(i))
            Next
            cmd.ExecuteNonQuery()
        Catch ex As Exception
            ' When logServerError rethrows from its guarded branch, the exception leaves ExecuteSP
            ' from here, and the Finally still closes the connection before the caller sees it.
            errorHandler.logServerError(ex, 9402, "; Stored proc:" & storedProc)
        Finally
            ' Runs even when Open failed; closing a connection that never opened does nothing.
            conn.Close()
            conn.Dispose()
        End Try
    End Sub

    ''' <summary>
    ''' Members are numbered from 0 in declared order, so Null is 0, Login is 1 and Disconnect is
    ''' 15; inserting or moving a member renumbers every member after it.
    ''' </summary>
    Public Enum Command
        [Null]
        Login
        Logout
        Heartbeat
        Response
        CancelResponse
        TestSignal
        Appointment
        Message
        [Break]
        Acknowledged
        CancelPanic
        Update
        ResponseFindU
        Connect
        Disconnect
    End Enum

End Class

''' <summary>
''' Holds one update of type config, application or resource, with its file, file name, a key name
''' and value, a restart flag, a creation date, an ID and three section counters; no setter checks
''' one value against another.
''' </summary>
Public Class updateItem
    ''' <summary>
    ''' Initialized here to 0 and set by neither constructor, so it stays 0 until stringLength is
    ''' assigned; nothing in this class computes it from updateFile.
    ''' </summary>
    Private strLength As Long = 0
    ''' <summary>
    ''' none is 0, config 1, application 2 and resource 3; none is what the parameterless
    ''' constructor sets.
    ''' </summary>
    Enum updateTypes
        none
        config
        application
        resource
    End Enum

    ''' <summary>
    ''' Nothing assigned to the Integer fields gives 0, and assigned to the date field gives
    ''' DateTime's default value.
    ''' </summary>
    Public Sub New()
        updtType = updateTypes.none
        updtFile = Nothing
        flName = Nothing
        kyName = Nothing
        kyValue = Nothing
        restart = False
        pvtCreatedDate = Nothing
        pvtStartSection = Nothing
        pvtEndSection = Nothing
        pvtTotalSections = 0
        pvtUpdateID = 0
    End Sub

    ''' <summary>
    ''' Takes every value except the section counters and stringLength, which start at 0.
    ''' </summary>
    Public Sub New(ByVal update_Type As updateTypes, ByVal update_file As String, ByVal update_fileName As String, ByVal key_name As String, ByVal key_value As String, ByVal restart_required As Boolean, ByVal created_date As Date, ByVal update_ID As Integer)
        updtType = update_Type
        updtFile = update_file
        flName = update_fileName
        kyName = key_name
        kyValue = key_value
        restart = restart_required
        pvtCreatedDate = created_date
        pvtStartSection = 0
        pvtEndSection = 0
        pvtTotalSections = 0
        pvtUpdateID = update_ID
    End Sub

    Public Property updateType() As updateTypes
        Get
            Return updtType
        End Get
        Set(ByVal Value As updateTypes)
            updtType = Value
        End Set
    End Property

    Public Property updateFile() As String
        Get
            Return updtFile
        End Get
        Set(ByVal Value As String)
            updtFile = Value
        End Set
    End Property

    Public Property fileName() As String
        Get
            Return flName
        End Get
        Set(ByVal Value As String)
            flName = Value
        End Set
    End Property
    Public Property keyName() As String
        Get
            Return kyName
        End Get
        Set(ByVal Value As String)
            kyName = Value
        End Set
    End Property
    Public Property keyValue() As String
        Get
            Return kyValue
        End Get
        Set(ByVal Value As String)
            kyValue = Value
        End Set
    End Property
    Public Property restartRequired() As Boolean
        Get
            Return restart
        End Get
        Set(ByVal Value As Boolean)
            restart = Value
        End Set
    End Property
    Public Property stringLength() As Long
        Get
            Return strLength
        End Get
        Set(ByVal Value As Long)
            strLength = Value
        End Set
    End Property

    Private updtType As updateTypes
    Private updtFile As String
    Private flName As String
    Private kyName As String
    Private kyValue As String
    Private restart As Boolean
    Private pvtCreatedDate As DateTime
    Private pvtStartSection As Integer
    Private pvtEndSection As Integer
    Private pvtTotalSections As Integer
    Private pvtUpdateID As Integer

    Public Property createdDate() As DateTime
        Get
            Return pvtCreatedDate
        End Get
        Set(ByVal Value As DateTime)
            pvtCreatedDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Accepts any value; the start, end and total counters are not checked against each other.
    ''' </summary>
    Public Property startSection() As Integer
        Get
            Return pvtStartSection
        End Get
        Set(ByVal Value As Integer)
            pvtStartSection = Value
        End Set
    End Property
    Public Property endSection() As Integer
        Get
            Return pvtEndSection
        End Get
        Set(ByVal Value As Integer)
            pvtEndSection = Value
        End Set
    End Property

    Public Property totalSections() As Integer
        Get
            Return pvtTotalSections
        End Get
        Set(ByVal Value As Integer)
            pvtTotalSections = Value
        End Set
    End Property

    Public Property updateID() As Integer
        Get
            Return pvtUpdateID
        End Get
        Set(ByVal Value As Integer)
            pvtUpdateID = Value
        End Set
    End Property

End Class

''' <summary>
''' Carries the outcome of a login: a success flag and message, the user ID as a string, a byte
''' array, and client, login and language IDs, with optional type and grade strings.
''' </summary>
Public Class loginItem

    Private succLogin As Boolean
    Private logMsg As String
    Private usrID As String
    Private client_ID As Integer
    Private usrFile As Byte()
    Private logID As Integer
    Private langID As Integer
    Private usrType As String
    Private usrGrade As String

    Public Sub New()
        succLogin = False
        logMsg = Nothing
        ' The user ID is a string and defaults to "0" rather than Nothing.
        usrID = "0"
        ' Nothing assigned to an Integer gives 0, so both client_ID and logID start at 0.
        client_ID = Nothing
        usrFile = Nothing
        logID = Nothing
        ' The language ID defaults to 1, unlike the other IDs; the second constructor replaces it
        ' with whatever it is passed.
        langID = 1
        usrType = Nothing
        usrGrade = Nothing
    End Sub

    Public Sub New(ByVal successLogin As Boolean, ByVal loginMsg As String, ByVal userID As String, ByVal userFile As Byte(), ByVal clientID As Integer, ByVal login_ID As Integer, ByVal lang_ID As Integer, Optional ByVal user_Type As String = Nothing, Optional ByVal user_Grade As String = Nothing)
        succLogin = successLogin
        logMsg = loginMsg
        usrID = userID
        usrFile = userFile
        client_ID = clientID
        logID = login_ID
        langID = lang_ID
        usrType = user_Type
        usrGrade = user_Grade
    End Sub

    Public Property successfulLogin() As Boolean
        Get
            Return succLogin
        End Get
        Set(ByVal Value As Boolean)
            succLogin = Value
        End Set
    End Property

    Public Property loginMessage() As String
        Get
            Return logMsg
        End Get
        Set(ByVal Value As String)
            logMsg = Value
        End Set
    End Property

    Public Property userID() As String
        Get
            Return usrID
        End Get
        Set(ByVal Value As String)
            usrID = Value
        End Set
    End Property

    ''' <summary>
    ''' Returns the same array the object holds, so a caller changing its bytes changes this item
    ''' too.
    ''' </summary>
    Public Property userFile() As Byte()
        Get
            Return usrFile
        End Get
        Set(ByVal Value As Byte())
            usrFile = Value
        End Set
    End Property
    Public Property clientID() As Integer
        Get
            Return client_ID
        End Get
        Set(ByVal Value As Integer)
            client_ID = Value
        End Set
    End Property
    Public Property loginID() As Integer
        Get
            Return logID
        End Get
        Set(ByVal Value As Integer)
            logID = Value
        End Set
    End Property

    Public Property languageID() As Integer
        Get
            Return langID
        End Get
        Set(ByVal Value As Integer)
            langID = Value
        End Set
    End Property

    Public Property userType() As String
        Get
            Return usrType
        End Get
        Set(ByVal Value As String)
            usrType = Value
        End Set
    End Property

    Public Property userGrade() As String
        Get
            Return usrGrade
        End Get
        Set(ByVal Value As String)
            usrGrade = Value
        End Set
    End Property
End Class

''' <summary>
''' Pairs a Boolean result with a message string; the parameterless constructor gives False and
''' Nothing.
''' </summary>
Public Class boolMessage
    Private bool As Boolean
    Private msg As String

    Public Sub New()
        bool = False
        msg = Nothing
    End Sub

    Public Sub New(ByVal bool_value As Boolean, ByVal msg_string As String)
        bool = bool_value
        msg = msg_string
    End Sub

    Public Property booleanValue() As Boolean
        Get
            Return bool
        End Get
        Set(ByVal Value As Boolean)
            bool = Value
        End Set
    End Property

    Public Property message() As String
        Get
            Return msg
        End Get
        Set(ByVal Value As String)
            msg = Value
        End Set
    End Property

End Class

''' <summary>
''' Pairs a string value with a message string.
''' </summary>
Public Class varMessage
    Private var As String
    Private msg As String

    Public Sub New()
        var = Nothing
        msg = Nothing
    End Sub

    Public Sub New(ByVal var_value As String, ByVal msg_val As String)
        var = var_value
        msg = msg_val
    End Sub

    Public Property varValue() As String
        Get
            Return var
        End Get
        Set(ByVal Value As String)
            var = Value
        End Set
    End Property

    Public Property message() As String
        Get
            Return msg
        End Get
        Set(ByVal Value As String)
            msg = Value
        End Set
    End Property
    ''' <summary>
    ''' Returns only the message, never varValue; message must be set first, since calling ToString
    ''' on Nothing throws a NullReferenceException.
    ''' </summary>
    Overrides Function ToString() As String
        Return message.ToString
    End Function
End Class

''' <summary>
''' Pairs an Integer value with a message; Nothing assigned to the Integer field below gives 0.
''' </summary>
Public Class intMessage
    Private int As Integer
    Private msg As String

    Public Sub New()
        int = Nothing
        msg = Nothing
    End Sub

    Public Sub New(ByVal int_value As Integer, ByVal msg_string As String)
        int = int_value
        msg = msg_string
    End Sub

    Public Property intValue() As Integer
        Get
            Return int
        End Get
        Set(ByVal Value As Integer)
            int = Value
        End Set
    End Property

    Public Property message() As String
        Get
            Return msg
        End Get
        Set(ByVal Value As String)
            msg = Value
        End Set
    End Property

    ''' <summary>
    ''' As in varMessage, only the message is returned, and it must not be Nothing.
    ''' </summary>
    Overrides Function ToString() As String
        Return message.ToString
    End Function

End Class

''' <summary>
''' Holds one member's ID, username, password, names, e-mail, job, category and language; the field
''' initializers and the parameterless constructor set the same values.
''' </summary>
Public Class member
    Private usrID As Integer = 0
    Private usernm As String = Nothing
    Private pw As String = Nothing
    Private firstNm As String = Nothing
    Private surnm As String = Nothing
    Private eml As String = Nothing
    Private job As Integer = 0
    Private usrCatID As Integer = 0
    Private lngID As Integer = 0

    Public Sub New()
        usrID = 0
        usernm = Nothing
        pw = Nothing
        firstNm = Nothing
        surnm = Nothing
        eml = Nothing
        job = 0
        usrCatID = 0
        lngID = 0
    End Sub

    ''' <summary>
    ''' Arguments run ID, username, password, first name, surname, e-mail, job, category, language,
    ''' and each is stored without checks.
    ''' </summary>
    Public Sub New(ByVal usr_ID As Integer, ByVal user_nm As String, ByVal pass_word As String, ByVal first_nm As String, ByVal sur_nm As String, ByVal e_mail As String, ByVal job_id As Integer, ByVal usrCat_id As Integer, ByVal lang_id As Integer)
        usrID = usr_ID
        usernm = user_nm
        pw = pass_word
        firstNm = first_nm
        surnm = sur_nm
        eml = e_mail
        job = job_id
        usrCatID = usrCat_id
        lngID = lang_id
    End Sub

    Public Property userID() As Integer
        Get
            Return usrID
        End Get
        Set(ByVal Value As Integer)
            usrID = Value
        End Set
    End Property

    Public Property username() As String
        Get
            Return usernm
        End Get
        Set(ByVal Value As String)
            usernm = Value
        End Set
    End Property

    Public Property password() As String
        Get
            Return pw
        End Get
        Set(ByVal Value As String)
            pw = Value
        End Set
    End Property

    Public Property firstName() As String
        Get
            Return firstNm
        End Get
        Set(ByVal Value As String)
            firstNm = Value
        End Set
    End Property

    Public Property surname() As String
        Get
            Return surnm
        End Get
        Set(ByVal Value As String)
            surnm = Value
        End Set
    End Property

    Public Property email() As String
        Get
            Return eml
        End Get
        Set(ByVal Value As String)
            eml = Value
        End Set
    End Property

    Public Property jobID() As Integer
        Get
            Return job
        End Get
        Set(ByVal Value As Integer)
            job = Value
        End Set
    End Property

    Public Property userCategoryID() As Integer
        Get
            Return usrCatID
        End Get
        Set(ByVal Value As Integer)
            usrCatID = Value
        End Set
    End Property

    Public Property languageID() As Integer
        Get
            Return lngID
        End Get
        Set(ByVal Value As Integer)
            lngID = Value
        End Set
    End Property

End Class

''' <summary>
''' Holds a device's integer unique ID alongside string device ID, cell number and SIM number.
''' </summary>
Public Class deviceDetail
    Private unID As Integer
    Private devID As String
    Private cell As String
    Private simNo As String

    Public Sub New()
        unID = 0
        devID = Nothing
        cell = Nothing
        simNo = Nothing
    End Sub

    Public Sub New(ByVal unique_ID As Integer, ByVal device_ID As String, ByVal cell_No As String, ByVal sim_no As String)
        unID = unique_ID
        devID = device_ID
        cell = cell_No
        simNo = sim_no
    End Sub

    Public Property uniqueID() As Integer
        Get
            Return unID
        End Get
        Set(ByVal Value As Integer)
            unID = Value
        End Set
    End Property

    Public Property deviceID() As String
        Get
            Return devID
        End Get
        Set(ByVal Value As String)
            devID = Value
        End Set
    End Property

    Public Property cellNumber() As String
        Get
            Return cell
        End Get
        Set(ByVal Value As String)
            cell = Value
        End Set
    End Property

    Public Property SIM() As String
        Get
            Return simNo
        End Get
        Set(ByVal Value As String)
            simNo = Value
        End Set
    End Property

End Class

''' <summary>
''' Holds one message between two users, with sender and recipient IDs and names, a parent message
''' ID, a send date, the text and a read marker.
''' </summary>
Public Class message
    Private msgID As Integer
    Private fromUser As Integer
    Private fromUserNm As String
    Private toUser As Integer
    Private toUserNm As String
    Private pntID As Integer
    Private sndDate As Date
    Private mess As String
    ''' <summary>
    ''' The read marker is an Integer rather than a Boolean, so any number can be stored; both
    ''' constructors default or copy it without checking.
    ''' </summary>
    Private read As Integer
    Public Sub New()
        msgID = 0
        fromUser = 0
        fromUserNm = Nothing
        toUserNm = Nothing
        toUser = 0
        pntID = 0
        ' Nothing assigned to a Date gives Date's default value.
        sndDate = Nothing
        mess = Nothing
        read = 0
    End Sub

    ''' <summary>
    ''' The parent ID comes before the send date here, while the properties declare them the other
    ''' way round.
    ''' </summary>
    Public Sub New(ByVal msg_ID As Integer, ByVal from_user As Integer, ByVal fromUser_name As String, ByVal to_user As Integer, ByVal toUser_name As String, ByVal parent_ID As Integer, ByVal send_date As Date, ByVal msg As String, ByVal rd As Integer)
        msgID = msg_ID
        fromUser = from_user
        fromUserNm = fromUser_name
        toUser = to_user
        toUserNm = toUser_name
        pntID = parent_ID
        sndDate = send_date
        mess = msg
        read = rd
    End Sub

    Public Property messageID() As Integer
        Get
            Return msgID
        End Get
        Set(ByVal Value As Integer)
            msgID = Value
        End Set
    End Property

    Public Property fromUserID() As Integer
        Get
            Return fromUser
        End Get
        Set(ByVal Value As Integer)
            fromUser = Value
        End Set
    End Property

    Public Property fromUserName() As String
        Get
            Return fromUserNm
        End Get
        Set(ByVal Value As String)
            fromUserNm = Value
        End Set
    End Property

    Public Property toUserID() As Integer
        Get
            Return toUser
        End Get
        Set(ByVal Value As Integer)
            toUser = Value
        End Set
    End Property

    Public Property toUserName() As String
        Get
            Return toUserNm
        End Get
        Set(ByVal Value As String)
            toUserNm = Value
        End Set
    End Property

    Public Property sendDate() As Date
        Get
            Return sndDate
        End Get
        Set(ByVal Value As Date)
            sndDate = Value
        End Set
    End Property

    Public Property parentID() As Integer
        Get
            Return pntID
        End Get
        Set(ByVal Value As Integer)
            pntID = Value
        End Set
    End Property

    Public Property message() As String
        Get
            Return mess
        End Get
        Set(ByVal Value As String)
            mess = Value
        End Set
    End Property

    Public Property readMessage() As Integer
        Get
            Return read
        End Get
        Set(ByVal Value As Integer)
            read = Value
        End Set
    End Property

End Class

''' <summary>
''' Describes one control on an activity screen: its activity and control IDs, name, type, value,
''' color, font and image, and its position and size, which are held as strings and never parsed.
''' </summary>
Public Class activityComponent
    Private actID As Integer
    Private contID As Integer
    Private contName As String
    Private contType As String
    Private contValue As String
    Private contColor As String
    ''' <summary>
    ''' Neither constructor sets the font, so it stays Nothing until controlFont is assigned.
    ''' </summary>
    Private contFont As String
    Private contImage As String
    Private defX As String
    Private defY As String
    Private wid As String
    Private hght As String

    Public Sub New()
        actID = 0
        contID = 0
        contName = Nothing
        contType = Nothing
        contValue = Nothing
        contColor = Nothing
        contImage = Nothing
        defX = Nothing
        defY = Nothing
        wid = Nothing
        hght = Nothing
    End Sub

    ''' <summary>
    ''' Takes no font argument; every other value is stored as given.
    ''' </summary>
    Public Sub New(ByVal activity_ID As Integer, ByVal cont_ID As Integer, ByVal cont_name As String, ByVal cont_type As String, ByVal cont_value As String, ByVal cont_color As String, ByVal cont_image As String, ByVal default_X As String, ByVal default_Y As String, ByVal widt As String, ByVal heigh As String)
        actID = activity_ID
        contID = cont_ID
        contName = cont_name
        contType = cont_type
        contValue = cont_value
        contColor = cont_color
        contImage = cont_image
        defX = default_X
        defY = default_Y
        wid = widt
        hght = heigh
    End Sub

    Public Property activityID() As Integer
        Get
            Return actID
        End Get
        Set(ByVal Value As Integer)
            actID = Value
        End Set
    End Property

    Public Property controlID() As Integer
        Get
            Return contID
        End Get
        Set(ByVal Value As Integer)
            contID = Value
        End Set
    End Property

    Public Property controlName() As String
        Get
            Return contName
        End Get
        Set(ByVal Value As String)
            contName = Value
        End Set
    End Property

    Public Property controlType() As String
        Get
            Return contType
        End Get
        Set(ByVal Value As String)
            contType = Value
        End Set
    End Property

    Public Property controlValue() As String
        Get
            Return contValue
        End Get
        Set(ByVal Value As String)
            contValue = Value
        End Set
    End Property

    Public Property controlColor() As String
        Get
            Return contColor
        End Get
        Set(ByVal Value As String)
            contColor = Value
        End Set
    End Property

    Public Property controlFont() As String
        Get
            Return contFont
        End Get
        Set(ByVal Value As String)
            contFont = Value
        End Set
    End Property

    Public Property controlImage() As String
        Get
            Return contImage
        End Get
        Set(ByVal Value As String)
            contImage = Value
        End Set
    End Property

    Public Property xLoc() As String
        Get
            Return defX
        End Get
        Set(ByVal Value As String)
            defX = Value
        End Set
    End Property

    Public Property yLoc() As String
        Get
            Return defY
        End Get
        Set(ByVal Value As String)
            defY = Value
        End Set
    End Property

    Public Property width() As String
        Get
            Return wid
        End Get
        Set(ByVal Value As String)
            wid = Value
        End Set
    End Property

    Public Property height() As String
        Get
            Return hght
        End Get
        Set(ByVal Value As String)
            hght = Value
        End Set
    End Property

End Class

''' <summary>
''' Holds a category name, its status and an array of string values.
''' </summary>
Public Class communication
    Private commCategory As String
    Private stat As String
    Private commValues As String()

    Public Sub New()
        commCategory = Nothing
        ' ReDim with upper bound 0 makes a one-element array holding Nothing, so values is not
        ' Nothing after this constructor and its Length is 1, not 0.
        ReDim commValues(0)
        commValues(0) = Nothing
        stat = Nothing
    End Sub

    Public Sub New(ByVal comm_Category As String, ByVal category_status As String, ByVal comm_Values As String())
        commCategory = comm_Category
        ' Keeps the caller's array, so later changes to that array show up through values.
        commValues = comm_Values
        stat = category_status
    End Sub

    Public Property category() As String
        Get
            Return commCategory
        End Get
        Set(ByVal Value As String)
            commCategory = Value
        End Set
    End Property

    Public Property status() As String
        Get
            Return stat
        End Get
        Set(ByVal Value As String)
            stat = Value
        End Set
    End Property

    Public Property values() As String()
        Get
            Return commValues
        End Get
        Set(ByVal Value As String())
            commValues = Value
        End Set
    End Property

End Class
''' <summary>
''' Holds an area's string ID and name.
''' </summary>
Public Class Area
    Private arID As String
    Private arName As String
#Region "area"

    Public Property areaID() As String
        Get
            Return arID
        End Get
        Set(ByVal Value As String)
            arID = Value
        End Set
    End Property
    Public Property areaName() As String
        Get
            Return arName
        End Get
        Set(ByVal Value As String)
            arName = Value
        End Set
    End Property
    Public Sub New()
        arID = Nothing
        arName = Nothing
    End Sub
    Public Sub New(ByVal area_ID As String, ByVal area_Name As String)
        arID = area_ID
        arName = area_Name
    End Sub
#End Region
End Class
''' <summary>
''' Module fields are shared by every request in the application domain, except loggingToDB, which
''' each thread holds separately.
''' </summary>
Public Module errorHandler


    ''' <summary>
    ''' CodeBase is a file URI, read as a local path. Removing every "bin" folder from it puts the
    ''' log in the site root, e.g. "file:///srv/site/bin/mobileEngine.dll" gives "/srv/site/errorLog.xml".
    ''' </summary>
    Public errorFile As String = Path.Combine(Replace(Path.GetDirectoryName(New Uri(System.Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase).LocalPath), Path.DirectorySeparatorChar & "bin", Nothing), "errorLog.xml")
    ''' <summary>
    ''' Built the same way as errorFile, so it also points into the site root, named logger.txt.
    ''' </summary>
    Public logger As String = Path.Combine(Replace(Path.GetDirectoryName(New Uri(System.Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase).LocalPath), Path.DirectorySeparatorChar & "bin", Nothing), "logger.txt")

    ''' <summary>
    ''' Each thread sees its own copy, starting False, so one request's insert in progress never
    ''' sends another thread's errors straight to the file.
    ''' </summary>
    <ThreadStatic()> Private loggingToDB As Boolean
    ''' <summary>
    ''' Held by writeErrorToFile, so rows of concurrent requests reach the XML log one at a time.
    ''' </summary>
    Private errorFileLock As New Object

    ''' <summary>
    ''' errID is stored with the row, and errorParams, when given, is appended to the message after
    ''' ". ".
    ''' </summary>
    Public Sub logServerError(ByVal err As Exception, ByVal errID As Integer, Optional ByVal errorParams As String = Nothing)

        ' This branch runs only when logServerError is re-entered through ExecuteSP while the
        ' database insert below is in progress. Writing straight to the XML file here stops the
        ' call from reaching ExecuteSP again and looping without end. The database error is then
        ' thrown back, so the outer call also writes the error it was logging.
        If loggingToDB Then
            ' The file must exist before writeErrorToFile reads it; createErrorLogFile seeds it
            ' with the errors element whose children name the columns.
            If Not File.Exists(errorFile) Then
                createErrorLogFile()
            End If
            Call writeErrorToFile(err, errID)
            ' Rethrowing with Throw err restarts the exception's stack trace at this line; the
            ' file row already holds the trace it had.
            Throw err
        End If
        Try
            Dim errMessage As String = err.Message
            Dim inner As String = " "
            Dim stack As String = " "
            ' An empty errorParams is skipped, as VB treats it as equal to Nothing; e.g. "Timeout"
            ' with "; Stored proc:x" becomes "Timeout. ; Stored proc:x".
            If errorParams <> Nothing Then
                errMessage = errMessage + ". " & errorParams
            End If
            If Not IsNothing(err.StackTrace) Then
                stack = err.StackTrace.ToString()
            End If
            If Not IsNothing(err.InnerException) Then
                ' Only the first inner exception's message is kept, not anything nested below it.
                inner = err.InnerException.Message.ToString
            End If
            'create params
            Dim o As New mobileEngine.mobile
            ' VB array bounds are inclusive, so paramForSP(4) has five slots, 0 through 4.
            Dim paramForSP(4) As SqlClient.SqlParameter
            ' Arguments are name, type, size, direction, nullable flag, precision 10, scale 0, no
            ' source column, current row version, then the value.
            paramForSP(0) = New SqlClient.SqlParameter("errID", SqlDbType.Int, 5, ParameterDirection.Input, False, 10, 0, Nothing, DataRowVersion.Current, errID)
            ' A size of -1 on VarChar means varchar(max), so the message, inner message and stack
            ' trace are sent whole.
            paramForSP(1) = New SqlClient.SqlParameter("errMessage", SqlDbType.VarChar, -1, ParameterDirection.Input, False, 10, 0, Nothing, DataRowVersion.Current, errMessage)
            paramForSP(2) = New SqlClient.SqlParameter("errInnerException", SqlDbType.VarChar, -1, ParameterDirection.Input, False, 10, 0, Nothing, DataRowVersion.Current, inner)
            paramForSP(3) = New SqlClient.SqlParameter("errStackTrace", SqlDbType.VarChar, -1, ParameterDirection.Input, False, 10, 0, Nothing, DataRowVersion.Current, stack)
            ' This path always sends 0 for errCommsServer.
            paramForSP(4) = New SqlClient.SqlParameter("errCommsServer", SqlDbType.Int, 5, ParameterDirection.Input, False, 10, 0, Nothing, DataRowVersion.Current, 0)
            'execute SP
            loggingToDB = True
            ' The flag is raised just before this Try and lowered in its Finally, so the next
            ' error on this thread tries the database again even after a failure. A failed insert
            ' reaches the file through the guarded branch above, carrying the database exception
            ' and code 9402, and comes back out of ExecuteSP to the Catch below.
            Try
                ' Reading the connection string from the application settings, not through
                ' settings.getSettings, keeps a config.ini failure from calling back into
                ' logServerError.
                o.ExecuteSP("mb_logError", paramForSP, System.Configuration.ConfigurationManager.AppSettings("mainDBConnString").ToString())
            Finally
                loggingToDB = False
            End Try
        Catch ex As Exception
            ' Reached when building the parameters, reading the app setting or the insert fails;
            ' a missing mainDBConnString fails at ToString. The file row records the error being
            ' logged under its errID.
            If Not File.Exists(errorFile) Then
                createErrorLogFile()
            End If
            Call writeErrorToFile(err, errID)
        End Try

    End Sub

    ''' <summary>
    ''' Writes a device-reported error through Enterprise Library, and unlike logServerError it has
    ''' no file fallback: any failure goes back to the caller.
    ''' </summary>
    Public Sub logDeviceError(ByVal deviceID As String, ByVal userID As String, ByVal errMessage As String, ByVal inner As String, ByVal stack As String, ByVal errID As Integer)
        Dim dB As Microsoft.Practices.EnterpriseLibrary.Data.Database = Nothing
        Dim cmd As Common.DbCommand = Nothing
        Try
            ' CreateDatabase with no name uses the default database named in configuration.
            dB = Microsoft.Practices.EnterpriseLibrary.Data.DatabaseFactory.CreateDatabase()

            cmd = dB.GetStoredProcCommand("mb_LogDeviceError")
            dB.AddInParameter(cmd, "deviceID", DbType.String, deviceID)
            dB.AddInParameter(cmd, "userID", DbType.String, userID)
            dB.AddInParameter(cmd, "errMessage", DbType.String, errMessage)
            dB.AddInParameter(cmd, "inner", DbType.String, inner)
            dB.AddInParameter(cmd, "stack", DbType.String, stack)
            dB.AddInParameter(cmd, "errID", DbType.Int32, errID)
            dB.ExecuteNonQuery(cmd)
        Catch exp As Exception
            ' The caller sees the failure; Throw exp restarts its stack trace here.
            Throw exp
        Finally
            ' Checked for Nothing because CreateDatabase or GetStoredProcCommand can fail before
            ' cmd is set; otherwise the command is disposed whether or not the insert ran.
            If Not IsNothing(cmd) Then
                cmd.Dispose()
                cmd = Nothing
            End If
            If Not IsNothing(dB) Then
                dB = Nothing
            End If
        End Try
    End Sub


    ''' <summary>
    ''' Writes a device error straight into mb_ErrorLog with inline SQL, using the connection string
    ''' from config.ini, and on failure writes the failure itself to the XML file.
    ''' </summary>
    Public Sub logDeviceError_Old(ByVal mobileDeviceID As String, ByVal userID As String, ByVal errMessage As String, ByVal inner As String, ByVal stack As String, ByVal errID As Integer)
        Dim conn As SqlClient.SQLConnection = Nothing
        Try
            ' getSettings returns Nothing for a missing key after logging it with code 3; a
            ' connection without a string then fails at Open and lands in the Catch.
            conn = New SqlClient.SQLConnection(settings.getSettings("mainDBConnString"))
            conn.Open()


            Dim uqry As String = Nothing
            ' Nothing counts as empty here as well, and in that case the inner exception column is
            ' left out of the insert entirely.
            If inner <> "" Then
                uqry = "INSERT INTO mb_ErrorLog (errID, errMessage, errInnerException, errStackTrace, errDate, userID, mobileID) VALUES (@errID, @errMessage, @errInner, @errStack, GetDate(), @userID, @mobileID)"
            Else
                uqry = "INSERT INTO mb_ErrorLog (errID, errMessage, errStackTrace, errDate, userID, mobileID) VALUES (@errID, @errMessage, @errStack, getDate(), @userID, @mobileID)"
            End If
            Dim cmd As New SqlClient.SQLCommand(uqry, conn)
            cmd.Parameters.AddWithValue("@errID", errID)
            ' Right keeps the last 250 characters, so a 300-character message keeps characters 51
            ' through 300 and loses its start.
            cmd.Parameters.AddWithValue("@errMessage", Right(errMessage, 250))
            If inner <> "" Then
                cmd.Parameters.AddWithValue("@errInner", Right(inner, 250))
            End If
            cmd.Parameters.AddWithValue("@errStack", Right(stack, 250))
            cmd.Parameters.AddWithValue("@userID", userID)
            cmd.Parameters.AddWithValue("@mobileID", mobileDeviceID)
            cmd.ExecuteNonQuery()
            ' On success the command and connection are disposed here; on failure only the
            ' connection is disposed, in the Catch.
            cmd.Dispose()

            conn.Dispose()
        Catch ex As Exception
            If Not conn Is Nothing Then conn.Dispose()
            If Not File.Exists(errorFile) Then
                createErrorLogFile()
            End If

            ' userID and mobileDeviceID must be numeric strings; a value such as "abc" makes CType
            ' throw inside the Catch, so that exception reaches the caller and no file row is
            ' written.
            Call writeErrorToFile(ex, CType(errID, String), CType(userID, Integer), CType(mobileDeviceID, Integer))
        End Try
    End Sub

    ''' <summary>
    ''' Reads the whole XML log into a DataSet, appends one row and writes the whole file back, so
    ''' each call costs time in proportion to the file's size. The lock covers the full read and
    ''' write, since two writers reading the same old file would each write it back and the later
    ''' one would drop the earlier row.
    ''' </summary>
    Private Sub writeErrorToFile(ByVal err As Exception, ByVal errCode As String, Optional ByVal userID As Integer = 0, Optional ByVal mobileDeviceID As Integer = 0)
        ' Entered before the Try so the Finally only exits a lock that was taken, and the lock is
        ' released even when reading or writing fails.
        System.Threading.Monitor.Enter(errorFileLock)
        Try
            Dim errData As New DataSet()
            Dim currError As System.IO.StringWriter
            ' Throws if the file can't be read; the Catch below sends that to the text log.
            Dim errFile As DataSet = FillDataSet(errorFile)

            ' The column names must match the child elements createErrorLogFile writes;
            ' Tables("errors") gives Nothing for a file without that table, and NewRow then throws
            ' into the Catch.
            Dim row As DataRow = errFile.Tables("errors").NewRow
            row("errorMsg") = err.Message
            row("errorStack") = err.StackTrace
            ' Now is the server's local time.
            row("errorTime") = Now
            ' errCode is a String, so Integer codes passed from logServerError are converted
            ' implicitly under Option Strict Off.
            row("errorCode") = errCode
            If Not err.InnerException Is Nothing Then
                row("errorInner") = err.InnerException
            End If
            row("userID") = userID
            row("mobileDeviceID") = mobileDeviceID
            errFile.Tables("errors").Rows.Add(row)
            ' WriteSchema stores the table schema in the file, so the next ReadXml gets the same
            ' columns instead of inferring them again.
            errFile.WriteXml(errorFile, XmlWriteMode.WriteSchema)
        Catch ex As Exception
            ' A failure here is only written to settings.logFile, the text file beside the
            ' assembly; the error being logged is not stored anywhere else.
            textFiles.SaveTextToFile("WriteErrorToFile: " & ex.Message, settings.logFile, True, "")
        Finally
            System.Threading.Monitor.Exit(errorFileLock)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a fresh log with the shape DataSet.ReadXml needs: a database root holding one errors
    ''' element with seven empty children, from which a table named errors with those seven columns
    ''' is inferred.
    ''' </summary>
    Private Sub createErrorLogFile()
        Try
            ' Opening with append False creates the file or cuts an existing one to empty before
            ' the XML is written over it.
            Dim writer As New System.IO.StreamWriter(errorFile, False)
            writer.Write("")
            writer.Close()
            Dim xmlWrite As New System.Xml.XmlTextWriter(errorFile, System.Text.Encoding.UTF8)
            xmlWrite.Formatting = System.Xml.Formatting.Indented
            ' WriteStartDocument(False) writes the XML declaration with standalone="no".
            xmlWrite.WriteStartDocument(False)
            xmlWrite.WriteComment("The error log file for the Windows mobile application")
            ' Write Start Root Element
            xmlWrite.WriteStartElement("database")
            ' The element names here become the table and column names that writeErrorToFile looks
            ' up by text, so renaming one means renaming it there too.
            xmlWrite.WriteStartElement("errors")
            xmlWrite.WriteStartElement("errorMsg")
            xmlWrite.WriteEndElement()
            xmlWrite.WriteStartElement("errorStack")
            xmlWrite.WriteEndElement()
            xmlWrite.WriteStartElement("errorTime")
            xmlWrite.WriteEndElement()
            xmlWrite.WriteStartElement("errorCode")
            xmlWrite.WriteEndElement()
            xmlWrite.WriteStartElement("errorInner")
            xmlWrite.WriteEndElement()
            xmlWrite.WriteStartElement("userID")
            xmlWrite.WriteEndElement()
            xmlWrite.WriteStartElement("mobileDeviceID")
            xmlWrite.WriteEndElement()
            ' These two calls close errors and then the database root.
            xmlWrite.WriteEndElement()
            xmlWrite.WriteEndElement()
            xmlWrite.Flush()
            xmlWrite.Close()
        Catch ex As Exception
            ' A failure only reaches the text log; the following writeErrorToFile then fails to
            ' read the file and logs its own line there.
            textFiles.SaveTextToFile("creatErrorLogFile: " & ex.Message, settings.logFile, True, "")
        End Try
    End Sub

    ''' <summary>
    ''' Constraints are off while reading so the data loads without checks; turning them back on in
    ''' the Finally checks every row and throws ConstraintException if any breaks the inferred
    ''' constraints.
    ''' </summary>
    Private Function FillDataSet(ByVal XMLfile As String) As DataSet
        Dim tempDataSet As New DataSet()
        tempDataSet.EnforceConstraints = False
        Try
            tempDataSet.ReadXml(XMLfile)
        Catch err As Exception
            ' Any read failure is passed to the caller, where writeErrorToFile catches it.
            Throw err
        Finally
            tempDataSet.EnforceConstraints = True
        End Try
        Return tempDataSet
    End Function

End Module
''' <summary>
''' Holds one response's ID, address and site information, control and call-me messages, client
''' code, device ID, and start and end times.
''' </summary>
Public Class responseInfo
    Private respID As Integer
    Private address As String
    Private siteInfo As String
    Private controlMsg As String
    Private callMe As String
    Private startTm As Date
    Private endTm As Date
    Private clientCod As String
    Private devID As String

    Public Sub New()
        respID = 0
        address = Nothing
        siteInfo = Nothing
        controlMsg = Nothing
        callMe = Nothing
        ' The start time is when the object is built, in both constructors; endTm gets Date's
        ' default value and devID defaults to "0".
        startTm = Now
        endTm = Nothing
        clientCod = Nothing
        devID = "0"

    End Sub

    Public Sub New(ByVal responseID As Integer, ByVal addressInfo As String, ByVal site_info As String, ByVal control_msg As String, ByVal callMeNumber As String, ByVal clientCode As String, ByVal device_ID As String)
        respID = responseID
        address = addressInfo
        siteInfo = site_info
        controlMsg = control_msg
        callMe = callMeNumber
        startTm = Now
        endTm = Nothing
        clientCod = clientCode
        devID = device_ID
    End Sub

    Public Property responseID() As Integer
        Get
            Return respID
        End Get
        Set(ByVal Value As Integer)
            respID = Value
        End Set
    End Property

    Public Property addressInfo() As String
        Get
            Return address
        End Get
        Set(ByVal Value As String)
            address = Value
        End Set
    End Property

    Public Property siteInformation() As String
        Get
            Return siteInfo
        End Get
        Set(ByVal Value As String)
            siteInfo = Value
        End Set
    End Property

    Public Property controlMessage() As String
        Get
            Return controlMsg
        End Get
        Set(ByVal Value As String)
            controlMsg = Value
        End Set
    End Property


    Public Property callMeMessage() As String
        Get
            Return callMe
        End Get
        Set(ByVal Value As String)
            callMe = Value
        End Set
    End Property

    Public Property startTime() As Date
        Get
            Return startTm
        End Get
        Set(ByVal Value As Date)
            startTm = Value
        End Set
    End Property

    Public Property endTime() As Date
        Get
            Return endTm
        End Get
        Set(ByVal Value As Date)
            endTm = Value
        End Set
    End Property

    Public Property clientCode() As String
        Get
            Return clientCod
        End Get
        Set(ByVal Value As String)
            clientCod = Value
        End Set
    End Property
    Public Property deviceID() As String
        Get
            Return devID
        End Get
        Set(ByVal Value As String)
            devID = Value
        End Set
    End Property
End Class
''' <summary>
''' A module with no access modifier is Friend, so settingsFile, logFile and getSettings are
''' reachable only inside this assembly.
''' </summary>
Module settings
    ''' <summary>
    ''' Unlike the errorHandler paths, "bin" is kept, so config.ini and logTest.txt sit in the
    ''' assembly's own folder, e.g. "/srv/site/bin/config.ini".
    ''' </summary>
    Public settingsFile As String = Path.Combine(Path.GetDirectoryName(New Uri(System.Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase).LocalPath), "config.ini")
    ''' <summary>
    ''' The text log that writeErrorToFile and createErrorLogFile use for their own failures.
    ''' </summary>
    Public logFile As String = Path.Combine(Path.GetDirectoryName(New Uri(System.Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase).LocalPath), "logTest.txt")
    ''' <summary>
    ''' Unlike errorHandler's copy, this returns Nothing on any failure instead of throwing;
    ''' getSettings then throws at respFile.GetXml and logs that with code 3.
    ''' </summary>
    Private Function FillDataSet(ByVal XMLfile As String) As DataSet
        Try
            Dim tempDataSet As New DataSet()
            tempDataSet.EnforceConstraints = False
            Try
                tempDataSet.ReadXml(XMLfile)
            Catch err As Exception
                Throw err
            Finally
                tempDataSet.EnforceConstraints = True
            End Try
            Return tempDataSet
        Catch ex As Exception
            Return Nothing
        End Try
    End Function

    Public Function getSettings(ByVal category As String) As String
        Try
            Dim currResponse As System.IO.StringWriter
            Dim rslt As String
            Dim currResponses As New DataSet()
            Dim respFile As DataSet = FillDataSet(settingsFile)
            rslt = respFile.GetXml()
            ' Searches the first table for rows whose keyName equals category, so the file's first
            ' table must have keyName and keyValue columns; e.g. "mainDBConnString" gives the
            ' filter keyName='mainDBConnString'.
            Dim dRows() As DataRow = respFile.Tables(0).Select("keyName='" & category & "'")
            If dRows.Length > 0 Then
                ' When several rows share the key, the first one in file order wins.
                Return dRows(0)("keyValue").ToString
            Else
                ' Thrown only to reach the Catch below, so a missing key is logged and the caller
                ' still gets Nothing.
                Throw New Exception("mobileEngine. config file=" & settingsFile & ": " & category & " key name does not exist in settings file")
            End If
        Catch ex As Exception
            ' logServerError takes its connection string from the application settings, not from
            ' this function, so logging here never calls getSettings again.
            errorHandler.logServerError(ex, 3)
            ' Callers must handle Nothing for a missing key, an unreadable file or any other
            ' failure.
            Return Nothing
        End Try
    End Function

End Module
