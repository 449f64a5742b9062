' Stand-in for the maker's RXUtility library, which no registry serves: the members the
' integrator calls, in the global namespace RXUtility.
Imports System.IO

''' <summary>Writes each logged exception as one line to errorLog.txt beside the program.</summary>
Public Class ErrorLog
    Private Shared ReadOnly gate As New Object

    Public Shared Sub Log(ByVal ex As Exception, ByVal where As String)
        SyncLock gate
            File.AppendAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "errorLog.txt"),
                               String.Format("{0:yyyy-MM-dd HH:mm:ss} {1} {2}{3}", DateTime.Now, where, ex.Message, Environment.NewLine))
        End SyncLock
    End Sub
End Class

''' <summary>
''' The key that the real library takes is hidden in the calling code, so nothing is decrypted:
''' the call always fails and the caller goes on with the stored text.
''' </summary>
Public Class Crypto
    Public Shared Function DecryptString(ByVal key As String, ByVal cipherText As String, ByRef plainText As String) As Boolean
        Return False
    End Function
End Class
