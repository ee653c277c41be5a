' Stand-in for the Jet/ACE OLE DB provider (System.Data.OleDb), with the members that src calls.
' It is compiled into src's assembly, where these types win over Mono's own System.Data.OleDb.
' A database path (.mdb, .accdb) names an SQLite file; every statement is handed to SQLite
' through Mono.Data.Sqlite after JetSql has translated the Jet dialect.
Imports System.Globalization
Imports Mono.Data.Sqlite

Namespace Global.System.Data.OleDb
    Public Enum OleDbType
        [Date] = 7
    End Enum

    Public NotInheritable Class OleDbSchemaGuid
        Public Shared ReadOnly Tables As Guid = New Guid("c8b52229-5cf3-11ce-ade5-00aa0044773d")
    End Class

    Public Class OleDbConnection
        Private m_sqlite As SqliteConnection

        Public Property ConnectionString As String

        Public ReadOnly Property State As ConnectionState
            Get
                If m_sqlite Is Nothing Then Return ConnectionState.Closed
                Return m_sqlite.State
            End Get
        End Property

        ''' <summary>The database file, as SQLite opens it on this machine.</summary>
        Friend ReadOnly Property DatabasePath As String
            Get
                Return JetSql.MapPath(JetSql.ConnectionValue(ConnectionString, "Data Source"))
            End Get
        End Property

        Friend ReadOnly Property Sqlite As SqliteConnection
            Get
                If State <> ConnectionState.Open Then Throw New InvalidOperationException("The connection is not open.")
                Return m_sqlite
            End Get
        End Property

        ''' <summary>Opens the file as Jet does: a file that does not exist is an error.</summary>
        Public Sub Open()
            Dim file As String = DatabasePath
            If Not IO.File.Exists(file) Then Throw New IO.FileNotFoundException("Could not find file '" & file & "'.", file)
            JetSql.RegisterFunctions()
            m_sqlite = New SqliteConnection("Data Source=" & file & ";Version=3;")
            m_sqlite.Open()
        End Sub

        Public Sub Close()
            If m_sqlite IsNot Nothing Then m_sqlite.Close()
        End Sub

        ''' <summary>The user tables, with TABLE_NAME at ordinal 2 and TABLE_TYPE "TABLE".</summary>
        Public Function GetOleDbSchemaTable(ByVal schema As Guid, ByVal restrictions As Object()) As DataTable
            Dim t As New DataTable("Tables")
            For Each name As String In {"TABLE_CATALOG", "TABLE_SCHEMA", "TABLE_NAME", "TABLE_TYPE"}
                t.Columns.Add(name, GetType(String))
            Next
            Using cmd As New SqliteCommand("SELECT name FROM main.sqlite_master WHERE type = 'table' AND name NOT LIKE 'sqlite\_%' ESCAPE '\' ORDER BY name", Sqlite)
                Using r As SqliteDataReader = cmd.ExecuteReader()
                    While r.Read()
                        t.Rows.Add(Nothing, Nothing, r.GetString(0), "TABLE")
                    End While
                End Using
            End Using
            Return t
        End Function
    End Class

    Public Class OleDbParameter
        Public Property Value As Object
    End Class

    ''' <summary>Positional parameters: each ? in the text takes the next one.</summary>
    Public Class OleDbParameterCollection
        Friend ReadOnly Items As New List(Of OleDbParameter)

        Public Sub Clear()
            Items.Clear()
        End Sub

        Public Function AddWithValue(ByVal name As String, ByVal value As Object) As OleDbParameter
            Dim p As New OleDbParameter With {.Value = value}
            Items.Add(p)
            Return p
        End Function

        Public Function Add(ByVal name As String, ByVal type As OleDbType) As OleDbParameter
            Return AddWithValue(name, Nothing)
        End Function
    End Class

    Public Class OleDbCommand
        Public Property Connection As OleDbConnection
        Public Property CommandText As String
        Public ReadOnly Property Parameters As New OleDbParameterCollection

        Public Sub New()
        End Sub

        Public Sub New(ByVal text As String, ByVal connection As OleDbConnection)
            CommandText = text
            Me.Connection = connection
        End Sub

        ''' <summary>Runs one statement; returns the rows it wrote.</summary>
        Public Function ExecuteNonQuery() As Integer
            Using statement As New JetSql(Connection, CommandText, Parameters.Items)
                Return statement.Execute()
            End Using
        End Function
    End Class

    Public Class OleDbDataAdapter
        Public Property SelectCommand As OleDbCommand

        ''' <summary>Fills (or creates) dataSet.Tables(tableName) with the rows of SelectCommand.</summary>
        Public Function Fill(ByVal dataSet As DataSet, ByVal tableName As String) As Integer
            Dim table As DataTable = dataSet.Tables(tableName)
            If table Is Nothing Then table = dataSet.Tables.Add(tableName)
            Using statement As New JetSql(SelectCommand.Connection, SelectCommand.CommandText, SelectCommand.Parameters.Items)
                Return statement.Fill(table)
            End Using
        End Function
    End Class

    Public Class OleDbCommandBuilder
        Public Sub New(ByVal adapter As OleDbDataAdapter)
        End Sub
    End Class
End Namespace
