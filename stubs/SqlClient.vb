' Stand-in for SQL Server, built in only with -p:UseStubs=true: runs the library's T-SQL on SQLite.
Namespace Global.System.Data.SqlClient
    Public Class SqlConnection
        Inherits SqliteConnection

        Public Sub New(ByVal conStr As String)
            MyBase.New(conStr & ";Pooling=False")
        End Sub

        Public Overrides Sub Open()
            MyBase.Open()
            For Each f As String In Directory.GetFiles(Path.GetDirectoryName(DataSource), "*.db")
                If f <> DataSource Then
                    Dim cmd As SqliteCommand = CreateCommand()
                    cmd.CommandText = "attach database $f as " & Path.GetFileNameWithoutExtension(f)
                    cmd.Parameters.AddWithValue("$f", f)
                    cmd.ExecuteNonQuery()
                End If
            Next
        End Sub
    End Class

    Public Class SqlCommand
        Inherits SqliteCommand

        Public Sub New(ByVal qry As String, ByVal cn As SqlConnection)
            ' Unlike SqlClient's SqlCommand, which runs the text as given, this stub first
            ' rewrites two-dot names, ISNULL and SELECT TOP.
            MyBase.New(Regex.Replace(Regex.Replace(Regex.Replace(qry, "(\w)\.\.(\w)", "$1.$2"), "\bISNULL\(", "IFNULL(", RegexOptions.IgnoreCase), "^(select) top (\d+)(.*)$", "$1$3 limit $2", RegexOptions.IgnoreCase Or RegexOptions.Singleline), cn)
        End Sub
    End Class

    Public Class SqlParameter
        Inherits SqliteParameter
    End Class
End Namespace
