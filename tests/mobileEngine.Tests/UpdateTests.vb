''' <summary>
''' Walks updates from storage to the device: createUpdateFile stores a file as Base64 in
''' mb_Updates, mb_deviceUpdate rows assign it, getDeviceUpdate announces it, and the device pulls
''' it with checkForUpdates in 20000-character batches or with the section methods. The done column
''' tracks progress per device: 0 when assigned, 2 once announced, 1 when completed, -1 when set
''' aside.
''' </summary>
Public Class UpdateTests
    ' createUpdateFile stores the file under its own name; a 16000-byte file is 21336 Base64 characters
    Private Shared Function NewUpdate(ByVal updateType As String, ByVal restart As Integer, ByVal size As Integer, Optional ByVal keyName As String = Nothing, Optional ByVal keyValue As String = Nothing) As Integer
        Dim file As String = Path.Combine(Path.GetTempPath(), Guid.NewGuid().ToString("N") & ".bin")
        Dim bytes(size - 1) As Byte
        Call New Random().NextBytes(bytes)
        IO.File.WriteAllBytes(file, bytes)
        Call New mobile().createUpdateFile(file, updateType, restart, keyName, keyValue)
        Return Scalar("SELECT updateID FROM mb_Updates WHERE updateFileName=@p0", Path.GetFileName(file))
    End Function

    Private Shared Sub Assign(ByVal updateID As Integer, ByVal device As String)
        Scalar("INSERT INTO mb_deviceUpdate (updateID, deviceID, done) VALUES (@p0, @p1, 0)", updateID, device)
    End Sub

    <Fact>
    Public Sub DeviceIsToldOfItsUpdatesThenGetsTheFileInBatchesAndTheConfigKey()
        Dim m As New mobile
        Dim device As String = NewDevice()
        Dim app As Integer = NewUpdate("application", 1, 16000)
        Dim config As Integer = NewUpdate("config", 0, 10, "serverIP", "127.0.0.1")
        Assign(app, device)
        Assign(config, device)
        Dim data As String = Scalar("SELECT updateFile FROM mb_Updates WHERE updateID=@p0", app)
        Assert.Equal(21336, Scalar("SELECT stringLength FROM mb_Updates WHERE updateID=@p0", app))

        Assert.Equal({"<msg><dvc>" & device & "</dvc><cmd>12</cmd><content>" & app & "</content></msg>",
                      "<msg><dvc>" & device & "</dvc><cmd>12</cmd><content>" & config & "</content></msg>"}, m.getDeviceUpdate(device))
        Assert.Equal(2, Scalar("SELECT MIN(done) FROM mb_deviceUpdate WHERE deviceID=@p0", device))

        Dim first As updateItem = m.checkForUpdates(device)
        ' The first batch has keyName 'false' as a not-last flag plus the first 20000 characters;
        ' of 21336, that leaves 1336 for the second batch.
        Assert.Equal({"false", data.Substring(0, 20000)}, {first.keyName, first.updateFile})
        Assert.True(first.restartRequired)
        Assert.Equal(20000, Scalar("SELECT downloadStringLength FROM mb_deviceUpdate WHERE deviceID=@p0 AND updateID=@p1", device, app))
        Dim last As updateItem = m.checkForUpdates(device)
        ' keyName 'true' marks the final batch, which also sets done to 1.
        Assert.Equal({"true", data.Substring(20000)}, {last.keyName, last.updateFile})
        Assert.Equal(1, Scalar("SELECT done FROM mb_deviceUpdate WHERE deviceID=@p0 AND updateID=@p1", device, app))
        Dim key As updateItem = m.checkForUpdates(device)
        Assert.Equal({"serverIP", "127.0.0.1"}, {key.keyName, key.keyValue})
        Assert.Equal(updateItem.updateTypes.config, key.updateType)
        ' Once all are done, both the pull and the announcement return Nothing.
        Assert.Null(m.checkForUpdates(device))
        Assert.Null(m.getDeviceUpdate(device))
        Assign(app, device)
        ' Segment 2 from DownloadFileSegment is the same 1336-character tail the second batch
        ' gave.
        Assert.Equal(data.Substring(20000), m.DownloadFileSegment(device, 2).Tables(0).Rows(0)("updateFile"))
    End Sub

    <Fact>
    Public Sub BrokenUpdatesAreSetAsideAndAMissingFileStoresNothing()
        Dim m As New mobile
        Dim device As String = NewDevice()
        Dim broken As Integer = NewUpdate("application", 0, 10)
        ' With the stored data nulled, checkForUpdates returns an item with no file and sets the
        ' assignment to -1.
        Scalar("UPDATE mb_Updates SET updateFile=NULL WHERE updateID=@p0", broken)
        Assign(broken, device)

        Assert.Null(m.checkForUpdates(device).updateFile)
        Assert.Equal(-1, Scalar("SELECT done FROM mb_deviceUpdate WHERE deviceID=@p0", device))

        Dim before As Integer = Scalar("SELECT COUNT(*) FROM mb_Updates")
        ' A missing source file adds no mb_Updates row.
        m.createUpdateFile("/no/such/file.bin", "application", 0)
        Assert.Equal(before, Scalar("SELECT COUNT(*) FROM mb_Updates"))
    End Sub

    <Fact>
    Public Sub PendingUpdateIsDownloadedBySectionAndConfirmed()
        Dim m As New mobile
        Dim device As String = NewDevice()
        Dim app As Integer = NewUpdate("application", 0, 16000)
        Assign(app, device)
        Dim data As String = Scalar("SELECT updateFile FROM mb_Updates WHERE updateID=@p0", app)

        Assert.Equal(app, m.checkForUpdates_New(device).Tables(0).Rows(0)("updateID"))
        Assert.Equal(0, m.getSpecificUpdate(device, app).Tables(0).Rows(0)("done"))
        ' Sections are numbered from 1 and use the same 20000-character split, so two sections
        ' cover all 21336 characters and section 3 is empty.
        Assert.Equal(data, m.getSection(1, device) & m.getSection(2, device))
        Assert.Equal("", m.getSection(3, device))

        m.confirmUpdateCompleted(device, app)
        Assert.Equal(1, Scalar("SELECT done FROM mb_deviceUpdate WHERE deviceID=@p0", device))
        ' Confirming sets done to 1, after which the pending list is empty.
        Assert.Empty(m.checkForUpdates_New(device).Tables(0).Rows)
    End Sub
End Class
