Imports System.Data.SqlClient
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Xml
Imports ADODB
Imports System.Drawing.Drawing2D
Imports System.Drawing.Imaging
Imports System.Runtime.InteropServices
Imports System.Text.RegularExpressions
Imports System.Math
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Partial Public Class mobile
    Inherits System.Web.Services.WebService
    ''' <summary>
    ''' Closes out a response: it parses the XML report, swaps its report code, text and password
    ''' for stored or checked values, saves the report with the coordinates, reopens the device and
    ''' logs events. The steps run against mb_Responses and then, from the Finally block, again
    ''' against mb_ResponsesFindU, so each call tries both tables. The later pass decides the
    ''' result: a FindU row or a FindU failure overwrites the first outcome. If neither pass finds
    ''' its row and neither throws, the function returns Nothing. barcode and address only appear in
    ''' error log text.
    ''' </summary>
    <WebMethod()> _
    Public Function fileResponseReport(ByVal responseID As Integer, ByVal reportMsg As String, ByVal barcode As String, ByVal latitude As String, ByVal longitude As String, ByVal address As String) As boolMessage
        ' Two connections are needed because myDRite stays open on myConnRec while every other
        ' command runs. SQL Server allows one open reader per connection unless multiple active
        ' result sets are enabled, so the lookups and updates go through myConnDR.
        Dim myConnDR As System.Data.SqlClient.SqlConnection
        Dim myConnRec As System.Data.SqlClient.SqlConnection
        Dim myDRite As System.Data.SqlClient.SqlDataReader
        Dim myCommand As System.Data.SqlClient.SqlCommand
        ' Keeps the message as received. reportMsg is rewritten below, and the second pass
        ' re-escapes from this copy rather than from the first pass's edited text.
        Dim reportIn As String = reportMsg

        Try
            ' The order of these escapes matters for later matching. Quotes are doubled,
            ' semicolons are dropped, and ampersands become entities so the text still parses as
            ' XML. For example, A&B's; becomes A&amp;B''s, which the parser reads back as A&B''s.
            reportMsg = Replace(reportMsg, "'", "''")
            reportMsg = Replace(reportMsg, ";", "")
            reportMsg = Replace(reportMsg, "&", "&amp;")

            myConnRec = New SqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString())
            myConnRec.Open()

            myConnDR = New SqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString())
            myConnDR.Open()

            Dim clid As String = Nothing
            ' NOLOCK reads without taking shared locks, so the row may reflect uncommitted
            ' changes. responseID is an Integer, so only its digits reach the concatenated text.
            Dim sqlGetClientID As String = "SELECT * FROM mb_Responses with(NOLOCK) WHERE responseID=" & responseID
            myCommand = New SqlCommand(sqlGetClientID, myConnRec)
            myDRite = myCommand.ExecuteReader()
            If myDRite.HasRows Then
                myDRite.Read()
                ' The client id is read by ordinal from SELECT *, so it depends on the column
                ' order of mb_Responses. String.Format turns a DBNull into an empty string instead
                ' of throwing.
                clid = String.Format("{0}", myDRite(3))

                ' A failure anywhere in this block is logged under 4601 and swallowed. That covers
                ' malformed XML, an absent reportCode, reportText or password column, or a
                ' non-numeric code. The status update below still runs, with reportMsg only partly
                ' rewritten.
                Try

                    Dim ds As New DataSet()
                    Dim rdr As XmlReader = XmlReader.Create(New System.IO.StringReader(reportMsg))

                    ' ReadXml infers the table shape from the message itself. Only the first
                    ' inferred table and its first row are used below, so extra rows are ignored.
                    ds.ReadXml(rdr)

                    If ds.Tables.Count > 0 Then
                        Dim reportText As String = Nothing
                        Dim drs As DataRow() = ds.Tables(0).Select()
                        Dim reportCode As Integer = 0

                        ' Non-numeric text throws into the inner Catch. The converted number
                        ' matters below, because the tag replacements search for it rather than
                        ' for the sent text: a sent 07 becomes 7.
                        reportCode = CInt(drs(0).Item("reportCode").ToString())
                        reportText = drs(0).Item("reportText").ToString()

                        ' A positive code is treated as a report id and resolved to the stored
                        ' code and text. A zero or negative code falls through to a lookup by
                        ' report text.
                        If reportCode > 0 Then

                            Dim getReportText As String = "SELECT reportCode, reportText FROM mb_Reports with(NOLOCK) WHERE reportID = @reportID AND ClientID = @clientID"

                            Dim com2 As New SqlCommand(getReportText, myConnDR)
                            com2.Parameters.AddWithValue("@reportID", reportCode)
                            com2.Parameters.AddWithValue("@clientID", clid)
                            Dim myDRte As SqlDataReader = com2.ExecuteReader()

                            If myDRte.HasRows Then
                                myDRte.Read()
                                ' Replace matches exact text, so it only fires when the tag has
                                ' this casing, no whitespace and the digits CInt produced. For
                                ' example, <REPORTCODE>7</REPORTCODE> with stored code X12 becomes
                                ' <REPORTCODE>X12</REPORTCODE>. A sent <REPORTCODE>07</REPORTCODE>
                                ' is left alone.
                                reportMsg = Replace(reportMsg, "<REPORTCODE>" & reportCode & "</REPORTCODE>", "<REPORTCODE>" & myDRte("reportCode") & "</REPORTCODE>")
                                ' The parser decoded & in reportText, so it is re-encoded here to
                                ' find the same span in the escaped message. The stored text is
                                ' inserted as it is, without escaping.
                                reportMsg = Replace(reportMsg, "<REPORTTEXT>" & Replace(reportText, "&", "&amp;") & "</REPORTTEXT>", "<REPORTTEXT>" & myDRte("reportText") & "</REPORTTEXT>")
                            End If
                            com2.Dispose()
                            myDRte.Close()
                            com2.Dispose()
                        Else


                            ' For a zero or negative code, the client's free text is matched
                            ' against that client's stored report texts to recover a code.
                            Dim getReportCode As String = "SELECT reportCode FROM mb_Reports with(NOLOCK) WHERE reportText = @reportText  AND ClientID = @clientID"

                            Dim com2 As New SqlCommand(getReportCode, myConnDR)
                            ' Parsing kept the doubled quotes, so they are undone before comparing
                            ' with the stored text: A&B''s is queried as A&B's. The null
                            ' coalescing keeps the parameter populated.
                            com2.Parameters.AddWithValue("@reportText", If(Replace(reportText, "''", "'"), ""))
                            com2.Parameters.AddWithValue("@clientID", clid)
                            Dim myDRte As SqlDataReader = com2.ExecuteReader()

                            If myDRte.HasRows Then
                                myDRte.Read()
                                ' The search uses the parsed code, so only
                                ' <REPORTCODE>0</REPORTCODE>, or the exact negative number, is
                                ' replaced. If no stored text matches, the tag keeps its sent
                                ' value.
                                reportMsg = Replace(reportMsg, "<REPORTCODE>" & reportCode & "</REPORTCODE>", "<REPORTCODE>" & myDRte("reportCode") & "</REPORTCODE>")
                            End If
                            com2.Dispose()
                            myDRte.Close()
                            com2.Dispose()
                        End If


                        ' When the message has no password element, the table has no such column.
                        ' DataRow.Item then throws into the inner Catch, and neither branch here
                        ' runs.
                        If drs(0).Item("password") IsNot Nothing Then
                            ' Compares the sent password with the password column of the response
                            ' row that myDRite is still positioned on.
                            If drs(0).Item("password").ToString() = myDRite("password") Then
                                ' The sent password is replaced by a verdict before the report is
                                ' stored, but only if the tag text matches exactly. Otherwise the
                                ' sent value stays in the saved report.
                                reportMsg = Replace(reportMsg, "<PASSWORD>" & drs(0).Item("password").ToString() & "</PASSWORD>", "<PASSWORD>CORRECT</PASSWORD>")
                                Dim src As String = "ADRES"
                                Dim typ As String = "PASC"
                                ' The Integer responseID is converted implicitly to its decimal
                                ' text for the event log. The source and type codes are passed
                                ' through unchanged.
                                Dim txt As String = responseID
                                Dim det As String = ""
                                Call BRIROTOEventLog(txt, src, typ, det)
                            Else
                                reportMsg = Replace(reportMsg, "<PASSWORD>" & drs(0).Item("password").ToString() & "</PASSWORD>", "<PASSWORD>INCORRECT</PASSWORD>")
                                Dim src As String = "ADRES"
                                Dim typ As String = "PASI"
                                Dim txt As String = responseID
                                Dim det As String = ""
                                Call BRIROTOEventLog(txt, src, typ, det)
                            End If
                        Else
                            reportMsg = Replace(reportMsg, "<PASSWORD>" & drs(0).Item("password").ToString() & "</PASSWORD>", "<PASSWORD>NOT CHECKED</PASSWORD>")
                            Dim src As String = "ADRES"
                            Dim typ As String = "PASN"
                            Dim txt As String = responseID
                            Dim det As String = ""
                            Call BRIROTOEventLog(txt, src, typ, det)
                        End If


                    End If
                Catch ex As Exception
                    ' Only the responseID is logged here, not the message, unlike the outer
                    ' handler.
                    Call logServerError(ex, 4601, "ResponseID=" & responseID & ";")
                End Try

                Dim objrs = New ADODB.Recordset
                Dim SQLo As String
                SQLo = " "
                ' Picks the update by current status. Any status other than declined, incident or
                ' closed becomes closed, declined keeps its status, and incident is written back
                ' as incident. A row already closed matches no branch, so SQLo keeps its single
                ' space. Each of the three statements stamps report, coordinates, done=0 and
                ' endTime.
                If (myDRite("status") <> "declined" And myDRite("status") <> "incident" And myDRite("status") <> "closed") Then
                    SQLo = "UPDATE mb_Responses SET status='closed', done=0, report=@report, latitude=@latitude, longitude=@longitude, endTime=getDate() WHERE responseID=" & responseID
                ElseIf (myDRite("status") = "declined") Then
                    SQLo = "UPDATE mb_Responses SET done=0, report=@report, latitude=@latitude, longitude=@longitude, endTime=getDate() WHERE responseID=" & responseID
                ElseIf (myDRite("status") = "incident") Then
                    SQLo = "UPDATE mb_Responses SET done=0, status='incident', report=@report, latitude=@latitude, longitude=@longitude, endTime=getDate() WHERE responseID=" & responseID
                End If

                Dim myCommanda As New SqlCommand(SQLo, myConnDR)
                ' The stored report has the quote doubling reversed, but it keeps the &amp;
                ' entities and the dropped semicolons. A sent A&B's; is saved as A&amp;B's.
                myCommanda.Parameters.AddWithValue("@report", If(Replace(reportMsg, "''", "'"), ""))
                myCommanda.Parameters.AddWithValue("@latitude", If(latitude, ""))
                myCommanda.Parameters.AddWithValue("@longitude", If(longitude, ""))
                myCommanda.ExecuteNonQuery()
                myCommanda.Dispose()

                ' Only login rows currently in 'response' state are reopened, so a device in any
                ' other login state keeps it. The mb_deviceNumber update below reopens the device
                ' regardless of its status.
                Dim updatecar As String = "UPDATE mb_loginTable SET status='Open' WHERE deviceID=@deviceID AND status='response'"
                Dim com As New SqlCommand(updatecar, myConnDR)
                com.Parameters.AddWithValue("@deviceID", myDRite("deviceID").ToString())
                com.ExecuteNonQuery()
                com.Dispose()

                Dim updateMobileDevice As String = "UPDATE mb_deviceNumber SET status='Open' WHERE deviceID=@deviceID"
                Dim commanda As New SqlCommand(updateMobileDevice, myConnDR)
                commanda.Parameters.AddWithValue("@deviceID", myDRite("deviceID").ToString())
                commanda.ExecuteNonQuery()
                commanda.Dispose()

                ' Only this pass calls LogMessageToLSN; the FindU pass does not.
                Call LogMessageToLSN(responseID, myDRite("deviceID").ToString(), "closed")
                ' Success is recorded before the close event is logged. If BRIROTOEventLog throws,
                ' the outer Catch replaces this with a failure even though every update has
                ' already run.
                fileResponseReport = New boolMessage(True, "The report was filed successfully")

                Dim closeSrc As String = "ADRES"
                Dim closeTyp As String = "CLS"
                Dim closeTxt As String = responseID
                Dim closeDet As String = ""
                Call BRIROTOEventLog(closeTxt, closeSrc, closeTyp, closeDet)

            End If 'closes records if
            myDRite.Close()
        Catch ex As Exception
            ' Before logging, the password content is masked. The lazy, case-insensitive,
            ' single-line pattern masks each tag separately, even across line breaks: <password>a
            ' b</password> becomes <PASSWORD>***</PASSWORD>. At this point reportMsg may hold the
            ' escaped or verdict form rather than the raw text.
            Call logServerError(ex, 46, "reportMessage: " & Regex.Replace(If(reportMsg, ""), "<PASSWORD>.*?</PASSWORD>", "<PASSWORD>***</PASSWORD>", RegexOptions.IgnoreCase Or RegexOptions.Singleline) & "; responseID=" & responseID & ";barcode=" & barcode & ";address=" & address)
            fileResponseReport = New boolMessage(False, ex.Message)
        Finally
            ' Disposing the connections also closes any reader still open on them, which is why
            ' myDRite is only released here.
            If Not IsNothing(myCommand) Then
                myCommand.Dispose()
                myCommand = Nothing
            End If
            If Not IsNothing(myConnRec) Then
                myConnRec.Dispose()
                myConnRec = Nothing
            End If
            If Not IsNothing(myConnDR) Then
                myConnDR.Dispose()
                myConnDR = Nothing
            End If
            If Not IsNothing(myDRite) Then
                myDRite = Nothing
            End If


            ' The second pass always runs. It repeats the same steps against mb_ResponsesFindU,
            ' starting again from the raw message and reusing the variables released above.
            Try
                reportMsg = Replace(reportIn, "'", "''")
                reportMsg = Replace(reportMsg, ";", "")
                reportMsg = Replace(reportMsg, "&", "&amp;")

                myConnRec = New SqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString())
                myConnRec.Open()

                myConnDR = New SqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString())
                myConnDR.Open()

                Dim clid As String = Nothing
                Dim sqlGetClientID As String = "SELECT * FROM mb_ResponsesFindU with(NOLOCK) WHERE responseID=" & responseID
                myCommand = New SqlCommand(sqlGetClientID, myConnRec)
                myDRite = myCommand.ExecuteReader()
                If myDRite.HasRows Then
                    myDRite.Read()
                    ' The client id is again taken from the fourth column, this time of
                    ' mb_ResponsesFindU.
                    clid = String.Format("{0}", myDRite(3))


                    Try

                        Dim ds As New DataSet()
                        Dim rdr As XmlReader = XmlReader.Create(New System.IO.StringReader(reportMsg))

                        ds.ReadXml(rdr)

                        If ds.Tables.Count > 0 Then
                            Dim reportText As String = Nothing
                            Dim drs As DataRow() = ds.Tables(0).Select()
                            Dim reportCode As Integer = 0

                            reportCode = CInt(drs(0).Item("reportCode").ToString())
                            reportText = drs(0).Item("reportText").ToString()

                            ' Unlike the first pass, a positive code here only swaps the code; the
                            ' report text stays as sent.
                            If reportCode > 0 Then

                                Dim getReportCode As String = "SELECT reportCode FROM mb_Reports with(NOLOCK) WHERE reportID = @reportID AND ClientID = @clientID"

                                Dim com2 As New SqlCommand(getReportCode, myConnDR)
                                com2.Parameters.AddWithValue("@reportID", reportCode)
                                com2.Parameters.AddWithValue("@clientID", clid)
                                Dim myDRte As SqlDataReader = com2.ExecuteReader()

                                If myDRte.HasRows Then
                                    myDRte.Read()
                                    reportMsg = Replace(reportMsg, "<REPORTCODE>" & reportCode & "</REPORTCODE>", "<REPORTCODE>" & myDRte("reportCode") & "</REPORTCODE>")
                                End If
                                com2.Dispose()
                                myDRte.Close()
                                com2.Dispose()
                            Else


                                Dim getReportCode As String = "SELECT reportCode FROM mb_Reports with(NOLOCK) WHERE reportText = @reportText  AND ClientID = @clientID"

                                Dim com2 As New SqlCommand(getReportCode, myConnDR)
                                com2.Parameters.AddWithValue("@reportText", If(Replace(reportText, "''", "'"), ""))
                                com2.Parameters.AddWithValue("@clientID", clid)
                                Dim myDRte As SqlDataReader = com2.ExecuteReader()

                                If myDRte.HasRows Then
                                    myDRte.Read()
                                    reportMsg = Replace(reportMsg, "<REPORTCODE>" & reportCode & "</REPORTCODE>", "<REPORTCODE>" & myDRte("reportCode") & "</REPORTCODE>")
                                End If
                                com2.Dispose()
                                myDRte.Close()
                                com2.Dispose()
                            End If


                            ' Same verdict rewrite as in the first pass, logged with the FURES
                            ' family of event codes.
                            If drs(0).Item("password") IsNot Nothing Then
                                If drs(0).Item("password").ToString() = myDRite("password") Then
                                    reportMsg = Replace(reportMsg, "<PASSWORD>" & drs(0).Item("password").ToString() & "</PASSWORD>", "<PASSWORD>CORRECT</PASSWORD>")
                                    Dim src As String = "FURES"
                                    Dim typ As String = "FPASC"
                                    Dim txt As String = responseID
                                    Dim det As String = ""
                                    Call BRIROTOEventLog(txt, src, typ, det)
                                Else
                                    reportMsg = Replace(reportMsg, "<PASSWORD>" & drs(0).Item("password").ToString() & "</PASSWORD>", "<PASSWORD>INCORRECT</PASSWORD>")
                                    Dim src As String = "FURES"
                                    Dim typ As String = "FPASI"
                                    Dim txt As String = responseID
                                    Dim det As String = ""
                                    Call BRIROTOEventLog(txt, src, typ, det)
                                End If
                            Else
                                reportMsg = Replace(reportMsg, "<PASSWORD>" & drs(0).Item("password").ToString() & "</PASSWORD>", "<PASSWORD>NOT CHECKED</PASSWORD>")
                                Dim src As String = "FURES"
                                Dim typ As String = "FPASN"
                                Dim txt As String = responseID
                                Dim det As String = ""
                                Call BRIROTOEventLog(txt, src, typ, det)
                            End If


                        End If
                    Catch ex As Exception
                        ' As in the first pass, the FindU update still runs after a parse or
                        ' lookup failure here.
                        Call logServerError(ex, 4601, "ResponseID=" & responseID & ";")
                    End Try

                    Dim objrs = New ADODB.Recordset
                    Dim SQLo As String
                    SQLo = " "
                    ' Same status rules as the first pass, applied to the FindU row.
                    If (myDRite("status") <> "declined" And myDRite("status") <> "incident" And myDRite("status") <> "closed") Then
                        SQLo = "UPDATE mb_ResponsesFindU SET status='closed', done=0, report=@report, latitude=@latitude, longitude=@longitude, endTime=getDate() WHERE responseID=" & responseID
                    ElseIf (myDRite("status") = "declined") Then
                        SQLo = "UPDATE mb_ResponsesFindU SET done=0, report=@report, latitude=@latitude, longitude=@longitude, endTime=getDate() WHERE responseID=" & responseID
                    ElseIf (myDRite("status") = "incident") Then
                        SQLo = "UPDATE mb_ResponsesFindU SET done=0, status='incident', report=@report, latitude=@latitude, longitude=@longitude, endTime=getDate() WHERE responseID=" & responseID

                    End If

                    Dim myCom As New SqlCommand(SQLo, myConnDR)
                    myCom.Parameters.AddWithValue("@report", If(Replace(reportMsg, "''", "'"), ""))
                    myCom.Parameters.AddWithValue("@latitude", If(latitude, ""))
                    myCom.Parameters.AddWithValue("@longitude", If(longitude, ""))
                    myCom.ExecuteNonQuery()
                    myCom.Dispose()

                    Dim updatecar As String = "UPDATE mb_loginTable SET status='Open' WHERE deviceID=@deviceID AND status='response'"
                    Dim com As New SqlCommand(updatecar, myConnDR)
                    com.Parameters.AddWithValue("@deviceID", myDRite("deviceID").ToString())
                    com.ExecuteNonQuery()
                    com.Dispose()

                    Dim updateMobileDevice As String = "UPDATE mb_deviceNumber SET status='Open' WHERE deviceID=@deviceID"
                    Dim commanda As New SqlCommand(updateMobileDevice, myConnDR)
                    commanda.Parameters.AddWithValue("@deviceID", myDRite("deviceID").ToString())
                    commanda.ExecuteNonQuery()
                    commanda.Dispose()

                    ' This overwrites the first pass's result whenever a FindU row exists.
                    fileResponseReport = New boolMessage(True, "The report was filed successfully")

                    Dim closeSrc As String = "FURES"
                    Dim closeTyp As String = "FCLS"
                    Dim closeTxt As String = responseID
                    Dim closeDet As String = ""
                    Call BRIROTOEventLog(closeTxt, closeSrc, closeTyp, closeDet)

                End If 'closes records if
                myDRite.Close()
            Catch ex As Exception
                ' A failure here turns the overall result into a failure, even if the mb_Responses
                ' pass succeeded.
                Call logServerError(ex, 46, "reportMessage: " & Regex.Replace(If(reportMsg, ""), "<PASSWORD>.*?</PASSWORD>", "<PASSWORD>***</PASSWORD>", RegexOptions.IgnoreCase Or RegexOptions.Singleline) & "; responseID=" & responseID & ";barcode=" & barcode & ";address=" & address)
                fileResponseReport = New boolMessage(False, ex.Message)
            Finally
                If Not IsNothing(myCommand) Then
                    myCommand.Dispose()
                    myCommand = Nothing
                End If
                If Not IsNothing(myConnRec) Then
                    myConnRec.Dispose()
                    myConnRec = Nothing
                End If
                If Not IsNothing(myConnDR) Then
                    myConnDR.Dispose()
                    myConnDR = Nothing
                End If
                If Not IsNothing(myDRite) Then
                    myDRite = Nothing
                End If
            End Try
        End Try
    End Function

    ''' <summary>
    ''' Records the arrival coordinates for a response through the mb_logArrival stored procedure.
    ''' True only means the procedure ran and both outputs converted. The procedure's own verdict
    ''' travels in the message text, and retInt is read but not returned.
    ''' </summary>
    <WebMethod()> _
       Public Function logArrival(ByVal responseID As Integer, ByVal arriveLat As String, ByVal arriveLong As String) As boolMessage
        Dim db As Database = Nothing
        Dim dbCommand As System.Data.Common.DbCommand = Nothing
        Dim msg As String = Nothing
        Dim retValue As Integer = Nothing
        Try
            ' CreateDatabase with no name resolves the default database from configuration on
            ' every call.
            db = DatabaseFactory.CreateDatabase()
            dbCommand = db.GetStoredProcCommand("mb_logArrival")
            db.AddInParameter(dbCommand, "responseID", DbType.Int32, responseID)
            db.AddInParameter(dbCommand, "arriveLat", DbType.String, arriveLat)
            db.AddInParameter(dbCommand, "arriveLong", DbType.String, arriveLong)
            ' A size of -1 declares the string output without a fixed length limit.
            db.AddOutParameter(dbCommand, "retStr", DbType.String, -1)
            db.AddOutParameter(dbCommand, "retInt", DbType.Int32, -1)
            db.ExecuteNonQuery(dbCommand)
            ' retInt is converted first. If the procedure leaves either output null, the
            ' conversion throws and the caller receives False with the exception text.
            retValue = CInt(db.GetParameterValue(dbCommand, "retInt"))
            msg = CStr(db.GetParameterValue(dbCommand, "retStr"))
            logArrival = New boolMessage(True, msg)

        Catch ex As Exception
            ' msg is assigned only after both conversions, so it is normally Nothing in this log
            ' entry.
            logArrival = New boolMessage(False, ex.Message)
            Call logServerError(ex, 50103, "logArrival. responseID=" & responseID & "; msg=" & msg)
        Finally
            If Not IsNothing(dbCommand) Then
                dbCommand.Dispose()
                dbCommand = Nothing
            End If
            If Not IsNothing(db) Then
                db = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Same contract as logArrival, but it calls mb_logArrivalFindU for responses kept in the FindU
    ''' table.
    ''' </summary>
    <WebMethod()> _
       Public Function logArrivalFindU(ByVal responseID As Integer, ByVal arriveLat As String, ByVal arriveLong As String) As boolMessage
        Dim db As Database = Nothing
        Dim dbCommand As System.Data.Common.DbCommand = Nothing
        Dim msg As String = Nothing
        Dim retValue As Integer = Nothing
        Try
            db = DatabaseFactory.CreateDatabase()
            dbCommand = db.GetStoredProcCommand("mb_logArrivalFindU")
            db.AddInParameter(dbCommand, "responseID", DbType.Int32, responseID)
            db.AddInParameter(dbCommand, "arriveLat", DbType.String, arriveLat)
            db.AddInParameter(dbCommand, "arriveLong", DbType.String, arriveLong)
            db.AddOutParameter(dbCommand, "retStr", DbType.String, -1)
            db.AddOutParameter(dbCommand, "retInt", DbType.Int32, -1)
            db.ExecuteNonQuery(dbCommand)
            retValue = CInt(db.GetParameterValue(dbCommand, "retInt"))
            msg = CStr(db.GetParameterValue(dbCommand, "retStr"))
            logArrivalFindU = New boolMessage(True, msg)

        Catch ex As Exception
            logArrivalFindU = New boolMessage(False, ex.Message)
            ' This uses the same error code and the logArrival prefix, so entries from the two
            ' arrival methods look alike in the log.
            Call logServerError(ex, 50103, "logArrival. responseID=" & responseID & "; msg=" & msg)
        Finally
            If Not IsNothing(dbCommand) Then
                dbCommand.Dispose()
                dbCommand = Nothing
            End If
            If Not IsNothing(db) Then
                db = Nothing
            End If
        End Try
    End Function


    ''' <summary>
    ''' The XmlElement attributes make SOAP clients send arriveLat and arriveLong, the element names
    ''' the arrival methods use. The procedure mb_logOutOfAreaArrival_1 receives them as latitude
    ''' and longitude. Result handling matches logArrival.
    ''' </summary>
    <WebMethod()> _
    Public Function logOutOfAreaArrival(ByVal responseID As Integer, <System.Xml.Serialization.XmlElement("arriveLat")> ByVal latitude As String, <System.Xml.Serialization.XmlElement("arriveLong")> ByVal longitude As String) As boolMessage
        Dim db As Database = Nothing
        Dim dbCommand As System.Data.Common.DbCommand = Nothing
        Dim msg As String = Nothing
        Dim retValue As Integer = Nothing
        Try
            db = DatabaseFactory.CreateDatabase()
            dbCommand = db.GetStoredProcCommand("mb_logOutOfAreaArrival_1")
            db.AddInParameter(dbCommand, "responseID", DbType.Int32, responseID)
            db.AddInParameter(dbCommand, "latitude", DbType.String, latitude)
            db.AddInParameter(dbCommand, "longitude", DbType.String, longitude)
            db.AddOutParameter(dbCommand, "retStr", DbType.String, -1)
            db.AddOutParameter(dbCommand, "retInt", DbType.Int32, -1)
            db.ExecuteNonQuery(dbCommand)
            retValue = CInt(db.GetParameterValue(dbCommand, "retInt"))
            msg = CStr(db.GetParameterValue(dbCommand, "retStr"))
            logOutOfAreaArrival = New boolMessage(True, msg)

        Catch ex As Exception
            logOutOfAreaArrival = New boolMessage(False, ex.Message)
            Call logServerError(ex, 50103, "logOutOfAreaException. responseID=" & responseID & "; msg=" & msg)
        Finally
            If Not IsNothing(dbCommand) Then
                dbCommand.Dispose()
                dbCommand = Nothing
            End If
            If Not IsNothing(db) Then
                db = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Records a disputed client address with the given coordinates via
    ''' mb_logDisputeClientAddress_1. The SOAP element names stay latitude and longitude, and result
    ''' handling matches logArrival.
    ''' </summary>
    <WebMethod()> _
    Public Function logDisputeClientAddress(ByVal responseID As Integer, ByVal latitude As String, ByVal longitude As String) As boolMessage
        Dim db As Database = Nothing
        Dim dbCommand As System.Data.Common.DbCommand = Nothing
        Dim msg As String = Nothing
        Dim retValue As Integer = Nothing
        Try
            db = DatabaseFactory.CreateDatabase()
            dbCommand = db.GetStoredProcCommand("mb_logDisputeClientAddress_1")
            db.AddInParameter(dbCommand, "responseID", DbType.Int32, responseID)
            db.AddInParameter(dbCommand, "latitude", DbType.String, latitude)
            db.AddInParameter(dbCommand, "longitude", DbType.String, longitude)
            db.AddOutParameter(dbCommand, "retStr", DbType.String, -1)
            db.AddOutParameter(dbCommand, "retInt", DbType.Int32, -1)
            db.ExecuteNonQuery(dbCommand)
            retValue = CInt(db.GetParameterValue(dbCommand, "retInt"))
            msg = CStr(db.GetParameterValue(dbCommand, "retStr"))
            logDisputeClientAddress = New boolMessage(True, msg)

        Catch ex As Exception
            logDisputeClientAddress = New boolMessage(False, ex.Message)
            ' The entry uses the out-of-area prefix and the shared 50103 code, so it names
            ' logOutOfAreaException rather than this method.
            Call logServerError(ex, 50103, "logOutOfAreaException. responseID=" & responseID & "; msg=" & msg)

        Finally
            If Not IsNothing(dbCommand) Then
                dbCommand.Dispose()
                dbCommand = Nothing
            End If
            If Not IsNothing(db) Then
                db = Nothing
            End If
        End Try
    End Function


End Class
