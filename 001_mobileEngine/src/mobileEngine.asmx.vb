Imports System.Web.Services.Protocols
Imports System.Web.Services
Imports System.Drawing
Imports System.Security.Cryptography
Imports System.Web
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Math
Imports System.Security.Permissions

Imports Microsoft.Practices.EnterpriseLibrary.Common
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports Microsoft.Practices.EnterpriseLibrary.Data.Sql

Partial Public Class mobile
    Inherits System.Web.Services.WebService


#Region "Web Service Methods"


    'HEARTBEAT recordHeartbeatHTTP
    <WebMethod()> Public Function RecordHeartbeatHTTP(ByVal deviceID As String, ByVal latitude As String, ByVal longitude As String)


        Dim oDatabase As Database = Nothing
        Dim oCmd As DbCommand = Nothing

        Try

            oDatabase = DatabaseFactory.CreateDatabase()

            'record the heartbeat
            oCmd = oDatabase.GetStoredProcCommand("mb_ListDevice_New")
            oDatabase.AddInParameter(oCmd, "deviceID", DbType.String, deviceID)
            ' The mb_ListDevice_New procedure takes a cmdType, and this method always sends
            ' "Heartbeat" with the device's coordinates.
            oDatabase.AddInParameter(oCmd, "cmdType", DbType.String, "Heartbeat")

            ' Latitude and longitude are passed on as the strings received, with no parsing or
            ' range check in this method.
            oDatabase.AddInParameter(oCmd, "latitude", DbType.String, latitude)
            oDatabase.AddInParameter(oCmd, "longitude", DbType.String, longitude)

            oDatabase.ExecuteNonQuery(oCmd)

        Catch ex As Exception
            ' The error is logged with code 40009 and not rethrown, so the web caller never
            ' receives a fault from a failed heartbeat.
            Call errorHandler.logServerError(ex, 40009, "; CommsServer=0 deviceID=" & deviceID & "; cmdType=HeartbeatHTTP")
        Finally


            ' Runs on success and on failure; it disposes the command, while the database object
            ' is only released.
            If Not IsNothing(oCmd) Then
                oCmd.Dispose()
                oCmd = Nothing
            End If

            If Not IsNothing(oDatabase) Then
                oDatabase = Nothing
            End If

        End Try

    End Function

    'getDeviceUpdate_LatestVersion: returns the pending update messages for the device
    <WebMethod()> Public Function getDeviceUpdate_LatestVersion(ByVal deviceID As String) As String()
        ' msgarray stays Nothing until a first row is copied, so no pending messages, no result
        ' table or an early failure all return Nothing rather than an empty array.
        Dim msgarray() As String
        Dim arrayCount As Integer = 0
        Dim oCmd As DbCommand = Nothing
        Dim oDs As New DataSet

        Try
            'returns the messages to be sent to the device
            Dim oDatabase As Database = DatabaseFactory.CreateDatabase()
            oCmd = oDatabase.GetStoredProcCommand("mb_GetDeviceUpdate")
            oDatabase.AddInParameter(oCmd, "deviceID", DbType.String, deviceID)
            oDs = oDatabase.ExecuteDataSet(oCmd)
            If oDs.Tables.Count > 0 Then
                ' Select with no filter gives every row of the first result table; any further
                ' tables are ignored.
                Dim oDtr As DataRow() = oDs.Tables(0).Select
                For intrec As Integer = 0 To UBound(oDtr)
                    ' ReDim Preserve grows the array by one slot per row and keeps earlier
                    ' entries, so three rows end as indices 0 to 2.
                    ReDim Preserve msgarray(arrayCount)
                    msgarray(arrayCount) = oDtr(intrec).Item("msg").ToString
                    arrayCount = arrayCount + 1
                Next

            End If
        Catch ex As Exception
            ' If the failure happens partway through the loop, the messages copied so far are
            ' still returned.
            Call errorHandler.logServerError(ex, 40010, "; deviceID=" & deviceID)
        Finally
            If Not IsNothing(oCmd) Then
                oCmd.Dispose()
                oCmd = Nothing
            End If
        End Try
        Return msgarray
    End Function


#End Region

End Class
