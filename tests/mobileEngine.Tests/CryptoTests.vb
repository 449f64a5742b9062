Public Class CryptoTests
    <Fact>
    Public Sub EncryptedDataSetFileDecryptsToTheSameRows()
        Dim ds As New DataSet("resources")
        Dim table As DataTable = ds.Tables.Add("resource")
        table.Columns.Add("resID", GetType(Integer))
        table.Columns.Add("resData")
        table.Rows.Add(4, "logo")
        table.Rows.Add(7, "map")
        Dim file As String = Path.GetTempFileName()
        Dim crypto As ICrypto = New CryptoFactory().MakeCryptographer()

        crypto.EncryptXML(ds, file)

        Assert.DoesNotContain("logo", IO.File.ReadAllText(file))
        Dim back As DataTable = crypto.DecryptXML(file).Tables("resource")
        Assert.Equal({"4 logo", "7 map"}, back.Select().Select(Function(r) r("resID") & " " & r("resData")).ToArray())
    End Sub
End Class
