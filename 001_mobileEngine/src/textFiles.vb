Imports System.IO
Module textFiles

    ''' <summary>
    ''' Module-level fields, shared by all code in the process that sets or reads them.
    ''' </summary>
    Public connString As String = Nothing
    Public myDBString As String = Nothing
    Public Function SaveTextToFile(ByVal strData As String, ByVal FullPath As String, ByVal append As Boolean, Optional ByVal ErrInfo As String = "") As Boolean
        Dim bAns As Boolean = False
        Dim objWriter As StreamWriter = Nothing
        Try

            ' With append True, text is added to an existing file; with False, the file is
            ' replaced. Either way, a missing file is created.
            objWriter = New StreamWriter(FullPath, append)
            objWriter.Write(strData)
            objWriter.Close()
            bAns = True

        Catch Ex As Exception
            ' Errors are swallowed and reported only as False, after a best-effort close of the
            ' writer.
            Try
                If Not objWriter Is Nothing Then objWriter.Close()
            Catch
            End Try
        End Try
        Return bAns
    End Function
    Public Function ReadFile(ByVal fileNm As String) As String
        Dim objReader As StreamReader = Nothing
        Try

            objReader = New StreamReader(fileNm)
            Dim fileData As String = Nothing
            Dim i As Integer = 0
            objReader.BaseStream.Position = 0
            Do While objReader.Peek() > -1
                ' Each line gets vbCrLf appended, so LF-only files come back with CRLF and the
                ' result always ends with one. An empty file returns Nothing.
                fileData += objReader.ReadLine() + vbCrLf
                i += 1
            Loop
            objReader.Close()
            Return fileData
        Catch Ex As Exception
            If Not objReader Is Nothing Then objReader.Close()
            Throw
        End Try
    End Function

End Module
