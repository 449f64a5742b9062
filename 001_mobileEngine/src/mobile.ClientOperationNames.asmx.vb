Imports System.Web.Services

''' <summary>
''' Operations under the names that the clients call, each handing on to the function that does
''' the work, which keeps its own operation name too.
''' </summary>
Partial Public Class mobile
    Inherits System.Web.Services.WebService

    ''' <summary>
    ''' login and login_new pass their three arguments unchanged to login_new_1, so both operation
    ''' names give the same loginItem for the same input.
    ''' </summary>
    <WebMethod()> _
    Public Function login(ByVal username As String, ByVal password As String, ByVal mobileDeviceID As String) As loginItem
        Return login_new_1(username, password, mobileDeviceID)
    End Function

    <WebMethod()> _
    Public Function login_new(ByVal username As String, ByVal password As String, ByVal mobileDeviceID As String) As loginItem
        Return login_new_1(username, password, mobileDeviceID)
    End Function

    <WebMethod()> _
    Public Function retrieveIntMsgValues(ByVal functionName As String, ByVal str() As String) As intMessage()
        ' The function name and string array are handed on as they are, so retrieveIntMsgs alone
        ' decides which list comes back.
        Return retrieveIntMsgs(functionName, str)
    End Function

    <WebMethod()> _
    Public Function queueMail(ByVal templateID As Integer, ByVal deviceID As String, ByVal notes As String, ByVal attach As String, ByVal userID As String, ByVal extension As String, ByVal special As String) As intMessage
        ' The seven arguments reach queueEmail in the same order, and its intMessage is returned
        ' without change.
        Return queueEmail(templateID, deviceID, notes, attach, userID, extension, special)
    End Function

    <WebMethod()> _
    Public Function logSimpleResponseCallPassword(ByVal clientCode As Integer, ByVal OBNumber As String, ByVal deviceID As String, ByVal alarmType As String, _
                                                  ByVal client As String, ByVal address As String, ByVal siteInfo As String, _
                                                  ByVal barcode As String, ByVal latitude As String, ByVal longitude As String, _
                                                  ByVal password As String, ByVal passwordOptions() As String, _
                                                  ByVal keyHolders() As String, ByVal showpassword As String) As boolMessage
        ' This is the name the clients call, and logSimpleResponseCall_Password receives every
        ' argument in the same order, including both arrays.
        Return logSimpleResponseCall_Password(clientCode, OBNumber, deviceID, alarmType, client, address, siteInfo, barcode, latitude, longitude, password, passwordOptions, keyHolders, showpassword)
    End Function

    <WebMethod()> _
    Public Function retrieveMasterController(ByVal userType As String, ByVal userGrade As String, ByVal mobileDeviceID As Integer) As Byte()
        Return getMasterControllerFile(userType, userGrade, mobileDeviceID)
    End Function

    <WebMethod()> _
    Public Function recordError(ByVal mobileDeviceID As String, ByVal userID As String, ByVal errMessage As String, ByVal stack As String, ByVal inner As String, ByVal errCode As Integer) As Boolean
        ' The order changes here: this operation takes stack before inner, but logMobileError
        ' receives inner before stack.
        Return logMobileError(mobileDeviceID, userID, errMessage, inner, stack, errCode)
    End Function

    <WebMethod()> _
    Public Function getAreas(ByVal areaType As String, ByVal areaID As String, ByVal parentID As String, ByVal deviceID As String) As Area()
        ' The order changes here too: getArea takes areaID and parentID first, then areaType, then
        ' deviceID.
        Return getArea(areaID, parentID, areaType, deviceID)
    End Function

    <WebMethod()> _
    Public Function getFindUProfileInfo(ByVal responseID As Integer) As String()
        Return getUserProfileInfo(responseID)
    End Function

    'Takes a user ID and answers like getNoLoginAttempts, so a client can try the service
    <WebMethod()> _
    Public Function testService(ByVal userID As String) As Integer
        Return getNoLoginAttempts(userID)
    End Function

    'True when the service can open a connection to its database
    <WebMethod()> _
    Public Function createConnection() As Boolean
        Try
            ' A missing connection string makes ToString fail before Open is reached, and the
            ' Catch below also handles that error. Using disposes the connection as soon as Open
            ' succeeds, so it is never used for a query.
            Using conn As New SqlClient.SqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
                conn.Open()
            End Using
            Return True
        Catch ex As Exception
            ' Any failure is logged under code 9500, and the caller sees only False, never the
            ' exception text.
            errorHandler.logServerError(ex, 9500)
            Return False
        End Try
    End Function

End Class
