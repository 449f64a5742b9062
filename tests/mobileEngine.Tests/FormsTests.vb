Imports System.Text
Imports System.Xml

Public Class FormsTests
    Private Shared Function Forms(ByVal bytes As Byte()) As XmlDocument
        Dim doc As New XmlDocument
        ' Parses the returned bytes directly as XML so the tests can run XPath queries on them.
        doc.Load(New MemoryStream(bytes))
        Return doc
    End Function

    <Fact>
    Public Sub FormsOfAUserTypeAndGradeCarryTheirActivitiesAndControlsInOrder()
        Dim m As New mobile
        ' Multiplying by ten keeps id + 1, used for the second activity and control, inside this
        ' run's own block of IDs.
        Dim id As Integer = New Random().Next(100000, 900000) * 10
        Dim userType As String = "type" & id
        Scalar("INSERT INTO mb_jobDefinition (jobID, jobName, UserType, UserGrade) VALUES (@p0, 'Patrol', @p1, 'A')", id, userType)
        Scalar("INSERT INTO mb_Activity (activityID, activityName, parentID) VALUES (@p0, 'Arrive', 0); INSERT INTO mb_Activity (activityID, activityName, parentID) VALUES (@p0 + 1, 'Report', @p0)", id)
        ' Report (sequence 2) is inserted before Arrive (sequence 1), so the expected form order
        ' can only come from activitySequence.
        Scalar("INSERT INTO mb_JobActivity (jobID, activityID, activitySequence) VALUES (@p0, @p0 + 1, 2); INSERT INTO mb_JobActivity (jobID, activityID, activitySequence) VALUES (@p0, @p0, 1)", id)
        Scalar("INSERT INTO mb_Controls (controlID, controlType, controlName, defaultX) VALUES (@p0, 'button', 'ok', 5); INSERT INTO mb_Controls (controlID, controlType, controlName) VALUES (@p0 + 1, 'text', 'notes')", id)
        ' Both controls belong to Report; notes has ActionSequence 1 and ok 2, which gives the
        ' expected notes-then-ok order.
        Scalar("INSERT INTO mb_ActivityControls (activityID, controlID, ActionSequence) VALUES (@p0 + 1, @p0, 2); INSERT INTO mb_ActivityControls (activityID, controlID, ActionSequence) VALUES (@p0 + 1, @p0 + 1, 1)", id)

        Dim bytes As Byte() = m.createDataFile(userType, "A")
        ' The decoded text must end with the root's closing tag, with nothing after it.
        Assert.EndsWith("</Forms>", Encoding.UTF8.GetString(bytes), StringComparison.Ordinal)
        Dim doc As XmlDocument = Forms(bytes)

        Assert.Equal({"Arrive", "Report"}, doc.SelectNodes("/Forms/Form/formName").Cast(Of XmlNode).Select(Function(n) n.InnerText).ToArray())
        Assert.Equal({"notes", "ok"}, doc.SelectNodes("/Forms/Controls/controlName").Cast(Of XmlNode).Select(Function(n) n.InnerText).ToArray())
        Dim ok As XmlNode = doc.SelectSingleNode("/Forms/Controls[controlName='ok']")
        ' formID 2 is Report's activitySequence, x is ok's defaultX 5, and parentID is Report's
        ' parent, the Arrive activity id.
        Assert.Equal({"2", "5", CStr(id)}, {ok("formID").InnerText, ok("x").InnerText, ok("parentID").InnerText})
        ' retrieveMasterController with a trailing 0 must produce the same XML for the same type
        ' and grade.
        Assert.Equal(doc.OuterXml, Forms(m.retrieveMasterController(userType, "A", 0)).OuterXml)
        ' Grade B has no job definition, so the Forms root must be empty.
        Assert.Equal(0, Forms(m.createDataFile(userType, "B")).SelectNodes("/Forms/*").Count)
    End Sub
End Class
