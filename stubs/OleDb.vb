' Stand-in for the Jet 4.0 OLE DB provider (System.Data.OleDb), which Mono does not have.
' Compiled into SynchroClient on non-Windows builds only (see src/SynchroClient.vbproj), so that
' Windows keeps the real provider. The Data Source of the connection string (the .mdb path) is
' opened as an SQLite file through Mono.Data.Sqlite, and the Jet SQL that the program sends is
' turned into SQLite: SELECT TOP n, #yyyy/M/d [H:mm:ss]# date literals and
' Format(column,"yyyy/mm/dd"). Dates are kept as 'yyyy-MM-dd HH:mm:ss' text in DATETIME columns,
' so they compare as Jet compares them and come back as DateTime. Parameters are positional (?),
' as with Jet, and a DateTime value is bound as that text.
Imports System.Data.Common
Imports System.Globalization
Imports System.Text.RegularExpressions
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb

    Public Class OleDbConnectionStringBuilder
        Inherits DbConnectionStringBuilder

        Public Sub New(ByVal connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public ReadOnly Property DataSource() As String
            Get
                Dim value As Object = Nothing
                If TryGetValue("Data Source", value) Then Return CStr(value)
                Return String.Empty
            End Get
        End Property
    End Class

    Public Class OleDbConnection
        Implements IDisposable

        Friend Sqlite As SqliteConnection
        Private mConnectionString As String = String.Empty

        Public Property ConnectionString() As String
            Get
                Return mConnectionString
            End Get
            Set(ByVal value As String)
                mConnectionString = value
                If Sqlite IsNot Nothing Then Sqlite.Dispose()
                Dim path As String = New OleDbConnectionStringBuilder(value).DataSource
                Sqlite = New SqliteConnection("Data Source=" & path & ";FailIfMissing=True")
            End Set
        End Property

        Public ReadOnly Property State() As ConnectionState
            Get
                If Sqlite Is Nothing Then Return ConnectionState.Closed
                Return Sqlite.State
            End Get
        End Property

        Public Sub Open()
            If Sqlite Is Nothing Then Throw New InvalidOperationException("ConnectionString is not set.")
            Sqlite.Open()
        End Sub

        Public Sub Close()
            If Sqlite IsNot Nothing Then Sqlite.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            If Sqlite IsNot Nothing Then Sqlite.Dispose()
            Sqlite = Nothing
        End Sub

        Public Shared Sub ReleaseObjectPool()
        End Sub

        ' Jet SQL → SQLite
        Friend Shared Function ToSqlite(ByVal jetSql As String) As String
            Dim sql As String = Regex.Replace(jetSql, "Format\(\s*([^,()]+?)\s*,\s*""yyyy/mm/dd""\s*\)",
                                              "strftime('%Y-%m-%d 00:00:00', $1)", RegexOptions.IgnoreCase)
            sql = Regex.Replace(sql, "#(\d{4}/\d{1,2}/\d{1,2}(?: \d{1,2}:\d{1,2}:\d{1,2})?)#",
                                Function(m) "'" & DateTime.ParseExact(m.Groups(1).Value, {"yyyy/M/d", "yyyy/M/d H:m:s"},
                                    CultureInfo.InvariantCulture, DateTimeStyles.None).ToString("yyyy-MM-dd HH:mm:ss") & "'")
            Dim top As Match = Regex.Match(sql, "^\s*SELECT\s+TOP\s+(\d+)\s+", RegexOptions.IgnoreCase)
            If top.Success Then
                sql = "SELECT " & sql.Substring(top.Length).TrimEnd().TrimEnd(";"c) & " LIMIT " & top.Groups(1).Value & ";"
            End If
            Return sql
        End Function
    End Class

    Public Class OleDbCommand
        Implements IDisposable

        Public Property Connection As OleDbConnection
        Public Property CommandText As String
        Public ReadOnly Property Parameters As New OleDbParameterCollection

        Public Function ExecuteNonQuery() As Integer
            Using cmd As SqliteCommand = ToSqliteCommand()
                Return cmd.ExecuteNonQuery()
            End Using
        End Function

        Friend Function ToSqliteCommand() As SqliteCommand
            Dim cmd As New SqliteCommand(OleDbConnection.ToSqlite(CommandText), Connection.Sqlite)
            For Each value As Object In Parameters.Values
                If TypeOf value Is DateTime Then value = CDate(value).ToString("yyyy-MM-dd HH:mm:ss")
                cmd.Parameters.Add(New SqliteParameter With {.Value = value})
            Next
            Return cmd
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    ' The values of the ? placeholders, in their order.
    Public Class OleDbParameterCollection
        Friend ReadOnly Values As New List(Of Object)

        Public Sub AddWithValue(ByVal parameterName As String, ByVal value As Object)
            Values.Add(value)
        End Sub

        Public Sub Clear()
            Values.Clear()
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Implements IDisposable

        Private ReadOnly mAdapter As SqliteDataAdapter

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As OleDbConnection)
            mAdapter = New SqliteDataAdapter(OleDbConnection.ToSqlite(selectCommandText), selectConnection.Sqlite)
        End Sub

        Public Sub New(ByVal selectCommand As OleDbCommand)
            mAdapter = New SqliteDataAdapter(selectCommand.ToSqliteCommand())
        End Sub

        Public Function Fill(ByVal dataSet As DataSet) As Integer
            Return mAdapter.Fill(dataSet)
        End Function

        Public Function Fill(ByVal dataTable As DataTable) As Integer
            Return mAdapter.Fill(dataTable)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            mAdapter.Dispose()
        End Sub
    End Class

End Namespace
