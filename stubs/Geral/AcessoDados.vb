' Replacement for the maker's library Geral (not to be had): Geral.AcessoDados, reading and writing
' through the given SQL. SQL Server can't be had here: this hands on to MariaDB through
' MySqlConnector, with a session in which a backslash in a literal stays a backslash and text given
' to a number column is converted, as on SQL Server.
Imports MySqlConnector

Namespace Geral
    Public Class AcessoDados
        Public Property ConectionString As String

        Private Function Abrir() As MySqlConnection
            Dim ligacao As New MySqlConnection(ConectionString)
            ligacao.Open()
            Using cmd As New MySqlCommand("SET SESSION sql_mode = 'NO_BACKSLASH_ESCAPES'", ligacao)
                cmd.ExecuteNonQuery()
            End Using
            Return ligacao
        End Function

        Public Function DataTable_Get(ByVal sSQL As String) As DataTable
            Dim dt As New DataTable
            Using ligacao As MySqlConnection = Abrir(), da As New MySqlDataAdapter(sSQL, ligacao)
                da.Fill(dt)
            End Using
            Return dt
        End Function

        ' Writes the added and changed rows of dt to the rows that sSelect reads.
        Public Function DataTable_Set(ByVal dt As DataTable, ByVal sSelect As String) As Boolean
            Using ligacao As MySqlConnection = Abrir(), da As New MySqlDataAdapter(sSelect, ligacao)
                Dim cb As New MySqlCommandBuilder(da) With {.ConflictOption = ConflictOption.OverwriteChanges}
                da.Update(dt)
            End Using
            Return True
        End Function

        Public Function ExecutaSqlEmTransacao(ByVal lista As List(Of String)) As Boolean
            Using ligacao As MySqlConnection = Abrir(), tr As MySqlTransaction = ligacao.BeginTransaction()
                Try
                    For Each sSQL As String In lista
                        Using cmd As New MySqlCommand(sSQL, ligacao, tr)
                            cmd.ExecuteNonQuery()
                        End Using
                    Next
                    tr.Commit()
                    Return True
                Catch ex As MySqlException
                    tr.Rollback()
                    Return False
                End Try
            End Using
        End Function
    End Class
End Namespace
