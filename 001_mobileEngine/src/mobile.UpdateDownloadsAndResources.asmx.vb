' Serves handsets over SOAP: it finds, delivers and confirms pending updates, reads resource, map,
' profile and language rows, and stores uploaded map and profile data. Two data-access styles sit
' side by side: Enterprise Library Database objects calling stored procedures through the default
' configured database, and raw SqlConnection objects with inline SQL against the
' "mainDBConnString" connection string. checkForUpdates sends application updates in batches and
' records progress per device in mb_deviceUpdate.downloadStringLength, so the handset calls it
' again until keyName comes back "true". Methods that change a row after reading it use a second
' connection, because the first one is still busy with an open reader.
Imports System.Web.Services
Imports System.Web.Services.Protocols
Imports System.Security.Cryptography
Imports Microsoft.VisualBasic
Imports System.Collections.Generic
Imports System
Imports System.Data
Imports System.Data.Common
Imports System.Data.SqlClient
Imports System.Web
Imports System.Configuration
Imports System.IO
Imports ADODB

Imports Microsoft.Practices.EnterpriseLibrary.Data
Partial Public Class mobile
    Inherits System.Web.Services.WebService

#Region "mine"


    ''' <summary>
    ''' Returns every result set of mb_GetUpdateDetails for one device as tables of a DataSet. Any
    ''' database error is rethrown, so the caller gets a SOAP fault instead of an empty result. The
    ''' Finally block still disposes the command on both paths.
    ''' </summary>
    <WebMethod()> _
    Public Function checkForUpdates_New(ByVal deviceID As String) As DataSet
        ' here we need to check for any updates that we need to send to the handset
        Dim db As Database = Nothing
        Dim cmd As DbCommand = Nothing
        Dim ds As DataSet
        Dim dr_Updates() As DataRow

        Try
            db = DatabaseFactory.CreateDatabase()
            ' The procedure is selected by name, and its parameters are added by name without the
            ' @ prefix, so the names must match the procedure's parameter list.
            cmd = db.GetStoredProcCommand("mb_GetUpdateDetails")
            db.AddInParameter(cmd, "deviceID", DbType.String, deviceID)
            Return db.ExecuteDataSet(cmd)
        Catch ex As Exception
            Throw ex
        Finally
            If (Not IsNothing(cmd)) Then
                cmd.Dispose()
                cmd = Nothing
            End If
            If (Not IsNothing(db)) Then
                db = Nothing
            End If
            If (Not IsNothing(ds)) Then
                ds.Dispose()
                ds = Nothing
            End If
            If (Not IsNothing(dr_Updates)) Then
                dr_Updates = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Uses the same pattern as checkForUpdates_New, but mb_GetSpecificUpdate also gets the
    ''' updateID, so the result covers one update of the device, not all of them.
    ''' </summary>
    <WebMethod()> _
    Public Function getSpecificUpdate(ByVal deviceID As String, ByVal updateID As Integer) As DataSet
        ' here we need to get specific updates that we need to send to the handset
        Dim db As Database = Nothing
        Dim cmd As DbCommand = Nothing
        Dim ds As DataSet
        Dim dr_Updates() As DataRow

        Try
            db = DatabaseFactory.CreateDatabase()
            cmd = db.GetStoredProcCommand("mb_GetSpecificUpdate")
            db.AddInParameter(cmd, "deviceID", DbType.String, deviceID)
            db.AddInParameter(cmd, "updateID", DbType.Int32, updateID)
            Return db.ExecuteDataSet(cmd)
        Catch ex As Exception
            Throw ex
        Finally
            If (Not IsNothing(cmd)) Then
                cmd.Dispose()
                cmd = Nothing
            End If
            If (Not IsNothing(db)) Then
                db = Nothing
            End If
            If (Not IsNothing(ds)) Then
                ds.Dispose()
                ds = Nothing
            End If
            If (Not IsNothing(dr_Updates)) Then
                dr_Updates = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Returns the first column of the first row from mb_GetSection as text. Convert.ToString turns
    ''' a DBNull or missing scalar into an empty string, so when no section is found the caller gets
    ''' "", not Nothing.
    ''' </summary>
    <WebMethod()> _
    Public Function getSection(ByVal sectionID As Integer, ByVal deviceID As String) As String
        ' here we get the section data for the update file
        Dim db As Database = Nothing
        Dim cmd As DbCommand = Nothing
        Try
            db = DatabaseFactory.CreateDatabase()
            cmd = db.GetStoredProcCommand("mb_GetSection")
            ' sectionID is an Integer but is bound as DbType.String, so the procedure receives its
            ' text form, for example 7 arrives as "7".
            db.AddInParameter(cmd, "sectionID", DbType.String, sectionID)
            db.AddInParameter(cmd, "deviceID", DbType.String, deviceID)
            Return Convert.ToString(db.ExecuteScalar(cmd))
        Catch ex As Exception
            Throw ex
        Finally
            If (Not IsNothing(cmd)) Then
                cmd.Dispose()
                cmd = Nothing
            End If
            If (Not IsNothing(db)) Then
                db = Nothing
            End If
        End Try
    End Function

    ''' <summary>
    ''' Tells the database through mb_ConfirmUpdateCompleted that the device has finished the given
    ''' update. Nothing is returned, and a failure reaches the caller only as the rethrown
    ''' exception.
    ''' </summary>
    <WebMethod()> _
    Public Sub confirmUpdateCompleted(ByVal deviceID As String, ByVal updateID As Integer)
        ' here we get a list of any updates for the device and update the devices progress for each

        Dim db As Database = Nothing
        Dim cmd As DbCommand = Nothing

        Try
            db = DatabaseFactory.CreateDatabase()
            cmd = db.GetStoredProcCommand("mb_ConfirmUpdateCompleted")
            db.AddInParameter(cmd, "deviceID", DbType.String, deviceID)
            db.AddInParameter(cmd, "updateID", DbType.Int32, updateID)
            db.ExecuteNonQuery(cmd)
        Catch ex As Exception
            Throw ex

        Finally
            If (Not IsNothing(cmd)) Then
                cmd.Dispose()
                cmd = Nothing
            End If
            If (Not IsNothing(db)) Then
                db = Nothing
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Not marked WebMethod, so only code in this class can call it. It runs mb_GetUpdateDetails
    ''' with a sectionID as well as the deviceID. If any exception occurs, the Catch falls through
    ''' and the function returns Nothing.
    ''' </summary>
    Public Function DownloadFileSegment(ByVal deviceID As String, ByVal sectionID As Integer) As DataSet
        ' gets a batch of data from the updates
        Dim db As Database
        Dim cmd As DbCommand = Nothing
        Try

            db = DatabaseFactory.CreateDatabase()

            'Create Parameters and add them to the command object
            cmd = db.GetStoredProcCommand("mb_GetUpdateDetails")
            db.AddInParameter(cmd, "deviceID", DbType.String, deviceID)
            db.AddInParameter(cmd, "sectionID", DbType.Int32, sectionID)
            'Use DAA to execute command and fill a datatable
            Return db.ExecuteDataSet(cmd)

        Catch ex As Exception
        End Try
    End Function

    ''' <summary>
    ''' Hands out one pending update per call. It reads the first pending mb_deviceUpdate row for
    ''' the device, builds an updateItem from it, and records progress or completion in that same
    ''' row. An application update is sliced into downloadBatchSize characters per call. A config
    ''' update is sent whole and finished at once. Errors on a single row mark that row -1, and
    ''' errors outside that step are only logged.
    ''' </summary>
    <WebMethod()> _
    Public Function checkForUpdates(ByVal deviceID As String) As updateItem
        ' here we need to check for any updates that we need to send to the handset

        Dim ItemUpdate As updateItem

        ' Set to True only when the slice being sent reaches the end of the update file. It then
        ' decides whether the row is closed with done=1 or just advanced.
        Dim done As Boolean = False

        Try
            Dim SQL_Update As String

            ' cn holds the open SqlDataReader for the whole method. While that reader is open, the
            ' row updates run on the separate cn_update connection.
            Dim cn As New SqlConnection(ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            cn.Open()

            Dim cn_update As New SqlConnection(ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            cn_update.Open()

            ' Only rows with done 0 or 2 count as pending. Rows set to 1 (complete) or -1 (failed)
            ' by this method are never picked up again.
            SQL_Update = "SELECT mb_Updates.*, mb_deviceUpdate.devUpdtID, mb_deviceUpdate.downloadStringLength from mb_Updates INNER JOIN mb_deviceUpdate ON mb_deviceUpdate.updateID = mb_Updates.updateID WHERE (mb_deviceUpdate.deviceID=@deviceID) AND ((done=2) OR (done=0))"
            Dim cmd_update As New SqlCommand(SQL_Update, cn)
            ' A Nothing deviceID is sent as an empty string, because AddWithValue with Nothing
            ' would leave the parameter without a value.
            cmd_update.Parameters.AddWithValue("@deviceID", If(deviceID, String.Empty))

            Dim dr_update As SqlDataReader = cmd_update.ExecuteReader()

            ' Only the first row the reader returns is handled in each call. Any other pending
            ' rows wait for later calls.
            If dr_update.HasRows Then
                Dim downloadBatchSize As Integer = 0
                ' Without an appSettings entry the batch is 20000 characters. A configured value
                ' is converted implicitly to Integer, so non-numeric text throws into the outer
                ' Catch and the call returns Nothing.
                If IsNothing(ConfigurationManager.AppSettings("downloadBatchSize")) Then
                    downloadBatchSize = 20000
                Else
                    downloadBatchSize = ConfigurationManager.AppSettings("downloadBatchSize").ToString
                End If
                dr_update.Read()

                Try
                    ItemUpdate = New updateItem

                    ' Compared against the updateType text. Any value other than "application" or
                    ' "config" goes to the empty Case Else, which leaves the row pending and
                    ' returns a blank updateItem every time.
                    Select Case dr_update("updateType")
                        Case "application"

                            ' startpt is the number of characters already sent in earlier calls. A
                            ' NULL downloadStringLength means nothing has been sent yet, so
                            ' sending starts at the beginning.
                            Dim startpt As Integer = 0
                            If Not IsDBNull(dr_update("downloadStringLength")) Then
                                startpt = CInt(dr_update("downloadStringLength"))
                            End If
                            Dim data As String = dr_update("updateFile")
                            Dim ln As Integer = data.Length

                            Dim completeLength As Integer = 0

                            ' Mid is 1-based, hence startpt + 1. Example with a 45000-character
                            ' file and batch size 20000: the first call sends characters 1-20000
                            ' with keyName "false" and stores 20000. The second call sends
                            ' 20001-40000 and stores 40000. The third call has 5000 left, sends
                            ' 40001-45000 with keyName "true", and stores 45000.
                            If ((ln - startpt) > downloadBatchSize) Then
                                ItemUpdate.updateFile = Mid(data, startpt + 1, downloadBatchSize)
                                ItemUpdate.keyName = "false"
                                done = False
                                completeLength = startpt + downloadBatchSize
                            ElseIf ((ln - startpt) = downloadBatchSize) Then
                                ItemUpdate.updateFile = Mid(data, startpt + 1, downloadBatchSize)
                                ItemUpdate.keyName = "true"
                                done = True
                                completeLength = startpt + downloadBatchSize
                            ElseIf ((ln - startpt) < downloadBatchSize) Then
                                ItemUpdate.updateFile = Mid(data, startpt + 1, (ln - startpt))
                                ItemUpdate.keyName = "true"
                                done = True
                                completeLength = ln
                            End If


                            ' In this branch keyName does not carry a config key. It carries
                            ' "true" or "false" as the marker for the last batch.
                            ItemUpdate.updateType = updateItem.updateTypes.application


                            ItemUpdate.fileName = dr_update("updateFileName")

                            If dr_update("restart") = 1 Then
                                ItemUpdate.restartRequired = True
                            Else
                                ItemUpdate.restartRequired = False
                            End If

                            ' Copied from the row's stringLength column, not computed from the
                            ' file, so it is the same on every batch of one update.
                            ItemUpdate.stringLength = dr_update("stringLength")


                            ' The final batch closes the row with done=1, stamps accessDate, and
                            ' stores the full length. Other batches store only the new offset,
                            ' which the next call reads back as startpt.
                            If done = True Then
                                Dim cmd_execUpdate As New SqlCommand("UPDATE mb_deviceUpdate SET done=1, accessDate=getDate(), downloadStringLength=" & completeLength & " WHERE devUpdtID=" & dr_update("devUpdtID"), cn_update)
                                cmd_execUpdate.ExecuteNonQuery()
                                cmd_execUpdate.Dispose()
                            Else
                                Dim cmd_execUpdate As New SqlCommand("UPDATE mb_deviceUpdate SET downloadStringLength=" & completeLength & " WHERE devUpdtID=" & dr_update("devUpdtID"), cn_update)
                                cmd_execUpdate.ExecuteNonQuery()
                                cmd_execUpdate.Dispose()
                            End If


                        ' A config update sends a key/value pair in one go, so its row is closed
                        ' right away without any progress tracking.
                        Case "config"

                            ItemUpdate.updateType = updateItem.updateTypes.config

                            If dr_update("restart") = 1 Then
                                ItemUpdate.restartRequired = True
                            Else
                                ItemUpdate.restartRequired = False
                            End If
                            ItemUpdate.keyName = dr_update("keyName")
                            ItemUpdate.keyValue = dr_update("keyValue")

                            Dim cmd_execUpdate As New SqlCommand("UPDATE mb_deviceUpdate SET done=1, accessDate=getDate() WHERE devUpdtID=" & dr_update("devUpdtID"), cn_update)
                            cmd_execUpdate.ExecuteNonQuery()
                            cmd_execUpdate.Dispose()

                        Case Else
                    End Select
                Catch ex As Exception
                    ' update the record to set it to -1 so that it doesn't get processed each time and will need to be looked into
                    errorHandler.logServerError(ex, 400, Nothing)
                    ' Setting done=-1 drops the row out of the pending filter, so a row that keeps
                    ' failing is not retried on every call. The partially filled ItemUpdate is
                    ' still returned.
                    Dim cmd_execUpdate As New SqlCommand("UPDATE mb_deviceUpdate SET done=-1 WHERE devUpdtID=" & dr_update("devUpdtID"), cn_update)
                    cmd_execUpdate.ExecuteNonQuery()

                    cmd_execUpdate.Dispose()

                End Try
            End If

            ' These closes run only when no exception reached the outer Try. If one did, control
            ' jumps from the failing statement straight to the outer Catch.
            dr_update.Close()
            cmd_update.Dispose()
            cn.Close()
            cn.Dispose()
            cn_update.Close()
            cn_update.Dispose()
        Catch ex As Exception
            ' here we will log the exception against the method with the error number
            errorHandler.logServerError(ex, 50205, Nothing)
        End Try

        ' Returns Nothing when the device has no pending row or when the outer block failed.
        Return ItemUpdate
    End Function

    ''' <summary>
    ''' Returns a two-element array: index 0 is resName and index 1 is resData from the first
    ''' matching mb_resourceFileEntries row. Both elements are Nothing when no row matches, and the
    ''' whole array is Nothing after a logged error.
    ''' </summary>
    <WebMethod()> _
    Function getResource(ByVal resID As Integer) As String()

        Dim result(1) As String

        Try

            Dim SQL_resource As String

            Dim cn As New SqlConnection(ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            cn.Open()


            SQL_resource = "SELECT * FROM mb_resourceFileEntries WHERE resID=" & resID

            Dim cmd_resource As New SqlCommand(SQL_resource, cn)

            Dim dr_resource As SqlDataReader = cmd_resource.ExecuteReader()

            If dr_resource.HasRows = True Then
                dr_resource.Read()

                result(0) = dr_resource("resName")
                result(1) = dr_resource("resData")

            Else
                result(0) = Nothing
                result(1) = Nothing

            End If

            dr_resource.Close()
            cmd_resource.Dispose()
            cn.Dispose()

        Catch ex As Exception
            ' here we will log the exception against the method with the error number
            errorHandler.logServerError(ex, 0, Nothing)
            result = Nothing
        End Try
        Return result

    End Function

    ''' <summary>
    ''' Returns a three-element array of OBNumber, MapData and RefreshDate for a response. Once the
    ''' row has been read, it sets the row to done=1 and writes an event log entry. The two outcomes
    ''' are logged with different response codes, "FUMNA" when no row exists and "FMAPR" when one
    ''' was found.
    ''' </summary>
    <WebMethod()> _
    Function getResourceFUMap(ByVal responseID As Integer) As String()

        Dim result(2) As String
        ' Both connections are declared outside the Try, so the Finally block can close them on
        ' the early Return and after an exception.
        Dim cn As SqlConnection = Nothing
        Dim cn_update As SqlConnection = Nothing

        Try

            Dim SQL_resource As String

            cn = New SqlConnection(ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            cn_update = New SqlConnection(ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            cn.Open()
            cn_update.Open()


            SQL_resource = "SELECT * FROM mb_resourceFileFUMap WHERE responseID=" & responseID

            Dim cmd_resource As New SqlCommand(SQL_resource, cn)

            Dim dr_resource As SqlDataReader = cmd_resource.ExecuteReader()

            If dr_resource.HasRows = True Then
                dr_resource.Read()

                result(0) = dr_resource("OBNumber")
                result(1) = dr_resource("MapData")
                ' RefreshDate is stored into a String element, so the date is converted to text
                ' using the current culture's format.
                result(2) = dr_resource("RefreshDate")

            Else
                result(0) = Nothing
                result(1) = Nothing
                result(2) = Nothing

                ' Log the response
                ' Add a line to the event log
                Dim requestName As String = "FURES"
                Dim responseName As String = "FUMNA"
                ' The Integer responseID is converted to text, because the event log takes string
                ' references.
                Dim ReferenceID1 As String = responseID
                Dim ReferenceID2 As String = ""

                BRIROTOEventLog(ReferenceID1, requestName, responseName, ReferenceID2)
                ' The early Return skips the done=1 update, but the Finally block still closes
                ' both connections.
                Return result

            End If

            ' The done flag is set through cn_update, because cn still carries the open reader.
            ' The responseID read from the row equals the parameter, since the SELECT filtered on
            ' it.
            Dim SQL_update As String = "UPDATE mb_resourceFileFUMap SET done=1 WHERE responseID=" & dr_resource("responseID")
            Dim cmd_execUpdate As New SqlCommand(SQL_update, cn_update)
            cmd_execUpdate.ExecuteNonQuery()

            ' Log the response
            ' Add a line to the event log
            Dim requestName2 As String = "FURES"
            Dim responseName2 As String = "FMAPR"
            Dim ReferenceID12 As String = responseID
            Dim ReferenceID22 As String = ""

            BRIROTOEventLog(ReferenceID12, requestName2, responseName2, ReferenceID22)


            cmd_execUpdate.Dispose()

            dr_resource.Close()
            cmd_resource.Dispose()

            cmd_execUpdate.Dispose()
            cn.Dispose()
            cn_update.Dispose()


        Catch ex As Exception
            ' here we will log the exception against the method with the error number
            errorHandler.logServerError(ex, 11115, Nothing)
            result = Nothing
        Finally
            If Not cn Is Nothing Then cn.Close()
            If Not cn_update Is Nothing Then cn_update.Close()
        End Try
        Return result

    End Function

    ''' <summary>
    ''' Reads only RefreshDate for a response into a one-element array and changes nothing. The
    ''' element is Nothing when no row exists, and the whole array is Nothing after an error.
    ''' </summary>
    <WebMethod()> _
    Function getResourceFUMapRefresh(ByVal responseID As Integer) As String()

        Dim result(0) As String

        Try

            Dim SQL_resource As String

            Dim cn As New SqlConnection(ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            cn.Open()

            SQL_resource = "SELECT RefreshDate FROM mb_resourceFileFUMap WHERE responseID=" & responseID

            Dim cmd_resource As New SqlCommand(SQL_resource, cn)

            Dim dr_resource As SqlDataReader = cmd_resource.ExecuteReader()

            If dr_resource.HasRows = True Then
                dr_resource.Read()

                result(0) = dr_resource("RefreshDate")

            Else
                result(0) = Nothing

            End If

            dr_resource.Close()
            cmd_resource.Dispose()
            cn.Dispose()

        Catch ex As Exception
            ' here we will log the exception against the method with the error number
            errorHandler.logServerError(ex, 0, Nothing)
            result = Nothing
        End Try
        Return result

    End Function

    ''' <summary>
    ''' Stores a map upload through mb_saveFindUMap. Unlike the update methods, a failure is not
    ''' thrown. It comes back as boolMessage(False, message), and success returns True with an empty
    ''' message.
    ''' </summary>
    <WebMethod()> _
    Public Function uploadFindUMap(ByVal deviceID As String, ByVal OBnumber As String, ByVal refreshDate As DateTime, ByVal mapData As String) As boolMessage
        'based on what is put in there during the checkCustomerDetails section
        Dim db As Database = Nothing
        Dim cmd As DbCommand = Nothing
        Try
            db = DatabaseFactory.CreateDatabase()

            cmd = db.GetStoredProcCommand("mb_saveFindUMap")
            db.AddInParameter(cmd, "deviceID", DbType.String, deviceID)
            db.AddInParameter(cmd, "OBnumber", DbType.String, OBnumber)
            db.AddInParameter(cmd, "refreshDate", DbType.DateTime, refreshDate)
            db.AddInParameter(cmd, "mapData", DbType.String, mapData)
            db.ExecuteNonQuery(cmd)
            ' The Finally block still runs after this Return, so the command is disposed on
            ' success as well.
            Return New boolMessage(True, "")
        Catch ex As Exception
            Return New boolMessage(False, ex.Message)
        Finally
            If (Not IsNothing(cmd)) Then
                cmd.Dispose()
                cmd = Nothing
            End If
            If (Not IsNothing(db)) Then
                db = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' The XmlElement attributes rename three SOAP elements: VehicleReg, VehicleBody and Picture in
    ''' the message bind to VehicleRegistration, VehicleBodyType and Photo. Clients must therefore
    ''' send those element names.
    ''' </summary>
    <WebMethod()> _
    Public Function uploadUserProfiletoDB(ByVal deviceID As String, ByVal OBnumber As String, ByVal Age As String, ByVal Gender As String, ByVal Height As String, ByVal HairColour As String, ByVal EyeColour As String, ByVal Build As String, ByVal Ethnicity As String, ByVal Nationality As String, ByVal Language As String, <System.Xml.Serialization.XmlElement("VehicleReg")> ByVal VehicleRegistration As String, ByVal VehicleMake As String, <System.Xml.Serialization.XmlElement("VehicleBody")> ByVal VehicleBodyType As String, ByVal VehicleColour As String, ByVal MedicalInstructions As String, ByVal MedicalSymptoms As String, <System.Xml.Serialization.XmlElement("Picture")> ByVal Photo As String) As boolMessage
        'based on what is put in there during the checkCustomerDetails section
        Dim db As Database = Nothing
        Dim cmd As DbCommand = Nothing
        Try
            db = DatabaseFactory.CreateDatabase()

            cmd = db.GetStoredProcCommand("mb_saveUserProfile")
            db.AddInParameter(cmd, "deviceID", DbType.String, deviceID)
            db.AddInParameter(cmd, "OBnumber", DbType.String, OBnumber)
            db.AddInParameter(cmd, "Age", DbType.String, Age)
            db.AddInParameter(cmd, "Gender", DbType.String, Gender)
            db.AddInParameter(cmd, "Height", DbType.String, Height)
            db.AddInParameter(cmd, "HairColour", DbType.String, HairColour)
            db.AddInParameter(cmd, "EyeColour", DbType.String, EyeColour)
            db.AddInParameter(cmd, "Build", DbType.String, Build)
            db.AddInParameter(cmd, "Ethnicity", DbType.String, Ethnicity)
            db.AddInParameter(cmd, "Nationality", DbType.String, Nationality)
            db.AddInParameter(cmd, "Language", DbType.String, Language)
            db.AddInParameter(cmd, "VehicleRegistration", DbType.String, VehicleRegistration)
            db.AddInParameter(cmd, "VehicleMake", DbType.String, VehicleMake)
            db.AddInParameter(cmd, "VehicleBodyType", DbType.String, VehicleBodyType)
            db.AddInParameter(cmd, "VehicleColour", DbType.String, VehicleColour)
            db.AddInParameter(cmd, "MedicalInstructions", DbType.String, MedicalInstructions)
            db.AddInParameter(cmd, "MedicalSymptoms", DbType.String, MedicalSymptoms)
            ' The Photo argument is passed to the procedure parameter named Picture, matching the
            ' Picture element name on the wire.
            db.AddInParameter(cmd, "Picture", DbType.String, Photo)
            db.ExecuteNonQuery(cmd)
            Return New boolMessage(True, "")
        Catch ex As Exception
            Return New boolMessage(False, ex.Message)
        Finally
            If (Not IsNothing(cmd)) Then
                cmd.Dispose()
                cmd = Nothing
            End If
            If (Not IsNothing(db)) Then
                db = Nothing
            End If
        End Try

    End Function

    ''' <summary>
    ''' Not a WebMethod. It returns 16 strings whose indexes follow the SELECT column order, from
    ''' Age at 0 to Picture at 15. A NULL column becomes "". A missing row makes every element
    ''' Nothing and writes an "FCPNI" event.
    ''' </summary>
    Function getUserProfileInfo(ByVal responseID As Integer) As String()

        Dim result(15) As String

        Try

            Dim SQL_resource As String
            Dim SQL_update As String

            Dim cn As New SqlConnection(ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            Dim cn_update As New SqlConnection(ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            cn.Open()
            cn_update.Open()


            ' The column order here must stay in line with the result indexes filled below,
            ' because callers read the array by position.
            SQL_resource = "SELECT Age, Gender, Height, HairColour, EyeColour, Build, Ethnicity, Nationality, Language, VehicleRegistration, VehicleMake, VehicleBodyType, VehicleColour, MedicalInstructions, MedicalSymptoms, Picture FROM mb_UserProfile WHERE responseID=" & responseID

            Dim cmd_resource As New SqlCommand(SQL_resource, cn)

            Dim dr_resource As SqlDataReader = cmd_resource.ExecuteReader()

            If dr_resource.HasRows = True Then
                dr_resource.Read()

                If Not IsDBNull(dr_resource("Age")) Then
                    result(0) = dr_resource("Age")
                Else
                    result(0) = ""
                End If

                If Not IsDBNull(dr_resource("Gender")) Then
                    result(1) = dr_resource("Gender")
                Else
                    result(1) = ""
                End If

                If Not IsDBNull(dr_resource("Height")) Then
                    result(2) = dr_resource("Height")
                Else
                    result(2) = ""
                End If

                If Not IsDBNull(dr_resource("HairColour")) Then
                    result(3) = dr_resource("HairColour")
                Else
                    result(3) = ""
                End If

                If Not IsDBNull(dr_resource("EyeColour")) Then
                    result(4) = dr_resource("EyeColour")
                Else
                    result(4) = ""
                End If

                If Not IsDBNull(dr_resource("Build")) Then
                    result(5) = dr_resource("Build")
                Else
                    result(5) = ""
                End If

                If Not IsDBNull(dr_resource("Ethnicity")) Then
                    result(6) = dr_resource("Ethnicity")
                Else
                    result(6) = ""
                End If

                If Not IsDBNull(dr_resource("Nationality")) Then
                    result(7) = dr_resource("Nationality")
                Else
                    result(7) = ""
                End If

                If Not IsDBNull(dr_resource("Language")) Then
                    result(8) = dr_resource("Language")
                Else
                    result(8) = ""
                End If

                If Not IsDBNull(dr_resource("VehicleRegistration")) Then
                    result(9) = dr_resource("VehicleRegistration")
                Else
                    result(9) = ""
                End If

                If Not IsDBNull(dr_resource("VehicleMake")) Then
                    result(10) = dr_resource("VehicleMake")
                Else
                    result(10) = ""
                End If

                If Not IsDBNull(dr_resource("VehicleBodyType")) Then
                    result(11) = dr_resource("VehicleBodyType")
                Else
                    result(11) = ""
                End If

                If Not IsDBNull(dr_resource("VehicleColour")) Then
                    result(12) = dr_resource("VehicleColour")
                Else
                    result(12) = ""
                End If

                If Not IsDBNull(dr_resource("MedicalInstructions")) Then
                    result(13) = dr_resource("MedicalInstructions")
                Else
                    result(13) = ""
                End If

                If Not IsDBNull(dr_resource("MedicalSymptoms")) Then
                    result(14) = dr_resource("MedicalSymptoms")
                Else
                    result(14) = ""
                End If

                ' Picture is not checked with IsDBNull. Any failure converting it to text, a
                ' DBNull included, is caught and stored as "".
                Try
                    result(15) = dr_resource("Picture")
                Catch ex As Exception
                    result(15) = ""
                End Try

            Else
                result(0) = Nothing
                result(1) = Nothing
                result(2) = Nothing
                result(3) = Nothing
                result(4) = Nothing
                result(5) = Nothing
                result(6) = Nothing
                result(7) = Nothing
                result(8) = Nothing
                result(9) = Nothing
                result(10) = Nothing
                result(11) = Nothing
                result(12) = Nothing
                result(13) = Nothing
                result(14) = Nothing
                result(15) = Nothing

                ' Log the response
                ' Add a line to the event log
                Dim requestName As String = "FURES"
                Dim responseName As String = "FCPNI"
                Dim ReferenceID1 As String = responseID
                Dim ReferenceID2 As String = ""

                BRIROTOEventLog(ReferenceID1, requestName, responseName, ReferenceID2)

            End If

            ' This runs whether or not a profile row was found, so done=1 is written for the
            ' responseID even after the not-found branch. When no row matches, the UPDATE simply
            ' affects no rows.
            SQL_update = "UPDATE mb_UserProfile SET done=1 WHERE responseID=" & responseID
            Dim cmd_execUpdate As New SqlCommand(SQL_update, cn_update)
            cmd_execUpdate.ExecuteNonQuery()


            cmd_execUpdate.Dispose()
            dr_resource.Close()
            cmd_resource.Dispose()

            cmd_execUpdate.Dispose()
            cn.Dispose()
            cn_update.Dispose()


        Catch ex As Exception
            ' here we will log the exception against the method with the error number
            errorHandler.logServerError(ex, 11112, Nothing)
            result = Nothing
        End Try
        Return result

    End Function

    ''' <summary>
    ''' Returns the value column of the first mb_LanguageEntries row matching both stringID and
    ''' langID. It returns Nothing when no such row exists or when an error was logged.
    ''' </summary>
    <WebMethod()> _
    Function getLanguageString(ByVal stringID As Integer, ByVal langID As Integer) As String

        Dim result As String = Nothing

        Try

            Dim SQL_resource As String

            Dim cn As New SqlConnection(ConfigurationManager.ConnectionStrings("mainDBConnString").ToString)
            cn.Open()

            SQL_resource = "SELECT * FROM mb_LanguageEntries WHERE (stringID=" & stringID & ") AND (langID=" & langID & ")"

            Dim cmd_resource As New SqlCommand(SQL_resource, cn)

            Dim dr_resource As SqlDataReader = cmd_resource.ExecuteReader()

            If dr_resource.HasRows = True Then
                dr_resource.Read()
                result = dr_resource("value")
            Else
                result = Nothing
            End If

            dr_resource.Close()
            cmd_resource.Dispose()
            cn.Dispose()

        Catch ex As Exception
            ' here we will log the exception against the method with the error number
            errorHandler.logServerError(ex, 0, Nothing)
            result = Nothing
        End Try
        Return result

    End Function

#End Region

End Class
