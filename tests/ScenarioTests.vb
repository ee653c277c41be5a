Imports Melvorix.GEODSS.ANNGeoInputs

''' <summary>The scenario manager's screen jobs (S1-S8), on the sample project.</summary>
Public Class ScenarioTests
    Inherits ProjectHost

    ''' <summary>
    ''' Checks that opening the sample project sets up the scenario list, the data model columns and
    ''' the grids and text boxes filled from the Base scenario.
    ''' </summary>
    <Fact>
    Public Sub S1_OpensTheProjectAndShowsTheSelectedScenario()
        Open()
        ' The base network name comes from the project when it is opened, before any scenario is
        ' chosen.
        Assert.Equal("ArkBase.xy", manager.baseNet)
        Dim combo As ComboBox = Find(Of ComboBox)("ComboBoxActScenario")
        Assert.Equal({"Base"}, combo.Items.Cast(Of String)().ToArray())
        ' The columns the scenario queries write are added to the data model.
        Assert.Equal(GetType(Single), New MyDBUtils(project).GetTableFromDB("SELECT * FROM Modsim_Demands", "D").Columns("MOD_SeepRed").DataType)
        ' The well database gets the column that export later fills, as S7 shows.
        Assert.True(New MyDBUtils(wells).GetTableFromDB("SELECT * FROM PumpingWells", "W").Columns.Contains("MOD_PumpInc"))

        combo.SelectedItem = "Base"
        ' `selected` holds every scenario name the manager has been told to select, in order, so
        ' one selection gives exactly one entry.
        Assert.Equal({"Base"}, selected)
        Assert.Equal(3, Shown("DataGridCanals").Length)
        Assert.Equal(3, Shown("DataGridAreas").Length)
        ' DepercFrac is read back as a Single, so the float literal is needed for Equal to match.
        Assert.Equal(0.3F, Shown("DataGridScnPrefs").Single()("DepercFrac"))
        Assert.Equal("C:\GEODSS\MODFLOW\ark40.ccf", Find(Of TextBox)("MODFLOWFileNameLabel").Text)
        Assert.Equal("ArkGWTrib", Find(Of TextBox)("TextBoxGWR_ANNBaseNameTRIB").Text)

        ' The tables can be set up again after a reload.
        manager.CreateNewScenariosTable()
        ' The grids are emptied by rebuilding the tables, so Base must be chosen again before its
        ' three canals show.
        combo.SelectedItem = "Base"
        Assert.Equal(3, Shown("DataGridCanals").Length)
    End Sub

    ''' <summary>
    ''' Checks that a new scenario gets one row per canal and per area, that rows are written only
    ''' on Save, and how duplicate names and Cancel are handled.
    ''' </summary>
    <Fact>
    Public Sub S2_NewScenarioGetsCanalAndAreaRows()
        OpenAndSelectBase()
        ' NewScenario returns the messages shown while creating, so an empty result means creation
        ' met no error.
        Assert.Empty(NewScenario("Wet"))
        Assert.Equal({"Base", "Wet"}, Find(Of ComboBox)("ComboBoxActScenario").Items.Cast(Of String)().ToArray())
        Assert.Equal("Wet", selected.Last())
        Assert.Equal({"Catlin", "FortLyon", "Rocky Ford"}, Shown("DataGridCanals").Select(Function(r) CStr(r("CanalName"))).ToArray())
        ' A new scenario gets areas 1 to 20, while Base lists only three, as S5 shows.
        Assert.Equal(Enumerable.Range(1, 20).Select(Function(i) CStr(i)).ToArray(), Shown("DataGridAreas").Select(Function(r) CStr(r("AreaID"))).ToArray())
        ' It is stored by Save; a clone is made as a new scenario too.
        Assert.Empty(Stored(project, "SELECT * FROM GEODSS_Ark_Scenarios_BAreas WHERE ScenarioName = 'Wet'"))
        Click("ButtonSaveScenario")
        Assert.Equal(20, Stored(project, "SELECT * FROM GEODSS_Ark_Scenarios_BAreas WHERE ScenarioName = 'Wet'").Length)
        NewScenario("Wet 2", clone:=True)
        ' The clone keeps the three canal rows of the scenario it was made from.
        Assert.Equal(3, Shown("DataGridCanals").Length)

        ' A name that exists is refused, and Cancel adds nothing.
        Assert.Equal("Scenario Creation Failed.  The name already exist in the project." & vbNewLine & "  Select a different name", NewScenario("base").Single())
        ' "base" is refused against the stored "Base", so the name check ignores case.
        Assert.Empty(NewScenario("Dry", cancel:=True))
        ' Three rows remain: Base, Wet and Wet 2; the refused and cancelled names add none.
        Assert.Equal(3, manager.scenariosTable.Rows.Count)
    End Sub

    ''' <summary>
    ''' Checks that deleting the three scenario tables does not stop the manager: it opens with an
    ''' empty list and builds the tables on first save.
    ''' </summary>
    <Fact>
    Public Sub S2_ScenarioTablesAreBuiltWhenAbsent()
        Dim db As New MyDBUtils(project)
        For Each table As String In {"GEODSS_Scenarios", "GEODSS_Ark_Scenarios_Canals", "GEODSS_Ark_Scenarios_BAreas"}
            db.DeleteExistingTables(table)
        Next
        Open()
        Assert.Empty(Find(Of ComboBox)("ComboBoxActScenario").Items)
        Dialogs.Answering(Sub() Click("ButtonCanalsImport"))
        NewScenario("First")
        Click("ButtonSaveScenario")
        Dim row As DataRow = Stored(project, "SELECT * FROM GEODSS_Scenarios").Single()
        ' A scenario made from nothing gets the defaults active, fraction 0, UseCalibNet "ON" and
        ' no vertical drainage.
        Assert.Equal({"First", True, 0.0F, "ON", False}, {row("ScenarioName"), row("EXE_Active"), row("DepercFrac"), row("UseCalibNet"), row("VertDrainage")})
        Assert.Equal(3, Stored(project, "SELECT * FROM GEODSS_Ark_Scenarios_Canals").Length)
    End Sub

    <Fact>
    Public Sub S3_DeletesTheScenarioOnlyWhenConfirmed()
        OpenAndSelectBase()
        NewScenario("Wet")
        Dialogs.Answering(Sub() Click("ButtonDelScenario"), "Yes")
        Click("ButtonCanalsImport")
        Assert.Equal({"Base"}, Find(Of ComboBox)("ComboBoxActScenario").Items.Cast(Of String)().ToArray())
        Find(Of ComboBox)("ComboBoxActScenario").SelectedItem = "Base"
        ' Answering returns the prompts shown, so this proves one confirmation is asked and that
        ' "No" keeps Base and its canals.
        Assert.Equal({"Do you want to delete the scenario: Base"}, Dialogs.Answering(Sub() Click("ButtonDelScenario"), "No"))
        Assert.Equal(3, Shown("DataGridCanals").Length)

        Dialogs.Answering(Sub() Click("ButtonDelScenario"), "Yes")
        Assert.Empty(Find(Of ComboBox)("ComboBoxActScenario").Items)
        Assert.Equal(0, manager.scenariosTable.Rows.Count)
        ' Deletion reaches the database only when Save is clicked, which is why the canal table is
        ' read after it.
        Click("ButtonSaveScenario")
        Assert.Empty(Stored(project, "SELECT * FROM GEODSS_Ark_Scenarios_Canals"))
    End Sub

    ''' <summary>
    ''' Checks that values from the preference grid, a text box and an area row survive a save and a
    ''' fresh open.
    ''' </summary>
    <Fact>
    Public Sub S4_SavedScenarioReopensWithItsValues()
        OpenAndSelectBase()
        Shown("DataGridScnPrefs").Single().Row("DepercFrac") = 0.45F
        Find(Of TextBox)("TextBoxGWR_ANNBaseName").Text = "Ark2"
        Shown("DataGridAreas").First(Function(r) CStr(r("AreaID")) = "3").Row("Drain_Int") = 40
        Click("ButtonSaveScenario")

        ' Opening again reloads from the database, so these values can only come from what Save
        ' wrote.
        OpenAndSelectBase()
        Assert.Equal(0.45F, Shown("DataGridScnPrefs").Single()("DepercFrac"))
        Assert.Equal("Ark2", Find(Of TextBox)("TextBoxGWR_ANNBaseName").Text)
        Assert.Equal(40, Shown("DataGridAreas").First(Function(r) CStr(r("AreaID")) = "3")("Drain_Int"))
    End Sub

    ''' <summary>
    ''' Checks that Apply writes a constant only into the practices whose check box is ticked.
    ''' </summary>
    <Fact>
    Public Sub S5_AppliesConstantsToTheCheckedPractices()
        OpenAndSelectBase()
        Find(Of CheckBox)("CheckBoxPumpScenario").Checked = True
        Find(Of TextBox)("TextBoxPumpPercentScenario").Text = "15"
        Find(Of CheckBox)("CheckBoxSeepageScenario").Checked = True
        Find(Of TextBox)("TextBoxSeepRedScenario").Text = "30"
        ' Recharge gets 99 but its check box stays clear, so Rech_Red keeps Base's 40, 0 and 5;
        ' likewise Drain_Int stays 0.
        Find(Of TextBox)("TextBoxRechPercentScenario").Text = "99"
        Click("ButtonApplyCnst")

        Assert.Equal({15, 15, 15}, Shown("DataGridAreas").Select(Function(r) CInt(r("Pump_Incr"))).ToArray())
        Assert.Equal({0, 0, 0}, Shown("DataGridAreas").Select(Function(r) CInt(r("Drain_Int"))).ToArray())
        Assert.Equal({30, 30, 30}, Shown("DataGridCanals").Select(Function(r) CInt(r("Seep_Red"))).ToArray())
        Assert.Equal({40, 0, 5}, Shown("DataGridCanals").Select(Function(r) CInt(r("Rech_Red"))).ToArray())
    End Sub

    ''' <summary>
    ''' Checks that importing reads the data model's fractions into the canal grid as percents.
    ''' </summary>
    <Fact>
    Public Sub S6_ImportsCanalReductionsFromTheDataModel()
        Dim db As New MyDBUtils(project)
        db.DeleteExistingTables("Modsim_Demands")
        Dim demands As DataTable = Table("Modsim_Demands", "MOD_Name:String MOD_SeepRed:Single MOD_RechRed:Single",
                                         {"Catlin", 0.29F, 0.1F}, {"FortLyon", DBNull.Value, 0.5F})
        db.CreateTableInDB(demands)
        db.InsertValuesInDBTable(demands)
        OpenAndSelectBase()
        Click("ButtonCanalsImport")

        Dim canals As DataRowView() = Shown("DataGridCanals")
        ' Catlin's fractions 0.29 and 0.1 show as 29 and 10; Rocky Ford has no row in the demands
        ' table and keeps 0 and 5.
        Assert.Equal({29, 10, 0, 5}, {canals(0)("Seep_Red"), canals(0)("Rech_Red"), canals(2)("Seep_Red"), canals(2)("Rech_Red")}.Cast(Of Integer)())
        ' A null fraction for FortLyon stays null rather than becoming 0.
        Assert.True(IsDBNull(canals(1)("Seep_Red")))
    End Sub

    <Fact>
    Public Sub S7_ExportsTheScenarioToTheDataModelAndWells()
        OpenAndSelectBase()
        ' Export asks first; "No" leaves Catlin's MOD_SeepRed null.
        Dialogs.Answering(Sub() Click("ButtonCanalsExport"), "No")
        Assert.True(IsDBNull(Stored(project, "SELECT * FROM Modsim_Demands WHERE MOD_Name = 'Catlin'").Single()("MOD_SeepRed")))

        Dialogs.Answering(Sub() Click("ButtonCanalsExport"), "Yes")
        Dim demands As DataRow() = Stored(project, "SELECT * FROM Modsim_Demands ORDER BY MOD_Name")
        ' Rows sort as Catlin, FortLyon, Rocky Ford, and percents are stored as fractions, e.g.
        ' Rocky Ford's recharge 5 becomes 0.05.
        Assert.Equal({0.5F, 0.0F, 0.0F}, demands.Select(Function(r) r("MOD_SeepRed")).Cast(Of Single)())
        Assert.Equal({0.4F, 0.0F, 0.05F}, demands.Select(Function(r) r("MOD_RechRed")).Cast(Of Single)())
        ' Well 3 lies in area 5, which the scenario does not list.
        Assert.Equal({0.2F, 0.2F, DBNull.Value}, Stored(wells, "SELECT * FROM PumpingWells ORDER BY IDENT").Select(Function(r) r("MOD_PumpInc")))
    End Sub

    ''' <summary>
    ''' Checks that controls write into the active scenario row, that file choices are kept, and how
    ''' network paths are built from names.
    ''' </summary>
    <Fact>
    Public Sub S8_SettingsAreStoredInTheScenarioAndReadBack()
        OpenAndSelectBase()
        Dim scenario As DataRow = manager.m_ActScenario
        Find(Of TextBox)("TextBoxChnLoss_Basename").Text = "Loss1"
        Find(Of CheckBox)("CheckBoxIrrigPumping").Checked = True
        ' The check box named for irrigation pumping is bound to the VertDrainage column.
        Assert.Equal({"Loss1", True}, {scenario("ChnLoss_ANNBaseName"), scenario("VertDrainage")})

        Dim folder As String = TestFiles.NewFolder()
        Dim ccf As String = Path.Combine(folder, "run40.ccf")
        File.WriteAllText(ccf, "")
        Dialogs.Answering(Sub() Click("ButtonBrowseRechANNs"), handler:=Function(f) Dialogs.ChooseFolder(f, folder))
        Dialogs.Answering(Sub() Click("ButtonBrowseMODFLOWSolution"), handler:=Function(f) Dialogs.ChooseFile(f, ccf))
        Assert.Equal(folder, Find(Of TextBox)("TextBoxRech_ANNPath").Text)
        Assert.Equal(folder, scenario("Rech_ANNFilesPath"))
        ' The row is emptied to show that switching the recharge radio buttons writes the chosen
        ' folder back into it.
        scenario("Rech_ANNFilesPath") = ""
        manager.RadioButtonRech_ANN.Checked = True
        manager.RadioButtonRech_Anal.Checked = True
        Assert.Equal(folder, scenario("Rech_ANNFilesPath"))
        Assert.Equal(ccf, manager.GetMODFLOWSolutionFile())
        ' The river file is not taken from the chosen solution file's folder.
        Assert.Equal("C:\GEODSS\MODFLOW\ark.riv", manager.GetMODFLOWRiverFile())
        Assert.Equal("", manager.GetMODFLOWQualityFile())

        ' The calibration network is kept as a suffix of the base network's name when it is one.
        Assert.Equal("ArkBase_Calib.xy", manager.GetMODSIMNetPath(ArkScenariosManager.NetTypes.Calibration))
        Assert.Equal("ArkBase_Base_Prev.xy", manager.GetMODSIMNetPath(ArkScenariosManager.NetTypes.PrevBaseNetwork))
        ' Base network ArkBase.xy makes ArkBase_Dry.xy match the pattern, so only "Dry" is stored;
        ' a path that does not match is stored whole.
        manager.PutMODSIMNetPath("ArkBase_Dry.xy")
        Assert.Equal("Dry", scenario("CalibNetName"))
        manager.PutMODSIMNetPath("D:\other\net.xy")
        Assert.Equal("D:\other\net.xy", scenario("CalibNetName"))
        NewScenario("Wet")
        manager.AssignALLCalibNets()
        ' Both scenarios end with "Wet", overwriting the path Base held.
        Assert.Equal({"Wet", "Wet"}, manager.scenariosTable.Select().Select(Function(r) r("CalibNetName")).ToArray())

        manager.m_ActScenario("CalibNetName") = DBNull.Value
        ' With no calibration name, asking for even the base network path throws.
        Dim ex As Exception = Assert.Throws(Of Exception)(Function() manager.GetMODSIMNetPath(ArkScenariosManager.NetTypes.BaseNetwork))
        Assert.Equal("Calibration network Name is not defined.  Process stopped.", ex.Message)
    End Sub
End Class
