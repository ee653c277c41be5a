' Builds a fresh Access database from the CSV files in a per-model folder and tags every imported
' row with a data identifier looked up in a separate training database. The constructor derives
' the folder and .mdb paths. CreateDataset first calls CreateAccessDatabase, then loads each CSV
' through a temporary table, stamps DataID on its rows, and moves them into one of two target
' tables. Progress and failures are reported through the events rather than thrown. A final test
' CSV is loaded into its own table after the loop.
Imports System.IO
Imports System.Data.OleDb
Imports ADOX
Imports System.Runtime.InteropServices
Imports libsim.Utilities
Public Class ANNSimulDataset

#Region " private and Public Variables "

    Private baseFolder As String
    Private ANNbaseName As String
    Private MODSIMBaseName As String
    Private DBFullPath As String
    Private DBPath As String
    Public Event message(ByVal msg As String)
    Public Event IniProgress(ByVal max As Integer)
    Public Event StepProgress()
    Private ANNTrainingDataset As String
#End Region

#Region "Sub's and functions"

    Public Sub New(ByVal baseFolder As String, ByVal ANNbaseName As String, ByVal MODSIMBaseName As String, ByVal ANNTrainingDataset As String)
        ' Appending "\" before GetDirectoryName removes any trailing separator, so "C:\data\" and
        ' "C:\data" both become "C:\data".
        Me.baseFolder = Path.GetDirectoryName(baseFolder & "\")
        Me.ANNbaseName = ANNbaseName
        Me.MODSIMBaseName = Path.GetFileNameWithoutExtension(MODSIMBaseName)
        ' Example: baseFolder "C:\data", MODSIMBaseName "basin.xy", ANNbaseName "A1" gives
        ' "C:\data\GeoDSSANN_basin\A1\A1.mdb". DBPath is that file's folder, which is also where
        ' the CSVs are read from.
        Me.DBFullPath = Me.baseFolder & "\GeoDSSANN_" & Me.MODSIMBaseName & "\" & ANNbaseName & "\" & ANNbaseName & ".mdb"
        Me.DBPath = Me.baseFolder & "\GeoDSSANN_" & Me.MODSIMBaseName & "\" & ANNbaseName
        Me.ANNTrainingDataset = ANNTrainingDataset
    End Sub

    ''' <summary>
    ''' Returns False when an existing file cannot be deleted or when Jet catalog creation raises a
    ''' COMException, and True otherwise.
    ''' </summary>
    Private Function CreateAccessDatabase() As Boolean
        Try
            ' An old database that cannot be deleted is not reused: its tables would collide.
            File.Delete(Me.DBFullPath)
        Catch ex As Exception
            Return False
        End Try

        Dim ok As Boolean = True
        If Not File.Exists(Me.DBFullPath) Then

            Dim catalog As Catalog = New ADOX.Catalog
            Try
                Dim connectionString As String = "Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & Me.DBFullPath & ";"
                catalog.Create(connectionString)
                ok = True
            Catch ex As COMException
                ok = False
                Console.Write(ex.Message)
                Console.Write(ex.StackTrace)
            Finally
                catalog = Nothing
            End Try

        End If
        Return ok
    End Function


    Public Sub CreateDataset()
        Dim csvList() As String = Directory.GetFiles(Me.DBPath, "*.csv")

        If Not CreateAccessDatabase() Then
            RaiseEvent message("FAILED TO CREATE " & Me.DBFullPath)
            Exit Sub
        End If
        Dim OutputSurfGW As Boolean = False
        Dim myDataBase As MyDBUtils
        myDataBase = New MyDBUtils(Me.DBFullPath, False)
        RaiseEvent message("    Processing: " & Me.DBFullPath)
        RaiseEvent IniProgress(csvList.Length)
        Dim query, query2 As String
        Dim ANNfilter As String
        Dim tblName As String
        Dim ANNDataID As Integer
        Dim queryUtilANNTRAINING As MyDBUtils
        Dim queryANNID As String

        ' Each file is handled on its own. A failure reports messages, drops the temporary table,
        ' and moves on to the next file.
        For i As Integer = 0 To csvList.Length - 1
            OutputSurfGW = False
            Dim csvTable As String
            Try
                ' The Jet text driver reads the file whose ".csv" is written as "#CSV" from
                ' DBPath, taking the header row as column names.
                csvTable = " SELECT * INTO Temp_GEODSSANNDataSet" & _
                " FROM [" & Path.GetFileNameWithoutExtension(csvList(i)) & "#CSV] IN ''  'text;database=" & Me.DBPath & ";FMT=Delimited;HDR=Yes'"

                myDataBase.ExecuteQuery(csvTable, False)

                query = "ALTER TABLE Temp_GEODSSANNDataSet"
                query = query & " ADD DataID Integer;"
                myDataBase.ExecuteQuery(query, False)

                'Need to get DataID for every record to include that to training dataset.
                ANNfilter = Path.GetFileNameWithoutExtension(csvList(i))
                ' "Surf_GWTR" is tested first because "Surf_GW" is its prefix. "Surf_GWTRRiver"
                ' gives filter "River" and the _TRIB table, while "Surf_GWWell" gives "Well". A
                ' name with neither prefix makes Split return one element, so index 1 throws and
                ' the catch handles it.
                If ANNfilter.StartsWith("Surf_GWTR") Then
                    ANNfilter = Split(ANNfilter, "Surf_GWTR")(1)
                    OutputSurfGW = True
                Else
                    ANNfilter = Split(ANNfilter, "Surf_GW")(1)
                End If
                query = "SELECT ANN_InputOutput_Original_DataSources.DataID, ANN_InputOutput_Original_DataSources.Item, ANN_InputOutput_Original_DataSources.NOTES"
                query = query & " FROM(ANN_InputOutput_Original_DataSources)"
                ' Picks the 'Data Source' row whose NOTES equals the filter text. Quotes are
                ' doubled so the filter stays a single SQL literal.
                query = query & " WHERE (((ANN_InputOutput_Original_DataSources.Item)='Data Source') AND ((ANN_InputOutput_Original_DataSources.NOTES)='" & ANNfilter.Replace("'", "''") & "'));"
                queryUtilANNTRAINING = New MyDBUtils(Me.ANNTrainingDataset, False)
                ANNDataID = CInt(queryUtilANNTRAINING.GetSingleRowValueFromDB(query, "DataID"))

                ' Every row from this file receives the same DataID.
                query = "UPDATE Temp_GEODSSANNDataSet SET Temp_GEODSSANNDataSet.DataID = " & ANNDataID & ";"
                myDataBase.ExecuteQuery(query, False)

                tblName = "GEODSSANNDataSet"

                If OutputSurfGW = True Then
                    tblName = tblName & "_TRIB"
                End If

                ' The first file of each target table creates it with SELECT INTO. Later files
                ' append to it.
                If Not myDataBase.TableExist(tblName) Then
                    query2 = " SELECT Temp_GEODSSANNDataSet.* INTO " & tblName
                    query2 = query2 & " FROM Temp_GEODSSANNDataSet;"
                Else
                    query2 = "INSERT INTO " & tblName
                    query2 = query2 & " SELECT Temp_GEODSSANNDataSet.*"
                    query2 = query2 & " FROM Temp_GEODSSANNDataSet;"
                End If

                myDataBase.ExecuteQuery(query2, False)

                query2 = " DROP TABLE Temp_GEODSSANNDataSet"
                myDataBase.ExecuteQuery(query2, True)
            Catch ex As Exception
                RaiseEvent message("FAILED TO LOAD CSV FILES  - OUTPUT NOT LOADED !!!!")
                RaiseEvent message(ex.ToString())
                ' Dropping the table here lets the next file's SELECT INTO create
                ' Temp_GEODSSANNDataSet again.
                myDataBase.ExecuteQuery(" DROP TABLE Temp_GEODSSANNDataSet", True)
            End Try

            RaiseEvent StepProgress()
        Next

        ' Runs once after all files, outside the per-file error handling. It loads the CSV named
        ' ANNbaseName followed by "ANNTest_1" into ANN_Test_Table.
        queryANNID = " SELECT * INTO ANN_Test_Table FROM [" & ANNbaseName & "ANNTest_1#CSV] IN '" & baseFolder & "\'  'text;database=" & Me.DBPath & ";FMT=Delimited;HDR=Yes'"

        myDataBase.ExecuteQuery(queryANNID, False)
    End Sub

#End Region

End Class
