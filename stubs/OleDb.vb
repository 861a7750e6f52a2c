' Stand-in for Jet and OLE DB, which Mono does not implement ("OleDb is not implemented"): the
' System.Data.OleDb classes and members that the program calls, handing on to SQLite through
' Mono.Data.Sqlite. Compiled into the program only off Windows (MonitorStampe.vbproj), where a
' type of the program's own takes the place of the framework's; the .mdb files are SQLite files.
Imports Mono.Data.Sqlite
Imports System.Text.RegularExpressions

Namespace Global.System.Data.OleDb

    Public Class OleDbConnection
        Friend ReadOnly Sqlite As SqliteConnection

        ''' <summary>
        ''' Opens the file of the Jet connection string; as in Jet, a missing file fails.
        ''' </summary>
        Public Sub New(ByVal connectionString As String)
            Dim sqliteString As New SqliteConnectionStringBuilder With {.DataSource = DataFile(connectionString), .FailIfMissing = True}
            Sqlite = New SqliteConnection(sqliteString.ToString())
        End Sub

        ''' <summary>
        ''' The file named by a Jet connection string's Data Source, with slashes for backslashes,
        ''' as SQLite maps none; the password and the other Jet settings are dropped.
        ''' </summary>
        Friend Shared Function DataFile(ByVal connectionString As String) As String
            Dim jetString As New Common.DbConnectionStringBuilder With {.ConnectionString = connectionString}
            Return CStr(jetString("Data Source")).Replace("\", "/")
        End Function

        Public Sub Open()
            Sqlite.Open()
        End Sub

        Public Sub Close()
            Sqlite.Close()
        End Sub
    End Class

    Public Class OleDbCommand
        Private ReadOnly Sqlite As SqliteCommand

        Public Sub New(ByVal commandText As String, ByVal connection As OleDbConnection)
            Sqlite = New SqliteCommand(FromJet(commandText), connection.Sqlite)
        End Sub

        ''' <summary>
        ''' The Jet idioms that the program sends and SQLite refuses, in SQLite's words. The identity
        ''' column is the primary key already, so the constraint added afterwards becomes nothing.
        ''' </summary>
        Private Shared Function FromJet(ByVal sql As String) As String
            sql = Regex.Replace(sql, "INT IDENTITY\(1, 1\)", "INTEGER PRIMARY KEY AUTOINCREMENT", RegexOptions.IgnoreCase)
            sql = Regex.Replace(sql, "^ALTER TABLE .* ADD CONSTRAINT .* PRIMARY KEY .*$", "", RegexOptions.IgnoreCase)
            Return Regex.Replace(sql, "@@IDENTITY", "last_insert_rowid()", RegexOptions.IgnoreCase)
        End Function

        Public Function ExecuteNonQuery() As Integer
            If Sqlite.CommandText = "" Then Return 0
            Return Sqlite.ExecuteNonQuery()
        End Function

        Public Function ExecuteScalar() As Object
            Return Sqlite.ExecuteScalar()
        End Function

        Public Function ExecuteReader(ByVal behavior As CommandBehavior) As OleDbDataReader
            Return New OleDbDataReader(Sqlite.ExecuteReader(behavior))
        End Function
    End Class

    Public Class OleDbDataReader
        Private ReadOnly Sqlite As SqliteDataReader

        Friend Sub New(ByVal reader As SqliteDataReader)
            Sqlite = reader
        End Sub

        Public Function Read() As Boolean
            Return Sqlite.Read()
        End Function

        ''' <summary>
        ''' A column's value; SQLite's 64-bit integers come back as Int32, as Jet gives them.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                Dim value As Object = Sqlite(name)
                If TypeOf value Is Long Then Return CInt(value)
                Return value
            End Get
        End Property

        Public Sub Close()
            Sqlite.Close()
        End Sub
    End Class

    Public Class OleDbDataAdapter
        Friend ReadOnly Sqlite As SqliteDataAdapter

        Public Sub New(ByVal selectCommandText As String, ByVal selectConnection As OleDbConnection)
            Sqlite = New SqliteDataAdapter(selectCommandText, selectConnection.Sqlite)
        End Sub

        Public Function Fill(ByVal dataSet As DataSet) As Integer
            Return Sqlite.Fill(dataSet)
        End Function

        Public Function Fill(ByVal dataSet As DataSet, ByVal srcTable As String) As Integer
            Return Sqlite.Fill(dataSet, srcTable)
        End Function

        Public Function Update(ByVal dataSet As DataSet) As Integer
            Return Sqlite.Update(dataSet)
        End Function

        Public Function Update(ByVal dataSet As DataSet, ByVal srcTable As String) As Integer
            Return Sqlite.Update(dataSet, srcTable)
        End Function
    End Class

    ''' <summary>
    ''' Gives its adapter the commands that Update sends, built from the adapter's SELECT.
    ''' </summary>
    Public Class OleDbCommandBuilder
        Private ReadOnly Sqlite As SqliteCommandBuilder

        Public Sub New(ByVal adapter As OleDbDataAdapter)
            Sqlite = New SqliteCommandBuilder(adapter.Sqlite)
        End Sub
    End Class

End Namespace
