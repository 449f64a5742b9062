''' <summary>
''' Checks that images and language strings are written as XML DataSet files and read back through
''' the mobile class. Adding a resource to a missing file creates it and later ones append, and
''' createResourceFileFromDatabase writes the same rows from the database even when run twice on one
''' path.
''' </summary>
Public Class ResourceTests
    Private Shared Function ReadResources(ByVal file As String) As String()
        Dim ds As New DataSet
        ds.ReadXml(file)
        ' Flattens each resource row to 'ID name Base64', the form the expected arrays use.
        Return ds.Tables("resource").Select().Select(Function(r) CStr(r("resID") & " " & r("resName") & " " & r("resData"))).ToArray()
    End Function

    <Fact>
    Public Sub ResourcesGoIntoANewThenAnExistingFileAndTheFileIsRebuiltFromTheDatabase()
        Dim m As New mobile
        Dim name As String = "R" & Guid.NewGuid().ToString("N")
        Dim resourceFile As String = Path.Combine(Path.GetTempPath(), name & ".res")
        Dim logo As String = Path.GetTempFileName(), map As String = Path.GetTempFileName()
        IO.File.WriteAllBytes(logo, {1, 2, 3})
        IO.File.WriteAllBytes(map, {4, 5})

        Dim logoID As Integer = m.addResourceToFile(logo, "logo", resourceFile)
        Dim mapID As Integer = m.addResourceToFile(map, "map", resourceFile)

        ' Bytes {1,2,3} encode in Base64 to AQID and {4,5} to BAU=, so these rows prove the file
        ' bytes were stored unchanged.
        Dim expected As String() = {logoID & " logo AQID", mapID & " map BAU="}
        Assert.True(logoID > 0)
        Assert.Equal(expected, ReadResources(resourceFile))
        Assert.Equal({"map", "BAU="}, m.getResource(mapID))
        ' A path that does not exist returns 0 rather than an ID, and an unknown ID gives a pair
        ' of Nothings.
        Assert.Equal(0, m.addResourceToFile("/no/such/image.png", "none", resourceFile))
        Assert.Equal(New String() {Nothing, Nothing}, m.getResource(-1))

        Dim rebuilt As String = Path.Combine(Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), name)).FullName, name & ".res")
        Assert.True(m.createResourceFileFromDatabase(rebuilt))
        Assert.Equal(expected, ReadResources(rebuilt))
        ' A second rebuild onto the now existing file must give the same two rows, not duplicates.
        Assert.True(m.createResourceFileFromDatabase(rebuilt))
        Assert.Equal(expected, ReadResources(rebuilt))
    End Sub

    <Fact>
    Public Sub LanguageFileHoldsTheEntriesAndAStringIsFoundByLanguage()
        Dim m As New mobile
        Dim stringID As Integer = New Random().Next(100000, 900000)
        Scalar("INSERT INTO mb_LanguageEntries (stringID, langID, value) VALUES (@p0, 1, 'Arrived'); INSERT INTO mb_LanguageEntries (stringID, langID, value) VALUES (@p0, 2, 'Aangekom')", stringID)
        Dim file As String = Path.GetTempFileName()

        Assert.Equal("File created successfully", m.createLanguageResourceFile(file))

        Dim ds As New DataSet
        ds.ReadXml(file)
        Assert.Equal({"1 Arrived", "2 Aangekom"}, ds.Tables("string").Select("stringID=" & stringID).Select(Function(r) r("langID") & " " & r("value")).ToArray())
        Assert.Equal("Aangekom", m.getLanguageString(stringID, 2))
        ' With no entry for language 3 the result is Nothing, even though language 1 has a value.
        Assert.Null(m.getLanguageString(stringID, 3))
    End Sub

    <Fact>
    Public Sub TheLanguageListHoldsTheLanguages()
        Dim m As New mobile
        Dim languageID As Integer = New Random().Next(100000, 900000)
        Scalar("INSERT INTO mb_Languages (languageID, languageName) VALUES (@p0, 'Afrikaans')", languageID)

        Assert.Equal("Afrikaans", Assert.Single(m.getLanguages(), Function(l) l.intValue = languageID).message)
    End Sub
End Class
