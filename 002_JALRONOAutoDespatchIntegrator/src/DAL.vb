Imports System.Data.SqlClient

''' <summary>
''' Data access to the listener database named by the LsnConnString connection string. Every
''' member runs one of the listener's stored procedures on its own connection.
''' </summary>
Public Class DAL

    ''' <summary>The pending notifications of the client as table "notify", marked fetched by the
    ''' listener; no table when there are none.</summary>
    Public Function checkListener(ByVal clientID As Integer) As DataSet
        Dim ds As DataSet = Execute("USP_MB_GETNOTIFICATIONS", New SqlParameter("@ClientID", clientID))
        If ds.Tables(0).Rows.Count = 0 Then Return New DataSet
        ds.Tables(0).TableName = "notify"
        Return ds
    End Function

    ''' <summary>The notification's detail: the XML of USP_MB_NOTIFY_DETAILS, table NOTIFYDETAIL.</summary>
    Public Function getListenerDetail(ByVal notifyID As Integer, ByVal mobileDevice As String) As DataSet
        Dim detail As New SqlParameter("@ProcOutPut", SqlDbType.VarChar, -1) With {.Direction = ParameterDirection.Output}
        Execute("USP_MB_NOTIFY_DETAILS", detail, New SqlParameter("@NotifyID", notifyID))
        Dim ds As New DataSet
        ds.ReadXml(New IO.StringReader(detail.Value.ToString))
        Return ds
    End Function

    ''' <summary>Applies a status document (UPDATE OB STATUS) or a communication document to the listener.</summary>
    Public Sub updateListener(ByVal mobileDevice As String, ByVal updateType As String, ByVal xml As String)
        If updateType = "UPDATE OB STATUS" Then
            Execute("USP_MB_UPDATEOBSTATUS", New SqlParameter("@UpdateDoc", xml))
        Else
            Execute("USP_MB_UPDATECOMMUNICATION", New SqlParameter("@MobileDevice", mobileDevice), New SqlParameter("@UpdateType", updateType), New SqlParameter("@UpdateDoc", xml))
        End If
    End Sub

    ''' <summary>The profile of the person to find for an OB number, or Nothing.</summary>
    Public Function getUserProfiletoDB(ByVal OBNumber As String, ByVal deviceID As String) As DataSet
        Dim ds As DataSet = Execute("USP_MB_GETUSERPROFILE", New SqlParameter("@OBNumber", OBNumber), New SqlParameter("@MobileDevice", deviceID))
        If ds.Tables.Count = 0 Then Return Nothing
        Return ds
    End Function

    ''' <summary>The listener's users (table 0) and vehicle areas (table 1).</summary>
    Public Function getListenerUpdateInformation() As DataSet
        Return Execute("USP_MB_GETSYSTEMINFORMATION")
    End Function

    Public Sub sendIPAddresstoListener(ByVal deviceID As String, ByVal IPAddress As String)
        Execute("USP_MB_UPDATEIPADDRESS", New SqlParameter("@MobileDevice", deviceID), New SqlParameter("@IPAddress", IPAddress))
    End Sub

    Private Function Execute(ByVal storedProc As String, ByVal ParamArray param() As SqlParameter) As DataSet
        Dim ds As New DataSet
        Using conn As New SqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("LsnConnString").ToString)
            Dim cmd As New SqlCommand(storedProc, conn) With {.CommandType = CommandType.StoredProcedure}
            cmd.Parameters.AddRange(param)
            Call New SqlDataAdapter(cmd).Fill(ds)
        End Using
        Return ds
    End Function
End Class
