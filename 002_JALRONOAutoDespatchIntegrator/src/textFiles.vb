' Appends timestamped lines to a text log while recordLogs is on, and saves or reads whole text
' files, reporting write errors in a message box and read errors as a fixed text.
Imports System
Imports Microsoft.VisualBasic
Imports System.Reflection
Imports System.IO
Module textFiles

    Public logFile As String = Replace(Replace(Path.GetDirectoryName(Assembly.GetExecutingAssembly.GetName().CodeBase.ToString) & "\log.txt", "file:\", Nothing), "\bin", Nothing)

    Public Sub writeToLog(ByVal str As String)
        If settings.recordLogs = True Then
            ' The newline comes before each entry, so the file starts with a blank line.
            SaveTextToFile(vbNewLine & Now & " : " & str, logFile, True)
        End If
    End Sub

    Public Function SaveTextToFile(ByVal strData As String, _
                                 ByVal FullPath As String, _
                                ByVal append As Boolean, _
                              Optional ByVal ErrInfo As String = "") As Boolean
        Dim bAns As Boolean = False
        Dim objWriter As StreamWriter
        Try
            objWriter = New StreamWriter(FullPath, append)
            objWriter.Write(strData)
            objWriter.Close()
            bAns = True
        Catch Ex As Exception
            MsgBox("There was an error writing to a file : " & vbNewLine & Ex.Message, MsgBoxStyle.Exclamation, "Error")
        End Try
        Return bAns
    End Function

    Public Function ReadFile(ByVal fileNm As String) As String '  read a file and return its contents as one string
        Try
            Dim sr As New StreamReader(fileNm)
            Dim line As String = Nothing
            Dim i As Integer = 0
            sr.BaseStream.Position = 0
            While sr.Peek() > -1
                ' Every line gets a trailing newline, and an empty file returns Nothing.
                line &= sr.ReadLine & vbNewLine
                i += 1
            End While
            sr.Close()
            Return line
        Catch ex As Exception
            ' Callers get this text in place of an exception.
            Return "Error reading file"
        End Try
    End Function
End Module
