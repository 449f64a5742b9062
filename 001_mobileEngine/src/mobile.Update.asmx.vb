Imports System.Data.Sql
Imports System.Web.Services
Imports System.Data.SqlClient
Imports System.Configuration
Imports System.Web.Services.Protocols
Imports System.Web.HttpContext
Imports System.Math
Imports System.Security.Cryptography

Partial Public Class mobile
    Inherits System.Web.Services.WebService

#Region "GET UPDATE"
    ''' <summary>
    ''' Collects every pending event for one client, in a fixed order, and returns the events as a
    ''' single array of communication items. The order is responses, FindU responses, device
    ''' exceptions, logins, logouts, messages, breaks, overdue breaks, call-me requests, heartbeats,
    ''' offline heartbeats, vehicle reports and device IP addresses. Each section reads its
    ''' unreported rows on conn1 and appends one item per handled row. It then flags each row on the
    ''' second connection so that the next call does not return it again. A failing section adds an
    ''' "error" item and sets err, and the later sections still run.
    ''' </summary>
    <WebMethod()>
    Public Function getUpdate(ByVal clientID As Integer, ByRef err As String) As communication()
        ' The array starts as Nothing and only grows when an item is appended. If no section finds
        ' a row and nothing fails, the method returns Nothing rather than an empty array, so
        ' callers must handle a null result.
        Dim retComm As communication() = Nothing
        ' Holds the count of items appended so far, which is also the index of the next free slot.
        ' For example, after three items it is 3, and the next ReDim Preserve retComm(3) gives the
        ' array a length of four.
        Dim commArrayIndex As Integer = 0
        Try
            ' Both connections use the same connection string. If the "mainDBConnString" entry is
            ' absent, the indexer returns Nothing and ToString throws here. The outermost catch
            ' then logs the exception, and the method returns whatever retComm holds at that
            ' point.
            Dim conn1 As New SqlConnection(ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            ' conn1 carries each section's open data reader. A connection with an open reader
            ' cannot run another command, so every done-flag UPDATE goes through conn2 while the
            ' read loop is still running.
            Dim conn2 As New SqlConnection(ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            Try
                ' If either Open fails, control skips all sections and goes to the catch at the
                ' end of this block. That catch appends a single error item.
                conn1.Open()
                conn2.Open()
                'GetResponses
                Dim sqlGetResponses As String = "SELECT * FROM mb_Responses with(NOLOCK) WHERE ((status='en route') OR (status='declined') OR (status='On client premises') OR (status='closed') OR (status='transmitted') OR (status='received') OR (status='cancelled') OR (status='incident')) AND (done=0) AND (clientCode=" & clientID & ")"
                ' The response query takes mb_Responses rows for this client that are still
                ' unreported (done=0) and in one of eight listed statuses. clientID is an Integer,
                ' so the concatenated text is always a plain number.
                Dim sqlCommGetResponses As New SqlCommand(sqlGetResponses, conn1)
                Dim readerGetResponses As SqlDataReader
                Try
                    ' The reader streams rows from conn1 and keeps that connection busy until the
                    ' Finally block below closes it.
                    readerGetResponses = sqlCommGetResponses.ExecuteReader()
                    ' When the query returns no rows, the loop is skipped and nothing is appended
                    ' for this section.
                    If readerGetResponses.HasRows Then
                        While readerGetResponses.Read
                            ' Every case fills the same eleven-slot layout. Slot 0 is responseID,
                            ' 1 listenerID, 2 deviceID, 3 userID, 4 alarmType, 5 areaCode, 6 a
                            ' time chosen per status, 7 latitude, 8 longitude, 9 barcode and 10
                            ' report. Slots a status does not use stay Nothing.
                            Select Case readerGetResponses("status")
                                ' A database status of "en route" is sent to the caller as
                                ' "accepted", with startTime as the event time and no coordinates
                                ' or report.
                                Case "en route"
                                    Dim ss(10) As String
                                    ss(0) = assignValue(readerGetResponses, "responseID")
                                    ss(1) = assignValue(readerGetResponses, "listenerID")
                                    ss(2) = assignValue(readerGetResponses, "deviceID")
                                    ss(3) = assignValue(readerGetResponses, "userID")
                                    ss(4) = assignValue(readerGetResponses, "alarmType")
                                    ss(5) = assignValue(readerGetResponses, "areaCode")
                                    ' The time column is formatted only when it is not DBNull. If
                                    ' it is DBNull, slot 6 keeps its default of Nothing instead of
                                    ' passing a null into formatDate.
                                    If Not IsDBNull(readerGetResponses("startTime")) Then
                                        ss(6) = formatDate(readerGetResponses("startTime"))
                                    End If
                                    ss(7) = Nothing
                                    ss(8) = Nothing
                                    ss(9) = assignValue(readerGetResponses, "barcode")
                                    ss(10) = Nothing
                                    ' ReDim Preserve grows the array by exactly one element and
                                    ' keeps the existing items. The new item is then written at
                                    ' commArrayIndex, and the index is advanced to keep it equal
                                    ' to the item count.
                                    ReDim Preserve retComm(commArrayIndex)
                                    retComm(commArrayIndex) = New communication("response", "accepted", ss)
                                    commArrayIndex += 1
                                ' A declined response keeps the "declined" name and uses startTime
                                ' like "en route". It also sends the report column in slot 10.
                                Case "declined"
                                    Dim ss(10) As String
                                    ss(0) = assignValue(readerGetResponses, "responseID")
                                    ss(1) = assignValue(readerGetResponses, "listenerID")
                                    ss(2) = assignValue(readerGetResponses, "deviceID")
                                    ss(3) = assignValue(readerGetResponses, "userID")
                                    ss(4) = assignValue(readerGetResponses, "alarmType")
                                    ss(5) = assignValue(readerGetResponses, "areaCode")
                                    If Not IsDBNull(readerGetResponses("startTime")) Then
                                        ss(6) = formatDate(readerGetResponses("startTime"))
                                    End If
                                    ss(7) = Nothing
                                    ss(8) = Nothing
                                    ss(9) = assignValue(readerGetResponses, "barcode")
                                    ss(10) = assignValue(readerGetResponses, "report")
                                    ReDim Preserve retComm(commArrayIndex)
                                    retComm(commArrayIndex) = New communication("response", "declined", ss)
                                    commArrayIndex += 1
                                ' "On client premises" is reported as "arrived". Slot 6 carries
                                ' arriveTime, and slots 7 and 8 carry the arrival coordinates.
                                Case "On client premises"
                                    Dim ss(10) As String
                                    ss(0) = assignValue(readerGetResponses, "responseID")
                                    ss(1) = assignValue(readerGetResponses, "listenerID")
                                    ss(2) = assignValue(readerGetResponses, "deviceID")
                                    ss(3) = assignValue(readerGetResponses, "userID")
                                    ss(4) = assignValue(readerGetResponses, "alarmType")
                                    ss(5) = assignValue(readerGetResponses, "areaCode")
                                    If Not IsDBNull(readerGetResponses("arriveTime")) Then
                                        ss(6) = formatDate(readerGetResponses("arriveTime"))
                                    End If
                                    ss(7) = assignValue(readerGetResponses, "arriveLat")
                                    ss(8) = assignValue(readerGetResponses, "arriveLong")
                                    ss(9) = assignValue(readerGetResponses, "barcode")
                                    ss(10) = Nothing
                                    ReDim Preserve retComm(commArrayIndex)
                                    retComm(commArrayIndex) = New communication("response", "arrived", ss)
                                    commArrayIndex += 1
                                ' Closed responses use endTime in slot 6 and still send the
                                ' arrival coordinates in slots 7 and 8. They also carry the report
                                ' text in slot 10.
                                Case "closed"
                                    Dim ss(10) As String
                                    ss(0) = assignValue(readerGetResponses, "responseID")
                                    ss(1) = assignValue(readerGetResponses, "listenerID")
                                    ss(2) = assignValue(readerGetResponses, "deviceID")
                                    ss(3) = assignValue(readerGetResponses, "userID")
                                    ss(4) = assignValue(readerGetResponses, "alarmType")
                                    ss(5) = assignValue(readerGetResponses, "areaCode")
                                    If Not IsDBNull(readerGetResponses("endTime")) Then
                                        ss(6) = formatDate(readerGetResponses("endTime"))
                                    End If
                                    ss(7) = assignValue(readerGetResponses, "arriveLat")
                                    ss(8) = assignValue(readerGetResponses, "arriveLong")
                                    ss(9) = assignValue(readerGetResponses, "barcode")
                                    ss(10) = assignValue(readerGetResponses, "report")
                                    ReDim Preserve retComm(commArrayIndex)
                                    retComm(commArrayIndex) = New communication("response", "closed", ss)
                                    commArrayIndex += 1
                                ' Incidents are built exactly like closed responses: endTime,
                                ' arrival coordinates, barcode and report. The only difference is
                                ' the "incident" type name.
                                Case "incident"
                                    Dim ss(10) As String
                                    ss(0) = assignValue(readerGetResponses, "responseID")
                                    ss(1) = assignValue(readerGetResponses, "listenerID")
                                    ss(2) = assignValue(readerGetResponses, "deviceID")
                                    ss(3) = assignValue(readerGetResponses, "userID")
                                    ss(4) = assignValue(readerGetResponses, "alarmType")
                                    ss(5) = assignValue(readerGetResponses, "areaCode")
                                    If Not IsDBNull(readerGetResponses("endTime")) Then
                                        ss(6) = formatDate(readerGetResponses("endTime"))
                                    End If
                                    ss(7) = assignValue(readerGetResponses, "arriveLat")
                                    ss(8) = assignValue(readerGetResponses, "arriveLong")
                                    ss(9) = assignValue(readerGetResponses, "barcode")
                                    ss(10) = assignValue(readerGetResponses, "report")
                                    ReDim Preserve retComm(commArrayIndex)
                                    retComm(commArrayIndex) = New communication("response", "incident", ss)
                                    commArrayIndex += 1
                                ' Transmitted responses use transmitTime and send only the
                                ' identifying fields and the barcode.
                                Case "transmitted"
                                    Dim ss(10) As String
                                    ss(0) = assignValue(readerGetResponses, "responseID")
                                    ss(1) = assignValue(readerGetResponses, "listenerID")
                                    ss(2) = assignValue(readerGetResponses, "deviceID")
                                    ss(3) = assignValue(readerGetResponses, "userID")
                                    ss(4) = assignValue(readerGetResponses, "alarmType")
                                    ss(5) = assignValue(readerGetResponses, "areaCode")
                                    If Not IsDBNull(readerGetResponses("transmitTime")) Then
                                        ss(6) = formatDate(readerGetResponses("transmitTime"))
                                    End If
                                    ss(7) = Nothing
                                    ss(8) = Nothing
                                    ss(9) = assignValue(readerGetResponses, "barcode")
                                    ss(10) = Nothing
                                    ReDim Preserve retComm(commArrayIndex)
                                    retComm(commArrayIndex) = New communication("response", "transmitted", ss)
                                    commArrayIndex += 1
                                ' Of the three response tables, "received" appears only in this
                                ' one, since the FindU query and the device-exception cases do not
                                ' list it. Slot 6 carries receivedTime.
                                Case "received"
                                    Dim ss(10) As String
                                    ss(0) = assignValue(readerGetResponses, "responseID")
                                    ss(1) = assignValue(readerGetResponses, "listenerID")
                                    ss(2) = assignValue(readerGetResponses, "deviceID")
                                    ss(3) = assignValue(readerGetResponses, "userID")
                                    ss(4) = assignValue(readerGetResponses, "alarmType")
                                    ss(5) = assignValue(readerGetResponses, "areaCode")
                                    If Not IsDBNull(readerGetResponses("receivedTime")) Then
                                        ss(6) = formatDate(readerGetResponses("receivedTime"))
                                    End If
                                    ss(7) = Nothing
                                    ss(8) = Nothing
                                    ss(9) = assignValue(readerGetResponses, "barcode")
                                    ss(10) = Nothing
                                    ReDim Preserve retComm(commArrayIndex)
                                    retComm(commArrayIndex) = New communication("response", "received", ss)
                                    commArrayIndex += 1
                                ' Cancelled responses reuse transmitTime for slot 6 and leave the
                                ' barcode and report empty.
                                Case "cancelled"
                                    Dim ss(10) As String
                                    ss(0) = assignValue(readerGetResponses, "responseID")
                                    ss(1) = assignValue(readerGetResponses, "listenerID")
                                    ss(2) = assignValue(readerGetResponses, "deviceID")
                                    ss(3) = assignValue(readerGetResponses, "userID")
                                    ss(4) = assignValue(readerGetResponses, "alarmType")
                                    ss(5) = assignValue(readerGetResponses, "areaCode")
                                    If Not IsDBNull(readerGetResponses("transmitTime")) Then
                                        ss(6) = formatDate(readerGetResponses("transmitTime"))
                                    End If
                                    ss(7) = Nothing
                                    ss(8) = Nothing
                                    ss(9) = Nothing
                                    ss(10) = Nothing
                                    ReDim Preserve retComm(commArrayIndex)
                                    retComm(commArrayIndex) = New communication("response", "cancelled", ss)
                                    commArrayIndex += 1
                            End Select
                            ' This UPDATE sits after the Select Case, so it runs for every row
                            ' read. Any row the query returns is marked done=1 once it has been
                            ' read, even if its status matched no case.
                            Dim Response_update As String = "UPDATE mb_Responses SET done=1 WHERE responseID=" & readerGetResponses("responseID")
                            Dim comm_Response_update As New SqlCommand(Response_update, conn2)
                            ' The UPDATE runs on conn2 because conn1 still has the reader open.
                            ' Each row is flagged as it is read, so rows flagged before a later
                            ' exception still appear in the returned array.
                            comm_Response_update.ExecuteNonQuery()
                            comm_Response_update.Dispose()
                        End While
                    End If
                    sqlCommGetResponses.Dispose()
                Catch ex As Exception
                    ' A failure anywhere in this section logs the exception with code 77 and
                    ' appends an "error" item containing the message and stack trace. It also
                    ' overwrites err with the message. Processing then continues with the next
                    ' section, so err ends up holding only the last failure's message.
                    errorHandler.logServerError(ex, 77, Nothing)
                    ReDim Preserve retComm(commArrayIndex)
                    retComm(commArrayIndex) = New communication("error", ex.Message & ex.StackTrace, Nothing)
                    commArrayIndex += 1
                    err = ex.Message
                Finally
                    ' Closing the reader here, on success or failure, frees conn1 for the next
                    ' section's reader. A local reader variable starts as Nothing, so if
                    ' ExecuteReader itself threw, the Close is skipped.
                    If Not readerGetResponses Is Nothing Then readerGetResponses.Close()
                End Try
                'GetResponses FINDU
                Dim sqlGetResponsesFindU As String = "SELECT * FROM mb_ResponsesFindU with(NOLOCK) WHERE ((status='en route') OR (status='declined') OR (status='On client premises') OR (status='closed') OR (status='transmitted') OR (status='cancelled') OR (status='incident')) AND (done=0) AND (clientCode=" & clientID & ")"
                ' This query selects the same kind of rows from mb_ResponsesFindU. Its status list
                ' is the response list without "received".
                Dim sqlCommGetResponsesFindU As New SqlCommand(sqlGetResponsesFindU, conn1)
                Dim readerGetResponsesFindU As SqlDataReader
                Try
                    readerGetResponsesFindU = sqlCommGetResponsesFindU.ExecuteReader()
                    If readerGetResponsesFindU.HasRows Then
                        While readerGetResponsesFindU.Read
                            ' The status-to-type mapping and slot layout match the mb_Responses
                            ' section, so the caller receives both tables' rows as
                            ' indistinguishable "response" items.
                            Select Case readerGetResponsesFindU("status")
                                Case "en route"
                                    Dim ss1(10) As String
                                    ss1(0) = assignValue(readerGetResponsesFindU, "responseID")
                                    ss1(1) = assignValue(readerGetResponsesFindU, "listenerID")
                                    ss1(2) = assignValue(readerGetResponsesFindU, "deviceID")
                                    ss1(3) = assignValue(readerGetResponsesFindU, "userID")
                                    ss1(4) = assignValue(readerGetResponsesFindU, "alarmType")
                                    ss1(5) = assignValue(readerGetResponsesFindU, "areaCode")
                                    If Not IsDBNull(readerGetResponsesFindU("startTime")) Then
                                        ss1(6) = formatDate(readerGetResponsesFindU("startTime"))
                                    End If
                                    ss1(7) = Nothing
                                    ss1(8) = Nothing
                                    ss1(9) = assignValue(readerGetResponsesFindU, "barcode")
                                    ss1(10) = Nothing
                                    ReDim Preserve retComm(commArrayIndex)
                                    retComm(commArrayIndex) = New communication("response", "accepted", ss1)
                                    commArrayIndex += 1
                                ' Unlike a declined row from mb_Responses, a declined FindU row
                                ' leaves slot 10 empty and does not send the report column.
                                Case "declined"
                                    Dim ss1(10) As String
                                    ss1(0) = assignValue(readerGetResponsesFindU, "responseID")
                                    ss1(1) = assignValue(readerGetResponsesFindU, "listenerID")
                                    ss1(2) = assignValue(readerGetResponsesFindU, "deviceID")
                                    ss1(3) = assignValue(readerGetResponsesFindU, "userID")
                                    ss1(4) = assignValue(readerGetResponsesFindU, "alarmType")
                                    ss1(5) = assignValue(readerGetResponsesFindU, "areaCode")
                                    If Not IsDBNull(readerGetResponsesFindU("startTime")) Then
                                        ss1(6) = formatDate(readerGetResponsesFindU("startTime"))
                                    End If
                                    ss1(7) = Nothing
                                    ss1(8) = Nothing
                                    ss1(9) = assignValue(readerGetResponsesFindU, "barcode")
                                    ss1(10) = Nothing
                                    ReDim Preserve retComm(commArrayIndex)
                                    retComm(commArrayIndex) = New communication("response", "declined", ss1)
                                    commArrayIndex += 1
                                Case "On client premises"
                                    Dim ss1(10) As String
                                    ss1(0) = assignValue(readerGetResponsesFindU, "responseID")
                                    ss1(1) = assignValue(readerGetResponsesFindU, "listenerID")
                                    ss1(2) = assignValue(readerGetResponsesFindU, "deviceID")
                                    ss1(3) = assignValue(readerGetResponsesFindU, "userID")
                                    ss1(4) = assignValue(readerGetResponsesFindU, "alarmType")
                                    ss1(5) = assignValue(readerGetResponsesFindU, "areaCode")
                                    If Not IsDBNull(readerGetResponsesFindU("arriveTime")) Then
                                        ss1(6) = formatDate(readerGetResponsesFindU("arriveTime"))
                                    End If
                                    ss1(7) = assignValue(readerGetResponsesFindU, "arriveLat")
                                    ss1(8) = assignValue(readerGetResponsesFindU, "arriveLong")
                                    ss1(9) = assignValue(readerGetResponsesFindU, "barcode")
                                    ss1(10) = Nothing
                                    ReDim Preserve retComm(commArrayIndex)
                                    retComm(commArrayIndex) = New communication("response", "arrived", ss1)
                                    commArrayIndex += 1
                                Case "closed"
                                    Dim ss1(10) As String
                                    ss1(0) = assignValue(readerGetResponsesFindU, "responseID")
                                    ss1(1) = assignValue(readerGetResponsesFindU, "listenerID")
                                    ss1(2) = assignValue(readerGetResponsesFindU, "deviceID")
                                    ss1(3) = assignValue(readerGetResponsesFindU, "userID")
                                    ss1(4) = assignValue(readerGetResponsesFindU, "alarmType")
                                    ss1(5) = assignValue(readerGetResponsesFindU, "areaCode")
                                    If Not IsDBNull(readerGetResponsesFindU("endTime")) Then
                                        ss1(6) = formatDate(readerGetResponsesFindU("endTime"))
                                    End If
                                    ss1(7) = assignValue(readerGetResponsesFindU, "arriveLat")
                                    ss1(8) = assignValue(readerGetResponsesFindU, "arriveLong")
                                    ss1(9) = assignValue(readerGetResponsesFindU, "barcode")
                                    ss1(10) = assignValue(readerGetResponsesFindU, "report")
                                    ReDim Preserve retComm(commArrayIndex)
                                    retComm(commArrayIndex) = New communication("response", "closed", ss1)
                                    commArrayIndex += 1
                                Case "incident"
                                    Dim ss1(10) As String
                                    ss1(0) = assignValue(readerGetResponsesFindU, "responseID")
                                    ss1(1) = assignValue(readerGetResponsesFindU, "listenerID")
                                    ss1(2) = assignValue(readerGetResponsesFindU, "deviceID")
                                    ss1(3) = assignValue(readerGetResponsesFindU, "userID")
                                    ss1(4) = assignValue(readerGetResponsesFindU, "alarmType")
                                    ss1(5) = assignValue(readerGetResponsesFindU, "areaCode")
                                    If Not IsDBNull(readerGetResponsesFindU("endTime")) Then
                                        ss1(6) = formatDate(readerGetResponsesFindU("endTime"))
                                    End If
                                    ss1(7) = assignValue(readerGetResponsesFindU, "arriveLat")
                                    ss1(8) = assignValue(readerGetResponsesFindU, "arriveLong")
                                    ss1(9) = assignValue(readerGetResponsesFindU, "barcode")
                                    ss1(10) = assignValue(readerGetResponsesFindU, "report")
                                    ReDim Preserve retComm(commArrayIndex)
                                    retComm(commArrayIndex) = New communication("response", "incident", ss1)
                                    commArrayIndex += 1
                                Case "transmitted"
                                    Dim ss1(10) As String
                                    ss1(0) = assignValue(readerGetResponsesFindU, "responseID")
                                    ss1(1) = assignValue(readerGetResponsesFindU, "listenerID")
                                    ss1(2) = assignValue(readerGetResponsesFindU, "deviceID")
                                    ss1(3) = assignValue(readerGetResponsesFindU, "userID")
                                    ss1(4) = assignValue(readerGetResponsesFindU, "alarmType")
                                    ss1(5) = assignValue(readerGetResponsesFindU, "areaCode")
                                    If Not IsDBNull(readerGetResponsesFindU("transmitTime")) Then
                                        ss1(6) = formatDate(readerGetResponsesFindU("transmitTime"))
                                    End If
                                    ss1(7) = Nothing
                                    ss1(8) = Nothing
                                    ss1(9) = assignValue(readerGetResponsesFindU, "barcode")
                                    ss1(10) = Nothing
                                    ReDim Preserve retComm(commArrayIndex)
                                    retComm(commArrayIndex) = New communication("response", "transmitted", ss1)
                                    commArrayIndex += 1
                                Case "cancelled"
                                    Dim ss1(10) As String
                                    ss1(0) = assignValue(readerGetResponsesFindU, "responseID")
                                    ss1(1) = assignValue(readerGetResponsesFindU, "listenerID")
                                    ss1(2) = assignValue(readerGetResponsesFindU, "deviceID")
                                    ss1(3) = assignValue(readerGetResponsesFindU, "userID")
                                    ss1(4) = assignValue(readerGetResponsesFindU, "alarmType")
                                    ss1(5) = assignValue(readerGetResponsesFindU, "areaCode")
                                    If Not IsDBNull(readerGetResponsesFindU("transmitTime")) Then
                                        ss1(6) = formatDate(readerGetResponsesFindU("transmitTime"))
                                    End If
                                    ss1(7) = Nothing
                                    ss1(8) = Nothing
                                    ss1(9) = Nothing
                                    ss1(10) = Nothing
                                    ReDim Preserve retComm(commArrayIndex)
                                    retComm(commArrayIndex) = New communication("response", "cancelled", ss1)
                                    commArrayIndex += 1
                            End Select
                            ' Every row read is flagged done=1 in mb_ResponsesFindU, whichever
                            ' status it had.
                            Dim Response_update As String = "UPDATE mb_ResponsesFindU SET done=1 WHERE responseID=" & readerGetResponsesFindU("responseID")
                            Dim comm_Response_update As New SqlCommand(Response_update, conn2)
                            comm_Response_update.ExecuteNonQuery()
                            comm_Response_update.Dispose()
                        End While
                    End If
                    sqlCommGetResponsesFindU.Dispose()
                Catch ex As Exception
                    ' This section logs with code 77, the same code as the mb_Responses section
                    ' and the device-exception section, so the code alone does not show which of
                    ' the three failed.
                    errorHandler.logServerError(ex, 77, Nothing)
                    ReDim Preserve retComm(commArrayIndex)
                    retComm(commArrayIndex) = New communication("error", ex.Message & ex.StackTrace, Nothing)
                    commArrayIndex += 1
                    err = ex.Message
                Finally
                    If Not readerGetResponsesFindU Is Nothing Then readerGetResponsesFindU.Close()
                End Try
                'getDeviceExceptions
                Dim sqlGetResponsesDEV As String = "SELECT a.status, a.responseID, a.deviceID, a.OBNumber, a.eventTime, a.latitude, a.longitude, a.done, b.listenerID, b.userID, b.alarmType, b.areaCode, b.clientCode, b.barcode FROM mb_deviceExceptions a with(NOLOCK) INNER JOIN mb_Responses b ON b.responseID=a.responseID WHERE (a.done=0) AND (b.clientCode=" & clientID & ")"
                ' Device exceptions have no client column of their own. The join to mb_Responses
                ' on responseID supplies listenerID, userID, alarmType, areaCode, barcode and the
                ' clientCode used to filter them.
                Dim sqlCommGetResponsesDEV As New SqlCommand(sqlGetResponsesDEV, conn1)
                Dim readerGetResponsesDEV As SqlDataReader
                Try
                    readerGetResponsesDEV = sqlCommGetResponsesDEV.ExecuteReader()
                    If readerGetResponsesDEV.HasRows Then
                        While readerGetResponsesDEV.Read
                            ' Four exception statuses are handled, and each uses the exception's
                            ' status name as the item type. Slot 1 carries OBNumber where response
                            ' items carry listenerID. Slot 6 is eventTime, and slots 7 and 8 are
                            ' the exception's own latitude and longitude.
                            Select Case readerGetResponsesDEV("status")
                                Case "OutOfAreaArrival"
                                    Dim ss2(10) As String
                                    ss2(0) = assignValue(readerGetResponsesDEV, "responseID")
                                    ss2(1) = assignValue(readerGetResponsesDEV, "OBNumber")
                                    ss2(2) = assignValue(readerGetResponsesDEV, "deviceID")
                                    ss2(3) = assignValue(readerGetResponsesDEV, "userID")
                                    ss2(4) = assignValue(readerGetResponsesDEV, "alarmType")
                                    ss2(5) = assignValue(readerGetResponsesDEV, "areaCode")
                                    If Not IsDBNull(readerGetResponsesDEV("eventTime")) Then
                                        ss2(6) = formatDate(readerGetResponsesDEV("eventTime"))
                                    End If
                                    ss2(7) = assignValue(readerGetResponsesDEV, "latitude")
                                    ss2(8) = assignValue(readerGetResponsesDEV, "longitude")
                                    ss2(9) = assignValue(readerGetResponsesDEV, "barcode")
                                    ss2(10) = Nothing
                                    ReDim Preserve retComm(commArrayIndex)
                                    ' All four exception cases build identical slot arrays and
                                    ' differ only in the second constructor argument.
                                    retComm(commArrayIndex) = New communication("response", "OutOfAreaArrival", ss2)
                                    commArrayIndex += 1
                                Case "DisputeClientAddress"
                                    Dim ss2(10) As String
                                    ss2(0) = assignValue(readerGetResponsesDEV, "responseID")
                                    ss2(1) = assignValue(readerGetResponsesDEV, "OBNumber")
                                    ss2(2) = assignValue(readerGetResponsesDEV, "deviceID")
                                    ss2(3) = assignValue(readerGetResponsesDEV, "userID")
                                    ss2(4) = assignValue(readerGetResponsesDEV, "alarmType")
                                    ss2(5) = assignValue(readerGetResponsesDEV, "areaCode")
                                    If Not IsDBNull(readerGetResponsesDEV("eventTime")) Then
                                        ss2(6) = formatDate(readerGetResponsesDEV("eventTime"))
                                    End If
                                    ss2(7) = assignValue(readerGetResponsesDEV, "latitude")
                                    ss2(8) = assignValue(readerGetResponsesDEV, "longitude")
                                    ss2(9) = assignValue(readerGetResponsesDEV, "barcode")
                                    ss2(10) = Nothing
                                    ReDim Preserve retComm(commArrayIndex)
                                    retComm(commArrayIndex) = New communication("response", "DisputeClientAddress", ss2)
                                    commArrayIndex += 1
                                Case "OfficerNotResponding"
                                    Dim ss2(10) As String
                                    ss2(0) = assignValue(readerGetResponsesDEV, "responseID")
                                    ss2(1) = assignValue(readerGetResponsesDEV, "OBNumber")
                                    ss2(2) = assignValue(readerGetResponsesDEV, "deviceID")
                                    ss2(3) = assignValue(readerGetResponsesDEV, "userID")
                                    ss2(4) = assignValue(readerGetResponsesDEV, "alarmType")
                                    ss2(5) = assignValue(readerGetResponsesDEV, "areaCode")
                                    If Not IsDBNull(readerGetResponsesDEV("eventTime")) Then
                                        ss2(6) = formatDate(readerGetResponsesDEV("eventTime"))
                                    End If
                                    ss2(7) = assignValue(readerGetResponsesDEV, "latitude")
                                    ss2(8) = assignValue(readerGetResponsesDEV, "longitude")
                                    ss2(9) = assignValue(readerGetResponsesDEV, "barcode")
                                    ss2(10) = Nothing
                                    ReDim Preserve retComm(commArrayIndex)
                                    retComm(commArrayIndex) = New communication("response", "OfficerNotResponding", ss2)
                                    commArrayIndex += 1
                                Case "FeedbackOffsite"
                                    Dim ss2(10) As String
                                    ss2(0) = assignValue(readerGetResponsesDEV, "responseID")
                                    ss2(1) = assignValue(readerGetResponsesDEV, "OBNumber")
                                    ss2(2) = assignValue(readerGetResponsesDEV, "deviceID")
                                    ss2(3) = assignValue(readerGetResponsesDEV, "userID")
                                    ss2(4) = assignValue(readerGetResponsesDEV, "alarmType")
                                    ss2(5) = assignValue(readerGetResponsesDEV, "areaCode")
                                    If Not IsDBNull(readerGetResponsesDEV("eventTime")) Then
                                        ss2(6) = formatDate(readerGetResponsesDEV("eventTime"))
                                    End If
                                    ss2(7) = assignValue(readerGetResponsesDEV, "latitude")
                                    ss2(8) = assignValue(readerGetResponsesDEV, "longitude")
                                    ss2(9) = assignValue(readerGetResponsesDEV, "barcode")
                                    ss2(10) = Nothing
                                    ReDim Preserve retComm(commArrayIndex)
                                    retComm(commArrayIndex) = New communication("response", "FeedbackOffsite", ss2)
                                    commArrayIndex += 1
                            End Select
                            ' The flag is keyed on responseID, not on a per-exception key. It
                            ' therefore sets done=1 on every mb_DeviceExceptions row for that
                            ' response, and it runs even for statuses that none of the four cases
                            ' handle.
                            Dim Response_update As String = "UPDATE mb_DeviceExceptions SET done=1 WHERE responseID=" & readerGetResponsesDEV("responseID")
                            Dim comm_Response_update As New SqlCommand(Response_update, conn2)
                            comm_Response_update.ExecuteNonQuery()
                            comm_Response_update.Dispose()
                        End While
                    End If
                    sqlCommGetResponsesDEV.Dispose()
                Catch ex As Exception
                    errorHandler.logServerError(ex, 77, Nothing)
                    ReDim Preserve retComm(commArrayIndex)
                    retComm(commArrayIndex) = New communication("error", ex.Message & ex.StackTrace, Nothing)
                    commArrayIndex += 1
                    err = ex.Message
                Finally
                    If Not readerGetResponsesDEV Is Nothing Then readerGetResponsesDEV.Close()
                End Try
                'Logins
                Dim sqlGetLogins As String = "SELECT * FROM mb_loginTable with(NOLOCK) WHERE (status='Open') AND (areaID Is Not Null) AND (vehicleID Is Not NULL) AND (clientID=" & clientID & ") AND (done=0)"
                ' The login query takes open sessions for this client that are not yet reported
                ' and have both an area and a vehicle assigned. Rows without either are left
                ' untouched and are never flagged by this method.
                Dim sqlCommGetLogins As New SqlCommand(sqlGetLogins, conn1)
                Dim readerGetLogins As SqlDataReader
                Try
                    readerGetLogins = sqlCommGetLogins.ExecuteReader()
                    If readerGetLogins.HasRows Then
                        While readerGetLogins.Read
                            ' Slot 0 is logID, 1 deviceID, 2 areaID, 3 userID, 4 vehicleID, 5 the
                            ' formatted login time and 6 the job name. The last two start as
                            ' Nothing and are filled only when their source columns are present.
                            Dim ss As String() = {assignValue(readerGetLogins, "logID"), assignValue(readerGetLogins, "deviceID"), assignValue(readerGetLogins, "areaID"), assignValue(readerGetLogins, "userID"), assignValue(readerGetLogins, "vehicleID"), Nothing, Nothing}
                            If Not IsDBNull(readerGetLogins("loginTime")) Then
                                ss(5) = formatDate(readerGetLogins("loginTime"))
                            End If
                            If Not IsDBNull(readerGetLogins("userID")) Then
                                ' getJobName is called only when userID is not DBNull, so slot 6
                                ' stays Nothing for sessions without a user.
                                ss(6) = getJobName(readerGetLogins("userID"))
                            End If
                            ReDim Preserve retComm(commArrayIndex)
                            retComm(commArrayIndex) = New communication("log", "login", ss)
                            commArrayIndex += 1
                            ' The row is flagged done=1 by its logID. The logout query below also
                            ' requires done=0, so a session reported here appears as a logout only
                            ' if its done value is back at 0 by the time its status is 'Closed'.
                            Dim Session_Update_sql As String = "UPDATE mb_loginTable SET done=1 WHERE logID=" & readerGetLogins("logID")
                            Dim comm_session_update As New SqlCommand(Session_Update_sql, conn2)
                            comm_session_update.ExecuteNonQuery()
                            comm_session_update.Dispose()
                        End While
                    End If
                    sqlCommGetLogins.Dispose()
                Catch ex As Exception
                    errorHandler.logServerError(ex, 82, Nothing)
                    ReDim Preserve retComm(commArrayIndex)
                    retComm(commArrayIndex) = New communication("error", ex.Message & ex.StackTrace, Nothing)
                    commArrayIndex += 1
                    err = ex.Message
                Finally
                    If Not readerGetLogins Is Nothing Then readerGetLogins.Close()
                End Try
                'Logouts
                Dim sqlGetLogouts As String = "SELECT * FROM mb_loginTable with(NOLOCK) WHERE (status='Closed') AND (areaID Is Not Null) AND (vehicleID Is Not NULL) AND (clientID=" & clientID & ") AND (done=0)"
                ' This query uses the same table and filters as the login query but requires
                ' status 'Closed'. Each match produces a "logout" item.
                Dim sqlCommGetLogouts As New SqlCommand(sqlGetLogouts, conn1)
                Dim readerGetLogouts As SqlDataReader
                Try
                    readerGetLogouts = sqlCommGetLogouts.ExecuteReader()
                    If readerGetLogouts.HasRows Then
                        While readerGetLogouts.Read
                            Dim ss As String() = {assignValue(readerGetLogouts, "logID"), assignValue(readerGetLogouts, "deviceID"), assignValue(readerGetLogouts, "areaID"), assignValue(readerGetLogouts, "userID"), assignValue(readerGetLogouts, "vehicleID"), Nothing, Nothing}
                            ' The logout item uses the same seven-slot layout as a login, with
                            ' logoutTime in slot 5 instead of loginTime.
                            If Not IsDBNull(readerGetLogouts("logoutTime")) Then
                                ss(5) = formatDate(readerGetLogouts("logoutTime"))
                            End If
                            If Not IsDBNull(readerGetLogouts("userID")) Then
                                ss(6) = getJobName(readerGetLogouts("userID"))
                            End If
                            ReDim Preserve retComm(commArrayIndex)
                            retComm(commArrayIndex) = New communication("log", "logout", ss)
                            commArrayIndex += 1
                            Dim Session_Update_sql As String = "UPDATE mb_loginTable SET done=1 WHERE logID=" & readerGetLogouts("logID")
                            Dim comm_session_update As New SqlCommand(Session_Update_sql, conn2)
                            comm_session_update.ExecuteNonQuery()
                            comm_session_update.Dispose()
                        End While
                    End If
                    sqlCommGetLogouts.Dispose()
                Catch ex As Exception
                    ' Both session sections log with code 82.
                    errorHandler.logServerError(ex, 82, Nothing)
                    ReDim Preserve retComm(commArrayIndex)
                    retComm(commArrayIndex) = New communication("error", ex.Message & ex.StackTrace, Nothing)
                    commArrayIndex += 1
                    err = ex.Message
                Finally
                    If Not readerGetLogouts Is Nothing Then readerGetLogouts.Close()
                End Try
                'Messaging
                Dim sqlGetMessages As String = "SELECT * FROM mb_Messaging with(NOLOCK) WHERE done=0 AND destination=1 and clientID=" & clientID
                ' Messages are picked up only when they are unreported, belong to this client and
                ' have destination=1. Rows with any other destination value are neither returned
                ' nor flagged here.
                Dim sqlCommGetMessages As New SqlCommand(sqlGetMessages, conn1)
                Dim readerGetMessages As SqlDataReader
                Try
                    readerGetMessages = sqlCommGetMessages.ExecuteReader()
                    If readerGetMessages.HasRows Then
                        While readerGetMessages.Read
                            ' Slot 0 is msgID, 1 fromUserID, 2 vehicleID, 3 the send date, 4
                            ' parentID, 5 deviceID, 6 the message text and 7 areaID. Slot 3 is
                            ' filled below only when sendDate is present.
                            Dim ss As String() = {assignValue(readerGetMessages, "msgID"), assignValue(readerGetMessages, "fromUserID"), assignValue(readerGetMessages, "vehicleID"), Nothing, assignValue(readerGetMessages, "parentID"), assignValue(readerGetMessages, "deviceID"), assignValue(readerGetMessages, "message"), assignValue(readerGetMessages, "areaID")}
                            If Not IsDBNull(readerGetMessages("sendDate")) Then
                                ss(3) = formatDate(readerGetMessages("sendDate"))
                            End If
                            ReDim Preserve retComm(commArrayIndex)
                            retComm(commArrayIndex) = New communication("message", "incoming", ss)
                            commArrayIndex += 1
                            ' Each delivered message is flagged by msgID on conn2 immediately
                            ' after its item is appended.
                            Dim Msg_update As String = "UPDATE mb_Messaging SET done=1 WHERE msgID=" & readerGetMessages("msgID")
                            Dim comm_msg_update As New SqlCommand(Msg_update, conn2)
                            comm_msg_update.ExecuteNonQuery()
                            comm_msg_update.Dispose()
                        End While
                    End If
                    sqlCommGetMessages.Dispose()
                Catch ex As Exception
                    errorHandler.logServerError(ex, 79, Nothing)
                    ReDim Preserve retComm(commArrayIndex)
                    retComm(commArrayIndex) = New communication("error", ex.Message & ex.StackTrace, Nothing)
                    commArrayIndex += 1
                    err = ex.Message
                Finally
                    If Not readerGetMessages Is Nothing Then readerGetMessages.Close()
                End Try
                'Breaks
                Dim sqlGetBreaks As String = "SELECT mb_Breaks.* FROM mb_Breaks with(NOLOCK) INNER JOIN mb_deviceNumber ON mb_deviceNumber.deviceID = mb_Breaks.deviceID WHERE (mb_Breaks.done=0) and (mb_deviceNumber.clientID=" & clientID & ")"
                ' Breaks have no client column here, so the join to mb_deviceNumber supplies the
                ' clientID filter through the break's deviceID.
                Dim sqlCommGetBreaks As New SqlCommand(sqlGetBreaks, conn1)
                Dim readerGetBreaks As SqlDataReader
                Try
                    readerGetBreaks = sqlCommGetBreaks.ExecuteReader()
                    If readerGetBreaks.HasRows Then
                        ' A third connection is opened only when the break query returned rows,
                        ' and its UPDATEs run while the reader holds conn1. It is closed after the
                        ' loop ends.
                        Dim conn3 As New SqlConnection(ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
                        conn3.Open()
                        While readerGetBreaks.Read
                            ' Only "requested" and "break ended" rows are reported, and the done=1
                            ' UPDATE sits inside each case. A break in any other status keeps
                            ' done=0 and is read again by every later call without producing an
                            ' item.
                            Select Case readerGetBreaks("status")
                                Case "requested"
                                    ' The break layout uses six slots: breakID, vehicleID, areaID,
                                    ' userID, deviceID, then the request date for requests or the
                                    ' end time for ended breaks.
                                    Dim ss1(5) As String
                                    ss1(0) = assignValue(readerGetBreaks, "breakID")
                                    ss1(1) = assignValue(readerGetBreaks, "vehicleID")
                                    ss1(2) = assignValue(readerGetBreaks, "areaID")
                                    ss1(3) = assignValue(readerGetBreaks, "userID")
                                    ss1(4) = assignValue(readerGetBreaks, "deviceID")
                                    If Not IsDBNull(readerGetBreaks("requestDate")) Then
                                        ss1(5) = formatDate(readerGetBreaks("requestDate"))
                                    End If
                                    ReDim Preserve retComm(commArrayIndex)
                                    retComm(commArrayIndex) = New communication("break", "requested", ss1)
                                    commArrayIndex += 1
                                    Dim break_update As String = "UPDATE mb_Breaks SET done=1 WHERE breakID=" & readerGetBreaks("breakID")
                                    Dim comm_break_update As New SqlCommand(break_update, conn3)
                                    comm_break_update.ExecuteNonQuery()
                                    comm_break_update.Dispose()
                                Case "break ended"
                                    Dim ss1(5) As String
                                    ss1(0) = assignValue(readerGetBreaks, "breakID")
                                    ss1(1) = assignValue(readerGetBreaks, "vehicleID")
                                    ss1(2) = assignValue(readerGetBreaks, "areaID")
                                    ss1(3) = assignValue(readerGetBreaks, "userID")
                                    ss1(4) = assignValue(readerGetBreaks, "deviceID")
                                    If Not IsDBNull(readerGetBreaks("endTime")) Then
                                        ss1(5) = formatDate(readerGetBreaks("endTime"))
                                    End If
                                    ReDim Preserve retComm(commArrayIndex)
                                    ' A database status of "break ended" is sent to the caller
                                    ' under the shorter type name "ended".
                                    retComm(commArrayIndex) = New communication("break", "ended", ss1)
                                    commArrayIndex += 1
                                    Dim break_update As String = "UPDATE mb_Breaks SET done=1 WHERE breakID=" & readerGetBreaks("breakID")
                                    Dim comm_break_update As New SqlCommand(break_update, conn3)
                                    comm_break_update.ExecuteNonQuery()
                                    comm_break_update.Dispose()
                            End Select
                        End While
                        ' conn3 is closed and disposed here, after the last break row has been
                        ' flagged.
                        conn3.Close()
                        conn3.Dispose()
                    End If
                    sqlCommGetBreaks.Dispose()
                Catch ex As Exception
                    errorHandler.logServerError(ex, 3310, Nothing)
                    ReDim Preserve retComm(commArrayIndex)
                    retComm(commArrayIndex) = New communication("error", ex.Message & ex.StackTrace, Nothing)
                    commArrayIndex += 1
                    err = ex.Message
                Finally
                    If Not readerGetBreaks Is Nothing Then readerGetBreaks.Close()
                End Try
                'Overdue Breaks
                Dim sqlGetOverDueBreaks As String = "SELECT mb_Breaks.* FROM mb_Breaks with(NOLOCK) INNER JOIN mb_deviceNumber ON mb_deviceNumber.deviceID = mb_Breaks.deviceID WHERE (mb_breaks.endTime Is Null) AND (mb_breaks.status='approved') AND (mb_breaks.done=2) AND (getDate() > mb_Breaks.authorisedEnd) AND (mb_devicenumber.clientID = " & clientID & ")"
                ' Overdue breaks are approved breaks with no end time, done=2, and an
                ' authorisedEnd earlier than the database server's current time from getDate().
                ' The done=2 condition is separate from the done=0 rows read by the previous
                ' section.
                Dim sqlCommGetOverDueBreaks As New SqlCommand(sqlGetOverDueBreaks, conn1)
                Dim readerGetOverDueBreaks As SqlDataReader
                Try
                    readerGetOverDueBreaks = sqlCommGetOverDueBreaks.ExecuteReader()
                    If readerGetOverDueBreaks.HasRows Then
                        While readerGetOverDueBreaks.Read
                            ' The overdue item reuses the six-slot break layout, but slot 5
                            ' carries authorisedEnd, the time the break should have ended.
                            Dim ss As String() = {assignValue(readerGetOverDueBreaks, "breakID"), assignValue(readerGetOverDueBreaks, "vehicleID"), assignValue(readerGetOverDueBreaks, "areaID"), assignValue(readerGetOverDueBreaks, "userID"), assignValue(readerGetOverDueBreaks, "deviceID"), Nothing}
                            If Not IsDBNull(readerGetOverDueBreaks("authorisedEnd")) Then
                                ss(5) = formatDate(readerGetOverDueBreaks("authorisedEnd"))
                            End If
                            Dim BID As Integer = CType(assignValue(readerGetOverDueBreaks, "breakID"), Integer)
                            ReDim Preserve retComm(commArrayIndex)
                            retComm(commArrayIndex) = New communication("break", "overdue", ss)
                            commArrayIndex += 1
                            ' Setting done from 2 to 1 removes the row from this query's done=2
                            ' filter, so each overdue break is reported once.
                            Dim break_update As String = "UPDATE mb_Breaks SET done=1 WHERE breakID=" & readerGetOverDueBreaks("breakID")
                            Dim comm_break_update As New SqlCommand(break_update, conn2)
                            comm_break_update.ExecuteNonQuery()
                            comm_break_update.Dispose()
                        End While
                    End If
                    sqlCommGetOverDueBreaks.Dispose()
                Catch ex As Exception
                    errorHandler.logServerError(ex, 3311, Nothing)
                    ReDim Preserve retComm(commArrayIndex)
                    retComm(commArrayIndex) = New communication("error", ex.Message & ex.StackTrace, Nothing)
                    commArrayIndex += 1
                    err = ex.Message
                Finally
                    If Not readerGetOverDueBreaks Is Nothing Then readerGetOverDueBreaks.Close()
                End Try
                'CallMe
                Dim sqlGetCallMe As String = "SELECT mb_callMe.* FROM mb_CallMe with(NOLOCK) INNER JOIN mb_deviceNumber ON mb_deviceNumber.deviceID = mb_CallMe.deviceID WHERE (mb_CallMe.done=0) AND (mb_deviceNumber.clientID = " & clientID & ")"
                ' Call-me requests are also filtered by client through the join on deviceID to
                ' mb_deviceNumber.
                Dim sqlCommGetCallMe As New SqlCommand(sqlGetCallMe, conn1)
                Dim readerGetCallMe As SqlDataReader
                Try
                    readerGetCallMe = sqlCommGetCallMe.ExecuteReader()
                    If readerGetCallMe.HasRows Then
                        While readerGetCallMe.Read
                            ' Slot 0 is callMeID, 1 deviceID, 2 userID, 3 vehicleID and 4 areaID.
                            ' Slot 5 receives the request date when present, and slot 6 is never
                            ' filled in this method.
                            Dim ss As String() = {assignValue(readerGetCallMe, "callMeID"), assignValue(readerGetCallMe, "deviceID"), assignValue(readerGetCallMe, "userID"), assignValue(readerGetCallMe, "vehicleID"), assignValue(readerGetCallMe, "areaID"), Nothing, Nothing}
                            If Not IsDBNull(readerGetCallMe("requestDate")) Then
                                ss(5) = formatDate(readerGetCallMe("requestDate"))
                            End If
                            ReDim Preserve retComm(commArrayIndex)
                            retComm(commArrayIndex) = New communication("callMe", "new", ss)
                            commArrayIndex += 1
                            Dim callMe_update As String = "UPDATE mb_CallMe SET done=1 WHERE callMeID=" & readerGetCallMe("callMeID")
                            Dim comm_callMe_update As New SqlCommand(callMe_update, conn2)
                            comm_callMe_update.ExecuteNonQuery()
                            comm_callMe_update.Dispose()
                        End While
                    End If
                    sqlCommGetCallMe.Dispose()
                Catch ex As Exception
                    errorHandler.logServerError(ex, 3312, Nothing)
                    ReDim Preserve retComm(commArrayIndex)
                    retComm(commArrayIndex) = New communication("error", ex.Message & ex.StackTrace, Nothing)
                    commArrayIndex += 1
                    err = ex.Message
                Finally
                    If Not readerGetCallMe Is Nothing Then readerGetCallMe.Close()
                End Try
                'tcpConnections
                Dim sqlGet_tcpConnections As String = "SELECT mb_tcpConnections.* FROM mb_tcpConnections with(NOLOCK) INNER JOIN mb_deviceNumber ON mb_deviceNumber.deviceID = mb_tcpConnections.deviceID WHERE (mb_tcpConnections.done=0) AND (mb_deviceNumber.clientID=" & clientID & ")"
                ' Heartbeats are mb_tcpConnections rows with done=0 for the client's devices. Each
                ' produces a "heartbeat" item of type "new".
                Dim sqlComm_tcpConnections As New SqlCommand(sqlGet_tcpConnections, conn1)
                Dim reader_tcpConnections As SqlDataReader
                Try
                    reader_tcpConnections = sqlComm_tcpConnections.ExecuteReader()
                    If reader_tcpConnections.HasRows Then
                        While reader_tcpConnections.Read
                            Dim ss(4) As String
                            ss(0) = assignValue(reader_tcpConnections, "connID")
                            ss(1) = assignValue(reader_tcpConnections, "deviceID")
                            ' Slot 2 first takes lastConn as assignValue returns it. When the
                            ' column is not DBNull, the value is parsed back into a DateTime and
                            ' rewritten with the pattern "dd MMM yyyy HH:mm:ss.fff". That pattern
                            ' gives a two-digit day, an abbreviated month name, a four-digit year
                            ' and 24-hour time with milliseconds.
                            ss(2) = assignValue(reader_tcpConnections, "lastConn")
                            If Not IsDBNull(reader_tcpConnections("lastConn")) Then
                                ss(2) = DateTime.Parse(assignValue(reader_tcpConnections, "lastConn")).ToString("dd MMM yyyy HH:mm:ss.fff")
                            End If
                            ' Latitude and longitude are assigned straight from the reader rather
                            ' than through assignValue, so they rely on implicit conversion of the
                            ' column value to String.
                            ss(3) = reader_tcpConnections("latitude")
                            ss(4) = reader_tcpConnections("longitude")
                            ReDim Preserve retComm(commArrayIndex)
                            retComm(commArrayIndex) = New communication("heartbeat", "new", ss)
                            commArrayIndex += 1
                            ' Reported heartbeats move from done=0 to done=1.
                            Dim tcp_update As String = "UPDATE mb_tcpConnections SET done=1 WHERE connID=" & reader_tcpConnections("connID")
                            Dim comm_tcp_update As New SqlCommand(tcp_update, conn2)
                            comm_tcp_update.ExecuteNonQuery()
                            comm_tcp_update.Dispose()
                        End While
                    End If
                    sqlComm_tcpConnections.Dispose()
                Catch ex As Exception
                    errorHandler.logServerError(ex, 3313, Nothing)
                    ReDim Preserve retComm(commArrayIndex)
                    retComm(commArrayIndex) = New communication("error", ex.Message & ex.StackTrace, Nothing)
                    commArrayIndex += 1
                    err = ex.Message
                Finally
                    If Not reader_tcpConnections Is Nothing Then reader_tcpConnections.Close()
                End Try
                'tcpConnectionsOFFILNE
                Dim sqlGet_tcpConnectionsOFFILNE As String = "SELECT mb_tcpConnections.* FROM mb_tcpConnections with(NOLOCK) INNER JOIN mb_deviceNumber ON mb_deviceNumber.deviceID = mb_tcpConnections.deviceID WHERE (mb_tcpConnections.done=-1) AND (mb_deviceNumber.clientID=" & clientID & ")"
                ' Offline heartbeats are rows with done=-1. In this table, done follows 0 (new) to
                ' 1 (reported), and -1 (offline) to -2 (offline reported).
                Dim sqlComm_tcpConnectionsOFFILNE As New SqlCommand(sqlGet_tcpConnectionsOFFILNE, conn1)
                Dim reader_tcpConnectionsOFFILNE As SqlDataReader
                Try
                    reader_tcpConnectionsOFFILNE = sqlComm_tcpConnectionsOFFILNE.ExecuteReader()
                    If reader_tcpConnectionsOFFILNE.HasRows Then
                        While reader_tcpConnectionsOFFILNE.Read
                            ' For offline items, all five slots come from assignValue. Unlike the
                            ' online heartbeat, lastConn is not re-formatted here.
                            Dim ss() As String = {assignValue(reader_tcpConnectionsOFFILNE, "connID"), assignValue(reader_tcpConnectionsOFFILNE, "deviceID"), assignValue(reader_tcpConnectionsOFFILNE, "lastConn"), assignValue(reader_tcpConnectionsOFFILNE, "latitude"), assignValue(reader_tcpConnectionsOFFILNE, "longitude")}
                            ReDim Preserve retComm(commArrayIndex)
                            retComm(commArrayIndex) = New communication("heartbeat", "offline", ss)
                            commArrayIndex += 1
                            ' Moving the row from -1 to -2 takes it out of this query, so the
                            ' offline state is reported once per row.
                            Dim tcp_update As String = "UPDATE mb_tcpConnections SET done=-2 WHERE connID=" & reader_tcpConnectionsOFFILNE("connID")
                            Dim comm_tcp_update As New SqlCommand(tcp_update, conn2)
                            comm_tcp_update.ExecuteNonQuery()
                            comm_tcp_update.Dispose()
                        End While
                    End If
                    sqlComm_tcpConnectionsOFFILNE.Dispose()
                Catch ex As Exception
                    errorHandler.logServerError(ex, 3314, Nothing)
                    ReDim Preserve retComm(commArrayIndex)
                    retComm(commArrayIndex) = New communication("error", ex.Message & ex.StackTrace, Nothing)
                    commArrayIndex += 1
                    err = ex.Message
                Finally
                    If Not reader_tcpConnectionsOFFILNE Is Nothing Then reader_tcpConnectionsOFFILNE.Close()
                End Try
                'vehicleReports
                Dim sqlGet_vehicleReports As String = "SELECT * FROM mb_vehicleReports with(NOLOCK) WHERE done=0 and clientID=" & clientID
                ' Vehicle reports are selected by done=0 and the clientID column on
                ' mb_vehicleReports itself, with no join.
                Dim sqlComm_vehicleReports As New SqlCommand(sqlGet_vehicleReports, conn1)
                Dim reader_vehicleReports As SqlDataReader
                Try
                    reader_vehicleReports = sqlComm_vehicleReports.ExecuteReader()
                    If reader_vehicleReports.HasRows Then
                        While reader_vehicleReports.Read
                            ' Slot 0 is vehicleCheckID, 1 the report text, 2 the report date
                            ' (filled below when present) and 3 deviceID.
                            Dim ss() As String = {assignValue(reader_vehicleReports, "vehicleCheckID"), assignValue(reader_vehicleReports, "vehicleReport"), Nothing, assignValue(reader_vehicleReports, "deviceID")}
                            If Not IsDBNull(reader_vehicleReports("reportDate")) Then
                                ss(2) = formatDate(reader_vehicleReports("reportDate"))
                            End If
                            ReDim Preserve retComm(commArrayIndex)
                            retComm(commArrayIndex) = New communication("vehicleReport", "new", ss)
                            commArrayIndex += 1
                            Dim vehicleReports_update As String = "UPDATE mb_vehicleReports SET done=1 WHERE vehicleCheckID=" & reader_vehicleReports("vehicleCheckID")
                            Dim comm_vehicleReports_update As New SqlCommand(vehicleReports_update, conn2)
                            comm_vehicleReports_update.ExecuteNonQuery()
                            comm_vehicleReports_update.Dispose()
                        End While
                    End If
                    sqlComm_vehicleReports.Dispose()
                Catch ex As Exception
                    errorHandler.logServerError(ex, 143, Nothing)
                    ReDim Preserve retComm(commArrayIndex)
                    retComm(commArrayIndex) = New communication("error", ex.Message & ex.StackTrace, Nothing)
                    commArrayIndex += 1
                    err = ex.Message
                Finally
                    If Not reader_vehicleReports Is Nothing Then reader_vehicleReports.Close()
                End Try
                'ClientIPs
                Dim sqlGet_ClientIPs As String = "SELECT deviceID, IPaddress FROM mb_DeviceNumber with(NOLOCK) WHERE done=0 and clientID=" & clientID
                ' This section reads the client's devices whose done flag is 0 and reports each
                ' device's IPaddress once.
                Dim sqlComm_ClientIPs As New SqlCommand(sqlGet_ClientIPs, conn1)
                Dim reader_ClientIPs As SqlDataReader
                Try
                    reader_ClientIPs = sqlComm_ClientIPs.ExecuteReader()
                    If reader_ClientIPs.HasRows Then
                        While reader_ClientIPs.Read
                            Dim ss() As String = {assignValue(reader_ClientIPs, "deviceID"), assignValue(reader_ClientIPs, "IPAddress")}
                            ReDim Preserve retComm(commArrayIndex)
                            retComm(commArrayIndex) = New communication("IPAddress", "new", ss)
                            commArrayIndex += 1
                            ' Of all the flag UPDATEs in this method, this is the only one that
                            ' passes its key as a SqlParameter instead of concatenating it. The
                            ' deviceID value is taken directly from the reader.
                            Dim ClientIPs_update As String = "UPDATE mb_DeviceNumber SET done=1 WHERE deviceID=@deviceID"
                            Dim comm_ClientIPs_update As New SqlCommand(ClientIPs_update, conn2)
                            comm_ClientIPs_update.Parameters.AddWithValue("@deviceID", reader_ClientIPs("deviceID"))
                            comm_ClientIPs_update.ExecuteNonQuery()
                            comm_ClientIPs_update.Dispose()
                        End While
                    End If
                    sqlComm_ClientIPs.Dispose()
                Catch ex As Exception
                    errorHandler.logServerError(ex, 3399, Nothing)
                    ReDim Preserve retComm(commArrayIndex)
                    retComm(commArrayIndex) = New communication("error", ex.Message & ex.StackTrace, Nothing)
                    commArrayIndex += 1
                    err = ex.Message
                Finally
                    If Not reader_ClientIPs Is Nothing Then reader_ClientIPs.Close()
                End Try
            Catch ex As Exception
                ' Reached mainly when a connection fails to open, since each section catches its
                ' own errors. The error item is appended without advancing commArrayIndex, which
                ' does not matter because no further items follow.
                errorHandler.logServerError(ex, 7710, Nothing)
                ReDim Preserve retComm(commArrayIndex)
                retComm(commArrayIndex) = New communication("error", ex.Message & ex.StackTrace, Nothing)
                err = ex.Message
            Finally
                ' Both connections are closed and disposed whether or not a section failed.
                ' Readers were already closed in each section's Finally.
                conn1.Close()
                conn1.Dispose()
                conn2.Close()
                conn2.Dispose()
            End Try
        Catch ex As Exception
            ' Catches only failures that occur before the inner Try, such as a missing connection
            ' string. It logs the exception but adds no error item and leaves err unset.
            errorHandler.logServerError(ex, 50211, Nothing)
        End Try
        ' Returns the accumulated items in section order, with any error items in the position
        ' where their section failed, or Nothing when no item was ever appended.
        Return retComm
    End Function
#End Region

End Class
