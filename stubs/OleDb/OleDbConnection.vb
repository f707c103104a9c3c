' Stand-in for System.Data.OleDb (Mono's own throws "OleDb is not implemented"): the OleDb classes the
' code calls, doing the work on SQLite through Mono.Data.Sqlite. A Jet connection string's Data Source
' file is an SQLite database; the Jet SQL the code sends is translated (JetSql.vb).
'
' Storage conventions (site/Setting/Schema.sql follows them):
'   Dates   : TEXT 'yyyy-MM-dd HH:mm:ss' (always with the time) in columns declared DATETIME; read back
'             as DateTime. #date# literals, 'M/d/yyyy[ time]' and 'yyyy-MM-dd[ time]' string literals and
'             DateTime parameters are written in this form.
'   Yes/No  : INTEGER -1/0 in columns declared YESNO; read back as Boolean (as Jet gives them).
'             True/False in SQL and Boolean parameters are written as -1/0.
'   GUIDs   : TEXT '{XXXXXXXX-XXXX-XXXX-XXXX-XXXXXXXXXXXX}' (upper case, braces) in columns declared
'             GUID COLLATE NOCASE; read back as System.Guid (as Jet gives them, so .ToString is the
'             lower-case form without braces that the code wraps in {guid {...}}); so is an expression's
'             brace-GUID text. {guid {..}}, {..}, '{..}', bare-GUID string literals and GUID-looking
'             parameters are written in this form.
'   Numbers : CURRENCY (Decimal), DOUBLE (Double), INT (Int32), SMALLINT (Int16).
'   Text    : TEXT / VARCHAR(n) / MEMO, all COLLATE NOCASE (Jet compares text case-insensitively and
'             ignores trailing spaces: the connection's NOCASE is replaced by such a collation, JetSql.vb);
'             VARCHAR(n) gives the MaxLength that FillSchema reports.
'   Tables that an adapter updates through OleDbCommandBuilder need a PRIMARY KEY.
Imports System.Data.Common
Imports System.Runtime.InteropServices
Imports Mono.Data.Sqlite

Namespace System.Data.OleDb

    Public Class OleDbConnection
        Inherits DbConnection

        Friend Inner As SqliteConnection
        Friend ColumnTypes As Dictionary(Of String, String)
        Private _connectionString As String = ""
        Private _dataSource As String = ""

        Shared Sub New()
            JetSql.RegisterFunctions()
        End Sub

        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionString As String)
            _connectionString = connectionString
        End Sub

        Public Overrides Property ConnectionString As String
            Get
                Return _connectionString
            End Get
            Set(ByVal value As String)
                _connectionString = value
            End Set
        End Property

        Public Overrides ReadOnly Property Database As String
            Get
                Return ""
            End Get
        End Property

        Public Overrides ReadOnly Property DataSource As String
            Get
                Return _dataSource
            End Get
        End Property

        Public Overrides ReadOnly Property ServerVersion As String
            Get
                Return Inner.ServerVersion
            End Get
        End Property

        Public Overrides ReadOnly Property State As ConnectionState
            Get
                If Inner Is Nothing Then Return ConnectionState.Closed
                Return Inner.State
            End Get
        End Property

        Public Overrides Sub Open()
            If State = ConnectionState.Open Then Throw New InvalidOperationException("The connection was not closed. The connection's current state is open.")
            If _connectionString = "" Then Throw New InvalidOperationException("The ConnectionString property has not been initialized.")
            Dim builder As New DbConnectionStringBuilder()
            builder.ConnectionString = _connectionString
            Dim provider As String = If(builder.ContainsKey("Provider"), CStr(builder("Provider")), "")
            If provider.IndexOf("JET", StringComparison.OrdinalIgnoreCase) < 0 AndAlso provider.IndexOf("ACE", StringComparison.OrdinalIgnoreCase) < 0 Then
                Throw New OleDbException("SQL Server is not available here: only Jet data files (run on SQLite) can be opened (Provider=" & provider & ").")
            End If
            _dataSource = If(builder.ContainsKey("Data Source"), CStr(builder("Data Source")), "").Replace("\", "/")
            If Not IO.File.Exists(_dataSource) Then Throw New OleDbException("Could not find file '" & _dataSource & "'.")
            ' Write-ahead log: one session's open reader does not lock the other sessions out of writing.
            Inner = New SqliteConnection("Data Source=" & _dataSource & ";Version=3;Journal Mode=Wal;")
            Inner.Open()
            ColumnTypes = Nothing
        End Sub

        Public Overrides Sub Close()
            If Inner IsNot Nothing Then Inner.Close()
        End Sub

        Protected Overrides Sub Dispose(ByVal disposing As Boolean)
            If disposing Then Close()
            MyBase.Dispose(disposing)
        End Sub

        Public Overrides Sub ChangeDatabase(ByVal databaseName As String)
            Throw New NotSupportedException()
        End Sub

        ' "Tables" lists the views (saved queries) as well, as Jet's does.
        Public Overrides Function GetSchema(ByVal collectionName As String) As DataTable
            Dim schema As DataTable = Inner.GetSchema(collectionName)
            If String.Equals(collectionName, "Tables", StringComparison.OrdinalIgnoreCase) Then
                For Each view As DataRow In Inner.GetSchema("Views").Rows
                    schema.Rows.Add(view("TABLE_CATALOG"), view("TABLE_SCHEMA"), view("TABLE_NAME"), "VIEW")
                Next
            End If
            Return schema
        End Function

        Protected Overrides Function BeginDbTransaction(ByVal isolationLevel As IsolationLevel) As DbTransaction
            Throw New NotSupportedException()
        End Function

        Protected Overrides Function CreateDbCommand() As DbCommand
            Return New OleDbCommand("", Me)
        End Function

        ' Declared type of each column name in the data file (first table that has it), for the SQL translation.
        Friend Function ColumnType(ByVal name As String) As String
            If ColumnTypes Is Nothing Then
                ColumnTypes = New Dictionary(Of String, String)(StringComparer.OrdinalIgnoreCase)
                Dim tables As New List(Of String)
                Using cmd As New SqliteCommand("SELECT name FROM sqlite_master WHERE type IN ('table','view')", Inner), r As SqliteDataReader = cmd.ExecuteReader()
                    While r.Read()
                        tables.Add(r.GetString(0))
                    End While
                End Using
                For Each table As String In tables
                    Using cmd As New SqliteCommand("PRAGMA table_info([" & table & "])", Inner), r As SqliteDataReader = cmd.ExecuteReader()
                        While r.Read()
                            If Not ColumnTypes.ContainsKey(r.GetString(1)) Then ColumnTypes(r.GetString(1)) = r.GetValue(2).ToString().ToUpperInvariant()
                        End While
                    End Using
                Next
            End If
            Dim result As String = Nothing
            ColumnTypes.TryGetValue(name, result)
            Return If(result, "")
        End Function

    End Class

    Public Class OleDbException
        Inherits ExternalException

        Friend Sub New(ByVal message As String, Optional ByVal inner As Exception = Nothing)
            MyBase.New(message, inner)
            HResult = &H80004005
        End Sub

    End Class

    Public Enum OleDbType
        LongVarWChar = 203
    End Enum

End Namespace
