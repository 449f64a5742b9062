Imports System.Data.SqlClient

''' <summary>Seeds and reads rows of the stand-in's databases for the tests.</summary>
Public Module Db
    Public Function Connect(Optional ByVal database As String = "mobileEngine") As SqlConnection
        Dim conn As New SqlConnection("Server=127.0.0.1,14330;Database=" & database & ";User ID=sa;Password=standin;")
        conn.Open()
        Return conn
    End Function

    ''' <summary>Runs SQL with values given as @p0, @p1, … and returns the first column of the first row.</summary>
    Public Function Scalar(ByVal sql As String, ParamArray ByVal values() As Object) As Object
        Using conn As SqlConnection = Connect(), cmd As SqlCommand = Command(sql, conn, values)
            Return cmd.ExecuteScalar()
        End Using
    End Function

    Public Function Rows(ByVal sql As String, ParamArray ByVal values() As Object) As DataTable
        Dim table As New DataTable
        Using conn As SqlConnection = Connect(), cmd As SqlCommand = Command(sql, conn, values)
            table.Load(cmd.ExecuteReader())
        End Using
        Return table
    End Function

    Public Function ListenerScalar(ByVal sql As String, ParamArray ByVal values() As Object) As Object
        Using conn As SqlConnection = Connect("Listener"), cmd As SqlCommand = Command(sql, conn, values)
            Return cmd.ExecuteScalar()
        End Using
    End Function

    ''' <summary>A device ID no other test uses.</summary>
    Public Function NewDevice() As String
        Return "T-" & Guid.NewGuid().ToString("N").Substring(0, 12)
    End Function

    Private Function Command(ByVal sql As String, ByVal conn As SqlConnection, ByVal values() As Object) As SqlCommand
        Dim cmd As New SqlCommand(sql, conn)
        For i As Integer = 0 To values.Length - 1
            cmd.Parameters.AddWithValue("@p" & i, If(values(i), DBNull.Value))
        Next
        Return cmd
    End Function
End Module
