' Stand-in for BQNewDB2010.dll (creates a new company database). A Jet data file is here an SQLite
' database file (stubs/OleDb); a new one is made from the shipped schema, Setting/Schema.sql in the web
' root. SQL Server can't be had here.
Partial Module TimeLockRegLic

    ''' <summary>Returns 0 when the database was created, otherwise 1 with the reason in ErrMessage.</summary>
    Public Function gf_CreateSQLDatabase(ByVal Version As String, ByVal ServerName As String, ByVal UserName As String, ByVal Password As String, ByVal DataFile As String, ByRef ErrMessage As String, ByVal strDefPath As String, ByVal strUseWinAuth As String) As Integer
        ErrMessage = "SQL Server is not available here"
        Return 1
    End Function

    ''' <summary>Returns 0 when the data file was created, otherwise 1 with the reason in strErrMessage.</summary>
    Public Function gf_CreateAccessDatabase(ByVal sVersion As String, ByVal sdataFile As String, ByRef strErrMessage As String, ByVal strPath As String) As Integer
        Try
            Dim ls_Schema As String = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Setting", "Schema.sql"))
            Using lo_Connection As New Mono.Data.Sqlite.SqliteConnection("Data Source=" & sdataFile.Replace("\", "/"))
                lo_Connection.Open()
                Using lo_Command As New Mono.Data.Sqlite.SqliteCommand(ls_Schema, lo_Connection)
                    lo_Command.ExecuteNonQuery()
                End Using
            End Using
            Return 0
        Catch ex As Exception
            strErrMessage = ex.Message
            Return 1
        End Try
    End Function

End Module
