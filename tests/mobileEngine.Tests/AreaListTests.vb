''' <summary>
''' Seeds a country, a province under it and two suburbs under the province in the listener's Areas
''' table, then checks that retrieveIntMsgs lists each level under its parent for a registered
''' device and answers -1 for an unknown one.
''' </summary>
Public Class AreaListTests
    <Fact>
    Public Sub CountriesProvincesAndSuburbsAreListedUnderTheirParent()
        Dim m As New mobile
        ' Next gives 100000 to 899999, so the country ID is a multiple of ten from 1000000 to
        ' 8999990, and its children at +1 to +3 stay within its own block of ten.
        Dim device As String = NewDevice(), country As Integer = New Random().Next(100000, 900000) * 10
        Scalar("INSERT INTO mb_deviceNumber (deviceID, clientID) VALUES (@p0, 1)", device)
        ListenerScalar("INSERT INTO Areas (AreaID, AreaName, ParentID, Category) VALUES (@p0, 'Land', NULL, 'country'); INSERT INTO Areas (AreaID, AreaName, ParentID, Category) VALUES (@p0 + 1, 'Coast', @p0, 'province')", country)
        ListenerScalar("INSERT INTO Areas (AreaID, AreaName, ParentID, Category) VALUES (@p0 + 2, 'Bay', @p0 + 1, 'suburb'); INSERT INTO Areas (AreaID, AreaName, ParentID, Category) VALUES (@p0 + 3, 'Cape', @p0 + 1, 'suburb')", country)

        Assert.Contains(m.retrieveIntMsgs("getCountries", {device}), Function(c) c.intValue = country AndAlso c.message = "Land")
        Assert.Equal({"Coast"}, m.retrieveIntMsgs("getProvinces", {device, CStr(country)}).Select(Function(p) p.message).ToArray())
        Assert.Equal({country + 2, country + 3}, m.retrieveIntMsgs("getSuburbs", {device, CStr(country + 1)}).Select(Function(s) s.intValue).ToArray())
        Assert.Empty(m.retrieveIntMsgs("getSuburbs", {device, CStr(country)}))
        Assert.Equal(-1, m.retrieveIntMsgs("getCountries", {NewDevice()})(0).intValue)
    End Sub
End Class
