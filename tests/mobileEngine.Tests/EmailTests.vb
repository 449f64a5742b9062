Imports System.Text

' sendEmail needs an SMTP server on 127.0.0.1:25 (the smtpServer setting; .ci/run starts Python's debugging server)
Public Class EmailTests
    <Fact>
    Public Sub QueuedMailTakesTheTemplateTextAndIsSentWithItsAttachment()
        Dim m As New mobile
        Dim device As String = NewDevice()
        Dim user As String = "U" & Guid.NewGuid().ToString("N").Substring(0, 8)
        Dim vehicle As String = Guid.NewGuid().ToString("N").Substring(0, 5)
        ' Random user, vehicle and template IDs (templates 100000 to 899999) let repeated runs
        ' seed the same tables without clashing.
        Dim template As Integer = New Random().Next(100000, 900000)
        Scalar("INSERT INTO mb_deviceNumber (deviceID, clientID, status) VALUES (@p0, 1, 'Open')", device)
        Scalar("INSERT INTO mb_loginTable (deviceID, userID, clientID, areaID, vehicleID, status) VALUES (@p0, @p1, 1, 'A1', @p2, 'Open')", device, user, vehicle)
        ListenerScalar("INSERT INTO Vehicle (VehicleCode, RegNo) VALUES (@p0, 'CA 123')", vehicle)
        ' Placeholders are filled from the call and the rows above: [notes] from the notes
        ' argument, [special] from the last argument, [BR] becomes <BR>, and vehicle, area, device
        ' and user come from the seeded login and Vehicle rows.
        Scalar("INSERT INTO mb_mailTemplates (mailID, subject, body) VALUES (@p0, 'Report from [userName]', '[notes][BR]Vehicle [vehicleRegistration] in [areaName], [deviceID]: [special]')", template)
        Scalar("INSERT INTO mb_Emails (userID, emailAddress) VALUES (@p0, 'one@localhost'); INSERT INTO mb_Emails (userID, emailAddress) VALUES (@p0, 'two@localhost')", user)

        ' Arguments are template ID, device, notes, base64 attachment content, user, file
        ' extension and the [special] text; intValue is the new docID in mb_Documents.
        Dim queued As intMessage = m.queueEmail(template, device, "Alarm reset", Convert.ToBase64String(Encoding.ASCII.GetBytes("report")), user, ".txt", "site photo")

        Assert.Equal("The email was successfully queued for sending", queued.message)
        Dim doc As DataRow = Rows("SELECT * FROM mb_Documents WHERE docID=@p0", queued.intValue).Rows(0)
        Assert.Equal("Report from " & user, doc("docReference"))
        Assert.Equal("Alarm reset<BR>Vehicle CA 123 in A1, " & device & ": site photo", doc("docNotes"))
        ' Queueing also leaves an open emailDoc task whose tableID is the document; sendEmail
        ' needs both IDs and sets taskComplete to 1 on success.
        Dim task As Integer = Scalar("SELECT taskID FROM mb_Tasks WHERE taskType='emailDoc' AND tableID=@p0 AND taskComplete=0", queued.intValue)

        Dim sent As boolMessage = m.sendEmail(queued.intValue, task)
        Assert.True(sent.booleanValue, sent.message)
        Assert.Equal(1, Scalar("SELECT taskComplete FROM mb_Tasks WHERE taskID=@p0", task))

        ' no template: the notes are the text; no document: the task fails
        Dim plain As intMessage = m.queueEmail(template + 1, device, "Just notes", "", user, ".txt", "")
        Assert.Equal("Just notes", Scalar("SELECT docNotes FROM mb_Documents WHERE docID=@p0", plain.intValue))
        ' The failing send reuses the already completed task, so taskComplete must be overwritten
        ' from 1 to -1.
        Assert.False(m.sendEmail(-1, task).booleanValue)
        Assert.Equal(-1, Scalar("SELECT taskComplete FROM mb_Tasks WHERE taskID=@p0", task))
    End Sub
End Class
