Option Explicit On
Imports System.IO
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.ComponentModel
Imports System.Web
Imports System.Data.SqlClient
Imports System.Xml
Imports System.Web.Compilation
Imports System.Data
Imports System.Web.Services.Description
Imports Microsoft.Practices.EnterpriseLibrary.Data
Imports System.Collections.Generic
Imports System.Linq

Partial Public Class mobile
    Inherits System.Web.Services.WebService


#Region "Resource manipulation and retrieval methods"
    ''' <summary>
    ''' Creates or empties the file, then writes an empty "resources" DataSet with one "resource"
    ''' table (resID, resName, resData) together with its inline schema. A file with no rows
    ''' therefore still reads back with that table, so FillDataSet followed by Tables("resource")
    ''' works on it. Any error is logged with code 104 and swallowed, so callers such as
    ''' addResourceToFile and createResourceFileFromDatabase carry on without being told.
    ''' </summary>
    Private Sub createResourceFile(ByVal resourceFile As String)
        Try
            'create file
            Dim sw As StreamWriter 'create streamwriter
            ' Passing False for append truncates an existing file. The zero-length file is only a
            ' placeholder, because WriteXml below overwrites it whole.
            sw = New StreamWriter(resourceFile, False)
            sw.Write("") 'create empty file
            sw.Close()

            'create data to be inserted in the created file
            Dim ds As New DataSet("resources")
            Dim dt As New DataTable("resource")
            ' VB array bounds are upper indices, so dcol(2) holds three columns, at indices 0 to
            ' 2.
            Dim dcol(2) As DataColumn
            dcol(0) = New DataColumn("resID")
            dcol(1) = New DataColumn("resName")
            dcol(2) = New DataColumn("resData")

            ' Columns built from a name alone default to the String type, so every value stored in
            ' the file is text, including resID.
            dt.Columns.AddRange(dcol)
            ds.Tables.Add(dt)

            'write resource file as plain XML, the form in which addResourceToFile, createResourceFileFromDatabase and the form read it
            ds.WriteXml(resourceFile, XmlWriteMode.WriteSchema)
        Catch ex As Exception
            'log error
            logServerError(ex, 104, Nothing)
        End Try
    End Sub

    ''' <summary>
    ''' Builds a "langs" XML file with a "string" table and fills it with every row of
    ''' mb_LanguageEntries. It returns "File created successfully" on success, or the exception text
    ''' after logging code 38. An empty source table still counts as success and leaves a file
    ''' holding only the schema.
    ''' </summary>
    Public Function createLanguageResourceFile(ByVal resourceFile As String) As String
        Try
            'create file
            Dim sw As StreamWriter 'create streamwriter
            sw = New StreamWriter(resourceFile, False)
            sw.Write("") 'create empty file
            sw.Close()

            'create data to be inserted in the created file
            Dim ds As New DataSet("langs")
            Dim dt As New DataTable("string")
            Dim dcol(2) As DataColumn
            dcol(0) = New DataColumn("stringID")
            dcol(1) = New DataColumn("langID")
            dcol(2) = New DataColumn("value")


            dt.Columns.AddRange(dcol)
            ds.Tables.Add(dt)
            ' This schema-only write must happen before the reader loop, because FillDataSetPlain
            ' below rereads the file from disk to obtain the "string" table it appends to.
            ds.WriteXml(resourceFile, XmlWriteMode.WriteSchema)

            Dim con As New SqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString())
            con.Open()

            'insert into current files, not inclusive though since dataset limits already checked
            Dim strSQL As String = "SELECT * FROM mb_LanguageEntries"
            ' The whole table is read without a filter, so the file holds every stringID/langID
            ' pair in the database.
            Dim cmd As SqlCommand = New SqlCommand(strSQL, con)
            Dim rdr As SqlDataReader = cmd.ExecuteReader

            If rdr.HasRows Then
                Dim dsCheck As New DataSet
                ' ds is replaced by the set reread from the file. The new rows are added to that
                ' set, not to the one built above.
                ds = FillDataSetPlain(resourceFile)
                Do While rdr.Read
                    ' Each reader row becomes exactly one table row, with the three columns copied
                    ' by name, so the source query must return columns named stringID, langID and
                    ' value.
                    Dim dr As DataRow = ds.Tables("string").NewRow
                    dr.Item("stringID") = rdr.Item("stringID")
                    dr.Item("langID") = rdr.Item("langID")
                    dr.Item("value") = rdr.Item("value")

                    ds.Tables("string").Rows.Add(dr)
                Loop
                ' The file is rewritten once, after all rows are added, with the schema included
                ' so later reads see the same table layout.
                ds.WriteXml(resourceFile, XmlWriteMode.WriteSchema)
                ds.Clear()
                ds.Dispose()
            End If
            rdr.Close()
            con.Dispose()

            Return "File created successfully"
        Catch ex As Exception
            'log error
            logServerError(ex, 38, Nothing)
            Return ex.Message
        End Try
    End Function

    ''' <summary>
    ''' Reads the whole file at fileName, Base64-encodes it and stores it as one mb_Updates row. The
    ''' row also holds the type, the bare file name, an optional key name and value, the restart
    ''' flag and the encoded length. Errors, such as a missing file, are logged with code 0 and not
    ''' passed on, so the caller cannot tell whether the row was written.
    ''' </summary>
    Public Sub createUpdateFile(ByVal fileName As String, ByVal updateType As String, ByVal restart As Integer, Optional ByVal keyName As String = Nothing, Optional ByVal keyValue As String = Nothing)
        Try
            'get update file
            Dim fs As FileStream = New FileStream(fileName, FileMode.Open)
            Dim br As BinaryReader = New BinaryReader(fs)

            Dim Info As New FileInfo(fileName)
            Dim size As Long = Info.Length
            ' Convert.ToInt32 throws OverflowException for files larger than Integer.MaxValue
            ' bytes, and that exception goes to the log. Base64 output is 4 × ceil(n/3)
            ' characters, so a 10-byte file gives 16 characters in data.
            Dim data As String = Convert.ToBase64String(br.ReadBytes(Convert.ToInt32(size)))
            ' The stored stringLength is the length of the Base64 text, not the byte size. In the
            ' 10-byte example it is 16.
            Dim hexLength As Integer = data.Length

            br.Close()
            fs.Close()

            'get file name
            Dim FName As String = Path.GetFileName(fileName)

            'insert file into reource file
            Dim con As New SqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString())
            con.Open()

            'insert into current files, not inclusive though since dataset limits already checked
            Dim strSQL As String = "INSERT INTO mb_Updates (updateType, updateFile, updateFileName, keyName, keyValue, restart, stringLength) VALUES (@updateType, @updateFile, @updateFileName, @keyName, @keyValue, " & restart & ", " & hexLength & ")"
            Dim cmd As SqlCommand = New SqlCommand(strSQL, con)
            cmd.Parameters.AddWithValue("@updateType", If(updateType, ""))
            cmd.Parameters.AddWithValue("@updateFile", If(data, ""))
            cmd.Parameters.AddWithValue("@updateFileName", If(FName, ""))
            cmd.Parameters.AddWithValue("@keyName", If(keyName, ""))
            cmd.Parameters.AddWithValue("@keyValue", If(keyValue, ""))
            cmd.ExecuteNonQuery()

            cmd.Dispose()
            con.Dispose()
        Catch ex As Exception
            'log error
            logServerError(ex, 0, Nothing)
        End Try
    End Sub


    ''' <summary>
    ''' Base64-encodes imageFile and records it twice. First it goes into the database, under a
    ''' mb_resourceFiles category named after the resource file; then it is appended to the XML
    ''' resource file with the database-assigned resID. It returns that resID, or 0 after logging
    ''' code 12. Because the database insert comes first, an error while writing the XML still
    ''' leaves the database row in place, and 0 is returned.
    ''' </summary>
    Public Function addResourceToFile(ByVal imageFile As String, ByVal resName As String, ByVal resourceFile As String) As Integer
        Try
            'get image
            Dim fs As FileStream = New FileStream(imageFile, FileMode.Open)
            Dim br As BinaryReader = New BinaryReader(fs)

            Dim Info As New FileInfo(imageFile)
            Dim size As Long = Info.Length
            Dim data As String = Convert.ToBase64String(br.ReadBytes(Convert.ToInt32(size)))

            br.Close()
            fs.Close()

            'create resource file if it doesn't exist
            If File.Exists(resourceFile) = False Then
                ' The XML file must exist before FillDataSet reads it at the end, so a missing
                ' file is created with the empty resource layout.
                createResourceFile(resourceFile)
            End If

            'insert file into reource file
            Dim con As New SqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString())
            con.Open()

            'check if resource file category exists first
            Dim resFileID As Integer = 0
            ' The category key is the file name without its folder or extension, so
            ' "D:\res\icons.xml" maps to "icons". Files with the same name in different folders
            ' therefore share one category.
            Dim resFileName As String = Path.GetFileNameWithoutExtension(resourceFile)
            Dim strCheckCat As String = "SELECT * FROM mb_resourceFiles WHERE resFileName=@resFileName; SELECT CAST(scope_identity() AS int);"

            'insert into current files, not inclusive though since dataset limits already checked
            Dim cmdCheckCat As SqlCommand = New SqlCommand(strCheckCat, con)
            cmdCheckCat.Parameters.AddWithValue("@resFileName", If(resFileName, ""))
            ' Only the first result set, the mb_resourceFiles rows matching the name, is looked
            ' at. HasRows decides between creating and reusing the category.
            Dim rdrCheckCat As SqlDataReader = cmdCheckCat.ExecuteReader

            'create category if it does not exist, else get category ID
            If rdrCheckCat.HasRows = False Then
                ' The insert uses its own connection because rdrCheckCat still holds con open with
                ' an active reader.
                Dim conCat As New SqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString())
                conCat.Open()
                Dim strSQL As String = "INSERT INTO mb_resourceFiles (resFileName) VALUES (@resFileName); SELECT CAST(scope_identity() AS int);"
                Dim cmd2 As SqlCommand = New SqlCommand(strSQL, conCat)
                cmd2.Parameters.AddWithValue("@resFileName", If(resFileName, ""))
                ' ExecuteScalar returns the new identity from the SELECT CAST(scope_identity() AS
                ' int) in the same batch. That value becomes the category id used for the entry
                ' insert.
                resFileID = cmd2.ExecuteScalar()
                cmd2.Dispose()
                conCat.Dispose()
            Else
                ' When several categories share the name, the first row returned supplies
                ' resFileID.
                rdrCheckCat.Read()
                resFileID = rdrCheckCat.Item("resFileID")
            End If
            rdrCheckCat.Close()
            cmdCheckCat.Dispose()


            'add resource
            Dim resID As Integer = 0
            ' resFileID is an Integer and is joined into the text. The name and the encoded data
            ' are parameters, and the trailing SELECT returns the new entry's identity as resID.
            Dim strSQL1 As String = "INSERT INTO mb_resourceFileEntries (resFileID, resName, resData) VALUES (" & resFileID & ",@resName,@resData); SELECT CAST(scope_identity() AS int);"
            Dim cmd As SqlCommand = New SqlCommand(strSQL1, con)
            cmd.Parameters.AddWithValue("@resName", If(resName, ""))
            cmd.Parameters.AddWithValue("@resData", If(data, ""))
            resID = cmd.ExecuteScalar()

            cmd.Dispose()
            con.Dispose()

            'ADDING RESOURCE TO XML DATABASE FILE

            'create a dataset
            Dim ds As New DataSet
            ds = FillDataSet(resourceFile)

            ' The new XML row carries the same resID as the database row, which keeps the file and
            ' the mb_resourceFileEntries table keyed alike.
            Dim dr As DataRow = ds.Tables("resource").NewRow
            dr.Item("resID") = resID
            dr.Item("resName") = resName
            dr.Item("resData") = data
            ds.Tables("resource").Rows.Add(dr)
            ' Each call rewrites the entire file, so the work grows with the number of resources
            ' already stored.
            ds.WriteXml(resourceFile, XmlWriteMode.WriteSchema)
            ds.Clear()
            ds.Dispose()

            'return resID of newly added entry
            Return resID
        Catch ex As Exception
            'log error
            logServerError(ex, 12, Nothing)

            'return blank
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Runs the mb_GetResourceFileEntries procedure with the resource file's name stripped of
    ''' folder and extension, which is the same key addResourceToFile uses for categories. It
    ''' returns the procedure's DataSet, and errors are passed on to the caller.
    ''' </summary>
    Private Function getResourceFileComponents(ByVal resourceFileName As String) As DataSet

        Dim resFileName As String = Path.GetFileNameWithoutExtension(resourceFileName)
        Const spname As String = "mb_GetResourceFileEntries"
        Dim db As Database = Nothing
        Dim cmd As Common.DbCommand = Nothing

        Try
            'get stored procedure command
            db = DatabaseFactory.CreateDatabase("mainDBConnString")
            cmd = db.GetStoredProcCommand(spname)

            db.AddInParameter(cmd, "resourceFileName", DbType.String, resFileName)

            'execute stored procedure
            Return db.ExecuteDataSet(cmd)
        Catch ex As Exception
            Throw ex

        Finally
            If Not IsNothing(cmd) Then
                cmd.Dispose()
                cmd = Nothing
            End If
            If Not IsNothing(db) Then
                db = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Regenerates the XML resource file from the database. It creates the file if needed, drops
    ''' every row it holds, then copies each row of the procedure's first table. It returns True on
    ''' success and False on any error, which is not logged.
    ''' </summary>
    Public Function createResourceFileFromDatabase(ByVal resourceFile As String) As Boolean
        Try
            If File.Exists(resourceFile) = False Then
                createResourceFile(resourceFile)
            End If

            'create a dataset
            Dim ds As New DataSet
            ds = FillDataSet(resourceFile)
            ' Clearing first makes the file mirror the database rather than merge with it. Entries
            ' that exist only in the file are lost.
            ds.Tables("resource").Clear()

            Dim dr As DataRow
            Dim nds As New DataSet
            nds = getResourceFileComponents(resourceFile)


            If nds.Tables.Count > 0 And nds.Tables(0).Rows.Count > 0 Then
                Dim drs() As DataRow = nds.Tables(0).Select
                For iCount As Integer = 0 To UBound(drs)
                    dr = ds.Tables("resource").NewRow
                    ' Values go through ToString, so a DBNull field is written as an empty string
                    ' rather than left out.
                    dr.Item("resID") = drs(iCount).Item("resID").ToString
                    dr.Item("resName") = drs(iCount).Item("resName").ToString
                    dr.Item("resData") = drs(iCount).Item("resData").ToString
                    ds.Tables("resource").Rows.Add(dr)
                Next
            End If

            ' The file is rewritten even when the procedure returned no rows, leaving it with the
            ' schema and an empty resource table.
            ds.WriteXml(resourceFile, XmlWriteMode.WriteSchema)
            ds.Clear()
            ds.Dispose()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

#End Region

#Region "Non category related functions"

    ''' <summary>
    ''' Returns one more than the largest value of fieldName in tableName of the XML file, reading
    ''' each value as an integer. For IDs 3, 7 and 5 the result is 8. An empty table gives 1, and so
    ''' does any error: a missing file, a missing table or a non-numeric value.
    ''' </summary>
    Private Function getNextID(ByVal tableName As String, ByVal fieldName As String, ByVal xmlFile As String) As Integer
        'get the next id of of a field
        Dim ds As New DataSet
        Dim rowCount As Integer = 0

        Try
            'fill dataset from doc file
            ds = FillDataSet(xmlFile)

            'sort based on the field and get max ID
            Dim drs() As DataRow
            Dim colName As String = fieldName & " ASC"

            drs = ds.Tables(tableName).Select(Nothing, colName, DataViewRowState.CurrentRows)

            If drs.Length > 0 Then
                ' Max scans every selected row, so the result does not depend on the sort order
                ' above. CInt on a value such as "abc" throws and sends control to the outer
                ' handler, which returns 1.
                rowCount = drs.Max(Function(r) CInt(r(fieldName).ToString))
            Else
                rowCount = 0
            End If

            ' With VB's default overflow checking, a maximum of Integer.MaxValue makes the
            ' addition throw, and this inner handler returns 1.
            Try
                Return rowCount + 1
            Catch ex As Exception
                Return 1
            End Try
        Catch ex As Exception
            Return 1
        End Try
    End Function

    ''' <summary>
    ''' Loads any XML file into a new DataSet. ReadXml takes tables and columns from the file's
    ''' inline schema, or infers them when there is none.
    ''' </summary>
    Private Function FillDataSetPlain(ByVal docFile As String) As DataSet
        Dim ds As New DataSet
        'Set enforce constraints to false while reading and back to true when returning dataset
        ds.EnforceConstraints = False

        ' Constraints are off during the load so rows can arrive in any order. Turning them back
        ' on in Finally runs before the caller gets the set, so a constraint defined by the file's
        ' schema is checked there, and a violation throws at that point.
        Try
            'fill dataset from doc file
            ds.ReadXml(docFile)
            Return ds
        Catch ex As Exception
            Throw ex
        Finally
            ds.EnforceConstraints = True
        End Try
    End Function

    ''' <summary>
    ''' Does the same as FillDataSetPlain. The resource methods and getNextID use this one, and
    ''' createLanguageResourceFile uses the other.
    ''' </summary>
    Private Function FillDataSet(ByVal docFile As String) As DataSet
        Dim ds As New DataSet
        'Set enforce constraints to false while reading and back to true when returning dataset
        ds.EnforceConstraints = False
        Try
            'fill dataset from doc file
            ds.ReadXml(docFile)
            Return ds
        Catch ex As Exception
            Throw ex
        Finally
            ds.EnforceConstraints = True
        End Try
    End Function


    ''' <summary>
    ''' Returns whatever createDataFile builds for the given user type and grade, or Nothing after
    ''' logging code 105 if it throws.
    ''' </summary>
    Public Function getMasterControllerFile(ByVal userType As String, ByVal userGrade As String, ByVal deviceID As String) As Byte()
        Try
            Return createDataFile(userType, userGrade)
        Catch ex As Exception
            'log error
            logServerError(ex, 105, Nothing)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Passes the device's error report to logDeviceError. It returns True when that call completes
    ''' and False after logging code 106 when it throws.
    ''' </summary>
    Public Function logMobileError(ByVal mobileDeviceID As String, ByVal userID As String, ByVal errMessage As String, ByVal inner As String, ByVal stack As String, ByVal errID As Integer) As Boolean
        Try
            logDeviceError(mobileDeviceID, userID, errMessage, inner, stack, errID)
            Return True
        Catch ex As Exception
            'log error
            logServerError(ex, 106, Nothing)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' The explicit check turns a Nothing argument into ArgumentNullException naming "base64". Text
    ''' that is not valid Base64 still throws FormatException from Convert.FromBase64String.
    ''' </summary>
    Private Function FromBase64(ByVal base64 As String) As Byte()
        If base64 Is Nothing Then
            Throw New ArgumentNullException("base64")
        End If

        Return Convert.FromBase64String(base64)
    End Function

    ''' <summary>
    ''' Asks the getListenerInstance procedure on the main database which database serves deviceID,
    ''' and returns only the connStr output. The languageID and clientID outputs are filled by the
    ''' call but not used here.
    ''' </summary>
    Private Function getConnectionString(ByVal deviceID As String) As String
        Dim SPparam5(3) As SqlParameter
        SPparam5(0) = New SqlParameter("deviceID", SqlDbType.VarChar, 200, ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), Nothing, DataRowVersion.Current, deviceID)
        SPparam5(1) = New SqlParameter("languageID", SqlDbType.Int, 5, ParameterDirection.Output, True, CType(10, Byte), CType(0, Byte), Nothing, DataRowVersion.Current, 0)
        SPparam5(2) = New SqlParameter("clientID", SqlDbType.Int, 5, ParameterDirection.Output, True, CType(10, Byte), CType(0, Byte), Nothing, DataRowVersion.Current, 0)
        ' A size of -1 declares connStr as varchar(max), so a connection string of any length
        ' comes back untruncated.
        SPparam5(3) = New SqlParameter("connStr", SqlDbType.VarChar, -1, ParameterDirection.Output, True, CType(10, Byte), CType(0, Byte), Nothing, DataRowVersion.Current, Nothing)


        ExecuteSP("getListenerInstance", SPparam5, System.Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)

        Return SPparam5(3).Value
    End Function


#End Region

#Region "User related functions not limited to user log in and log out"

    ''' <summary>
    ''' Runs mb_getAreas on the database that getConnectionString picks for the device and turns
    ''' each returned row into an Area built from AreaID and AreaName. When nothing comes back, the
    ''' result is Nothing, not an empty array, so callers must check for Nothing.
    ''' </summary>
    Public Function getArea(ByVal areaID As String, ByVal parentID As String, ByVal category As String, ByVal deviceID As String) As Area()

        Dim areas() As Area = Nothing
        Dim SPparam3(4) As SqlParameter

        SPparam3(0) = New SqlParameter("areaID", SqlDbType.NChar, 30, ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), Nothing, DataRowVersion.Current, areaID)
        SPparam3(1) = New SqlParameter("outputString", SqlDbType.VarChar, -1, ParameterDirection.Output, True, CType(10, Byte), CType(0, Byte), Nothing, DataRowVersion.Current, Nothing)
        SPparam3(2) = New SqlParameter("category", SqlDbType.VarChar, 20, ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), Nothing, DataRowVersion.Current, category)
        ' parentID is the only input declared nullable, so it may be passed as Nothing.
        SPparam3(3) = New SqlParameter("parentID", SqlDbType.NChar, 30, ParameterDirection.Input, True, CType(10, Byte), CType(0, Byte), Nothing, DataRowVersion.Current, parentID)
        SPparam3(4) = New SqlParameter("deviceID", SqlDbType.VarChar, 200, ParameterDirection.Input, False, CType(10, Byte), CType(0, Byte), Nothing, DataRowVersion.Current, deviceID)

        Dim dsAreas As New DataSet
        dsAreas = QueryExecuter("mb_getAreas", SPparam3, getConnectionString(deviceID))

        If dsAreas.Tables.Count > 0 Then
            Dim areas2() As DataRow = dsAreas.Tables(0).Select
            If areas2.Length > 0 Then
                For iCount As Integer = 0 To UBound(areas2)
                    ' ReDim Preserve grows the array by one element each pass, copying it each
                    ' time, so its final length equals the row count.
                    ReDim Preserve areas(iCount)
                    areas(iCount) = New Area(areas2(iCount).Item("AreaID").ToString, areas2(iCount).Item("AreaName").ToString)
                Next
            End If
        End If
        Return areas
    End Function

    ''' <summary>
    ''' Assigns an area to the login row logID, but only if no open login for the same client is
    ''' already in that area. It returns a boolMessage with True and a confirmation, or with False
    ''' and a reason; exceptions become False with their message, logged with code 18.
    ''' </summary>
    Private Function recordArea(ByVal deviceID As String, ByVal areaID As String, ByVal userID As String, ByVal clientID As Integer, ByVal logID As Integer) As boolMessage
        Dim boolMsg As boolMessage = Nothing
        Dim usersLoggedPresentInArea As Boolean = False

        Try


            'Log table update for areaID
            Dim con As New SqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString())
            con.Open()

            'chek if any other user has logged into this area
            Dim cmdCheckUserLoggedAreaFound As New SqlCommand("SELECT * FROM mb_loginTable WHERE (areaID=@areaID) AND (clientID=" & clientID & ") AND (Status='Open')", con)
            ' The check does not exclude logID itself, so calling again for an area the same open
            ' login already holds is refused as if another user were there.
            cmdCheckUserLoggedAreaFound.Parameters.AddWithValue("@areaID", If(areaID, ""))

            Dim rdrCheckUserLoggedAreaFound As SqlDataReader = cmdCheckUserLoggedAreaFound.ExecuteReader
            ' A single open row is enough to refuse, which enforces one open login per area and
            ' client.
            If rdrCheckUserLoggedAreaFound.HasRows = True Then
                rdrCheckUserLoggedAreaFound.Read()
                'only one response officer per area is allowed
                boolMsg = New boolMessage(False, "Another user is already logged into this area. Only one response officer per area is allowed")
                usersLoggedPresentInArea = True
            End If
            rdrCheckUserLoggedAreaFound.Close()
            cmdCheckUserLoggedAreaFound.Dispose()

            If usersLoggedPresentInArea = True Then
                Return boolMsg
            End If


            'update area
            Dim cmd As New SqlCommand("UPDATE mb_loginTable SET areaID=@areaID WHERE logID=" & logID, con)
            ' logID is an Integer and is joined into the text. The area goes in as a parameter,
            ' empty when Nothing.
            cmd.Parameters.AddWithValue("@areaID", If(areaID, ""))
            cmd.ExecuteNonQuery()
            cmd.Dispose()

            con.Dispose()

            boolMsg = New boolMessage(True, "Area logged successfully")
        Catch ex As Exception
            boolMsg = New boolMessage(False, ex.Message)
            'Log Error on Web Services Log
            logServerError(ex, 18, Nothing)
        End Try

        Return boolMsg
    End Function

#End Region

#Region "New IP address registration"

    ''' <summary>
    ''' Records a device's new address, and optionally its version and client, in mb_deviceNumber,
    ''' updating the device's row or inserting one, and marks it 'Closed'. It then closes the
    ''' device's most recent login that is not closed, stamping the logout time, so a device that
    ''' reconnects ends its previous session. Errors are logged with code 34 and returned as a False
    ''' boolMessage.
    ''' </summary>
    <WebMethod()> _
    Public Function notifyIPaddressChange(ByVal deviceID As String, ByVal IPaddress As String, ByVal clientID As String) As boolMessage
        Dim addr As String = Nothing
        Dim vers As String = Nothing
        Try
            If InStr(IPaddress, "|") > 0 Then
                Dim SIN As String() = Split(IPaddress, "|")
                addr = SIN(0)
                vers = SIN(1)
            Else
                addr = IPaddress
            End If

            Dim con As New SqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString())
            con.Open()
            Dim strSQL As String = Nothing
            Dim cmdCheckDeviceExists As New SqlCommand("SELECT * FROM mb_deviceNumber WHERE deviceID=@deviceID", con)
            cmdCheckDeviceExists.Parameters.AddWithValue("@deviceID", If(deviceID, ""))

            Dim rdrCheckDeviceExists As SqlDataReader = cmdCheckDeviceExists.ExecuteReader

            If rdrCheckDeviceExists.HasRows = True Then
                ' The update targets only the first matching row's devCellID, so if several rows
                ' share a deviceID the others keep their old values.
                rdrCheckDeviceExists.Read()
                'update
                strSQL = "UPDATE mb_deviceNumber SET IPaddress = @IPaddress, version=@version, modifyDate =getDate(), status='Closed'"

                ' In VB, Nothing = "" is True, so a missing clientID behaves like an empty one and
                ' leaves the stored client unchanged.
                If clientID <> "" Then
                    strSQL &= ", clientID=@clientID"
                End If

                strSQL &= " WHERE devCellID = " & rdrCheckDeviceExists.Item("devCellID")
            Else

                'insert
                If clientID <> "" Then
                    strSQL = "INSERT INTO mb_deviceNumber (deviceID, IPaddress, version, modifyDate, captureDate, clientID, status) VALUES (@deviceID, @IPaddress, @version, getDate(), getDate(), @clientID, 'Closed')"
                Else
                    strSQL = "INSERT INTO mb_deviceNumber (deviceID, IPaddress, version, modifyDate, captureDate, status) VALUES (@deviceID, @IPaddress, @version, getDate(), getDate(), 'Closed')"
                End If
            End If
            rdrCheckDeviceExists.Close()
            cmdCheckDeviceExists.Dispose()


            ' Every parameter is added whatever statement was chosen. Names the SQL does not use,
            ' such as @deviceID in the update, have no effect.
            Dim cmd As New SqlCommand(strSQL, con)
            cmd.Parameters.AddWithValue("@deviceID", If(deviceID, ""))
            cmd.Parameters.AddWithValue("@IPaddress", If(addr, ""))
            cmd.Parameters.AddWithValue("@version", If(vers, ""))
            cmd.Parameters.AddWithValue("@clientID", If(clientID, ""))
            cmd.ExecuteNonQuery()
            cmd.Dispose()


            'All presently logged in mobile apps should log their logout time. Such indicates that they were disconnected by force

            'add log out information in case user was logged in
            Dim cmdCheckUserLoggedInAnotherDevice As New SqlCommand("SELECT TOP 1 * FROM mb_loginTable with(NOLOCK) where (deviceID=@deviceID) AND (status<>'Closed') order by loginTime DESC", con)
            ' TOP 1 with ORDER BY loginTime DESC picks only the newest session that is not closed;
            ' any older open sessions for the device stay as they are.
            cmdCheckUserLoggedInAnotherDevice.Parameters.AddWithValue("@deviceID", If(deviceID, ""))

            Dim rdrCheckuserLoggedInAnotherDevice As SqlDataReader = cmdCheckUserLoggedInAnotherDevice.ExecuteReader
            If rdrCheckuserLoggedInAnotherDevice.HasRows = True Then

                rdrCheckuserLoggedInAnotherDevice.Read()


                'update logot data here
                ' This takes care of the active logged in user being logged out by the server
                Dim con3 As New SqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString())
                con3.Open()
                ' The logout sets done back to 0 along with closing the session and stamping
                ' logoutTime.
                Dim strSQL3 As String = "UPDATE mb_loginTable SET status='Closed', logoutTime=getDate(), done=0 WHERE logID=" & rdrCheckuserLoggedInAnotherDevice.Item("logID")
                Dim cmd3 As New SqlCommand(strSQL3, con3)
                cmd3.ExecuteNonQuery()
                cmd3.Dispose()

                con3.Close()
                con3.Dispose()
            End If

            rdrCheckuserLoggedInAnotherDevice.Close()
            cmdCheckUserLoggedInAnotherDevice.Dispose()

            con.Close()
            con.Dispose()

            Return New boolMessage(True, "Successfully registered IP change")
        Catch ex As Exception
            'log error
            logServerError(ex, 34, Nothing)

            Return New boolMessage(False, ex.Message)
        End Try
    End Function


    ''' <summary>
    ''' Web method that hands all device details to the mb_notifyAddressChange procedure and reports
    ''' success only when it returns 1. Unlike notifyIPaddressChange, IPaddress is passed as given,
    ''' without splitting on a bar.
    ''' </summary>
    <WebMethod()> _
    Public Function notifyIPaddressChange_new(ByVal deviceID As String, ByVal IPaddress As String, ByVal clientID As String, ByVal versionNo As String, ByVal IMEI As String) As boolMessage

        'get database class
        Dim db As Database = Nothing
        Dim cmd As Common.DbCommand = Nothing
        Dim ReturnCode As Integer = 0

        Try

            'get stored procedure command
            db = DatabaseFactory.CreateDatabase()
            ' CreateDatabase with no name uses the Enterprise Library default database from
            ' configuration, not the named mainDBConnString used elsewhere.
            cmd = db.GetStoredProcCommand("mb_notifyAddressChange")


            'Add parameters
            db.AddInParameter(cmd, "deviceID", DbType.String, deviceID)

            db.AddInParameter(cmd, "IPaddress", DbType.String, IPaddress)

            db.AddInParameter(cmd, "clientID", DbType.String, clientID)

            db.AddInParameter(cmd, "versionNo", DbType.String, versionNo)

            db.AddInParameter(cmd, "IMEI", DbType.String, IMEI)

            'Insert data
            ReturnCode = db.ExecuteScalar(cmd)

            ' A scalar result of Nothing converts to 0 and is reported as "not updated", as is any
            ' value other than 1.
            If ReturnCode = 1 Then
                Return New boolMessage(True, "Device details updated successfully")
            Else
                Return New boolMessage(False, "Device details not updated")
            End If


        Catch ex As Exception
            Return New boolMessage(False, ex.Message)
        Finally
            If Not IsNothing(cmd) Then
                cmd.Dispose()
                cmd = Nothing
            End If

            If Not IsNothing(db) Then
                db = Nothing
            End If
        End Try
    End Function


    ''' <summary>
    ''' Follows the same steps as notifyIPaddressChange, but takes the version as its own argument
    ''' and stores the IMEI. An update also resets done to 0. Without the WebMethod attribute it is
    ''' an ordinary public method, not a web service operation.
    ''' </summary>
    Public Function notifyIPaddressChange_new_original(ByVal deviceID As String, ByVal IPaddress As String, ByVal clientID As String, ByVal versionNo As String, ByVal IMEI As String) As boolMessage
        Dim con As SqlConnection = Nothing
        Dim dr As SqlDataReader = Nothing
        Dim cmd As SqlCommand = Nothing
        Try

            con = New SqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString())
            con.Open()
            Dim strSQL As String = Nothing
            cmd = New SqlCommand("SELECT * FROM mb_deviceNumber WHERE deviceID=@deviceID", con)
            cmd.Parameters.AddWithValue("@deviceID", If(deviceID, ""))

            dr = cmd.ExecuteReader

            If dr.HasRows = True Then
                dr.Read()
                'update
                strSQL = "UPDATE mb_deviceNumber SET IPaddress = @IPaddress, version=@version, IMEI=@IMEI, modifyDate =getDate(), status='Closed', done=0"

                If clientID <> "" Then
                    strSQL &= ", clientID=@clientID"
                End If

                ' As in notifyIPaddressChange, only the first row found for the device is updated,
                ' by its devCellID.
                strSQL &= " WHERE devCellID = " & dr.Item("devCellID")
            Else

                'insert
                If clientID <> "" Then
                    strSQL = "INSERT INTO mb_deviceNumber (deviceID, IPaddress, version, modifyDate, captureDate, clientID, IMEI, status) VALUES (@deviceID, @IPaddress, @version, getDate(), getDate(), @clientID, @IMEI, 'Closed')"
                Else
                    strSQL = "INSERT INTO mb_deviceNumber (deviceID, IPaddress, version, modifyDate, captureDate, IMEI, status) VALUES (@deviceID, @IPaddress, @version, getDate(), getDate(), @IMEI, 'Closed')"
                End If
            End If
            dr.Close()
            cmd.Dispose()


            Dim cmdUpdate As New SqlCommand(strSQL, con)
            cmdUpdate.Parameters.AddWithValue("@deviceID", If(deviceID, ""))
            cmdUpdate.Parameters.AddWithValue("@IPaddress", If(IPaddress, ""))
            cmdUpdate.Parameters.AddWithValue("@version", If(versionNo, ""))
            cmdUpdate.Parameters.AddWithValue("@IMEI", If(IMEI, ""))
            cmdUpdate.Parameters.AddWithValue("@clientID", If(clientID, ""))
            cmdUpdate.ExecuteNonQuery()
            cmdUpdate.Dispose()


            'All presently logged in mobile apps should log their logout time. Such indicates that they were disconnected by force

            'add log out information in case user was logged in
            Dim cmdCheckUserLoggedInAnotherDevice As New SqlCommand("SELECT TOP 1 * FROM mb_loginTable with(NOLOCK) where (deviceID=@deviceID) AND (status<>'Closed') order by loginTime DESC", con)
            cmdCheckUserLoggedInAnotherDevice.Parameters.AddWithValue("@deviceID", If(deviceID, ""))

            Dim rdrCheckuserLoggedInAnotherDevice As SqlDataReader = cmdCheckUserLoggedInAnotherDevice.ExecuteReader
            ' Only the newest session that is not closed for the device is closed, using a
            ' separate connection because this reader keeps con busy.
            If rdrCheckuserLoggedInAnotherDevice.HasRows = True Then

                rdrCheckuserLoggedInAnotherDevice.Read()


                'update logot data here
                ' This takes care of the active logged in user being logged out by the server
                Dim con3 As New SqlConnection(System.Configuration.ConfigurationManager.ConnectionStrings("mainDBConnString").ToString())
                con3.Open()
                Dim strSQL3 As String = "UPDATE mb_loginTable SET status='Closed', logoutTime=getDate(), done=0 WHERE logID=" & rdrCheckuserLoggedInAnotherDevice.Item("logID")
                Dim cmd3 As New SqlCommand(strSQL3, con3)
                cmd3.ExecuteNonQuery()
                cmd3.Dispose()

                con3.Close()
                con3.Dispose()
            End If

            rdrCheckuserLoggedInAnotherDevice.Close()
            cmdCheckUserLoggedInAnotherDevice.Dispose()

            Return New boolMessage(True, "Successfully registered IP change")
        Catch ex As Exception
            'log error
            logServerError(ex, 34, Nothing)

            Return New boolMessage(False, ex.Message)
        Finally
            ' The Finally block closes the connection, command and reader on every path, including
            ' when an exception happened before the reader was opened.
            If Not IsNothing(con) Then
                con.Close()
                con.Dispose()
                con = Nothing
            End If

            If Not IsNothing(cmd) Then
                cmd.Dispose()
                cmd = Nothing
            End If

            If Not IsNothing(dr) Then
                dr.Close()
                dr = Nothing
            End If
        End Try
    End Function

#End Region


End Class
