' Keeps two XML logs beside the executable, an error log and a history log, each loaded into a
' DataSet through FillDataSet, edited as rows and written back with its schema. recordEvent
' appends a history row only while recordLogs is True, first creating the file with a placeholder
' row if it is missing, and numbers the row through getNextID. getSettings and saveSettings wrap
' appSettings access, and saveSettings hands the write to SettingsManager. Failures show a message
' box or are swallowed, so most public members return Nothing or False instead of throwing.
Imports System.Configuration
Imports System.Xml

Module settings


    ''' <summary>
    ''' CodeBase is a URI; its local path gives the folder of the program.
    ''' </summary>
    Private errorLog As String = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(New Uri(System.Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase).LocalPath), "errorLog.xml")
    Private historyLog As String = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(New Uri(System.Reflection.Assembly.GetExecutingAssembly().GetName().CodeBase).LocalPath), "historyLog.xml")

    ''' <summary>
    ''' Off by default; while False, recordEvent and textFiles.writeToLog write nothing.
    ''' </summary>
    Public recordLogs As Boolean = False

    ''' <summary>
    ''' Takes an XML settings file and returns a dataset of th file
    ''' </summary>
    ''' <param name="XMLfile">XML file to convert to a dataset</param>
    ''' <returns>DataSet</returns>
    Private Function FillDataSet(ByVal XMLfile As String) As DataSet
        Dim tmp As New DataSet
        ' Rows are loaded without constraint checks; switching them back on in Finally validates
        ' the loaded data, and that step can itself throw.
        tmp.EnforceConstraints = False
        Try
            tmp.ReadXml(XMLfile)
        Catch ex As Exception
            Throw ex
        Finally
            tmp.EnforceConstraints = True
        End Try
        Return tmp
    End Function

    ''' <summary>
    ''' Gets the next identifier in the list against the required table and field
    ''' </summary>
    ''' <param name="tableName">Identifier of the table required</param>
    ''' <param name="fieldName">Identifier of the field requiring a new identifier</param>
    ''' <returns>Integer</returns>
    Private Function getNextID(ByVal tableName As String, ByVal fieldName As String) As Integer
        Dim ds As New DataSet
        Dim tmp As Integer = 0

        Try
            ds = FillDataSet(historyLog)
            Dim rows() As DataRow
            Dim sortOrder As String = fieldName & " ASC"
            rows = ds.Tables(tableName).Select(Nothing, sortOrder, DataViewRowState.CurrentRows)
            If rows.Length > 0 Then
                ' With three rows, UBound gives 2, so the ID is read from Rows(2), the last row in
                ' the table's stored order, and that value plus one is returned.
                tmp = CInt(ds.Tables(tableName).Rows(UBound(rows))(fieldName).ToString)
            Else
                tmp = 0
            End If
            Try
                Return tmp + 1
            Catch ex As Exception
                Return 1
            End Try
        Catch ex As Exception
            ' A missing table or a field value that CInt cannot convert ends here, so numbering
            ' falls back to 1.
            Return 1
        End Try
    End Function

    ''' <summary>
    ''' Gets settings from the global settings file
    ''' </summary>
    ''' <param name="category">Configuration category</param>
    ''' <returns>String</returns>
    Public Function getSettings(ByVal category As String) As String
        Try
            ' An absent key returns Nothing here, whereas SettingsManager.ReadSetting returns an
            ' empty string; an exception shows a box naming the key.
            If ConfigurationManager.AppSettings(category) IsNot Nothing Then
                Return ConfigurationManager.AppSettings(category).ToString
            Else
                Return Nothing
            End If

        Catch ex As Exception
            MsgBox(ex.Message & ": " & category)
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Saves settings to the global configuration file
    ''' </summary>
    ''' <param name="category">Configuration category of the field</param>
    ''' <param name="val">Value to set the field to</param>
    Public Sub saveSettings(ByVal category As String, ByVal val As String)
        Try
            ' Only exceptions other than ConfigurationErrorsException reach this Catch, because
            ' AddUpdateAppSettings swallows those itself.
            SettingsManager.AddUpdateAppSettings(category, val)
        Catch ex As Exception
            MsgBox(ex.Message)
        End Try
    End Sub

    Public Function getErrorDataset() As DataSet
        Try
            ' A missing or unreadable file shows a box and returns Nothing, so callers must check
            ' for Nothing.
            Return FillDataSet(errorLog)
        Catch ex As Exception
            MsgBox(ex.Message & ": getErrorDataSet")
            Return Nothing
        End Try
    End Function

    Public Function getHistoryDataset() As DataSet
        Try
            Return FillDataSet(historyLog)
        Catch ex As Exception
            MsgBox(ex.Message & ": getHistoryDataSet")
            Return Nothing
        End Try
    End Function

    Public Function clearHistoryLogFile() As Boolean
        Try
            Dim tmp As New DataSet
            tmp = FillDataSet(historyLog)
            ' Deleted rows are left out by WriteXml, so the file keeps its schema with an empty
            ' table; failures here return False without a message, unlike clearErrorLogFile.
            Dim rws() As DataRow = tmp.Tables("histItem").Select(Nothing)
            For i As Integer = 0 To UBound(rws)
                rws(i).Delete()
            Next

            tmp.WriteXml(historyLog, XmlWriteMode.WriteSchema)
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Function clearErrorLogFile() As Boolean
        Try
            Dim tmp As New DataSet
            tmp = FillDataSet(errorLog)
            Dim rws() As DataRow = tmp.Tables("error").Select(Nothing)
            For i As Integer = 0 To UBound(rws)
                rws(i).Delete()
            Next

            tmp.WriteXml(errorLog, XmlWriteMode.WriteSchema)
            Return True
        Catch ex As Exception
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Error clearing log")
            Return False
        End Try
    End Function

    Public Sub recordEvent(ByVal eventDesc As String, ByVal status As String)
        'log the event
        Try
            ' All failures, including creating the file, are swallowed, so a logging problem does
            ' not reach the caller.
            If recordLogs = True Then
                If IO.File.Exists(historyLog) = False Then
                    createHistoryLog()
                End If

                Dim ds As New DataSet
                ds = FillDataSet(historyLog)

                Dim dr As DataRow

                dr = ds.Tables("histItem").NewRow

                ' getNextID reads the file on disk again, not ds, so the ID comes from rows saved
                ' before this one.
                dr("histID") = getNextID("histItem", "histID")
                dr("histTime") = Now.ToString
                dr("histEvent") = eventDesc
                dr("histStatus") = status

                ds.Tables("histItem").Rows.Add(dr)

                ds.WriteXml(historyLog, XmlWriteMode.WriteSchema)
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub createHistoryLog()
        'create the history log file
        Dim xmlWrt As New XmlTextWriter(historyLog, System.Text.Encoding.UTF8)
        xmlWrt.Formatting = Formatting.Indented
        xmlWrt.WriteStartDocument(False)
        xmlWrt.WriteComment("The error log file for the Windows mobile application")
        xmlWrt.WriteStartElement("history")

        xmlWrt.WriteStartElement("histItem")
        xmlWrt.WriteStartElement("histID")
        xmlWrt.WriteEndElement()
        xmlWrt.WriteStartElement("histTime")
        xmlWrt.WriteEndElement()
        xmlWrt.WriteStartElement("histEvent")
        xmlWrt.WriteEndElement()
        xmlWrt.WriteStartElement("histStatus")
        xmlWrt.WriteEndElement()
        xmlWrt.WriteEndElement()
        xmlWrt.WriteEndElement()
        xmlWrt.Flush()
        xmlWrt.Close()
    End Sub

End Module
