Imports System.Configuration
Imports MySqlConnector

Namespace Cylaza.Mediware.CAS.Core
    ' Runs the business classes' queries on the database named by the CAS connection string.
    Friend Module DataAccess
        Public Function GetDataTable(ByVal sSql As String, ByVal ParamArray Parameters() As MySqlParameter) As DataTable
            Dim dt As New DataTable
            ' Each call opens its own connection, and Using closes it even when the query throws;
            ' the exception then reaches the caller.
            Using con As New MySqlConnection(ConfigurationManager.ConnectionStrings("CAS").ConnectionString)
                Using cmd As New MySqlCommand(sSql, con)
                    cmd.Parameters.AddRange(Parameters)
                    con.Open()
                    Using reader As MySqlDataReader = cmd.ExecuteReader()
                        ' Load reads every row and takes its columns from the reader, so the
                        ' column names are the SELECT's aliases.
                        dt.Load(reader)
                    End Using
                End Using
            End Using
            Return dt
        End Function
    End Module
End Namespace
