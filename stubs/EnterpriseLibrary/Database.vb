' Stand-in for Microsoft Enterprise Library Data (Database, DatabaseFactory), which no registry
' serves: only the members the project calls, handing on to System.Data.SqlClient. Each call opens
' and closes its own connection; parameter names are given without "@", as with the real library.
Namespace Microsoft.Practices.EnterpriseLibrary.Data

    Public Class Database
        Private ReadOnly connectionString As String

        Public Sub New(ByVal connectionString As String)
            Me.connectionString = connectionString
        End Sub

        Public Function GetStoredProcCommand(ByVal storedProcedureName As String) As DbCommand
            Return New SqlCommand(storedProcedureName) With {.CommandType = CommandType.StoredProcedure}
        End Function

        Public Sub AddInParameter(ByVal command As DbCommand, ByVal name As String, ByVal dbType As DbType, ByVal value As Object)
            AddParameter(command, name, dbType, 0, ParameterDirection.Input).Value = If(value, DBNull.Value)
        End Sub

        Public Sub AddOutParameter(ByVal command As DbCommand, ByVal name As String, ByVal dbType As DbType, ByVal size As Integer)
            AddParameter(command, name, dbType, size, ParameterDirection.Output)
        End Sub

        Public Function GetParameterValue(ByVal command As DbCommand, ByVal name As String) As Object
            Return command.Parameters("@" & name).Value
        End Function

        Public Function ExecuteNonQuery(ByVal command As DbCommand) As Integer
            Return Run(command, Function() command.ExecuteNonQuery())
        End Function

        Public Function ExecuteScalar(ByVal command As DbCommand) As Object
            Return Run(command, Function() command.ExecuteScalar())
        End Function

        Public Function ExecuteDataSet(ByVal command As DbCommand) As DataSet
            Dim ds As New DataSet
            Run(command, Function() New SqlDataAdapter(DirectCast(command, SqlCommand)).Fill(ds))
            Return ds
        End Function

        Private Function AddParameter(ByVal command As DbCommand, ByVal name As String, ByVal dbType As DbType, ByVal size As Integer, ByVal direction As ParameterDirection) As DbParameter
            Dim p As DbParameter = command.CreateParameter()
            ' Always puts "@" in front, here and in GetParameterValue, so a name already given
            ' with "@" becomes "@@name"; Enterprise Library's SqlDatabase adds the prefix only
            ' when it is missing.
            p.ParameterName = "@" & name
            p.DbType = dbType
            p.Size = size
            p.Direction = direction
            command.Parameters.Add(p)
            Return p
        End Function

        Private Function Run(Of T)(ByVal command As DbCommand, ByVal work As Func(Of T)) As T
            Using connection As New SqlConnection(connectionString)
                connection.Open()
                command.Connection = connection
                Try
                    Return work()
                Finally
                    command.Connection = Nothing
                End Try
            End Using
        End Function
    End Class

    Public NotInheritable Class DatabaseFactory
        ''' <summary>The database named by defaultDatabase in the dataConfiguration section.</summary>
        Public Shared Function CreateDatabase() As Database
            Return CreateDatabase(DirectCast(ConfigurationManager.GetSection("dataConfiguration"), Configuration.DatabaseSettings).DefaultDatabase)
        End Function

        Public Shared Function CreateDatabase(ByVal name As String) As Database
            ' Always builds a SqlClient database, whatever providerName the connection string has,
            ' where Enterprise Library picks the Database class from that provider.
            Return New Database(ConfigurationManager.ConnectionStrings(name).ConnectionString)
        End Function
    End Class
End Namespace

Namespace Microsoft.Practices.EnterpriseLibrary.Data.Configuration
    ''' <summary>The dataConfiguration section: &lt;dataConfiguration defaultDatabase="name" /&gt;.</summary>
    Public Class DatabaseSettings
        Inherits ConfigurationSection

        <ConfigurationProperty("defaultDatabase")>
        Public ReadOnly Property DefaultDatabase As String
            Get
                Return CStr(Me("defaultDatabase"))
            End Get
        End Property
    End Class
End Namespace
