' Stand-in for the OLE DB provider (System.Data.OleDb), which Mono does not implement. It holds
' only the members the program uses and hands the work on: the Access data file
' (Provider=Microsoft.ACE.OLEDB.12.0, frdaten.mdb here an SQLite file) to Mono.Data.Sqlite, and
' the SQL Server that the ODBC data source names (Provider=SQLOleDB) to MariaDB through the package
' MySqlConnector, with the server, database, user and password of the connect string. As in
' OLE DB, "?" parameters bind by position whatever their names. A type in the project's own
' sources wins over the framework's of the same name, so this one is compiled into ElneVan.
Imports System.Data.Common
Imports Mono.Data.Sqlite
Imports MySqlConnector

Namespace Global.System.Data.OleDb
    Public Class OleDbConnection
        Inherits DbConnection

        Friend ReadOnly Inner As DbConnection
        Private OleDbConnectString As String

        Public Sub New(ByVal connectionString As String)
            OleDbConnectString = connectionString
            Dim parts As New DbConnectionStringBuilder()
            parts.ConnectionString = connectionString
            Dim provider As String = If(parts.ContainsKey("Provider"), parts("Provider").ToString(), "")
            If provider.StartsWith("Microsoft.ACE.OLEDB", StringComparison.OrdinalIgnoreCase) Then
                Inner = New SqliteConnection("Data Source=" & parts("Data Source").ToString().Replace("\", "/"))
            ElseIf provider.Equals("SQLOleDB", StringComparison.OrdinalIgnoreCase) Then
                parts.Remove("Provider")
                parts.Remove("Integrated Security")
                Inner = New MySqlConnection(parts.ConnectionString)
            Else
                Throw New InvalidOperationException("Der Provider '" & provider & "' ist nicht registriert.")
            End If
        End Sub

        Public Overrides Property ConnectionString As String
            Get
                Return OleDbConnectString
            End Get
            Set(value As String)
                OleDbConnectString = value
            End Set
        End Property

        Public Overrides ReadOnly Property Database As String
            Get
                Return Inner.Database
            End Get
        End Property

        Public Overrides ReadOnly Property DataSource As String
            Get
                Return Inner.DataSource
            End Get
        End Property

        Public Overrides ReadOnly Property ServerVersion As String
            Get
                Return Inner.ServerVersion
            End Get
        End Property

        Public Overrides ReadOnly Property State As ConnectionState
            Get
                Return Inner.State
            End Get
        End Property

        Public Overrides Sub ChangeDatabase(databaseName As String)
            Inner.ChangeDatabase(databaseName)
        End Sub

        Public Overrides Sub Open()
            Inner.Open()
        End Sub

        Public Overrides Sub Close()
            Inner.Close()
        End Sub

        Public Overrides Function GetSchema(collectionName As String) As DataTable
            Return Inner.GetSchema(collectionName)
        End Function

        Protected Overrides Function BeginDbTransaction(isolationLevel As IsolationLevel) As DbTransaction
            Return Inner.BeginTransaction(isolationLevel)
        End Function

        Protected Overrides Function CreateDbCommand() As DbCommand
            Return Inner.CreateCommand()
        End Function
    End Class

    Public Class OleDbCommand
        Public Property CommandText As String
        Public Property Connection As OleDbConnection
        Public ReadOnly Property Parameters As New OleDbParameterCollection()

        Public Sub New()
        End Sub

        Public Sub New(ByVal cmdText As String, ByVal conn As OleDbConnection)
            CommandText = cmdText
            Connection = conn
        End Sub

        Private Function InnerCommand() As DbCommand
            Dim cmd As DbCommand = Connection.Inner.CreateCommand()
            cmd.CommandText = CommandText
            For Each value As Object In Parameters.Values
                Dim p As DbParameter = cmd.CreateParameter()
                p.Value = value
                cmd.Parameters.Add(p)
            Next
            Return cmd
        End Function

        Public Function ExecuteReader() As OleDbDataReader
            Return New OleDbDataReader(InnerCommand().ExecuteReader())
        End Function

        Public Function ExecuteNonQuery() As Integer
            Return InnerCommand().ExecuteNonQuery()
        End Function

        Public Function ExecuteScalar() As Object
            Return InnerCommand().ExecuteScalar()
        End Function
    End Class

    Public Class OleDbParameterCollection
        Friend ReadOnly Values As New Collections.Generic.List(Of Object)

        ' The name is not used: the values bind to the "?" in the order they were added.
        Public Sub AddWithValue(ByVal parameterName As String, ByVal value As Object)
            Values.Add(value)
        End Sub
    End Class

    Public Class OleDbDataReader
        Private ReadOnly Inner As DbDataReader

        Friend Sub New(ByVal reader As DbDataReader)
            Inner = reader
        End Sub

        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return Inner(name)
            End Get
        End Property

        Public Function Read() As Boolean
            Return Inner.Read()
        End Function

        Public Sub Close()
            Inner.Close()
        End Sub
    End Class

    ' NOW() of the SQL that the program sends, for SQLite.
    <SqliteFunction(Name:="NOW", Arguments:=0, FuncType:=FunctionType.Scalar)>
    Public Class SqliteNow
        Inherits SqliteFunction

        Public Overrides Function Invoke(args() As Object) As Object
            Return Date.Now.ToString("yyyy-MM-dd HH:mm:ss")
        End Function
    End Class
End Namespace
