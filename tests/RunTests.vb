Imports Melvorix.GEODSS.ANNGeoInputs
Imports Melvorix.GEODSS.ANNGeoInputs.Example
Imports Melvorix.Modsim.ModsimModel

''' <summary>
''' The calls the model host makes during a run (R1-R4), on the sample project and a model of it
''' built as the example host builds it: two steps, February and March 2010.
''' </summary>
Public Class RunTests
    Inherits ProjectHost

    Private Function Series(ByVal model As Model, ByVal node As String, Optional ByVal inflows As Boolean = False) As Double()
        Dim s As TimeSeries = If(inflows, model.FindNode(node).m.adaInflowsM, model.FindNode(node).m.adaDemandsM)
        Return s.GetTable().Rows.Cast(Of DataRow)().Select(Function(r) CDbl(r("Value"))).ToArray()
    End Function

    Private Function Demand(ByVal name As String, ByVal column As String) As Double
        Return CDbl(Stored(project, "SELECT * FROM Modsim_Demands WHERE MOD_Name = '" & name & "'").Single()(column))
    End Function

    <Fact>
    Public Sub R1_WritesDemandsAndWellInflowsForEachStep()
        OpenAndSelectBase()
        Dim model As Model = Program.BuildModel(project)
        manager.UpdateDiversions(model)

        ' February lies before the recharge window: base demand; March: base less the reduction,
        ' 1200 - 1200*(0.2*0.5 + 0.3*0.4*0.8) = 964.8 for Catlin.
        Assert.Equal({1000.0, 965.0}, Series(model, "Catlin"))
        Assert.Equal({500.0, 600.0}, Series(model, "FortLyon"))
        Assert.Equal({400.0, 396.0}, Series(model, "Rocky Ford"))
        ' Buffer 2 pumps 930 in February and 620 in March, raised 20% and split over its two wells.
        Assert.Equal({93.0, 62.0}, Series(model, "W1", True))
        Assert.Equal({93.0, 62.0}, Series(model, "W2", True))
        Assert.Equal(#3/1/2010#, model.FindNode("W2").m.adaInflowsM.GetTable().Rows(1)("Date"))
    End Sub

    <Runtime.InteropServices.DllImport("libc", EntryPoint:="open")>
    Private Shared Function LibcOpen(ByVal path As String, ByVal flags As Integer, ByVal mode As Integer) As Integer
    End Function
    <Runtime.InteropServices.DllImport("libc", EntryPoint:="write")>
    Private Shared Function LibcWrite(ByVal fd As Integer, ByVal buffer As Byte(), ByVal count As IntPtr) As IntPtr
    End Function
    <Runtime.InteropServices.DllImport("libc", EntryPoint:="close")>
    Private Shared Function LibcClose(ByVal fd As Integer) As Integer
    End Function

    <Fact>
    Public Sub R1_DrainScenarioAddsItsCurveToTheReturnWells()
        ' The code reads its drain constants from a fixed relative I:\ path, which MONO_IOMAP opens
        ' as the relative folder I:/...; Mono's File.Exists does not map the backslashes of a
        ' relative path, so for it a file bears the whole path as its name (written through libc,
        ' which maps nothing).
        Dim content As Byte() = Text.Encoding.ASCII.GetBytes("RetHydroID,IrrgArea_0,IrrgArea_1" & vbLf & "2,60,40" & vbLf & "3,,5" & vbLf)
        Directory.CreateDirectory("I:/GISArkansasRiver/BasinScale/HydroNetwork/SecondPass_V4_B2")
        File.WriteAllBytes("I:/GISArkansasRiver/BasinScale/HydroNetwork/SecondPass_V4_B2/All_Scen_Drain_AreasCONST.csv", content)
        Dim fd As Integer = LibcOpen("I:\GISArkansasRiver\BasinScale\HydroNetwork\SecondPass_V4_B2\All_Scen_Drain_AreasCONST.csv", &H241, &O644)
        LibcWrite(fd, content, New IntPtr(content.Length))
        LibcClose(fd)
        OpenAndSelectBase()
        NewScenario("drain50")
        ' A scenario added to a stored table starts with empty settings; the host fills these.
        manager.m_ActScenario("CalibMode") = "OFF"
        manager.m_ActScenario("DepercFrac") = 0.3F
        manager.m_ActScenario("CalibNetName") = "Calib"
        Find(Of CheckBox)("CheckBoxDrainScenario").Checked = True
        Find(Of TextBox)("TextBoxDrainPercScenario").Text = "10"
        Click("ButtonApplyCnst")
        Dim model As Model = Program.BuildModel(project)
        manager.UpdateDiversions(model)

        ' Month 2: 2.8585 * 100 acres / 2 wells = 142.9; month 3: 3.5943 * 100 / 2 = 179.7.
        Assert.Equal({143.0, 180.0}, Series(model, "W1", True))
        Assert.Empty(Series(model, "Catlin"))
    End Sub

    <Fact>
    Public Sub R1_ChangesNothingUnlessAnalyticalAndNotCalibrating()
        OpenAndSelectBase()
        Dim model As Model = Program.BuildModel(project)
        manager.RadioButtonRech_ANN.Checked = True
        manager.UpdateDiversions(model)
        Assert.Empty(Series(model, "Catlin"))

        manager.RadioButtonRech_Anal.Checked = True
        manager.m_ActScenario("CalibMode") = "ON"
        manager.UpdateDiversions(model)
        Assert.Empty(Series(model, "Catlin"))

        manager.m_ActScenario("CalibMode") = "OFF"
        manager.m_ActScenario("DepercFrac") = DBNull.Value
        Dim ex As Exception = Assert.Throws(Of Exception)(Sub() manager.UpdateDiversions(model))
        Assert.Equal(" Depercolation Fraction not specified.  It's required for Recharge Reduction Scenarios.  Aborting execution.", ex.Message)
    End Sub

    <Fact>
    Public Sub R2_AdjustsTheDataModelForSameAndSplitMonthSteps()
        OpenAndSelectBase()
        ' 1 to 11 March: ten of March's 31 days.
        manager.AdjustDataModelVariables(#3/1/2010#, #3/11/2010#, ArkScenariosManager.AdjustType.Full_Init, 1)
        Dim pumped As DataTable = manager.GetPumpingWellsSummaryTable()
        Assert.Equal(100.0, CDbl(pumped.Select("BufferID = '2_1'")(0)("Pump_Total")), 6)
        Assert.Equal(1200.0, Demand("Catlin", "MOD_BaseOutput"))
        ' (310 + 310) wells of demand 101 raised 20%, for 10 of 31 days.
        Assert.Equal(40.0, Demand("Catlin", "MOD_AddPumping"), 4)
        Assert.Equal(235.2, Demand("Catlin", "MOD_DiverRed"), 3)
        Assert.Equal(964.8, Demand("Catlin", "MOD_Output"), 3)
        Assert.Equal(1200 * 0.2 * 0.5 / 964.8, Demand("Catlin", "MOD_AdjSeep"), 5)

        ' 20 February to 5 March: 9/28 of February and 4/31 of March.
        manager.AdjustDataModelVariables(#2/20/2010#, #3/5/2010#, ArkScenariosManager.AdjustType.Full_Init, 0)
        Assert.Equal(310 * 9 / 28.0 + 310 * 4 / 31.0, CDbl(manager.GetPumpingWellsSummaryTable().Select("BufferID = '2_1'")(0)("Pump_Total")), 4)
        Assert.Equal(186 * 9 / 28.0 + 124 * 4 / 31.0, Demand("Catlin", "MOD_AddPumping"), 4)
        Assert.Equal(1000.0, Demand("Catlin", "MOD_BaseOutput"))

        ' A normal iteration keeps the buffer pumping and takes the step's base flows.
        manager.AdjustDataModelVariables(#3/1/2010#, #3/11/2010#, ArkScenariosManager.AdjustType.Normal_Iteration, 1)
        Assert.Equal(310 * 9 / 28.0 + 310 * 4 / 31.0, CDbl(manager.GetPumpingWellsSummaryTable().Select("BufferID = '2_1'")(0)("Pump_Total")), 4)
        Assert.Equal(1200.0, Demand("Catlin", "MOD_BaseOutput"))
    End Sub

    <Fact>
    Public Sub R2_FullLiteAndNormalFormsTakeModelledDemand()
        OpenAndSelectBase()
        Dim model As Model = Program.BuildModel(project)
        model.FindNode("Catlin").mnInfo.demLink.mlInfo.flow = 700
        model.FindNode("Catlin").mnInfo.gwoutLink = model.AddLink("Catlin_gw")
        model.FindNode("Catlin").mnInfo.gwoutLink.mlInfo.flow = 50

        ' The closest output step on or after 10 February is March's.
        manager.AdjustDataModelVariables_FULL(#2/10/2010#, #2/20/2010#, model)
        Assert.Equal(1200.0, Demand("Catlin", "MOD_BaseOutput"))
        Assert.Equal(300.0, Demand("Catlin", "MOD_BaseSeepOutput"))
        Assert.Equal(750.0, Demand("Catlin", "MOD_Output"))
        Assert.Equal(1200 * 0.2 * 0.5 / 750, Demand("Catlin", "MOD_AdjSeep"), 5)

        model.mInfo.CurrentModelTimeStepIndex = 0
        model.FindNode("Catlin").mnInfo.demLink.mlInfo.flow = 800
        manager.AdjustDataModelVariables_LITE(model)
        Assert.Equal(1000.0, Demand("Catlin", "MOD_BaseOutput"))
        Assert.Equal(850.0, Demand("Catlin", "MOD_Output"))

        manager.AdjustDataModelVariables_NORMAL(#2/1/2010#, #3/1/2010#, model)
        Assert.Equal(850.0, Demand("Catlin", "MOD_Output"))
        Assert.Equal(1000 * 0.2 * 0.5 / 850, Demand("Catlin", "MOD_AdjSeep"), 5)
    End Sub

    <Fact>
    Public Sub R2_PreviousRunSetsFlowsDemandAndSeepageAtTheClosestStep()
        OpenAndSelectBase()
        File.Copy(Path.Combine(dir, "ArkBase_CalibOUTPUT.mdb"), Path.Combine(dir, "ArkBase_BaseOUTPUT.mdb"))
        ' A day-first culture finds the same step.
        Dim culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("en-GB")
        Try
            manager.SetDataModelFromPrevRun(#3/1/2010#, #4/1/2010#, False)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = culture
        End Try
        Assert.Equal(60.0, CDbl(manager.riverLinksTable.Select("LinkName = 'R1'")(0)("Flow")))
        manager.SetDataModelFromPrevRun(#2/1/2010#, #3/1/2010#, False)
        Assert.Equal(55.5, CDbl(manager.riverLinksTable.Select("LinkName = 'R1'")(0)("Flow")))
        Assert.Equal(500.0, Demand("FortLyon", "MOD_Output"))
        Assert.Equal(0.2, Demand("FortLyon", "MOD_AdjSeep"), 6)

        ' Past the last output date the last step is used, and said.
        manager.SetDataModelFromPrevRun(#6/1/2010#, #7/1/2010#, False)
        Assert.Equal(950.0, CDbl(manager.riverLinksTable.Select("LinkName = 'Ark1'")(0)("Flow")))
        Assert.Equal("Error Finding closest model time step(" & #6/1/2010#.ToShortDateString() & "). Using 1", messages.Single())

        ' With the previous run's output, the ANN form takes demand from it and the ANN reduction
        ' from the base flows and seepage of the calibration run.
        manager.AdjustDataModelVariables_FULL(#1/20/2010#, #1/30/2010#)
        manager.AdjustDataModelVariables_WANN(#2/1/2010#, #3/1/2010#)
        Assert.Equal(500.0, Demand("FortLyon", "MOD_Output"))
        Assert.Equal((1000 - 200) * 0.3 * 0.4, Demand("Catlin", "MOD_DiverRed"), 4)
    End Sub

    <Fact>
    Public Sub R2_StopsWithoutCalibrationOutputOrName()
        OpenAndSelectBase()
        File.Delete(Path.Combine(dir, "ArkBase_CalibOUTPUT.mdb"))
        Dim ex As Exception = Assert.Throws(Of Exception)(Sub() manager.AdjustDataModelVariables(#3/1/2010#, #3/11/2010#, ArkScenariosManager.AdjustType.Full_Init, 1))
        Assert.StartsWith("MODSIM calibration network OUTPUT is not available.", ex.Message)

        manager.m_ActScenario("CalibNetName") = DBNull.Value
        ex = Assert.Throws(Of Exception)(Sub() manager.AdjustDataModelVariables(#3/1/2010#, #3/11/2010#, ArkScenariosManager.AdjustType.Full_Init, 1))
        Assert.Equal("Calibration network Name is not defined.  Process stopped.", ex.Message)
    End Sub

    ''' <summary>What the host's ANN seepage network answers for a canal.</summary>
    Public Class SeepageNetwork
        Public Function GetCanalSeepage(ByVal canal As String) As Single
            Return canal.Length * 10
        End Function
    End Class

    <Fact>
    Public Sub R3_CanalSeepageIsAnalyticalOrFromTheAnnNetwork()
        OpenAndSelectBase()
        Dim model As Model = Program.BuildModel(project)
        model.FindNode("Catlin").mnInfo.demLink.mlInfo.flow = 800
        Dim table As DataTable = manager.GetCurrentCanalSeepageTbl(model, Nothing)
        Dim catlin As DataRow = table.Select("MOD_Name = 'Catlin'")(0)
        Assert.Equal(800.0F, catlin("MOD_Output"))
        Assert.Equal(CSng(800 * CSng(1000 * 0.2 * 0.5 / 800)), CSng(catlin("m_TotSeepage")), 3)

        manager.RadioButtonSeep_ANN.Checked = True
        table = manager.GetCurrentCanalSeepageTbl(model, New SeepageNetwork)
        Assert.Equal(100.0F, table.Select("MOD_Name = 'Rocky Ford'")(0)("m_TotSeepage"))
        Dim ex As Exception = Assert.Throws(Of Exception)(Function() manager.GetCurrentCanalSeepageTbl(model, Nothing))
        Assert.Equal(" ANN not available for seepage - Use analytical approach. Execution Aborted.", ex.Message)
    End Sub

    <Fact>
    Public Sub R4_ActivePracticesFollowTheScenarioRows()
        OpenAndSelectBase()
        manager.CheckActiveScenarios()
        Assert.Equal({True, True, True, False, True}, {manager.active_Rech, manager.active_Seep, manager.active_Pump, manager.active_Drain, manager.active_RechSeepPump})

        ' A scenario with no practice clears the pumping and reductions of the data model.
        manager.AdjustDataModelVariables(#3/1/2010#, #3/11/2010#, ArkScenariosManager.AdjustType.Full_Init, 1)
        NewScenario("Plain")
        manager.CheckActiveScenarios()
        Assert.Equal({False, False, False, False, False}, {manager.active_Rech, manager.active_Seep, manager.active_Pump, manager.active_Drain, manager.active_RechSeepPump})
        Assert.Equal({0.0, 0.0, 0.2}, {Demand("Catlin", "MOD_AddPumping"), Demand("Catlin", "MOD_DiverRed"), Math.Round(Demand("Catlin", "MOD_AdjSeep"), 6)})
    End Sub
End Class
