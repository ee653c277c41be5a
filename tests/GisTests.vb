Imports ESRI.ArcGIS.Framework
Imports Melvorix.GEODSS.ANNGeoInputs
Imports Melvorix.GEODSS.ANNGeoInputs.Example

''' <summary>
''' The ANN input jobs in the GIS host (A1-A3, A7, D1), on the sample project's layers as the
''' example host maps them: buffers 2_1, 2_2 (south), 2_3 and 3_1 (north) of 1000 m each.
''' </summary>
Public Class GisTests
    Inherits ProjectHost

    ''' <summary>
    ''' Built again for each test from the project copy in dir, which the ProjectHost base supplies.
    ''' </summary>
    Private ReadOnly app As Application
    Private ReadOnly settings As DataManagement
    Private preReqs As ANNProcessingPreReqs

    Public Sub New()
        app = Program.BuildMap(dir)
        ' The DataManagement settings form is built on the same map and folder, so the
        ' layer-to-database lookups resolve to that copy.
        settings = Program.NewDataManagement(app, dir)
    End Sub

    ''' <summary>
    ''' The order matters: the manager window is opened and its scenario set to "Base" before the
    ''' prerequisites control is built from manager. Its messages are collected, and it is hosted in
    ''' the window so its controls exist.
    ''' </summary>
    Private Sub OpenPreReqs()
        Open()
        Find(Of ComboBox)("ComboBoxActScenario").SelectedItem = "Base"
        preReqs = New ANNProcessingPreReqs(manager, settings, app)
        AddHandler preReqs.message, Sub(msg) messages.Add(msg)
        window.Controls.Add(preReqs)
    End Sub

    ''' <summary>
    ''' Single throws unless exactly one control inside the prerequisites control has the name.
    ''' </summary>
    Private Function PreReq(Of T As Control)(ByVal name As String) As T
        Return Program.AllControls(preReqs).OfType(Of T)().Single(Function(c) c.Name = name)
    End Function

    ''' <summary>
    ''' Values of one column in OBJECTID order, with DBNull turned into Nothing so that arrays with
    ''' Nothing can be compared.
    ''' </summary>
    Private Function Column(ByVal file As String, ByVal table As String, ByVal name As String) As Object()
        Return Stored(file, "SELECT * FROM " & table & " ORDER BY OBJECTID").Select(Function(r) If(IsDBNull(r(name)), Nothing, r(name))).ToArray()
    End Function

    <Fact>
    Public Sub A1_AssignSyncGivesEachNodeTheBufferItLiesIn()
        OpenPreReqs()
        PreReq(Of Button)("ButtonAssignGridID").PerformClick()

        ' The third demand and the third non-storage node lie outside every buffer and keep no
        ' BufferID.
        Assert.Equal({"2_3", "3_1", Nothing}, Column(project, "Modsim_Demands", "BufferID"))
        Assert.Equal({"2_1", "2_2", Nothing}, Column(project, "Modsim_NonStorage", "BufferID"))
        Assert.Equal({"2_2"}, Column(project, "Modsim_Gauges", "BufferID"))
        Dim sync As DataRow() = Stored(project, "SELECT * FROM MODSIM_SYNC_Network_NODE ORDER BY NodeName")
        ' The sync table, ordered by NodeName, holds the same IDs for all five demand and
        ' non-storage nodes.
        Assert.Equal({"2_3", "3_1", Nothing, "2_1", "2_2"}, sync.Select(Function(r) If(IsDBNull(r("BufferID")), Nothing, r("BufferID"))))
        ' ClassID must still read back as Integer after the sync table is rewritten.
        Assert.Equal(GetType(Integer), New MyDBUtils(project).GetTableFromDB("SELECT * FROM MODSIM_SYNC_Network_NODE", "N").Columns("ClassID").DataType)
        Assert.True(PreReq(Of CheckBox)("CheckBoxPreR_NodesIDAssigned").Checked)
    End Sub

    <Fact>
    Public Sub A2_A7_WellsGetBufferAndAreaIDs()
        ' A new wells table: no buffer or area IDs yet.
        Call New MyDBUtils(wells).ExecuteQuery("UPDATE PumpingWells SET BufferID = NULL, MOD_AreaID = NULL")
        OpenPreReqs()
        PreReq(Of Button)("ButtonAssignPumping").PerformClick()

        ' Well 3 lies outside every buffer.
        Assert.Equal({"2_1", "2_2", Nothing}, Column(wells, "PumpingWells", "BufferID_All"))
        Assert.Equal({"2_1", "2_2", Nothing}, Column(wells, "PumpingWells", "BufferID_ModelClipped"))
        Assert.Equal({"2_1", "2_2", Nothing}, Column(wells, "PumpingWells", "BufferID"))
        ' The first two wells, in buffers 2_1 and 2_2, get area 2; the well outside every buffer
        ' gets "0".
        Assert.Equal({"2", "2", "0"}, Column(wells, "PumpingWells", "MOD_AreaID"))
        Assert.True(PreReq(Of CheckBox)("CheckBoxPreR_Pumping").Checked)
    End Sub

    <Fact>
    Public Sub A3_PrerequisitesAreCheckedOnlyWhenEveryLayerHasIDs()
        OpenPreReqs()
        ' Before assignment, the node box stays clear, while the pumping box is set because the
        ' wells table already carries its IDs.
        preReqs.CheckPreRequisites()
        Assert.False(PreReq(Of CheckBox)("CheckBoxPreR_NodesIDAssigned").Checked)
        Assert.True(PreReq(Of CheckBox)("CheckBoxPreR_Pumping").Checked)

        preReqs.AssignBufferIDsToDataModel()
        ' The box is cleared by hand, so being checked again shows that CheckPrerequisites
        ' recomputes it from the data.
        PreReq(Of CheckBox)("CheckBoxPreR_NodesIDAssigned").Checked = False
        preReqs.CheckPreRequisites()
        Assert.True(PreReq(Of CheckBox)("CheckBoxPreR_NodesIDAssigned").Checked)
    End Sub

    <Fact>
    Public Sub A3_InitialisationReportNamesTheMissingTable()
        ' A map layer that has lost its data source fails the initialisation too.
        CType(GISUtilities.GetLayer(app, "IrrigatedFields", True), ESRI.ArcGIS.Carto.IFeatureLayer).FeatureClass = Nothing
        ' Construction reports the broken layer in a message box, answered here, and then flags
        ' initializeFAILED.
        Dialogs.Answering(Sub() Assert.True(New ANNInputsProcessing(settings).initializeFAILED))
        ' Dropping the clipped buffers table makes the prerequisites control fail to initialize;
        ' the report below names that table.
        Call New MyDBUtils(Path.Combine(dir, "buffers.mdb")).DeleteExistingTables("ClippedBuffers")
        OpenPreReqs()
        Assert.True(preReqs.initializeFAILED)
        preReqs.CheckANNInputsProceInitialize()
        Assert.Contains("        Buffer (Clipped) table not found in the buffers database", messages)
        Assert.Contains("      FAILED TO INITIALIZE ANN INPUTS PROCESSING TOOL.", messages)
    End Sub

    <Fact>
    Public Sub A4_BufferInputsFromTheBuffersDatabase()
        Dim buffers As New MyDBUtils(Path.Combine(dir, "buffers.mdb"))
        ' A BGridCells row for buffer 23_1, so that GetBCells("2") below must match grid 2 exactly
        ' and not by prefix.
        buffers.InsertValuesInDBTable(Table("BGridCells", "BufferID:String Cell:Int32", {"23_1", 99}))
        Dim processing As New ANNInputsProcessing(settings)
        Dim report As New List(Of String)
        AddHandler processing.message, Sub(msg) report.Add(msg)
        processing.setActiveBufferTables(ANNInputsProcessing.TableTypes.All)
        Dim demands As DataTable = Table("Demands", "HydroID:Int32 MOD_Output:Single MOD_AdjSeep:Single MOD_SeepRed:Single MOD_RechRed:Single",
                                         {101, 950, 0.2F, 0.5F, 0.4F}, {102, 1200, 0.3F, 0, 0})

        ' Demand 101 irrigates 220000 of its 280000 m2 in buffer 2_3; demand 102 all of its fields in 3_1.
        Assert.Equal(950 * 220000 / 280000.0, processing.AveDiversionPerArea("2_3", demands), 3)
        ' 950 × 60000 / 280000 ≈ 203.57 for demand 101, plus 1200 for demand 102, averaged over
        ' the two demands: about 701.79.
        Assert.Equal((950 * 60000 / 280000.0 + 1200) / 2, processing.AveDiversionPerArea("3_1", demands), 3)
        ' 360 is demand 102's output of 1200 times its MOD_AdjSeep of 0.3.
        Assert.Equal({360.0F, 0.0F, 0.0F}, processing.AveSeepPerRetArea("3_1", demands))
        Dim recharge As Single() = processing.AveRechPerRetArea("2_3", demands, 0.3F)
        Assert.Equal(0.3 * 0.5 / (1 - 0.5 * 0.3) * 950 * 0.8 * 220000 / 280000, recharge(0), 2)
        ' The second value is demand 101's MOD_RechRed of 0.4.
        Assert.Equal(0.4F, recharge(1))
        Dim pumped As DataTable = Table("BufferPumped", "BufferID:String Pump_Total:Double Pump_No:Int32", {"2_1", 100.0, 2})
        Dim pumping As Single() = processing.CalcPumpingInputValues("2_1", pumped, 0.2F)
        ' A pumping total of 100 raised by the factor 0.2 gives 120; the second value is Pump_No,
        ' 2. A buffer missing from the table gives all zeros.
        Assert.Equal(120.0, pumping(0), 4)
        Assert.Equal(2.0F, pumping(1))
        Assert.Equal({0.0F, 0.0F, 0.0F}, processing.CalcPumpingInputValues("9_9", pumped, 0.2F))
        ' 220000 m² of irrigated fields in buffer 2_3, expressed in km², is 0.22.
        Assert.Equal(0.22F, processing.BufferAreaCalculation("2_3"), 5)
        ' Grid 23's clipped buffer is half of it; grid 2 is not changed by that.
        buffers.InsertValuesInDBTable(Table("All_Buffers_FC", "BufferID:String Shape_Area:Double", {"23_1", 1000000.0}))
        buffers.InsertValuesInDBTable(Table("ClippedBuffers", "BufferID:String Shape_Area:Double", {"23_1", 500000.0}))
        ' Grids 3 and 23 report a difference; grid 2 does not.
        Assert.True(processing.CheckDiffBuffAreas(3))
        Assert.True(processing.CheckDiffBuffAreas(23))
        Assert.False(processing.CheckDiffBuffAreas(2))

        ' Flows of the non-demand links within grid 2 or crossing its edge: (10 + 30) / 2.
        Dim links As DataTable = Table("Links", "LinkName:String FromGridID:Int32 ToGridID:Int32 FromNodeType:String Flow:Double",
                                       {"A", 2, 2, "NonStorage", 10.0}, {"B", 2, 2, "Demand", 99.0}, {"C", 3, 2, "NonStorage", 30.0}, {"D", 3, 3, "NonStorage", 50.0})
        ' Only links A and C count: B starts at a demand, and D lies wholly in grid 3.
        Assert.Equal(20.0F, processing.AveFlowPerRetArea(2, links))
        Dim model As New Melvorix.Modsim.ModsimModel.Model
        model.AddLink("A").mlInfo.flow = 12
        model.AddLink("C").mlInfo.flow = 32
        ' Given a model, and with the last argument False, the flows of A and C come from the
        ' model's links instead: (12 + 32) / 2 = 22.
        Assert.Equal(22.0F, processing.AveFlowPerRetArea(2, links, model, False))

        ' The table name is "PrecAllM" plus the month's date as MMddyyyy. The row ID "2_2_3" is
        ' grid 2 followed by buffer 2_3, whose MEAN of 0.05 times an area of 1000000 gives 50000.
        Dim precipitation As MyDBUtils = NewDatabase(Path.Combine(dir, "precipitation.mdb"), Table("PrecAllM03012010", "BUFFERID:String MEAN:Double", {"2_2_3", 0.05}))
        processing.InitializeTSRasterPrecipitation(#3/1/2010#, "Monthly")
        Assert.Equal(50000.0F, processing.CalcBufferPrecipitation(2, "2_3", 1000000), 1)
        ' April has no table, so precipitation is 0 and the report says it will be ignored.
        processing.InitializeTSRasterPrecipitation(#4/1/2010#, "Monthly")
        Assert.Equal(0.0F, processing.CalcBufferPrecipitation(2, "2_3", 1000000))
        Assert.Contains("    ** Precipitation table: PrecAllM04012010 doesn't exist. Precipitation will be ignored.", report)

        ' Eight lookups from the buffers database, compared after rounding to four places.
        Assert.Equal({2.5, 1.0, 1350.5F, 250.0F, 1400.0F, 1380.0F, 1360.0F, 0.25F},
                     {processing.GetStreamLength("2", ANNInputsProcessing.StreamType.MainRiver), processing.GetBufferArea("2_1"), processing.GetStreamElevation("2"), processing.GetBCanalLength("2", "2"),
                      processing.GetBufferElevation("2_3"), processing.GetBufferCanalsElevation("2_3"), processing.GetBufferWBodiesElevation("2_3"), processing.GetBufferWBodiesArea("2_3")}.Select(Function(v) CDbl(v)).Select(Function(v) Math.Round(v, 4)))
        ' Grid "2" yields only cell 45; the 23_1 row added above stays out.
        Assert.Equal(45, Assert.Single(processing.GetBCells("2"))("Cell"))
        ' An unknown buffer gives 0 and a line in the report, not an exception.
        Assert.Equal(0.0F, processing.GetBufferElevation("9_9"))
        Assert.Contains("        Elevation not found BufferID = 9_9", report)
    End Sub

    <Fact>
    Public Sub A5_RecalculatesFieldsAndCanalsByBuffer()
        Dim processing As New ANNInputsProcessing(settings)
        ' A new irrigated field of demand 102 in buffer 2_1, and a canal across buffers 2_1 and 2_2.
        Dim fields As ESRI.ArcGIS.Geodatabase.IFeatureClass = dbutilities.OpenAccessDatabase(project).OpenFeatureClass("IrrigatedFields")
        Dim field As ESRI.ArcGIS.Geodatabase.IFeatureBuffer = fields.CreateFeatureBuffer()
        field.Value(field.Fields.FindField("DemandID")) = 102
        ' A 300 by 200 field, 60000 m², lying in buffer 2_1.
        field.Shape = ESRI.ArcGIS.Geometry.Shapes.FromWkt("POLYGON ((100 100, 400 100, 400 300, 100 300, 100 100))")
        fields.Insert(True).InsertFeature(field)
        Dim canals As ESRI.ArcGIS.Geodatabase.IFeatureClass = dbutilities.OpenAccessDatabase(project).OpenFeatureClass("Modsim_Canals")
        Dim canal As ESRI.ArcGIS.Geodatabase.IFeatureBuffer = canals.CreateFeatureBuffer()
        canal.Value(canal.Fields.FindField("DemandID")) = 102
        canal.Value(canal.Fields.FindField("SeepagePerc")) = 0.4
        ' A canal 1000 units long, from x = 500 to 1500.
        canal.Shape = ESRI.ArcGIS.Geometry.Shapes.FromWkt("LINESTRING (500 500, 1500 500)")
        canals.Insert(True).InsertFeature(canal)
        Dim buffers As ESRI.ArcGIS.Carto.IFeatureLayer = GISUtilities.GetLayer(app, "All_Buffers_FC")

        ' The new field now counts in 2_1 (0.06 km²) while 2_3 keeps its 0.22.
        Assert.True(processing.RecalculateIrrigatedFields(buffers, app, settings, "BFieldsAll"))
        processing.setActiveBufferTables(ANNInputsProcessing.TableTypes.All)
        Assert.Equal(0.06F, processing.BufferAreaCalculation("2_1"), 5)
        Assert.Equal(0.22F, processing.BufferAreaCalculation("2_3"), 5)
        Dim demands As DataTable = Table("Demands", "HydroID:Int32 MOD_Output:Single", {101, 950}, {102, 1200})
        ' Demand 102's 1200 is shared by irrigated area: the new 60000 m² over 240000 m², its
        ' total once this field is included.
        Assert.Equal(1200 * 60000 / 240000.0F, processing.AveDiversionPerArea("2_1", demands), 3)

        ' Unlike the fields, the canals' output class must be new.
        processing.RecalculateBCanals(buffers, app, settings, "BCanalsRecalc")
        Dim pieces As DataRow() = Stored(Path.Combine(dir, "buffers.mdb"), "SELECT * FROM BCanalsRecalc WHERE DemandID = 102 ORDER BY BufferID")
        Assert.Equal({"2_1", "2_2", "3_1"}, pieces.Select(Function(r) r("BufferID")))
        ' The new canal is split into 500 in each of buffers 2_1 and 2_2. The 3_1 piece belongs to
        ' demand 102's canal already in the project.
        Assert.Equal({500.0, 500.0, 800.0}, pieces.Select(Function(r) Math.Round(CDbl(r("Shape_Length")), 6)))

        ' With no irrigated fields layer named, recalculation stops with the message below and
        ' returns False.
        Program.AllControls(settings).OfType(Of ComboBox)().Single(Function(c) c.Name = "ComboBoxBFields").Text = ""
        Dim result As Boolean = True
        Assert.Equal({"Irrigated fileds layer not specified"}, Dialogs.Answering(Sub() result = processing.RecalculateIrrigatedFields(buffers, app, settings, "BFieldsAll")))
        Assert.False(result)
    End Sub

    ''' <summary>A feature class of the given shapes in a new geodatabase, with a Cell number each.</summary>
    Private Function Layer(ByVal name As String, ByVal type As ESRI.ArcGIS.Geometry.esriGeometryType, ParamArray wkt() As String) As ESRI.ArcGIS.Geodatabase.IFeatureClass
        ' Each layer gets its own .mdb named after it, and it is added to the map so that lookups
        ' by name can find it.
        Dim fc As ESRI.ArcGIS.Geodatabase.IFeatureClass = FeatureClassOf(Path.Combine(dir, name & ".mdb"), name, type, wkt)
        CType(app.Document, ESRI.ArcGIS.ArcMapUI.MxDocument).MapList(0).AddLayer(New ESRI.ArcGIS.Carto.FeatureLayer With {.Name = name, .FeatureClass = fc})
        Return fc
    End Function

    <Fact>
    Public Sub M5_GridCellsGetActiveFlagsAndSelections()
        ' Two rows of three 100 m cells, numbered from the bottom left.
        Dim cells As New List(Of String)
        For c As Integer = 0 To 5
            ' Cell c spans column c Mod 3 and row c \ 3 in 100-unit squares. For example, c = 4
            ' covers x 100–200, y 100–200, the middle of the top row.
            cells.Add(String.Format("POLYGON (({0} {1}, {2} {1}, {2} {3}, {0} {3}, {0} {1}))", (c Mod 3) * 100, (c \ 3) * 100, (c Mod 3) * 100 + 100, (c \ 3) * 100 + 100))
        Next
        Dim grid As ESRI.ArcGIS.Geodatabase.IFeatureClass = Layer("Grid", ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolygon, cells.ToArray())
        ' Two layers of 2 rows by 3 columns. The assertions below show that the file's first row
        ' maps to cells 1–3, and that nonzero entries become -1 and zeros 0.
        File.WriteAllLines(Path.Combine(dir, "grid.bas"), {"title", "title", "         2         2         3", "options", "0", "INTERNAL 1 (FREE) 3", "1 1 0 ", "1 0 1 ", "INTERNAL 1 (FREE) 3", "0 0 0 ", "1 1 1 ", "  -999.0", "INTERNAL 1.0 (FREE) 3"})
        Dim m As New MODFLOWUtil
        m.AssignFileName(Path.Combine(dir, "grid.bas"), True)
        ' The flags are set from the file assigned just before.
        m.SetInactiveCellsFlag(grid)
        Dim flags As DataRow() = Stored(Path.Combine(dir, "Grid.mdb"), "SELECT * FROM Grid ORDER BY Cell")
        Assert.Equal({-1, -1, 0, -1, 0, -1}, flags.Select(Function(r) CInt(r("Active_Cell_1"))))
        ' One Active_Cell field is added per layer.
        Assert.Equal({0, 0, 0, -1, -1, -1}, flags.Select(Function(r) CInt(r("Active_Cell_2"))))

        ' The bottom row, a point in cell 5 and a line along the bottom row, as selections.
        Dim shapes As ESRI.ArcGIS.Geodatabase.IFeatureClass = Layer("Selections", ESRI.ArcGIS.Geometry.esriGeometryType.esriGeometryPolygon,
            "POLYGON ((0 0, 300 0, 300 100, 0 100, 0 0))", "POLYGON ((140 140, 160 140, 160 160, 140 160, 140 140))", "LINESTRING (50 50, 250 50)", "POLYGON ((50 10, 150 10, 150 90, 50 90, 50 10))")
        Dim cursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor = shapes.Search(Nothing, False)
        Dim f As ESRI.ArcGIS.Geodatabase.IFeature() = {cursor.NextFeature(), cursor.NextFeature(), cursor.NextFeature(), cursor.NextFeature()}
        Dim selected = Function(feature As ESRI.ArcGIS.Geodatabase.IFeature, type As String) MODFLOWUtil.GetIntersectCells(app, {feature}, "SHAPE", type, "Grid").Select(Function(r) CInt(r("Cell"))).ToArray()
        Assert.Equal({1, 2, 3}, selected(f(0), "Contains"))
        ' The top row shares only the edge y = 100 with the bottom-row polygon, so it touches.
        ' Intersects below counts those edges too and returns all six cells.
        Assert.Equal({4, 5, 6}, selected(f(0), "Touches"))
        Assert.Equal({5}, selected(f(1), "Within"))
        Assert.Equal({1, 2, 3}, selected(f(2), "Crosses"))
        Assert.Equal({1, 2}, selected(f(3), "Overlaps"))
        Assert.Equal({1, 2, 3, 4, 5, 6}, selected(f(0), "Intersects"))
        ' The square meets cell 5 and the rectangle meets cells 1 and 2. The "Cell > 1" filter
        ' leaves 2 and 5, and each comes back with its full 100 by 100 area.
        Dim table As DataTable = MODFLOWUtil.GetIntersectCellsTable(app, {f(1), f(3)}, "SHAPE", "Intersects", "Grid", "Cell > 1")
        Assert.Equal({2, 5}, table.Select().Select(Function(r) CInt(r("Cell"))))
        Assert.Equal(10000.0, table.Rows(0)("Shape_Area"))
    End Sub

    <Fact>
    Public Sub D1_DataManagementSettingsReachTheAnnInputs()
        Dim folder As String = TestFiles.NewFolder()
        ' The form is shown so that its browse buttons can open their dialogs.
        settings.Show()
        ' The handler answers the folder dialog itself and returns True, so Answering does not
        ' also click OK or close it.
        Dialogs.Answering(Sub() Program.AllControls(settings).OfType(Of Button)().Single(Function(b) b.Name = "ButtonBrowseWorkingDir").PerformClick(), handler:=Function(f) Dialogs.ChooseFolder(f, dir))
        Dialogs.Answering(Sub() Program.AllControls(settings).OfType(Of Button)().Single(Function(b) b.Name = "ButtonBrowseBuffersDatabase").PerformClick(), handler:=Function(f) Dialogs.ChooseFile(f, Path.Combine(dir, "buffers.mdb")))
        Assert.Equal(Path.Combine(dir, "buffers.mdb"), settings.BuffersDatabase)
        Assert.Equal(project, settings.GetDBNameForLayer("IrrigatedFields"))
        Assert.Equal("PumpingWells", settings.GetDBTableNameForLayer("PumpingWells"))
        ' An unknown layer gives an empty database name rather than an error.
        Assert.Equal("", settings.GetDBNameForLayer("NoSuchLayer"))

        Dim processing As New ANNInputsProcessing(settings)
        Dim report As New List(Of String)
        AddHandler processing.message, Sub(msg) report.Add(msg)
        processing.InitializeCheck()
        ' InitializeCheck reports every database it uses in a single message, one "Using" line
        ' each.
        Assert.Equal("  Using: " & Path.Combine(dir, "buffers.mdb") & vbCrLf & "  Using : " & project & vbCrLf & "  Using : " & project & vbCrLf & "  Using : " & Path.Combine(dir, "precipitation.mdb") & vbCrLf, report.Single())

        ' Done hides the form without disposing of it.
        Program.AllControls(settings).OfType(Of Button)().Single(Function(b) b.Text = "Done").PerformClick()
        Assert.False(settings.Visible)
    End Sub
End Class
