Public Class SettingsTests
    <Fact>
    Public Sub ConfigIniGivesTheValueOfAKeyAndNothingForAMissingKey()
        Assert.StartsWith("Server=127.0.0.1,", settings.getSettings("mainDBConnString"))
        Assert.Null(settings.getSettings("noSuchKey"))
    End Sub
End Class
