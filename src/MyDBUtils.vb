' Runs queries and schema changes against one OLE DB database, which is either a SQL Server
' catalog or an Access file. Each public operation calls OpenDBConnection, checks the shared
' connectFailed flag, does its work and then calls CloseDBConnection, so no connection stays open
' between calls. When the connection fails, each caller exits early with its type's default value:
' Nothing, 0 or False. Reads return DataTables. Writes build CREATE TABLE and INSERT text from a
' DataTable's columns and rows, so a table read with GetTableFromDB can be recreated and filled
' through CreateTableInDB and InsertValuesInDBTable.
Imports System.Data
Imports System.Data.OleDb
Imports System.Windows.Forms

Public Class MyDBUtils
    ''' <summary>
    ''' Holds the connection made by the latest OpenDBConnection call, and each open replaces it. It
    ''' is untyped, so its members are late bound.
    ''' </summary>
    Public conn
    ''' <summary>
    ''' Holds a catalog name when the SQL flag is set, and a database file path otherwise.
    ''' </summary>
    Private m_database
    Private m_SQLDB As Boolean
    ''' <summary>
    ''' OpenDBConnection resets this on every open. Callers read it right after opening to decide
    ''' whether to continue.
    ''' </summary>
    Private connectFailed As Boolean = False

    ''' <summary>
    ''' Only stores the settings. No connection is made until an operation runs.
    ''' </summary>
    Sub New(ByVal m_database As String, Optional ByVal SQL_DB As Boolean = False)
        Me.m_database = m_database
        Me.m_SQLDB = SQL_DB
    End Sub

    Public Sub OpenDBConnection()
        conn = New System.Data.OleDb.OleDbConnection
        connectFailed = False

        ' The provider is chosen by the SQL flag first, then by file extension. "data.accdb" (or
        ' "DATA.ACCDB", since the check ignores case) uses ACE 12.0, while "data.mdb" or any other
        ' path uses Jet 4.0.
        If m_SQLDB Then
            conn.ConnectionString = "Provider=SQLOLEDB;Server=" & "dbserver.example" & ";Initial Catalog=" & m_database & ";User Id=sa;Password=YOUR_PASSWORD;"
        Else
            If (m_database.EndsWith("accdb", StringComparison.OrdinalIgnoreCase)) Then
                conn.ConnectionString = "Provider=Microsoft.ACE.OLEDB.12.0;Data source=" & m_database
            Else
                conn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data source=" & m_database
            End If
        End If

        ' An open failure is shown in a message box and recorded rather than thrown, so callers
        ' must check connectFailed.
        Try
            conn.Open()
        Catch ex As Exception
            MessageBox.Show("Problem opening the DB File (" & m_database & " )" & vbCrLf & ex.Message)
            connectFailed = True
        Finally

        End Try

    End Sub

    ''' <summary>
    ''' Because it closes only an open connection, it can run twice in a row: GetTableFromDB closes
    ''' in its body and again in Finally. It needs conn to be set by an earlier OpenDBConnection
    ''' call.
    ''' </summary>
    Public Sub CloseDBConnection()
        If conn.State = ConnectionState.Open Then
            conn.Close()
        End If
    End Sub

    ''' <summary>
    ''' Fills the result under the temporary name "QueryTable", then renames it to m_TableName. The
    ''' renamed table can then serve as the target for CreateTableInDB or InsertValuesInDBTable. The
    ''' silent flag suppresses only query-error messages, not connection messages. Returns Nothing
    ''' on a connection failure or a query error.
    ''' </summary>
    Public Function GetTableFromDB(ByVal queryString As String, ByVal m_TableName As String, Optional ByVal silent As Boolean = False) As DataTable
        Try
            OpenDBConnection()

            If connectFailed Then
                Exit Function
            End If

            Dim cmd As New OleDbCommand(queryString, conn)
            Dim myDataAdapter As New OleDbDataAdapter
            myDataAdapter.SelectCommand = cmd
            ' The command builder is attached to the adapter but is not used further in this
            ' method.
            Dim cBuilder As OleDbCommandBuilder = New OleDbCommandBuilder(myDataAdapter)

            Dim myDataSet As New DataSet
            myDataAdapter.Fill(myDataSet, "QueryTable")

            Dim m_table As DataTable = myDataSet.Tables("QueryTable")
            m_table.TableName = m_TableName

            CloseDBConnection()
            Return m_table
        Catch ex As Exception
            If Not silent Then
                MessageBox.Show(ex.Message)
            End If
            Return Nothing
        Finally
            CloseDBConnection()
        End Try
    End Function


    ''' <summary>
    ''' Returns the column's value only when the query yields exactly one row. Zero rows, several
    ''' rows or a failed query all give Nothing. A NULL cell comes back as DBNull.Value, not
    ''' Nothing. An unknown colName throws, because nothing here catches.
    ''' </summary>
    Public Function GetSingleRowValueFromDB(ByVal queryString As String, ByVal colName As String) As Object

        Dim m_table As DataTable = GetTableFromDB(queryString, "TempTbl")

        If m_table Is Nothing Then
            Return Nothing
        End If

        If m_table.Rows.Count = 1 Then

            Return m_table.Rows(0).Item(colName)
        Else

            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Returns the affected row count. After a connection failure or an exception no value is
    ''' assigned, so the result is 0, which looks the same as a statement that touched no rows.
    ''' </summary>
    Public Function ExecuteQuery(ByVal queryString As String, Optional ByVal silent As Boolean = False) As Integer
        Try
            OpenDBConnection()
            If connectFailed Then
                Exit Function
            End If

            Dim cmd As New OleDbCommand
            cmd.Connection = conn
            cmd.CommandText = queryString

            Dim rtnNum As Integer = cmd.ExecuteNonQuery()
            CloseDBConnection()
            Return rtnNum
        Catch ex As Exception
            CloseDBConnection()
            If Not silent Then
                MessageBox.Show(ex.Message)
            End If
        End Try

    End Function

    ''' <summary>
    ''' Adds the column with errors silenced. If the column already exists the ALTER fails quietly,
    ''' so calling this repeatedly is harmless. colType is raw SQL type text, for example
    ''' "TEXT(50)".
    ''' </summary>
    Public Sub checkForDBColumn(ByVal tableName As String, ByVal colName As String, ByVal colType As String)
        Dim m_query As String
        m_query = " alter table " & tableName & " add " & colName & " " & colType
        ExecuteQuery(m_query, True)

    End Sub

    ''' <summary>
    ''' Each DataTable column becomes a nullable column typed by GetDBType. For example, Id (Int32)
    ''' and Name (String) give "CREATE TABLE T ( [Id] Integer NULL ,  [Name] String NULL  );".
    ''' Errors from the CREATE propagate after Finally closes the connection.
    ''' </summary>
    Public Function CreateTableInDB(ByVal m_table As DataTable) As Integer
        Dim retVal As Integer

        OpenDBConnection()

        If connectFailed Then
            Exit Function
        End If

        Dim cmd As New OleDbCommand
        cmd.Connection = conn

        Dim queryString As String = "CREATE TABLE " & m_table.TableName & " ("
        Dim numCols As Integer
        For numCols = 0 To m_table.Columns.Count - 1
            If numCols > 0 Then
                queryString = queryString & ", "
            End If

            queryString = queryString & " [" & m_table.Columns(numCols).ColumnName & "] " & GetDBType(m_table.Columns(numCols).DataType.Name) & " NULL "
        Next

        queryString = queryString & " );"

        cmd.CommandText = queryString
        Try
            retVal = cmd.ExecuteNonQuery()
        Finally
            CloseDBConnection()
        End Try

        Return retVal
    End Function

    ''' <summary>
    ''' Sends one INSERT per row, reusing one command whose parameters are cleared for each row.
    ''' AutoIncrement columns are skipped so the database generates their values. DBNull is written
    ''' as a literal NULL with no parameter, which keeps the ? markers and the positionally bound
    ''' parameters aligned. For example, a row (Id auto, Name "A", When DBNull) gives "[Name],
    ''' [When] ) VALUES ( ?, NULL )" with one parameter.
    ''' </summary>
    Public Function InsertValuesInDBTable(ByVal m_table As DataTable) As Integer
        Dim retVal As Integer

        OpenDBConnection()

        If connectFailed Then
            Exit Function
        End If


        Dim cmd As New OleDbCommand
        cmd.Connection = conn

        Dim thisRecord As DataRow
        For Each thisRecord In m_table.Rows
            Dim addedCols As Integer = 0
            cmd.Parameters.Clear()

            Dim querystring As String = "INSERT INTO " & m_table.TableName & " ("
            Dim valString As String = ""
            Dim colIndex As Integer
            For colIndex = 0 To m_table.Columns.Count - 1
                If Not m_table.Columns(colIndex).AutoIncrement Then
                    If addedCols > 0 Then
                        querystring = querystring & ", "
                        valString = valString & ", "
                    End If
                    querystring = querystring & " [" & m_table.Columns(colIndex).ColumnName & "]"

                    If IsDBNull(thisRecord.Item(m_table.Columns(colIndex).ColumnName)) Then
                        valString = valString & " NULL "
                    Else
                        If m_table.Columns(colIndex).DataType.Name = "String" Then
                            valString = valString & " ? "
                            cmd.Parameters.AddWithValue("?", thisRecord.Item(m_table.Columns(colIndex).ColumnName))
                        ElseIf m_table.Columns(colIndex).DataType.Name = "DateTime" Then
                            valString = valString & " ? "
                            ' DateTime values are bound explicitly as OleDbType.Date rather than
                            ' left to AddWithValue's type inference.
                            cmd.Parameters.Add("?", OleDbType.Date).Value = thisRecord.Item(m_table.Columns(colIndex).ColumnName)
                        Else
                            valString = valString & " ? "
                            cmd.Parameters.AddWithValue("?", thisRecord.Item(m_table.Columns(colIndex).ColumnName))
                        End If
                    End If
                    addedCols = addedCols + 1
                End If
            Next

            querystring = querystring & " ) VALUES ( " & valString & " );"
            cmd.CommandText = querystring

            Try
                ' Sums affected rows across all rows. The first failing row closes the connection
                ' and rethrows, and rows inserted before it remain.
                retVal = retVal + cmd.ExecuteNonQuery()
            Catch
                CloseDBConnection()
                Throw
            End Try
        Next

        CloseDBConnection()
        Return retVal
    End Function

    ''' <summary>
    ''' Drops every user table, or only the table whose name equals deleteOnly. Each failing DROP is
    ''' ignored on its own, and the return value is the sum of the ExecuteNonQuery results.
    ''' </summary>
    Public Function DeleteExistingTables(Optional ByVal deleteOnly As String = Nothing) As Integer
        Dim retVal As Integer
        OpenDBConnection()

        If connectFailed Then
            Exit Function
        End If

        ' The fourth restriction value limits schema rows to type TABLE, which leaves out views
        ' and system tables. Column index 2 of each row holds the table name.
        Dim ExistingTables As DataTable = conn.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})
        If ExistingTables.Rows.Count > 0 Then

            Dim cmd As New OleDbCommand
            cmd.Connection = conn

            Dim numDBTables As Integer
            For numDBTables = 0 To ExistingTables.Rows.Count - 1
                Try
                    Dim thistableName As String = ExistingTables.Rows(numDBTables).Item(2)
                    If deleteOnly Is Nothing Or deleteOnly = thistableName Then
                        Dim queryString As String = "DROP TABLE " & thistableName
                        cmd.CommandText = queryString
                        retVal = retVal + cmd.ExecuteNonQuery()
                    End If
                Catch ex As Exception

                End Try

            Next
        End If
        CloseDBConnection()
        Return retVal
    End Function

    ''' <summary>
    ''' Maps .NET type names to SQL type names: Int32 and Int64 become Integer, Boolean becomes
    ''' YESNO, and any other name, such as "String" or "DateTime", passes through unchanged.
    ''' </summary>
    Private Function GetDBType(ByVal systemType As String) As String
        Select Case systemType
            Case "Int32", "Int64"
                Return "Integer"
            Case "Boolean"
                Return "YESNO"
            Case Else
                Return systemType
        End Select
    End Function


    ''' <summary>
    ''' Table names serve as both item and key, so callers can look a table up by name. Returns
    ''' Nothing when the connection fails.
    ''' </summary>
    Public Function GetAvailableTables() As Collection
        OpenDBConnection()
        If connectFailed Then
            Exit Function
        End If

        Dim DBTables As DataTable
        DBTables = conn.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})

        Dim TableCol As New Collection
        Dim tableNum As Integer
        For tableNum = 0 To DBTables.Rows.Count - 1
            ' Here the Key and the Item have the same value
            ' For the two others parameters we don t use them
            TableCol.Add(DBTables.Rows(tableNum).Item(2), _
                                   DBTables.Rows(tableNum).Item(2), Nothing, Nothing)
        Next
        CloseDBConnection()

        Return TableCol

    End Function

    ''' <summary>
    ''' Filters the schema rows with DataTable.Select, doubling single quotes so that O'Brien
    ''' becomes 'O''Brien' in the filter expression. A connection failure also yields False.
    ''' </summary>
    Public Function TableExist(ByVal tablename As String) As Boolean
        OpenDBConnection()
        If connectFailed Then
            Exit Function
        End If

        Dim DBTables As DataTable
        DBTables = conn.GetOleDbSchemaTable(OleDbSchemaGuid.Tables, New Object() {Nothing, Nothing, Nothing, "TABLE"})

        Dim matchingRows() As DataRow =
        DBTables.Select("TABLE_NAME = '" & Replace(tablename, "'", "''") & "'")

        CloseDBConnection()
        If matchingRows.Length = 0 Then
            TableExist = False
        Else
            TableExist = True
        End If

    End Function


End Class
