Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Web
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Math

Imports ADODB

Imports System.Web.HttpContext
Imports System.Configuration
Imports System.Data.SqlTypes
Imports System.Net.Mail
Imports System.Security.Permissions

Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Partial Public Class mobile
    Inherits System.Web.Services.WebService

    'VERY HEAVY, USED NOW VERY SPARINGLY DURING DEVICE STARTUP OR POLLING TO UPDATE THE CLIENT SOFTWARE
    <WebMethod()> _
    Public Function getDeviceUpdate(ByVal deviceID As String) As String()
        ' Starts as Nothing and gains one slot per message through ReDim Preserve. If no section
        ' adds a message, or the outer block fails before the first one, the caller receives
        ' Nothing rather than an empty array.
        Dim responseArray() As String
        ' Holds the next free slot in responseArray and the count of messages so far. All seven
        ' sections below share it, so messages come back in section order: active responses,
        ' active FindU responses, cancelled responses, cancelled FindU responses, breaks, panics,
        ' then pending updates.
        Dim x As Integer = 0
        Try
            ' If the mainDBConnString entry is missing, ToString throws here. The outer catch logs
            ' it and the method returns Nothing without recording a heartbeat.
            Dim connstr = System.Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString
            Dim con As SqlClient.SqlConnection = New SqlClient.SqlConnection(connstr)
            con.Open()
            ' The UPDATE statements run on this second connection. Each section keeps a
            ' SqlDataReader open on con while it loops, and without MARS a SqlClient connection
            ' can't run another command while a reader is open on it.
            Dim updatecon As SqlClient.SqlConnection = New SqlClient.SqlConnection(connstr)
            updatecon.Open()

            Try
                ' Picks this device's responses that are still requested or transmitted, with done
                ' 0, 4 or -1, requested within the last 360 seconds. A row requested 300 seconds
                ' ago is picked up; one requested 400 seconds ago is not. A row that fails below
                ' gets done=-1, which keeps it inside this filter, so it is retried on the next
                ' poll while the window lasts.
                Dim q As String = "SELECT mb_Responses.* FROM mb_Responses with(NOLOCK) WHERE ((mb_Responses.status='requested') OR (mb_Responses.status='transmitted')) AND ((mb_Responses.done=0) OR (mb_Responses.done=4) OR (mb_Responses.done=-1)) AND (mb_Responses.deviceID=@deviceID) AND (mb_Responses.requestTime > DATEADD(SECOND, -360, getDate()))"
                Dim comm As SqlClient.SqlCommand = New SqlClient.SqlCommand(q, con)
                ' If() turns a Nothing device ID into an empty string, so the parameter is always
                ' sent with a value.
                comm.Parameters.AddWithValue("@deviceID", If(deviceID, ""))
                Dim rdr As SqlClient.SqlDataReader
                rdr = comm.ExecuteReader
                If rdr.HasRows Then
                    While rdr.Read
                        ' Each row has its own Try, so a failing response is marked and logged
                        ' while the loop goes on to the next row.
                        Try
                            Dim msgClusterA As String = Nothing
                            Dim getResponse As Database = Nothing
                            Dim getResponseCMD As System.Data.Common.DbCommand = Nothing

                            Try
                                ' The message text is not built here. It comes back from the
                                ' mb_GetResponseMsgCluster stored procedure in its outString
                                ' output parameter, through the default Enterprise Library
                                ' database rather than through con or updatecon.
                                getResponse = DatabaseFactory.CreateDatabase()
                                getResponseCMD = getResponse.GetStoredProcCommand("mb_GetResponseMsgCluster")
                                getResponse.AddInParameter(getResponseCMD, "responseID", DbType.Int32, rdr.Item("responseID"))
                                getResponse.AddOutParameter(getResponseCMD, "outString", DbType.String, -1)
                                getResponse.ExecuteNonQuery(getResponseCMD)
                                msgClusterA = getResponse.GetParameterValue(getResponseCMD, "outString")

                            Catch ex As Exception
                                Dim boolMessage As New boolMessage(False, ex.Message)
                                logServerError(ex, 41)
                                ' Rethrowing hands the failure to the row-level catch below, which
                                ' adds no message for this row, marks it done=-1 and reopens the
                                ' device.
                                Throw
                            Finally
                                If Not IsNothing(getResponseCMD) Then
                                    getResponseCMD.Dispose()
                                    getResponseCMD = Nothing
                                End If
                                If Not IsNothing(getResponse) Then
                                    getResponse = Nothing
                                End If
                            End Try

                            ' The message is added before the row is marked transmitted. If the
                            ' UPDATE after it throws, the message stays in the array while the
                            ' catch sets done=-1, so the same response is selected again on a
                            ' later poll.
                            ReDim Preserve responseArray(x)
                            responseArray(x) = msgClusterA
                            x = x + 1

                            ' done=0 with status 'transmitted' still matches the query above. The
                            ' same response is therefore sent again on every poll until its status
                            ' or done value changes elsewhere or the 360-second window passes.
                            Dim q2 As String = "UPDATE mb_Responses SET transmitTime=getDate(), done=0, status='transmitted' WHERE responseID=@responseID"
                            Dim comm2 As SqlClient.SqlCommand = New SqlClient.SqlCommand(q2, updatecon)
                            comm2.Parameters.AddWithValue("@responseID", rdr.Item("responseID"))
                            comm2.ExecuteNonQuery()
                            comm2.Dispose()

                            Dim eventCode As String = "ADRES"
                            Dim eventResult As String = "TRAN"
                            Dim linkID As String = rdr.Item("responseID")
                            ' ADLHEventLog catches its own exceptions and returns a boolMessage,
                            ' which is discarded here, so a failed event-log write never reaches
                            ' the catch below.
                            Call ADLHEventLog(linkID, eventCode, eventResult, deviceID)
                        Catch ex As Exception
                            logServerError(ex, 9001)
                            ' This UPDATE runs inside the Catch. If it throws as well, the
                            ' exception leaves the While loop for the section catch, and the
                            ' remaining rows of this section are not processed.
                            Dim q2 As String = "UPDATE mb_Responses SET transmitTime=getDate(), done=-1 WHERE responseID=@responseID"
                            Dim comm2 As SqlClient.SqlCommand = New SqlClient.SqlCommand(q2, updatecon)
                            comm2.Parameters.AddWithValue("@responseID", rdr.Item("responseID"))
                            comm2.ExecuteNonQuery()
                            comm2.Dispose()

                            'MARK DEVICE AS OPEN TO RECEIVE NEW REQUEST
                            'SINCE SOMETHING WENT WRONG DURING TRANSMISSION
                            Dim devq2 As String = "UPDATE mb_loginTable SET status='Open' WHERE deviceID=@deviceID AND logoutTime IS NULL"
                            Dim devcomm2 As SqlClient.SqlCommand = New SqlClient.SqlCommand(devq2, updatecon)
                            devcomm2.Parameters.AddWithValue("@deviceID", If(deviceID, ""))
                            devcomm2.ExecuteNonQuery()
                            devcomm2.Dispose()

                        End Try
                    End While
                End If
                rdr.Close()
                comm.Dispose()
            Catch ex As Exception
                ' Logs the failure and moves on to the next section; the outer catch is not
                ' reached.
                logServerError(ex, 26)
            End Try

            Try
                ' Uses the same selection as the mb_Responses query (statuses, done values 0, 4 or
                ' -1, 360-second window), applied to mb_ResponsesFindU.
                Dim q As String = "SELECT mb_ResponsesFindU.* FROM mb_ResponsesFindU with(NOLOCK) WHERE ((mb_ResponsesFindU.status='requested') OR (mb_ResponsesFindU.status='transmitted')) AND ((mb_ResponsesFindU.done=0) OR (mb_ResponsesFindU.done=4) OR (mb_ResponsesFindU.done=-1)) AND (mb_ResponsesFindU.deviceID=@deviceID) AND (mb_ResponsesFindU.requestTime > DATEADD(SECOND, -360, getDate()))"
                Dim comm As SqlClient.SqlCommand = New SqlClient.SqlCommand(q, con)
                comm.Parameters.AddWithValue("@deviceID", If(deviceID, ""))
                Dim rdr As SqlClient.SqlDataReader
                rdr = comm.ExecuteReader
                If rdr.HasRows Then
                    While rdr.Read
                        Try
                            Dim msgClusterA As String = Nothing
                            ' Unlike the first section, the locate message is built here from the
                            ' row's own columns rather than by a stored procedure.
                            msgClusterA = "<msg><dvc>" & rdr.Item("deviceID") & "</dvc><cmd>" & Enums.APP_Commands.locate & "</cmd>"
                            ' The content holds eleven pipe-separated fields in this order:
                            ' responseID, controlMessage, 'CLIENT: ' with controlMessage and ';
                            ' ADDRESS: ' with addressInfo, siteInfo, passwordOptions, keyHolders,
                            ' alarmType, main report options, secondary report options, password,
                            ' and panic report options.
                            msgClusterA = msgClusterA & "<content>" & rdr.Item("responseID") & "|" & formatText(rdr.Item("controlMessage")) & "|CLIENT: " & formatText(rdr.Item("controlMessage")) & "; ADDRESS: " & formatText(rdr.Item("addressInfo")) & "|" & formatText(rdr.Item("siteInfo")) & "|" & formatArray(rdr.Item("passwordOptions")) & "|" & formatArray(rdr.Item("keyHolders")) & "|"
                            msgClusterA = msgClusterA & formatText(rdr.Item("alarmType")) & "|" & getReportOptions(Enums.ReportOptionType.select_Main_Report) & "|" & getReportOptions(Enums.ReportOptionType.select_Secondary_Report) & "|" & formatText(rdr.Item("password")) & "|" & getReportOptions(Enums.ReportOptionType.select_Panic_Report) & "</content></msg>"
                            Call logServerError(New Exception("locate message built for responseID=" & rdr.Item("responseID")), 9002, "mobileEngine")

                            ReDim Preserve responseArray(x)
                            responseArray(x) = msgClusterA
                            x = x + 1

                            ' As in the first section, done=0 with status 'transmitted' still
                            ' matches the selection, so the locate message is rebuilt and resent
                            ' on each poll within the window. No ADLHEventLog row is written for
                            ' this table.
                            Dim q2 As String = "UPDATE mb_ResponsesFindU SET transmitTime=getDate(), done=0, status='transmitted' WHERE responseID=@responseID"
                            Dim comm2 As SqlClient.SqlCommand = New SqlClient.SqlCommand(q2, updatecon)
                            comm2.Parameters.AddWithValue("@responseID", rdr.Item("responseID"))
                            comm2.ExecuteNonQuery()
                            comm2.Dispose()
                        Catch ex As Exception
                            logServerError(ex, 9001)
                            Dim q2 As String = "UPDATE mb_ResponsesFindU SET transmitTime=getDate(), done=-1 WHERE responseID=@responseID"
                            Dim comm2 As SqlClient.SqlCommand = New SqlClient.SqlCommand(q2, updatecon)
                            comm2.Parameters.AddWithValue("@responseID", rdr.Item("responseID"))
                            comm2.ExecuteNonQuery()
                            comm2.Dispose()

                            'MARK DEVICE AS OPEN TO RECEIVE NEW REQUEST
                            'SINCE SOMETHING WENT WRONG DURING TRANSMISSION
                            Dim devq2 As String = "UPDATE mb_loginTable SET status='Open' WHERE deviceID=@deviceID AND logoutTime IS NULL"
                            Dim devcomm2 As SqlClient.SqlCommand = New SqlClient.SqlCommand(devq2, updatecon)
                            devcomm2.Parameters.AddWithValue("@deviceID", If(deviceID, ""))
                            devcomm2.ExecuteNonQuery()
                            devcomm2.Dispose()
                        End Try
                    End While
                End If
                rdr.Close()
                comm.Dispose()
            Catch ex As Exception
                logServerError(ex, 26)
            End Try

            'COLLECT ANY EXISTING CANCEL COMMANDS SO CLIENT KNOWS
            Try
                ' Cancels are chosen by done 2 or -1 and by an endTime within the last 360
                ' seconds, not by requestTime.
                Dim q As String = "SELECT mb_Responses.* FROM mb_Responses with(NOLOCK) WHERE (mb_Responses.status='cancelled') and ((mb_Responses.done=2) OR (mb_Responses.done=-1)) AND (mb_Responses.deviceID=@deviceID) AND (DATEDIFF(SECOND, mb_Responses.endTime, getDate()) < 360)"
                Dim comm As SqlClient.SqlCommand = New SqlClient.SqlCommand(q, con)
                comm.Parameters.AddWithValue("@deviceID", If(deviceID, ""))
                Dim rdr As SqlClient.SqlDataReader
                rdr = comm.ExecuteReader
                If rdr.HasRows Then
                    While rdr.Read

                        Try
                            Dim msgClusterA As String = Nothing
                            ' The content is only the response ID and the word cancelled, for
                            ' example '17|cancelled'.
                            msgClusterA = "<msg><dvc>" & rdr.Item("deviceID") & "</dvc><cmd>" & Enums.APP_Commands.canceltask & "</cmd>"
                            msgClusterA = msgClusterA & "<content>" & rdr.Item("responseID") & "|cancelled</content></msg>"

                            ReDim Preserve responseArray(x)
                            responseArray(x) = msgClusterA
                            x = x + 1

                            ' done=0 takes the row out of this filter (done 2 or -1), and its
                            ' 'cancelled' status keeps it out of the active-response query, so
                            ' each cancel is sent once unless it fails.
                            Dim q2 As String = "UPDATE mb_Responses SET transmitTime=getDate(), status='cancelled', done=0 WHERE responseID=@responseID"
                            Dim comm2 As SqlClient.SqlCommand = New SqlClient.SqlCommand(q2, updatecon)
                            comm2.Parameters.AddWithValue("@responseID", rdr.Item("responseID"))
                            comm2.ExecuteNonQuery()
                            comm2.Dispose()

                            'MARK DEVICE AS OPEN TO RECEIVE NEW REQUEST
                            Dim devq2 As String = "UPDATE mb_loginTable SET status='Open' WHERE deviceID=@deviceID AND logoutTime IS NULL"
                            Dim devcomm2 As SqlClient.SqlCommand = New SqlClient.SqlCommand(devq2, updatecon)
                            ' The device ID comes from the row, which the WHERE clause has already
                            ' matched to the argument.
                            devcomm2.Parameters.AddWithValue("@deviceID", rdr.Item("deviceID"))
                            devcomm2.ExecuteNonQuery()
                            devcomm2.Dispose()
                        Catch ex As Exception
                            ' A failed cancel is only set back to done=-1 so that it is collected
                            ' again; transmitTime and the device's login status are left
                            ' unchanged.
                            logServerError(ex, 0)
                            Dim q2 As String = "UPDATE mb_Responses SET done=-1 WHERE responseID=@responseID"
                            Dim comm2 As SqlClient.SqlCommand = New SqlClient.SqlCommand(q2, updatecon)
                            comm2.Parameters.AddWithValue("@responseID", rdr.Item("responseID"))
                            comm2.ExecuteNonQuery()
                            comm2.Dispose()
                        End Try
                    End While
                End If
                rdr.Close()
                comm.Dispose()
            Catch ex As Exception
                logServerError(ex, 0)
            End Try

            Try
                ' Handles cancelled rows of mb_ResponsesFindU the same way as the mb_Responses
                ' cancels above.
                Dim q As String = "SELECT mb_ResponsesFindU.* FROM mb_ResponsesFindU with(NOLOCK) WHERE (mb_ResponsesFindU.status='cancelled') and ((mb_ResponsesFindU.done=2) OR (mb_ResponsesFindU.done=-1)) AND (mb_ResponsesFindU.deviceID=@deviceID) AND (DATEDIFF(SECOND, mb_ResponsesFindU.endTime, getDate()) < 360)"
                Dim comm As SqlClient.SqlCommand = New SqlClient.SqlCommand(q, con)
                comm.Parameters.AddWithValue("@deviceID", If(deviceID, ""))
                Dim rdr As SqlClient.SqlDataReader
                rdr = comm.ExecuteReader
                If rdr.HasRows Then
                    While rdr.Read

                        Try
                            Dim msgClusterA As String = Nothing
                            msgClusterA = "<msg><dvc>" & rdr.Item("deviceID") & "</dvc><cmd>" & Enums.APP_Commands.canceltask & "</cmd>"
                            msgClusterA = msgClusterA & "<content>" & rdr.Item("responseID") & "|cancelled</content></msg>"

                            ReDim Preserve responseArray(x)
                            responseArray(x) = msgClusterA
                            x = x + 1

                            Dim q2 As String = "UPDATE mb_ResponsesFindU SET transmitTime=getDate(), status='cancelled', done=0 WHERE responseID=@responseID"
                            Dim comm2 As SqlClient.SqlCommand = New SqlClient.SqlCommand(q2, updatecon)
                            comm2.Parameters.AddWithValue("@responseID", rdr.Item("responseID"))
                            comm2.ExecuteNonQuery()
                            comm2.Dispose()

                            'MARK DEVICE AS OPEN TO RECEIVE NEW REQUEST
                            Dim devq2 As String = "UPDATE mb_loginTable SET status='Open' WHERE deviceID=@deviceID AND logoutTime IS NULL"
                            Dim devcomm2 As SqlClient.SqlCommand = New SqlClient.SqlCommand(devq2, updatecon)
                            devcomm2.Parameters.AddWithValue("@deviceID", rdr.Item("deviceID"))
                            devcomm2.ExecuteNonQuery()
                            devcomm2.Dispose()
                        Catch ex As Exception
                            logServerError(ex, 0)
                            Dim q2 As String = "UPDATE mb_ResponsesFindU SET done=-1 WHERE responseID=@responseID"
                            Dim comm2 As SqlClient.SqlCommand = New SqlClient.SqlCommand(q2, updatecon)
                            comm2.Parameters.AddWithValue("@responseID", rdr.Item("responseID"))
                            comm2.ExecuteNonQuery()
                            comm2.Dispose()
                        End Try
                    End While
                End If
                rdr.Close()
                comm.Dispose()
            Catch ex As Exception
                logServerError(ex, 0)
            End Try

            'COLLECT ANY EXISTING BREAK COMMANDS SO CLIENT KNOWS
            Try
                Dim msg As String = Nothing
                Dim boolMessage As New boolMessage(False, Nothing)
                ' Breaks are read when done is 0 or -1, requestDate is within the last 360 seconds
                ' and status is no longer 'requested', so only answered requests are sent.
                Dim q2 As String = "SELECT mb_Breaks.* FROM mb_Breaks with(NOLOCK) WHERE ((mb_Breaks.done=0) OR (mb_Breaks.done=-1)) AND (mb_Breaks.deviceID=@deviceID) AND (DATEDIFF(SECOND, mb_Breaks.requestDate, getDate()) < 360) AND (status <> 'requested')"
                Dim comm2 As SqlClient.SqlCommand = New SqlClient.SqlCommand(q2, con)
                comm2.Parameters.AddWithValue("@deviceID", If(deviceID, ""))
                Dim rdr2 As SqlClient.SqlDataReader
                rdr2 = comm2.ExecuteReader
                ' No HasRows check is needed here, because Read returns False at once on an empty
                ' result.
                While rdr2.Read
                    ' The header is built for every row, but only 'approved' and 'denied' rows add
                    ' it to the array. A row with any other status is skipped and keeps its done
                    ' value, so it is read again on each poll inside the window.
                    msg = "<msg><dvc>" & rdr2.Item("deviceID") & "</dvc><cmd>" & Enums.APP_Commands.taskResponse & "</cmd><content>"
                    Select Case rdr2.Item("status")
                        ' Approved content is breakID|-1|reason|timeLimit. A NULL reason leaves
                        ' that field empty, so breakID 42 with a limit of 15 gives '42|-1||15'.
                        Case "approved"

                            Try
                                If Not IsDBNull(rdr2.Item("reason")) Then
                                    msg = msg & rdr2.Item("breakID") & "|-1|" & rdr2.Item("reason") & "|" & rdr2.Item("timeLimit")
                                    msg = msg & "</content></msg>"
                                Else
                                    msg = msg & rdr2.Item("breakID") & "|-1||" & rdr2.Item("timeLimit")
                                    msg = msg & "</content></msg>"
                                End If
                                ReDim Preserve responseArray(x)
                                responseArray(x) = msg
                                x = x + 1
                                ' done=2 falls outside the 0 or -1 filter, so the answer is
                                ' delivered once; the catch sets -1 instead so that it is sent
                                ' again.
                                Dim updq As String = "UPDATE mb_Breaks SET done=2 WHERE breakID=@breakID"
                                Dim updc As SqlClient.SqlCommand = New SqlClient.SqlCommand(updq, updatecon)
                                updc.Parameters.AddWithValue("@breakID", rdr2.Item("breakID"))
                                updc.ExecuteNonQuery()
                                updc.Dispose()
                            Catch ex As Exception
                                Dim updq As String = "UPDATE mb_Breaks SET done=-1 WHERE breakID=@breakID"
                                Dim updc As SqlClient.SqlCommand = New SqlClient.SqlCommand(updq, updatecon)
                                updc.Parameters.AddWithValue("@breakID", rdr2.Item("breakID"))
                                updc.ExecuteNonQuery()
                                updc.Dispose()
                                logServerError(ex, 4601)
                            End Try

                        Case "denied"
                            Try
                                ' Denied content is breakID|-3|reason|0, with 0 in the position
                                ' where approved breaks carry the time limit.
                                msg = msg & rdr2.Item("breakID") & "|-3|" & rdr2.Item("reason") & "|" & "0"
                                msg = msg & "</content></msg>"
                                ReDim Preserve responseArray(x)
                                responseArray(x) = msg
                                x = x + 1
                                Dim updq As String = "UPDATE mb_Breaks SET done=2 WHERE breakID=@breakID"
                                Dim updc As SqlClient.SqlCommand = New SqlClient.SqlCommand(updq, updatecon)
                                updc.Parameters.AddWithValue("@breakID", rdr2.Item("breakID"))
                                updc.ExecuteNonQuery()
                                updc.Dispose()
                            Catch ex As Exception
                                Dim updq As String = "UPDATE mb_Breaks SET done=-1 WHERE breakID=@breakID"
                                Dim updc As SqlClient.SqlCommand = New SqlClient.SqlCommand(updq, updatecon)
                                updc.Parameters.AddWithValue("@breakID", rdr2.Item("breakID"))
                                updc.ExecuteNonQuery()
                                updc.Dispose()
                                logServerError(ex, 46)
                            End Try
                    End Select
                End While
                rdr2.Close()
                comm2.Dispose()
            Catch ex As Exception
                logServerError(ex, 87)
            End Try

            'COLLECT ANY EXISTING PANIC COMMANDS SO CLIENT KNOWS
            Try
                ' Panics use a 60-second window on logDate instead of 360 seconds, and are picked
                ' when done is 2 or -1. cancelPanic sets done=2 on the device's newest panic,
                ' which is how a cancel reaches this section.
                Dim q As String = "SELECT mb_Panic.panicID, mb_Panic.deviceID, mb_Panic.done FROM mb_Panic with(NOLOCK) WHERE ((mb_Panic.done=2) OR (mb_Panic.done=-1)) AND (mb_Panic.deviceID=@deviceID) AND (DATEDIFF(SECOND, mb_Panic.logDate, getDate()) < 60)"
                Dim comm As SqlClient.SqlCommand = New SqlClient.SqlCommand(q, con)
                comm.Parameters.AddWithValue("@deviceID", If(deviceID, ""))

                Dim boolMessage As New boolMessage(False, Nothing)
                Dim rdr As SqlClient.SqlDataReader
                rdr = comm.ExecuteReader
                While rdr.Read
                    Try
                        Dim msg As String = Nothing
                        ' The content is just the panicID.
                        msg = "<msg><dvc>" & rdr.Item("deviceID") & "</dvc><cmd>" & Enums.APP_Commands.panic & "</cmd>"
                        msg = msg & "<content>" & rdr.Item("panicID") & "</content></msg>"

                        ReDim Preserve responseArray(x)
                        responseArray(x) = msg
                        x = x + 1

                        ' done=3 leaves the 2 or -1 filter, so each panic message is delivered
                        ' once.
                        Dim updq As String = "UPDATE mb_Panic SET done=3 WHERE panicID=@panicID"
                        Dim updc As SqlClient.SqlCommand = New SqlClient.SqlCommand(updq, updatecon)
                        updc.Parameters.AddWithValue("@panicID", rdr.Item("panicID"))
                        updc.ExecuteNonQuery()
                        updc.Dispose()
                    Catch ex2 As Exception
                        ' A failed panic row is set to done=-1, so it is read again on the next
                        ' poll while its 60-second window lasts.
                        Dim updq As String = "UPDATE mb_Panic SET done=-1 WHERE panicID=@panicID"
                        Dim updc As SqlClient.SqlCommand = New SqlClient.SqlCommand(updq, updatecon)
                        updc.Parameters.AddWithValue("@panicID", rdr.Item("panicID"))
                        updc.ExecuteNonQuery()
                        updc.Dispose()
                    End Try
                End While
                rdr.Close()
                comm.Dispose()
            Catch ex As Exception
                logServerError(ex, 605)
            End Try

            'COLLECT ANY PENDING UPDATES
            Try
                ' Pending updates are the mb_deviceUpdate rows for this device with done 0 or -1,
                ' joined to mb_Updates. There is no time window, so a row stays pending until it
                ' has been sent.
                Dim q As String = "SELECT mb_Updates.*, mb_deviceUpdate.devUpdtID, mb_deviceUpdate.deviceID from mb_Updates with(NOLOCK) INNER JOIN mb_deviceUpdate ON mb_deviceUpdate.updateID = mb_Updates.updateID WHERE (mb_deviceUpdate.deviceID=@deviceID) AND ((mb_deviceUpdate.done=0) OR (mb_deviceUpdate.done=-1))"
                Dim comm As SqlClient.SqlCommand = New SqlClient.SqlCommand(q, con)
                comm.Parameters.AddWithValue("@deviceID", If(deviceID, ""))

                Dim rdr As SqlClient.SqlDataReader
                rdr = comm.ExecuteReader
                While rdr.Read
                    Try
                        Dim msg As String = Nothing
                        msg = "<msg><dvc>" & rdr.Item("deviceID") & "</dvc><cmd>" & Enums.APP_Commands.run_Update & "</cmd>"
                        ' The content is the updateID. done is then set on the per-device
                        ' mb_deviceUpdate row, not on mb_Updates, so the same update is tracked
                        ' separately for each device.
                        msg = msg & "<content>" & rdr.Item("updateID") & "</content></msg>"

                        ReDim Preserve responseArray(x)
                        responseArray(x) = msg
                        x = x + 1

                        Dim updq As String = "UPDATE mb_deviceUpdate SET done=2 WHERE devUpdtID=@devUpdtID"
                        Dim updc As SqlClient.SqlCommand = New SqlClient.SqlCommand(updq, updatecon)
                        updc.Parameters.AddWithValue("@devUpdtID", rdr.Item("devUpdtID"))
                        updc.ExecuteNonQuery()
                        updc.Dispose()
                    Catch ex2 As Exception
                        Dim updq As String = "UPDATE mb_deviceUpdate SET done=-1 WHERE devUpdtID=@devUpdtID"
                        Dim updc As SqlClient.SqlCommand = New SqlClient.SqlCommand(updq, updatecon)
                        updc.Parameters.AddWithValue("@devUpdtID", rdr.Item("devUpdtID"))
                        updc.ExecuteNonQuery()
                        updc.Dispose()
                        logServerError(ex2, 400, "deviceID=" & deviceID)
                    End Try
                End While
                rdr.Close()
                comm.Dispose()
            Catch ex As Exception
                logServerError(ex, 14801, "deviceID=" & deviceID)
            End Try

            ' Each section catches its own errors, so control normally reaches this point. The
            ' outer catch only sees failures in reading configuration, opening or closing the
            ' connections, or recording the heartbeat.
            updatecon.Close()
            updatecon.Dispose()
            con.Close()
            con.Dispose()

            ' The heartbeat is recorded after all sections, with '0' for both remaining arguments,
            ' and only when everything above finished without reaching the outer catch.
            RecordHeartbeatHTTP(deviceID, "0", "0")
        Catch ex As Exception
            logServerError(ex, 0)
        End Try
        ' Callers get Nothing when no message was collected, and a partly filled array when the
        ' outer block failed after some messages were added.
        Return responseArray
    End Function

End Class
