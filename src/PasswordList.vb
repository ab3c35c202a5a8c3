Imports System.Configuration
Imports Npgsql

Namespace Passwordstate
    Public Class PasswordList

        ''' <summary>
        ''' The password list rows whose PasswordListID is strColumns(0), with their Folder column.
        ''' </summary>
        Public Shared Function QueryPasswordLists(ByVal strColumns() As String) As DataTable
            Dim dt As New DataTable
            Using conn As New NpgsqlConnection(ConfigurationManager.ConnectionStrings("navshell").ConnectionString)
                Using cmd As New NpgsqlCommand("SELECT PasswordListID, Folder FROM PasswordLists WHERE PasswordListID = @PasswordListID", conn)
                    cmd.Parameters.AddWithValue("PasswordListID", CInt(strColumns(0)))
                    Using da As New NpgsqlDataAdapter(cmd)
                        da.Fill(dt)
                    End Using
                End Using
            End Using
            Return dt
        End Function

    End Class
End Namespace
