''' <summary>Puts a device on duty the way the sign-on jobs leave it, for the despatch, panic, break and call-me tests.</summary>
Public Module OnDuty
    Private ReadOnly clients As New Random()

    ''' <summary>A client number no other test uses, so the control room's polls see only this test's rows.</summary>
    Public Function NewClient() As Integer
        SyncLock clients
            Return clients.Next(100000, 999999)
        End SyncLock
    End Function

    ''' <summary>Registers the device for the client and opens its login in an area and a vehicle.</summary>
    Public Sub SignOn(ByVal device As String, ByVal clientID As Integer, Optional ByVal status As String = "Open")
        Scalar("INSERT INTO mb_deviceNumber (deviceID, clientID, IPaddress, status, done) VALUES (@p0, @p1, '127.0.0.1', 'Open', 1)", device, clientID)
        Scalar("INSERT INTO mb_loginTable (deviceID, userID, clientID, areaID, vehicleID, status, loginTime, done) VALUES (@p0, 'officer', @p1, 'A1', 'V1', @p2, getDate(), 1)", device, clientID, status)
    End Sub

    ''' <summary>The items of one control-room poll that are of the category and concern the ID in values(index).</summary>
    Public Function Items(ByVal poll As communication(), ByVal category As String, ByVal id As Object, Optional ByVal index As Integer = 0) As communication()
        If poll Is Nothing Then Return New communication() {}
        Return poll.Where(Function(c) c IsNot Nothing AndAlso c.category = category AndAlso c.values IsNot Nothing AndAlso c.values(index) = CStr(id)).ToArray()
    End Function
End Module
