' Stand-in for System.Data.OleDb and the Jet engine, which Mono does not have: the members the
' site calls, handed to SQLite through Mono.Data.Sqlite. Data Source names the SQLite file, ?
' parameters bind by position, and Access date literals #...# become SQLite date text.
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb
    Public Class OleDbConnection
        Friend Sqlite As New SqliteConnection
        Private Text As String

        Public Sub New()
        End Sub

        Public Sub New(ByVal ConnectionString As String)
            Me.ConnectionString = ConnectionString
        End Sub

        Public Property ConnectionString() As String
            Get
                Return Text
            End Get
            Set(ByVal Value As String)
                Text = Value
                Dim Parts As New Common.DbConnectionStringBuilder
                Parts.ConnectionString = Value
                ' Only Data Source is kept; Provider and every other key are dropped, where the
                ' real connection needs Provider to pick its engine.
                Sqlite.ConnectionString = "Data Source=" & Parts("Data Source")
            End Set
        End Property

        Public Sub Open()
            Sqlite.Open()
        End Sub

        Public Sub Close()
            Sqlite.Close()
        End Sub

        ''' <summary>
        ''' Turns each Access date literal such as #2026-9-1# into SQLite text such as
        ''' '2026-09-01 00:00:00', the form the dates are stored in.
        ''' </summary>
        Friend Shared Function ToSqlite(ByVal Sql As String) As String
            Return Regex.Replace(Sql, "#([^#']+)#", Function(M As Match) "'" & Date.Parse(M.Groups(1).Value, Globalization.CultureInfo.InvariantCulture).ToString("yyyy-MM-dd HH:mm:ss") & "'")
        End Function
    End Class

    Public Class OleDbParameter
        Public Value As Object

        Public Sub New(ByVal Name As String, ByVal Value As Object)
            Me.Value = Value
        End Sub
    End Class

    Public Class OleDbCommand
        Public Connection As OleDbConnection
        Public Parameters As New Generic.List(Of OleDbParameter)
        Private Sql As String

        Public Sub New(ByVal Sql As String, ByVal Connection As OleDbConnection)
            Me.Sql = Sql
            Me.Connection = Connection
        End Sub

        Private Function Build() As SqliteCommand
            Dim Cmd As New SqliteCommand(OleDbConnection.ToSqlite(Sql), Connection.Sqlite)
            For Each P As OleDbParameter In Parameters
                Cmd.Parameters.Add(New SqliteParameter With {.Value = P.Value})
            Next
            Return Cmd
        End Function

        Public Function ExecuteReader() As OleDbDataReader
            Return New OleDbDataReader(Build().ExecuteReader())
        End Function

        Public Function ExecuteNonQuery() As Integer
            Return Build().ExecuteNonQuery()
        End Function
    End Class

    Public Class OleDbDataReader
        Private Reader As SqliteDataReader

        Friend Sub New(ByVal Reader As SqliteDataReader)
            Me.Reader = Reader
        End Sub

        Public ReadOnly Property HasRows() As Boolean
            Get
                Return Reader.HasRows
            End Get
        End Property

        ''' <summary>
        ''' Only the by-name indexer exists here; the real reader also reads columns by ordinal and
        ''' has typed getters.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal Name As String) As Object
            Get
                Return Reader(Name)
            End Get
        End Property

        Public Function Read() As Boolean
            Return Reader.Read()
        End Function

        Public Sub Close()
            Reader.Close()
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Private Adapter As SqliteDataAdapter

        Public Sub New(ByVal Sql As String, ByVal Connection As OleDbConnection)
            Adapter = New SqliteDataAdapter(OleDbConnection.ToSqlite(Sql), Connection.Sqlite)
        End Sub

        ''' <summary>
        ''' Only this one Fill overload exists, where the real adapter can also fill a bare DataSet
        ''' or a DataTable.
        ''' </summary>
        Public Function Fill(ByVal DataSet As DataSet, ByVal TableName As String) As Integer
            Return Adapter.Fill(DataSet, TableName)
        End Function
    End Class
End Namespace
