Imports Melvorix.GEODSS.ANNGeoInputs

''' <summary>
''' The ANN datasets and CSV exchange (S9, A6) and the return links and nodes (R4), on databases
''' and CSV files written here.
''' </summary>
Public Class AnnDataTests
    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test writes its databases and CSV files
    ''' into a folder of its own.
    ''' </summary>
    Private ReadOnly dir As String = TestFiles.NewFolder()

    Private Function Training() As String
        Dim file As String = Path.Combine(dir, "training.mdb")
        ' Row 9 has the exact notes "Def" but Item "Other", so S9 getting DataID 8 for Surf_GWDef
        ' shows that only "Data Source" rows are matched and that notes are compared ignoring
        ' case.
        NewDatabase(file, Table("ANN_InputOutput_Original_DataSources", "DataID:Int32 Item:String NOTES:String",
                                {7, "Data Source", "Abc"}, {8, "Data Source", "DEF"}, {9, "Other", "Def"}))
        Return file
    End Function

    Private Function AnnFolder() As String
        Dim folder As String = Path.Combine(dir, "GeoDSSANN_basin", "n1")
        Directory.CreateDirectory(folder)
        File.WriteAllLines(Path.Combine(dir, "n1ANNTest_1.csv"), {"DataDate,Q1", "01/31/2010,5.5"})
        Return folder
    End Function

    <Fact>
    Public Sub S9_BuildsTheSimulationDatasetFromCsvFiles()
        Dim folder As String = AnnFolder()
        ' A stray file without "Surf_GW" is reported and skipped, whichever place the folder lists it in.
        File.WriteAllLines(Path.Combine(folder, "notes.csv"), {"A,B", "1,2"})
        File.WriteAllLines(Path.Combine(folder, "Surf_GWAbc.csv"), {"DataDate,Q1,Q2", "01/31/2010,1.5,2", "02/28/2010,3,"})
        File.WriteAllLines(Path.Combine(folder, "Surf_GWDef.csv"), {"DataDate,Q1,Q2", "03/31/2010,4.25,1"})
        File.WriteAllLines(Path.Combine(folder, "Surf_GWTRAbc.csv"), {"DataDate,Q1,Q2", "04/30/2010,6,7"})
        Dim dataset As New ANNSimulDataset(dir, "n1", "basin.xy", Training())
        Dim messages As New List(Of String)
        AddHandler dataset.message, Sub(m) messages.Add(m)
        Assert.Empty(Dialogs.Answering(Sub() dataset.CreateDataset()))

        ' The first message names the database being built, written with backslashes as a Windows
        ' path, so it is compared with dir joined by "\".
        Assert.Equal(dir & "\GeoDSSANN_basin\n1\n1.mdb", messages(0).Replace("    Processing: ", ""))
        ' Exactly one failure message is expected, and it comes from notes.csv, which has no
        ' "Surf_GW" in its name.
        Assert.Single(messages, "FAILED TO LOAD CSV FILES  - OUTPUT NOT LOADED !!!!")
        Dim db As New MyDBUtils(Path.Combine(folder, "n1.mdb"))
        Dim rows As DataTable = db.GetTableFromDB("SELECT * FROM GEODSSANNDataSet ORDER BY DataDate", "D")
        ' The CSV columns keep their order, and DataID is appended last.
        Assert.Equal({"DataDate", "Q1", "Q2", "DataID"}, rows.Columns.Cast(Of DataColumn)().Select(Function(c) c.ColumnName).ToArray())
        Assert.Equal(GetType(DateTime), rows.Columns("DataDate").DataType)
        Assert.Equal(3, rows.Rows.Count)
        Assert.Equal({#1/31/2010#, 1.5, 2, 7}, rows.Rows(0).ItemArray)
        Assert.True(IsDBNull(rows.Rows(1)("Q2")))
        Assert.Equal(8, rows.Rows(2)("DataID"))
        Assert.Equal(4.25, rows.Rows(2)("Q1"))
        Assert.Equal({#4/30/2010#, 6, 7, 7}, db.GetTableFromDB("SELECT * FROM GEODSSANNDataSet_TRIB", "T").Rows.Cast(Of DataRow)().Single().ItemArray)
        ' The temporary table used while loading is gone once CreateDataset returns.
        Assert.False(db.TableExist("Temp_GEODSSANNDataSet"))
        Assert.Equal(5.5, db.GetSingleRowValueFromDB("SELECT * FROM ANN_Test_Table", "Q1"))
    End Sub

    <Fact>
    Public Sub A6_ExportsRowsToCsvAndAppendsThemToTheTable()
        Dim file As String = Path.Combine(dir, "annio.mdb")
        Dim output As DataTable = Table("ANN_Output", "DataDate:DateTime Q1:Double Q2:Double", {#12/31/2009#, 9.0, 9.0})
        Dim db As MyDBUtils = NewDatabase(file, output)

        ANNInputsProcessing.CreateOutputCVSFiles(file, "ANN_Output")
        Dim rows As DataTable = output.Clone()
        ' 3.14159265 is written as 3.1416 (four decimals), and whole numbers are written with
        ' ".0".
        rows.Rows.Add(#1/31/2010#, 3.14159265, 2)
        rows.Rows.Add(#2/28/2010#, 1, DBNull.Value)
        ANNInputsProcessing.AddRowToCSVFile(rows.Rows(0), file)
        ANNInputsProcessing.AddRowToCSVFile(rows.Rows(1), file)
        ' With True, the DBNull in Q2 is written as 0.0 instead of an empty cell, so the
        ' 02/28/2010 row appears twice with different Q2.
        ANNInputsProcessing.AddRowToCSVFile(rows.Rows(1), file, True)
        Assert.Equal({"DataDate,Q1,Q2", "01/31/2010,3.1416,2.0", "02/28/2010,1.0,", "02/28/2010,1.0,0.0"},
                     IO.File.ReadAllLines(Path.Combine(dir, "TempANNIOTable.CSV")))

        ANNInputsProcessing.PopulateDBFromCSV(file, "ANN_Output")
        Dim back As DataTable = db.GetTableFromDB("SELECT * FROM ANN_Output ORDER BY DataDate, Q2", "O")
        Assert.Equal(4, back.Rows.Count)
        Assert.Equal({#1/31/2010#, 3.1416, 2.0}, back.Rows(1).ItemArray)
        Assert.True(IsDBNull(back.Rows(2)("Q2")))
        Assert.Equal(0.0, back.Rows(3)("Q2"))
    End Sub

    ''' <summary>Links N0-N1 (S1), N1-N2 (S2), N2-N3 (C1), N2-N1 (L4); N1 is 07A, N2 12_3, N3 05.</summary>
    Private Function Network() As String
        Dim file As String = Path.Combine(dir, "proj.mdb")
        NewDatabase(file,
            Table("MODSIM_SYNC_Network_LINK", "Name:String FromNode:String ToNode:String ANNReturn:String ARK_ReturnType:String",
                  {"S1", "N0", "N1", DBNull.Value, DBNull.Value}, {"S2", "N1", "N2", "True", "Old"},
                  {"C1", "N2", "N3", DBNull.Value, "Old"}, {"L4", "N2", "N1", "True", DBNull.Value}),
            Table("MODSIM_SYNC_Network_NODE", "NodeName:String BufferID:String NodeType:String",
                  {"N0", DBNull.Value, "Gauge"}, {"N1", "07A", "NonStorage"}, {"N2", "12_3", "Demand"}, {"N3", "05", "NonStorage"}),
            Table("Modsim_Streams", "MOD_Name:String ANNReturn:String ARK_ReturnType:String", {"s1", "True", "Main"}, {"S2", "False", "Trib"}),
            Table("Modsim_Canals", "MOD_Name:String ANNReturn:String", {"C1", "True"}))
        Return file
    End Function

    <Fact>
    Public Sub R4_ReturnNodesTakeTheirGridFromTheBufferID()
        Dim file As String = Network()
        Dim nodes As DataTable = GISUtilities.GetANNReturnNodes(file)
        Assert.Equal({"N1", "N2"}, nodes.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("ToNode"))).ToArray())
        ' BufferID "07A" gives grid 7 and "12_3" gives 12, so the grid is the leading number of
        ' the text.
        Assert.Equal(7, CInt(nodes.Select("ToNode = 'N1'")(0)("m_BufferID")))
        Assert.Equal(12, CInt(nodes.Select("m_BufferID = 12")(0)("m_BufferID")))

        ' With a node type given, N2 (Demand) drops out and only N1 remains.
        nodes = GISUtilities.GetANNReturnNodes(file, "NonStorage")
        Assert.Equal("N1", nodes.Rows.Cast(Of DataRow)().Single()("ToNode"))
    End Sub

    <Fact>
    Public Sub R4_RiverLinksTableFlagsStreamAndCanalLinks()
        Dim manager As New ArkScenariosManager With {.dBName = Network()}
        manager.InitializeRiverLinksTable()

        ' Streams and canals set the flags of their links (S1 by name, in any case); L4 keeps its own,
        ' and only stream links have their return type cleared first.
        Dim links As DataTable = manager.riverLinksTable
        ' S2 is missing because Modsim_Streams marks it "False"; S1 stays because "s1" matches it
        ' whatever the case.
        Assert.Equal({"C1", "L4", "S1"}, links.Select("", "LinkName").Select(Function(r) CStr(r("LinkName"))).ToArray())
        ' C1 runs from N2 (BufferID 12_3) to N3 (05), giving grids 12 and 5.
        Assert.Equal({12, 5}, {CInt(links.Select("LinkName = 'C1'")(0)("FromGridID")), CInt(links.Select("LinkName = 'C1'")(0)("ToGridID"))})
        Assert.Equal("Demand", links.Select("LinkName = 'C1'")(0)("FromNodeType"))
        ' S1 starts at N0, which has no BufferID and so gets grid 0; exactly one link runs from
        ' grid 0 to grid 7.
        Assert.Equal(0, links.Select("FromGridID = 0 AND ToGridID = 7").Length - 1)
        Assert.Equal(GetType(Double), links.Columns("Flow").DataType)

        Dim sync As DataTable = New MyDBUtils(manager.dBName).GetTableFromDB("SELECT * FROM MODSIM_SYNC_Network_LINK ORDER BY Name", "L")
        ' In name order C1, L4, S1, S2: C1 is set by its canal, L4 keeps its own "True", S1 is set
        ' by "s1", and S2 takes "False" from its stream.
        Assert.Equal({"True", "True", "True", "False"}, sync.Rows.Cast(Of DataRow)().Select(Function(r) CStr(r("ANNReturn"))).ToArray())
        ' C1 keeps "Old" because canals leave the type alone, L4 stays null, and the stream links
        ' S1 and S2 take Main and Trib, S2's "Old" being cleared first.
        Assert.Equal({"Old", "", "Main", "Trib"}, sync.Rows.Cast(Of DataRow)().Select(Function(r) If(IsDBNull(r("ARK_ReturnType")), "", CStr(r("ARK_ReturnType")))).ToArray())
    End Sub
End Class
