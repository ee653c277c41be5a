Imports ESRI.ArcGIS.Framework
Imports Melvorix.GEODSS.ANNGeoInputs
Imports Melvorix.GEODSS.ANNGeoInputs.Example

''' <summary>
''' The ANN input jobs in the GIS host (A1-A3, A7, D1), on the sample project's layers as the
''' example host maps them: buffers 2_1, 2_2 (south), 2_3 and 3_1 (north) of 1000 m each.
''' </summary>
Public Class GisTests
    Inherits ProjectHost

    Private ReadOnly app As Application
    Private ReadOnly settings As DataManagement
    Private preReqs As ANNProcessingPreReqs

    Public Sub New()
        app = Program.BuildMap(dir)
        settings = Program.NewDataManagement(app, dir)
    End Sub

    Private Sub OpenPreReqs()
        Open()
        Find(Of ComboBox)("ComboBoxActScenario").SelectedItem = "Base"
        preReqs = New ANNProcessingPreReqs(manager, settings, app)
        AddHandler preReqs.message, Sub(msg) messages.Add(msg)
        window.Controls.Add(preReqs)
    End Sub

    Private Function PreReq(Of T As Control)(ByVal name As String) As T
        Return Dialogs.AllControls(preReqs).OfType(Of T)().Single(Function(c) c.Name = name)
    End Function

    Private Function Column(ByVal file As String, ByVal table As String, ByVal name As String) As Object()
        Return Stored(file, "SELECT * FROM " & table & " ORDER BY OBJECTID").Select(Function(r) If(IsDBNull(r(name)), Nothing, r(name))).ToArray()
    End Function

    <Fact>
    Public Sub A1_AssignSyncGivesEachNodeTheBufferItLiesIn()
        OpenPreReqs()
        PreReq(Of Button)("ButtonAssignGridID").PerformClick()

        Assert.Equal({"2_3", "3_1", Nothing}, Column(project, "Modsim_Demands", "BufferID"))
        Assert.Equal({"2_1", "2_2", Nothing}, Column(project, "Modsim_NonStorage", "BufferID"))
        Assert.Equal({"2_2"}, Column(project, "Modsim_Gauges", "BufferID"))
        Dim sync As DataRow() = Stored(project, "SELECT * FROM MODSIM_SYNC_Network_NODE ORDER BY NodeName")
        Assert.Equal({"2_3", "3_1", Nothing, "2_1", "2_2"}, sync.Select(Function(r) If(IsDBNull(r("BufferID")), Nothing, r("BufferID"))))
        Assert.Equal(GetType(Integer), New MyDBUtils(project).GetTableFromDB("SELECT * FROM MODSIM_SYNC_Network_NODE", "N").Columns("ClassID").DataType)
        Assert.True(PreReq(Of CheckBox)("CheckBoxPreR_NodesIDAssigned").Checked)
    End Sub

    <Fact>
    Public Sub A2_A7_WellsGetBufferAndAreaIDs()
        OpenPreReqs()
        PreReq(Of Button)("ButtonAssignPumping").PerformClick()

        ' Well 3 lies outside every buffer.
        Assert.Equal({"2_1", "2_2", Nothing}, Column(wells, "PumpingWells", "BufferID_All"))
        Assert.Equal({"2_1", "2_2", Nothing}, Column(wells, "PumpingWells", "BufferID_ModelClipped"))
        Assert.Equal({"2", "2", "5"}, Column(wells, "PumpingWells", "MOD_AreaID"))
        Assert.True(PreReq(Of CheckBox)("CheckBoxPreR_Pumping").Checked)

        Dim processing As New ANNInputsProcessing(settings)
        processing.UpdatePumpingWellsBufferID(ANNInputsProcessing.TableTypes.All)
        processing.GeneratePumpsAreaIDs()
        Assert.Equal({"2_1", "2_2", Nothing}, Column(wells, "PumpingWells", "BufferID"))
        Assert.Equal({"2", "2", "0"}, Column(wells, "PumpingWells", "MOD_AreaID"))
    End Sub

    <Fact>
    Public Sub A3_PrerequisitesAreCheckedOnlyWhenEveryLayerHasIDs()
        OpenPreReqs()
        preReqs.CheckPreRequisites()
        Assert.False(PreReq(Of CheckBox)("CheckBoxPreR_NodesIDAssigned").Checked)
        Assert.True(PreReq(Of CheckBox)("CheckBoxPreR_Pumping").Checked)

        preReqs.AssignBufferIDsToDataModel()
        PreReq(Of CheckBox)("CheckBoxPreR_NodesIDAssigned").Checked = False
        preReqs.CheckPreRequisites()
        Assert.True(PreReq(Of CheckBox)("CheckBoxPreR_NodesIDAssigned").Checked)
    End Sub

    <Fact>
    Public Sub A3_InitialisationReportNamesTheMissingTable()
        Call New MyDBUtils(Path.Combine(dir, "buffers.mdb")).DeleteExistingTables("ClippedBuffers")
        OpenPreReqs()
        Assert.True(preReqs.initializeFAILED)
        preReqs.CheckANNInputsProceInitialize()
        Assert.Contains("        Buffer (Clipped) table not found in the buffers database", messages)
        Assert.Contains("      FAILED TO INITIALIZE ANN INPUTS PROCESSING TOOL.", messages)
    End Sub

    <Fact>
    Public Sub D1_DataManagementSettingsReachTheAnnInputs()
        Dim folder As String = TestFiles.NewFolder()
        settings.Show()
        Dialogs.Answering(Sub() Dialogs.AllControls(settings).OfType(Of Button)().Single(Function(b) b.Name = "ButtonBrowseWorkingDir").PerformClick(), handler:=Function(f) Dialogs.ChooseFolder(f, dir))
        Dialogs.Answering(Sub() Dialogs.AllControls(settings).OfType(Of Button)().Single(Function(b) b.Name = "Button3").PerformClick(), handler:=Function(f) Dialogs.ChooseFile(f, Path.Combine(dir, "buffers.mdb")))
        Assert.Equal(Path.Combine(dir, "buffers.mdb"), settings.BuffersDatabase)
        Assert.Equal(project, settings.GetDBNameForLayer("IrrigatedFields"))
        Assert.Equal("PumpingWells", settings.GetDBTableNameForLayer("PumpingWells"))
        Assert.Equal("", settings.GetDBNameForLayer("NoSuchLayer"))

        Dim processing As New ANNInputsProcessing(settings)
        Dim report As New List(Of String)
        AddHandler processing.message, Sub(msg) report.Add(msg)
        processing.InitializeCheck()
        Assert.Equal("  Using: " & Path.Combine(dir, "buffers.mdb") & vbCrLf & "  Using : " & project & vbCrLf & "  Using : " & project & vbCrLf & "  Using : " & Path.Combine(dir, "precipitation.mdb") & vbCrLf, report.Single())

        Dialogs.AllControls(settings).OfType(Of Button)().Single(Function(b) b.Text = "Done").PerformClick()
        Assert.False(settings.Visible)
    End Sub
End Class
