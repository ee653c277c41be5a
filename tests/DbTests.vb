Imports Melvorix.GEODSS.ANNGeoInputs

''' <summary>MyDBUtils over the Jet stand-in, as its callers use it.</summary>
Public Class DbTests
    ''' <summary>
    ''' xUnit creates a new instance of the class for each test, so this initializer runs once per
    ''' test and each test gets the folder NewFolder returns for it.
    ''' </summary>
    Private ReadOnly dir As String = TestFiles.NewFolder()

    <Fact>
    Public Sub StoresRowsAndReadsThemBackWithTheirTypes()
        ' Row 2 leaves Frac and Flow as DBNull to check that nulls survive the round trip. Rows 2
        ' and 3 share the name "07", which lets the single-value lookup below see two matches; the
        ' leading zero also checks that the text stays text. Row 2's afternoon time checks that
        ' the time of day is stored, not just the date.
        Dim wells As DataTable = Table("Wells", "Id:Int32 Name:String Active:Boolean Seen:DateTime Frac:Single Flow:Double",
                                       {1, "O'Neil", True, #3/1/2010#, 0.3F, 2.5},
                                       {2, "07", False, #3/1/2010 1:45:07 PM#, DBNull.Value, DBNull.Value},
                                       {3, "07", False, #3/2/2010#, 0.5F, 1.0})
        ' Insert leaves an AutoIncrement column out, which is why row 0's Id reads back as DBNull
        ' further down.
        wells.Columns("Id").AutoIncrement = True
        Dim db As MyDBUtils = NewDatabase(Path.Combine(dir, "wells.mdb"))
        ' CreateTableInDB gives 0 here, while InsertValuesInDBTable gives the number of rows
        ' written, 3.
        Assert.Equal(0, db.CreateTableInDB(wells))
        Assert.Equal(3, db.InsertValuesInDBTable(wells))

        ' Ordering by Seen gives 3/1 midnight, then 3/1 1:45 PM, then 3/2. So Rows(0) is O'Neil
        ' and Rows(1) is the first "07" row.
        Dim back As DataTable = db.GetTableFromDB("SELECT * FROM Wells ORDER BY Seen", "W")
        Assert.Equal("W", back.TableName)
        ' Each column reads back with the .NET type it was created from: Int32, String, Boolean,
        ' DateTime, Single, Double.
        Assert.Equal({GetType(Integer), GetType(String), GetType(Boolean), GetType(DateTime), GetType(Single), GetType(Double)},
                     back.Columns.Cast(Of DataColumn)().Select(Function(c) c.DataType).ToArray())
        ' The AutoIncrement column is left to the database, which has nothing to put there.
        Assert.True(IsDBNull(back.Rows(0)("Id")))
        ' Skip(1) drops the null Id. The apostrophe in the name survives insertion, and 0.3F comes
        ' back as a Single equal to the one stored.
        Assert.Equal({"O'Neil", True, #3/1/2010#, 0.3F, 2.5}, back.Rows(0).ItemArray.Skip(1).ToArray())
        Assert.Equal("07", back.Rows(1)("Name"))
        Assert.Equal(#3/1/2010 1:45:07 PM#, back.Rows(1)("Seen"))
        Assert.True(IsDBNull(back.Rows(1)("Flow")))

        ' Text compares without regard to case, as in Jet; several rows or none give Nothing.
        Assert.Equal(2.5, db.GetSingleRowValueFromDB("SELECT * FROM Wells WHERE Name = 'o''neil'", "Flow"))
        ' Both "07" rows match, so the first match is not returned either; the result is Nothing.
        Assert.Null(db.GetSingleRowValueFromDB("SELECT * FROM Wells WHERE Name = '07'", "Flow"))
        Assert.Null(db.GetSingleRowValueFromDB("SELECT * FROM Wells WHERE Name = 'none'", "Flow"))
    End Sub

    <Fact>
    Public Sub ListsAddsColumnsToAndDropsTables()
        ' Beta gets one row, {5}, so the column added below can be checked as null in a row that
        ' already exists.
        Dim db As MyDBUtils = NewDatabase(Path.Combine(dir, "proj.mdb"), Table("Alpha", "A:String"), Table("Beta", "B:Int32", {5}), Table("Gamma", "C:Double"))
        ' TableExist ignores case, so "beta" finds Beta.
        Assert.True(db.TableExist("beta"))
        Assert.False(db.TableExist("Delta"))
        Assert.Equal({"Alpha", "Beta", "Gamma"}, db.GetAvailableTables().Cast(Of String)().ToArray())

        ' The second call fails on the existing column, silently.
        db.checkForDBColumn("Beta", "Seep", "Single")
        ' The repeat neither throws nor opens a dialog. A dialog would block here, because the
        ' call is not wrapped in Dialogs.Answering.
        db.checkForDBColumn("Beta", "Seep", "Single")
        Dim beta As DataTable = db.GetTableFromDB("SELECT * FROM Beta", "Beta")
        Assert.Equal(GetType(Single), beta.Columns("Seep").DataType)
        Assert.True(IsDBNull(beta.Rows(0)("Seep")))

        ' With the last argument True, a failing query gives Nothing without the message box that
        ' MissingFileGivesNothingAfterItsMessage sees; ExecuteQuery gives 0 in the same way.
        Assert.Null(db.GetTableFromDB("SELECT * FROM Nowhere", "N", True))
        Assert.Equal(0, db.ExecuteQuery("UPDATE Nowhere SET A = 1", True))
        ' Even after the failed calls, the shared connection is left closed.
        Assert.Equal(ConnectionState.Closed, CType(db.conn.State, ConnectionState))

        ' Only the exact name is dropped, then all the rest.
        Assert.Equal(0, db.DeleteExistingTables("beta"))
        Assert.Equal(0, db.DeleteExistingTables("Beta"))
        Assert.Equal({"Alpha", "Gamma"}, db.GetAvailableTables().Cast(Of String)().ToArray())
        ' With no name, every remaining table is dropped.
        db.DeleteExistingTables()
        Assert.Equal(0, db.GetAvailableTables().Count)
    End Sub

    <Fact>
    Public Sub DeleteTableInDBDropsTheTableWhenAllowed()
        Dim file As String = Path.Combine(dir, "net.mdb")
        ' A shared method that works from the file path, not from the MyDBUtils instance.
        Dim db As MyDBUtils = NewDatabase(file, Table("Links", "A:String"), Table("Nodes", "B:String"))
        Dim failed As Boolean
        ' The prompt shows the name as passed ("LINKS"), yet it is asked at all, so the lookup
        ' matched the table Links regardless of case. Answering "No" leaves the table and sets
        ' failed.
        Assert.Equal({"table LINKS found in the database.  Do you want to overwrite the table?"},
                     Dialogs.Answering(Sub() dbutilities.DeleteTableInDB(file, "LINKS", False, failed), "No"))
        Assert.True(failed)
        ' With overwrite True, the table is dropped without a prompt and failed is cleared.
        dbutilities.DeleteTableInDB(file, "LINKS", True, failed)
        Assert.False(failed)
        Assert.Equal({"Nodes"}, db.GetAvailableTables().Cast(Of String)().ToArray())

        ' On a file that doesn't exist, the error is raised as a plain Exception whose message
        ' starts with the fixed text below.
        Dim ex As Exception = Assert.Throws(Of Exception)(Sub() dbutilities.DeleteTableInDB(Path.Combine(dir, "none.mdb"), "Links"))
        Assert.StartsWith("unable to create MODSIM table in Database. ", ex.Message)
    End Sub

    <Fact>
    Public Sub MissingFileGivesNothingAfterItsMessage()
        ' The constructor doesn't touch the file, so a missing file shows up only at the first
        ' query.
        Dim db As New MyDBUtils(Path.Combine(dir, "none.mdb"))
        Dim result As DataTable = New DataTable
        ' Answering clicks OK on the message box and returns its text, which is asserted next.
        Dim seen = Dialogs.Answering(Sub() result = db.GetTableFromDB("SELECT * FROM T", "T"))
        Assert.Null(result)
        Assert.Contains("Problem opening the DB File", seen.Single())
    End Sub
End Class
