Imports System.Configuration
Imports MySqlConnector

Namespace Cylaza.Mediware.CAS.Domain
    ''' <summary>
    ''' The one data-access piece the BLL classes share. It runs Oracle-dialect SQL against the
    ''' database of the "CAS" connection string and returns the rows as a DataTable. Values go in as
    ''' positional ? parameters, in order; the WHERE fragments the pages pass in are already part of
    ''' the SQL text, as given.
    ''' </summary>
    Friend NotInheritable Class DataAccess
        Private Sub New()
        End Sub

        Public Shared Function GetDataTable(ByVal sql As String, ByVal ParamArray values() As Object) As DataTable
            Dim table As New DataTable
            Using con As New MySqlConnection(ConfigurationManager.ConnectionStrings("CAS").ConnectionString)
                Using cmd As New MySqlCommand(sql, con)
                    For Each value As Object In values
                        cmd.Parameters.Add(New MySqlParameter With {.Value = If(value, DBNull.Value)})
                    Next
                    Using adapter As New MySqlDataAdapter(cmd)
                        adapter.Fill(table)
                    End Using
                End Using
            End Using
            Return table
        End Function
    End Class
End Namespace
