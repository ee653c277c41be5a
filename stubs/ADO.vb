' Stand-in for the ADODB and ADOX COM libraries (Microsoft ActiveX Data Objects), with the members
' that src calls. As in the OleDb stand-in, a database path names an SQLite file.
Imports System.Runtime.InteropServices
Imports Mono.Data.Sqlite

Namespace ADODB
    Public Class Connection
        Friend DatabasePath As String

        ''' <summary>
        ''' Only Data Source is read; the provider, user, password and options are ignored, and
        ''' nothing opens beyond a check that the file exists, unlike ADO, which opens a live
        ''' connection through the provider.
        ''' </summary>
        Public Sub Open(Optional ByVal ConnectionString As String = "", Optional ByVal UserID As String = "", Optional ByVal Password As String = "", Optional ByVal Options As Integer = -1)
            DatabasePath = ADOX.Catalog.PathOf(ConnectionString)
            If Not IO.File.Exists(DatabasePath) Then Throw New COMException("Could not find file '" & DatabasePath & "'.")
        End Sub

        Public Sub Close()
            DatabasePath = Nothing
        End Sub
    End Class
End Namespace

Namespace ADOX
    Public Class Catalog
        Public Property ActiveConnection As Object

        Friend Shared Function PathOf(ByVal connectString As String) As String
            For Each part As String In connectString.Split(";"c)
                Dim eq As Integer = part.IndexOf("="c)
                If eq > 0 AndAlso part.Substring(0, eq).Trim().Equals("Data Source", StringComparison.OrdinalIgnoreCase) Then
                    Return part.Substring(eq + 1).Trim().Replace("\"c, IO.Path.DirectorySeparatorChar)
                End If
            Next
            Return ""
        End Function

        ''' <summary>Makes a new, empty database file; an existing file is an error.</summary>
        Public Function Create(ByVal ConnectString As String) As Object
            Dim file As String = PathOf(ConnectString)
            If IO.File.Exists(file) Then Throw New COMException("Database already exists.")
            Try
                IO.File.WriteAllBytes(file, New Byte() {})
            Catch ex As IO.IOException
                Throw New COMException(ex.Message)
            End Try
            Dim c As New ADODB.Connection With {.DatabasePath = file}
            ActiveConnection = c
            Return c
        End Function

        Public ReadOnly Property Tables As Tables
            Get
                Return New Tables(CType(ActiveConnection, ADODB.Connection).DatabasePath)
            End Get
        End Property
    End Class

    ''' <summary>The tables of the catalog's database.</summary>
    Public Class Tables
        Implements IEnumerable

        Private ReadOnly m_file As String

        Friend Sub New(ByVal file As String)
            m_file = file
        End Sub

        Private Function Query(ByVal sql As String) As List(Of String)
            Dim names As New List(Of String)
            Using c As New SqliteConnection("Data Source=" & m_file & ";Version=3;")
                c.Open()
                Using cmd As New SqliteCommand(sql, c)
                    Using r As SqliteDataReader = cmd.ExecuteReader()
                        While r.Read()
                            names.Add(r.GetString(0))
                        End While
                    End Using
                End Using
            End Using
            Return names
        End Function

        Public Sub Delete(ByVal Item As Object)
            Query("DROP TABLE [" & CStr(Item).Replace("]", "]]") & "]")
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            ' Lists only user tables, as Table objects holding just a name, unlike ADOX, which
            ' also lists system tables and views, each with a Type.
            Return Query("SELECT name FROM sqlite_master WHERE type = 'table' AND name NOT LIKE 'sqlite\_%' ESCAPE '\'").Select(Function(n) New Table With {.Name = n}).GetEnumerator()
        End Function
    End Class

    Public Class Table
        Public Property Name As String
    End Class
End Namespace
