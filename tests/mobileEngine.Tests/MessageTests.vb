Imports System.Net
Imports System.Net.Sockets
Imports System.Text

Public Class MessageTests
    Private Shared Function SeedDevice(ByVal clientID As Integer) As String
        Dim device As String = NewDevice()
        Scalar("INSERT INTO mb_deviceNumber (deviceID, clientID, IPaddress, status) VALUES (@p0, @p1, '127.0.0.1', 'Open')", device, clientID)
        Scalar("INSERT INTO mb_loginTable (deviceID, userID, clientID, areaID, vehicleID, status, loginTime) VALUES (@p0, '7', @p1, 'A1', 'V1', 'Open', getDate())", device, clientID)
        Return device
    End Function

    <Fact>
    Public Sub MessageGoesToTheDeviceOverTcpAndAnUnregisteredDeviceIsRefused()
        Dim m As New mobile
        Dim device As String = SeedDevice(1)
        ' sendMsgToDevice is expected to connect to port 8080 at the device's IPaddress, here
        ' loopback, so this listener answers as the handset.
        Dim listener As New TcpListener(IPAddress.Loopback, 8080)
        listener.Start()
        Try
            ' The accept runs on a background task so that sendMsgToDevice can connect and wait
            ' for the reply on the test thread.
            Dim handset = Threading.Tasks.Task.Run(Function()
                                                       Using client As TcpClient = listener.AcceptTcpClient(), stream As NetworkStream = client.GetStream()
                                                           Dim got As String = ""
                                                           Dim buffer(1023) As Byte
                                                           ' One Read may return only part of the text, so
                                                           ' reading continues until the <EOF> terminator
                                                           ' arrives; the ACK written back must come back as
                                                           ' result.message.
                                                           While Not got.EndsWith("<EOF>")
                                                               got &= Encoding.ASCII.GetString(buffer, 0, stream.Read(buffer, 0, buffer.Length))
                                                           End While
                                                           Dim reply As Byte() = Encoding.ASCII.GetBytes("ACK")
                                                           stream.Write(reply, 0, reply.Length)
                                                           Return got
                                                       End Using
                                                   End Function)
            Dim result As boolMessage = m.sendMsgToDevice(device, "Call control")
            Assert.True(result.booleanValue)
            Assert.Equal("ACK", result.message)
            Assert.Equal("Call control<EOF>", handset.Result)
        Finally
            ' Stopping in Finally frees port 8080 even when an assertion fails.
            listener.Stop()
        End Try

        ' After the listener stops, a device with no registration row must still come back false.
        Assert.False(m.sendMsgToDevice(NewDevice(), "Call control").booleanValue)
    End Sub

    <Fact>
    Public Sub IncomingMessagesAreReportedOnceToTheDevicesClient()
        Dim m As New mobile
        ' A random client ID means getUpdate for it returns only this test's messages.
        Dim clientID As Integer = New Random().Next(100000, 900000)
        Dim device As String = SeedDevice(clientID)

        ' The values are device, text, "0", "1" and "7"; the two results must carry different
        ' messages.
        Dim first As boolMessage = m.insertValues("sendMessage", {device, "Gate open", "0", "1", "7"})
        Dim second As boolMessage = m.insertValues("sendMessage", {device, "Back at base", "0", "1", "7"})
        Assert.True(first.booleanValue)
        Assert.NotEqual(first.message, second.message)

        Dim incoming = m.getUpdate(clientID, "").Where(Function(c) c.category = "message").ToArray()
        ' Items come back in insertion order: values(6) is the text, values(5) the device,
        ' values(2) the vehicle and values(7) the area from the device's open login.
        Assert.Equal({"Gate open", "Back at base"}, incoming.Select(Function(c) c.values(6)).ToArray())
        Assert.Equal({device, "V1", "A1"}, {incoming(0).values(5), incoming(0).values(2), incoming(0).values(7)})
        ' Once the messages are reported nothing is pending, and getUpdate returns Nothing rather
        ' than an empty list.
        Assert.Null(m.getUpdate(clientID, ""))
    End Sub

    <Fact>
    Public Sub WebClientMessageIsStoredForEachRecipientDevice()
        Dim m As New mobile
        Dim devices As String() = {SeedDevice(1), SeedDevice(1)}

        ' Arguments are sender user 12, recipient devices, client 1, text and 0; each device gets
        ' its own mb_Messaging row with destination 2.
        Dim result As boolMessage = m.sendMsgFromWebClient(12, devices, 1, "Report to gate 3", 0)

        Assert.True(result.booleanValue)
        For Each device As String In devices
            Dim row As DataRow = Rows("SELECT * FROM mb_Messaging WHERE deviceID=@p0", device).Rows(0)
            Assert.Equal({"Report to gate 3", "12", "2"}, {row("message").ToString, row("fromUserID").ToString, row("destination").ToString})
        Next
        ' A Nothing device list must be refused.
        Assert.False(m.sendMsgFromWebClient(12, Nothing, 1, "Report to gate 3", 0).booleanValue)
    End Sub
End Class
