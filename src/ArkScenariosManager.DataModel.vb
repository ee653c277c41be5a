' Turns the scenario percentages held in the canal and buffer-area tables into the values a MODSIM
' network run reads from the demand and pump-well databases. Scenario percentages are written as
' fractions into Modsim_Demands and the pump table. The AdjustDataModelVariables variants and
' SetDataModelFromPrevRun each do a one-time setup, guarded by processingExport, liteInit or
' prevInitialize. They then copy per-time-step results from a calibration or base network OUTPUT
' database into Modsim_Demands. Several fields are shared across these calls: calibNetOutputFile,
' baseNetOutputFile, m_BaseTSTable and the active_* flags, so m_ActScenario must be set before any
' path lookup, and ExportScenariosData runs before CheckActiveScenarios in every setup block.
Imports System.IO
Imports Melvorix.Modsim.ModsimModel
Imports Melvorix.Modsim.NetworkUtils
Imports ADODB
Imports System
Imports System.Windows.Forms

Partial Public Class ArkScenariosManager
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Canal rows keyed by ScenarioName and CanalName, holding Rech_Red and Seep_Red as
    ''' percentages; every lookup filters on the scenario name shown in ComboBoxActScenario.
    ''' </summary>
    Private scenariosCanals As DataTable
    ''' <summary>
    ''' Buffer-area rows keyed by ScenarioName and AreaID, holding Drain_Int and Pump_Incr as
    ''' percentages.
    ''' </summary>
    Private scenariosBAreas As DataTable
    ''' <summary>
    ''' Database holding the scenario tables; ExportScenariosData pulls GEODSS_Ark_Scenarios_BAreas
    ''' from it through an IN clause.
    ''' </summary>
    Public dBName As String
    ''' <summary>
    ''' Network file whose name prefixes generated network names in GetMODSIMNetPath and is stripped
    ''' off again in PutMODSIMNetPath.
    ''' </summary>
    Public baseNet As String
    Private m_dbUtils As MyDBUtils
    Private m_pumpingWellsDBUtils As MyDBUtils
    ''' <summary>
    ''' Database holding the pump table, read through an IN clause by SetAdditionalPumping.
    ''' </summary>
    Private m_PumpingWellsDBName As String
    ''' <summary>
    ''' Name of the pump-well table; when it is an empty string, ExportScenariosData writes nothing
    ''' at all.
    ''' </summary>
    Private m_pumpTableName As String
    ''' <summary>
    ''' Database holding the AllPumped monthly pumping series.
    ''' </summary>
    Private m_timeSeriesDBName As String
    ''' <summary>
    ''' TimeSteps table from whichever OUTPUT database was opened most recently, calibration or
    ''' base.
    ''' </summary>
    Private m_BaseTSTable As DataTable
    Public riverLinksTable As DataTable
    ''' <summary>
    ''' Row of the active scenario; it must supply CalibNetName, ScenarioName and CalibMode, and
    ''' GetMODSIMNetPath returns Nothing while it is unset.
    ''' </summary>
    Public m_ActScenario As DataRow
    ''' <summary>
    ''' Once True, the AdjustDataModelVariables variants skip export, output-file lookup and flag
    ''' setup, and reuse the fields set the first time.
    ''' </summary>
    Public processingExport As Boolean
    ''' <summary>
    ''' OUTPUT database of the base or previous base network; only SetDataModelFromPrevRun assigns
    ''' it.
    ''' </summary>
    Private baseNetOutputFile As String
    ''' <summary>
    ''' OUTPUT database of the calibration network, assigned in the setup blocks of the adjust
    ''' routines.
    ''' </summary>
    Private calibNetOutputFile As String

    ''' <summary>
    ''' Set by CheckActiveScenarios from the summed percentages of the active scenario;
    ''' active_RechSeepPump is True when pumping, recharge or seepage is active, and drainage does
    ''' not count toward it.
    ''' </summary>
    Public active_Pump As Boolean
    Public active_RechSeepPump As Boolean
    Public active_Rech As Boolean
    Public active_Seep As Boolean
    Public active_Drain As Boolean

    Private m_originalDemandsTable As DataTable
    ''' <summary>
    ''' Cleared whenever the model is at time step index 0, so the LITE routine sets up again at the
    ''' start of each run.
    ''' </summary>
    Private liteInit As Boolean
    ''' <summary>
    ''' Set after SetDataModelFromPrevRun has opened the base OUTPUT database, so later calls reuse
    ''' baseNetOutputFile.
    ''' </summary>
    Public prevInitialize As Boolean

    Public WithEvents ComboBoxActScenario As System.Windows.Forms.ComboBox
    Friend WithEvents TextBoxSeepRedScenario As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxDrainPercScenario As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxRechPercentScenario As System.Windows.Forms.TextBox
    Friend WithEvents CheckBoxDrainScenario As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxPumpScenario As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxRechScenario As System.Windows.Forms.CheckBox
    Friend WithEvents TextBoxPumpPercentScenario As System.Windows.Forms.TextBox
    Friend WithEvents CheckBoxSeepageScenario As System.Windows.Forms.CheckBox
    Public WithEvents RadioButtonRech_ANN As System.Windows.Forms.RadioButton
    Public WithEvents RadioButtonSeep_ANN As System.Windows.Forms.RadioButton

    ''' <summary>
    ''' Saves the scenario tables, then copies the active scenario's percentages into the model
    ''' databases as fractions, so a Seep_Red of 25 becomes MOD_SeepRed 0.25.
    ''' </summary>
    Private Sub ExportScenariosData()


        Dim query As String
        SaveScenariosTable()


        ' This guard covers the canal update as well, so with no pump table even the canal
        ' reductions are not exported.
        If m_pumpTableName <> "" Then
            query = "UPDATE GEODSS_Ark_Scenarios_Canals INNER JOIN Modsim_Demands ON GEODSS_Ark_Scenarios_Canals.CanalName = Modsim_Demands.MOD_Name"
            query = query & " SET Modsim_Demands.MOD_SeepRed = [GEODSS_Ark_Scenarios_Canals].[Seep_Red]/100, Modsim_Demands.MOD_RechRed = [GEODSS_Ark_Scenarios_Canals].[Rech_Red]/100"
            ' Apostrophes in the scenario name are doubled so that the name stays inside the SQL
            ' string literal.
            query = query & " WHERE (((GEODSS_Ark_Scenarios_Canals.ScenarioName)='" & Replace(ComboBoxActScenario.Text, "'", "''") & "'));"
            m_dbUtils.ExecuteQuery(query, False)

            ' The pump table lives in the database behind m_pumpingWellsDBUtils, so the scenario
            ' areas table is pulled in from dBName with an IN clause.
            query = "UPDATE " & m_pumpTableName & " INNER JOIN [(SELECT * FROM GEODSS_Ark_Scenarios_BAreas IN '" & dBName & "')]. AS GEODSS_Ark_Scenarios_BAreas "
            query = query & " ON " & m_pumpTableName & ".MOD_AreaID = GEODSS_Ark_Scenarios_BAreas.AreaID "
            query = query & " SET " & m_pumpTableName & ".MOD_PumpInc = [GEODSS_Ark_Scenarios_BAreas].[Pump_Incr]/100"
            query = query & " WHERE (((GEODSS_Ark_Scenarios_BAreas.ScenarioName)='" & Replace(ComboBoxActScenario.Text, "'", "''") & "'));"
            ' The pump update runs only when a pumping-wells database is open; otherwise the query
            ' is built and dropped.
            If Not m_pumpingWellsDBUtils Is Nothing Then m_pumpingWellsDBUtils.ExecuteQuery(query, True)
        End If

    End Sub

    ''' <summary>
    ''' For each checked practice, writes the matching text box value into that column on every row
    ''' of the active scenario; unchecked practices leave their column unchanged.
    ''' </summary>
    Private Sub ButtonApplyCnst_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonApplyCnst.Click
        Dim i As Integer
        Dim whereExpression As String = "[ScenarioName] = '" & Replace(ComboBoxActScenario.Text, "'", "''") & "'"
        Dim filteredRows() As DataRow
        ' Drainage and pumping are stored per buffer area, so only scenariosBAreas rows change
        ' here; recharge and seepage live per canal in scenariosCanals.
        If CheckBoxDrainScenario.Checked Or CheckBoxPumpScenario.Checked Then 'Drain or Pump practices
            filteredRows = scenariosBAreas.Select(whereExpression)

            For i = 0 To filteredRows.Length - 1
                ' The raw text is assigned and the DataTable converts it to the column type, so
                ' non-numeric input fails here.
                If CheckBoxDrainScenario.Checked Then filteredRows(i)("Drain_Int") = TextBoxDrainPercScenario.Text
                If CheckBoxPumpScenario.Checked Then filteredRows(i)("Pump_Incr") = TextBoxPumpPercentScenario.Text
            Next
        End If

        If CheckBoxRechScenario.Checked Or CheckBoxSeepageScenario.Checked Then 'Recharge or Seepage - In Canal Management
            filteredRows = scenariosCanals.Select(whereExpression)

            For i = 0 To filteredRows.Length - 1
                If CheckBoxRechScenario.Checked Then filteredRows(i)("Rech_Red") = TextBoxRechPercentScenario.Text
                If CheckBoxSeepageScenario.Checked Then filteredRows(i)("Seep_Red") = TextBoxSeepRedScenario.Text
            Next
        End If

        ' Re-runs the scenario selection handler with Nothing for sender and arguments to refresh
        ' the view after the edit.
        ComboBoxActScenario_SelectedIndexChanged(Nothing, Nothing)

    End Sub

    ''' <summary>
    ''' Returns the area's drainage percentage for the active scenario as a fraction, so Drain_Int
    ''' 40 gives 0.4; no matching row gives 0, and only the first of several matching rows is used.
    ''' </summary>
    Public Function GetDrainageFactor(ByVal AreaID As Integer) As Single
        Dim filteredRows() As DataRow
        filteredRows = scenariosBAreas.Select("[AreaID] = " & AreaID & " AND [ScenarioName] = '" & Replace(ComboBoxActScenario.Text, "'", "''") & "'")
        If filteredRows.Length > 0 Then
            Return filteredRows(0)("Drain_Int") / 100
        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Same lookup as GetDrainageFactor but on Pump_Incr, so 15 gives 0.15 and a missing area gives
    ''' 0.
    ''' </summary>
    Public Function GetPumpingFactor(ByVal AreaID As Integer) As Single
        Dim filteredRows() As DataRow
        filteredRows = scenariosBAreas.Select("[AreaID] = " & AreaID & " AND [ScenarioName] = '" & Replace(ComboBoxActScenario.Text, "'", "''") & "'")
        If filteredRows.Length > 0 Then
            Return filteredRows(0)("Pump_Incr") / 100
        Else
            Return 0
        End If

    End Function

    ''' <summary>
    ''' Picks a name from the scenario row by network type; an existing file path is returned as is,
    ''' otherwise the name becomes "&lt;BaseNameString of baseNet&gt;_&lt;name&gt;.xy". For example,
    ''' PrevBaseNetwork for scenario S1 yields B_S1_Prev.xy, where B is that base name.
    ''' </summary>
    Public Function GetMODSIMNetPath(ByVal m_NetType As NetTypes) As String

        Dim m_Path As String = Nothing
        If Not m_ActScenario Is Nothing Then
            ' A missing calibration name aborts every network type, including base and previous
            ' base lookups.
            If IsDBNull(m_ActScenario.Item("CalibNetName")) Then
                Throw New Exception("Calibration network Name is not defined.  Process stopped.")
            End If
            Select Case m_NetType
                Case NetTypes.Calibration
                    m_Path = m_ActScenario.Item("CalibNetName")
                Case NetTypes.BaseNetwork
                    m_Path = m_ActScenario.Item("ScenarioName")
                Case NetTypes.PrevBaseNetwork
                    m_Path = m_ActScenario.Item("ScenarioName") & "_Prev"
            End Select

            ' File.Exists resolves a relative name against the current directory; this is how full
            ' paths stored by PutMODSIMNetPath are recognized.
            If File.Exists(m_Path) Then
                GetMODSIMNetPath = m_Path
            Else
                GetMODSIMNetPath = ModelOutputSupport.BaseNameString(baseNet) & "_" & m_Path & ".xy"
            End If
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Reverses GetMODSIMNetPath's naming: if the file name is Ark_Calib1 and baseNet's name is
    ''' Ark, the split gives "" and "Calib1", so only Calib1 is stored; any other split count stores
    ''' the full path.
    ''' </summary>
    Public Sub PutMODSIMNetPath(ByVal m_NetPath As String)
        Dim fileName As String = ModelOutputSupport.BaseNameString(m_NetPath)
        Dim baseName As String = System.IO.Path.GetFileNameWithoutExtension(baseNet)
        Dim strList() As String = Split(fileName, baseName & "_")

        If strList.Length = 2 Then 'Differentiate between original format and new one.
            m_ActScenario.Item("CalibNetName") = strList(1)
        Else
            m_ActScenario.Item("CalibNetName") = m_NetPath
        End If

    End Sub

    ''' <summary>
    ''' Calls checkForDBColumn for each column, with its type, that the scenario queries in these
    ''' databases write or join on; each database is checked only when its utility object exists.
    ''' </summary>
    Public Sub CheckRequiredFields()

        If Not m_dbUtils Is Nothing Then
            m_dbUtils.checkForDBColumn("Modsim_Demands", "MOD_SeepRed", "Single")
            m_dbUtils.checkForDBColumn("Modsim_Demands", "MOD_RechRed", "Single")
            m_dbUtils.checkForDBColumn("Modsim_Demands", "MOD_AdjSeep", "Single")
            m_dbUtils.checkForDBColumn("Modsim_Demands", "MOD_AddPumping", "Single")
            m_dbUtils.checkForDBColumn("Modsim_Demands", "MOD_BaseOutput", "Single")
            m_dbUtils.checkForDBColumn("Modsim_Demands", "MOD_DiverRed", "Single")
            m_dbUtils.checkForDBColumn("Modsim_Demands", "MOD_BaseSeepOutput", "Single")
            m_dbUtils.checkForDBColumn("MODSIM_SYNC_Network_LINK", "ARK_ReturnType", "String")
        End If

        If Not m_pumpingWellsDBUtils Is Nothing Then
            m_pumpingWellsDBUtils.checkForDBColumn(m_pumpTableName, "MOD_PumpInc", "Single")
            m_pumpingWellsDBUtils.checkForDBColumn(m_pumpTableName, "MOD_AreaID", "String")
            m_pumpingWellsDBUtils.checkForDBColumn(m_pumpTableName, "BufferID", "String")
        End If

    End Sub

    ''' <summary>
    ''' Only Full_Init turns on buffer pumping. The first call locates the calibration OUTPUT
    ''' database and runs setup, and every call then refreshes base flows at m_TS and the demand and
    ''' seepage adjustments.
    ''' </summary>
    Public Sub AdjustDataModelVariables(ByVal startDate As Date, ByVal endDate As Date, ByVal m_AdjustType As AdjustType, ByVal m_TS As Integer)

        Dim calibratePumping As Boolean = False
        Dim path As String
        Dim MODSIMDbUtil As MyDBUtils

        Select Case m_AdjustType
            Case AdjustType.Full_Init
                calibratePumping = True
        End Select

        If Not processingExport Then
            path = GetMODSIMNetPath(NetTypes.Calibration)

            ' Throws before any setup when the calibration network has not been run, so
            ' processingExport stays False and the next call retries.
            calibNetOutputFile = CheckMODSIMOutputFileExist(path)

            MODSIMDbUtil = New MyDBUtils(calibNetOutputFile, False)
            m_BaseTSTable = MODSIMDbUtil.GetTableFromDB("SELECT * FROM TimeSteps", "BaseTimeSteps", False)
            InitializeRiverLinksTable()
            ExportScenariosData()
            CheckActiveScenarios()
            m_originalDemandsTable = m_dbUtils.GetTableFromDB("SELECT Modsim_Demands.MOD_Name FROM Modsim_Demands", "DemandNodes", False)
            processingExport = True
        End If

        If calibratePumping Then SetBufferPumping(startDate, endDate, m_timeSeriesDBName)

        ' Uses calibNetOutputFile from whichever setup ran first; if processingExport was set by
        ' another route, it may still hold an earlier value.
        SetBaseFlows(m_TS, calibNetOutputFile)

        If active_Pump Then SetAdditionalPumping(startDate, endDate, m_timeSeriesDBName)
        SetDemandReduction()
        SetAdjustedDemand()
        If active_RechSeepPump Then SetAdjustedSeepageCoeff()


    End Sub

    ''' <summary>
    ''' Setup reads calibration output only when CalibMode is "OFF". In other modes no base flows or
    ''' seepage are loaded, and only buffer pumping, modeled demand and seepage coefficients are
    ''' updated.
    ''' </summary>
    Public Sub AdjustDataModelVariables_FULL(ByVal startDate As Date, ByVal endDate As Date, Optional ByRef mi As Melvorix.Modsim.ModsimModel.Model = Nothing)

        Dim DemandMcNo As Integer
        Dim path As String
        Dim MODSIMDbUtil As MyDBUtils


        If Not processingExport Then


            If m_ActScenario("CalibMode") = "OFF" Then
                path = GetMODSIMNetPath(NetTypes.Calibration)
                calibNetOutputFile = CheckMODSIMOutputFileExist(path)
                MODSIMDbUtil = New MyDBUtils(calibNetOutputFile, False)
                m_BaseTSTable = MODSIMDbUtil.GetTableFromDB("SELECT * FROM TimeSteps", "BaseTimeSteps", False)
            End If

            InitializeRiverLinksTable()
            ExportScenariosData()
            CheckActiveScenarios()
            m_originalDemandsTable = m_dbUtils.GetTableFromDB("SELECT Modsim_Demands.MOD_Name FROM Modsim_Demands", "DemandNodes", False)

            processingExport = True
        End If

        If m_ActScenario("CalibMode") = "OFF" Then
            ' Maps startDate to a time step index of the calibration output, which then selects
            ' the DEMOutput rows copied below.
            DemandMcNo = FindClosestTimeStep(startDate)
        End If

        SetBufferPumping(startDate, endDate, m_timeSeriesDBName)
        If (m_ActScenario("CalibMode") = "OFF") Then
            SetBaseFlows(DemandMcNo, calibNetOutputFile)
            SetBaseSeepage(DemandMcNo, calibNetOutputFile)
            If active_RechSeepPump Then
                ' Nested under active_RechSeepPump, but CheckActiveScenarios only sets active_Pump
                ' when active_RechSeepPump is also set, so the nesting adds no condition.
                If active_Pump Then SetAdditionalPumping(startDate, endDate, m_timeSeriesDBName)
                SetDemandReduction()
            End If
        End If
        If Not mi Is Nothing Then SetModeledDemand(mi)
        If active_RechSeepPump Then SetAdjustedSeepageCoeff()

    End Sub

    ''' <summary>
    ''' Sets up again at each run's first time step instead of using processingExport. When no
    ''' practice is active, seepage coefficients are set once. Otherwise base flows and coefficients
    ''' are refreshed at every step from the calibration output.
    ''' </summary>
    Public Sub AdjustDataModelVariables_LITE(ByRef mi As Melvorix.Modsim.ModsimModel.Model)

        Dim path As String

        ' A new run restarts at index 0, so a second run in the same session re-exports the
        ' scenario.
        If mi.mInfo.CurrentModelTimeStepIndex = 0 Then liteInit = False


        If Not liteInit Then
            ExportScenariosData()
            CheckActiveScenarios()
            m_originalDemandsTable = m_dbUtils.GetTableFromDB("SELECT Modsim_Demands.MOD_Name FROM Modsim_Demands", "DemandNodes", False)
            If active_RechSeepPump Then
                path = GetMODSIMNetPath(NetTypes.Calibration)
                calibNetOutputFile = CheckMODSIMOutputFileExist(path)
            Else
                SetAdjustedSeepageCoeff() 'This sets the seepage coeff = Table demand seep value
            End If
            liteInit = True
        End If

        If Not mi Is Nothing Then SetModeledDemand(mi)

        If active_RechSeepPump Then
            ' The model's current time step index is used directly as the DEMOutput TSIndex, so
            ' both networks must share time step numbering.
            SetBaseFlows(mi.mInfo.CurrentModelTimeStepIndex, calibNetOutputFile)
            SetAdjustedSeepageCoeff()
        End If
    End Sub

    ''' <summary>
    ''' Like FULL but without the river links setup. Demand comes from the model when the base
    ''' output file is the calibration output, and from the base output at the closest time step
    ''' otherwise.
    ''' </summary>
    Public Sub AdjustDataModelVariables_WANN(ByVal startDate As Date, ByVal endDate As Date, Optional ByRef mi As Melvorix.Modsim.ModsimModel.Model = Nothing)

        Dim DemandMcNo As Integer
        Dim path As String
        Dim MODSIMDbUtil As MyDBUtils

        If Not processingExport Then

            If m_ActScenario("CalibMode") = "OFF" Then 'Call current calibration
                path = GetMODSIMNetPath(NetTypes.Calibration)
                calibNetOutputFile = CheckMODSIMOutputFileExist(path)
                MODSIMDbUtil = New MyDBUtils(calibNetOutputFile, False)
                m_BaseTSTable = MODSIMDbUtil.GetTableFromDB("SELECT * FROM TimeSteps", "BaseTimeSteps", False)
            End If

            ExportScenariosData()
            CheckActiveScenarios()
            m_originalDemandsTable = m_dbUtils.GetTableFromDB("SELECT Modsim_Demands.MOD_Name FROM Modsim_Demands", "DemandNodes", False)

            processingExport = True
        End If


        DemandMcNo = FindClosestTimeStep(startDate)

        SetDemandReduction_WANN()

        ' baseNetOutputFile is only set by SetDataModelFromPrevRun; if that has not run, it is
        ' Nothing and the comparison depends on whether calibNetOutputFile is also unset.
        If baseNetOutputFile = calibNetOutputFile Then
            SetModeledDemand(mi)
        Else
            SetPrevDemand(DemandMcNo, baseNetOutputFile) 'Sets the MOD_Output equal to nodal inflow
        End If

        SetAdjustedSeepageCoeff_ANN()


    End Sub
    ''' <summary>
    ''' After the shared one-time setup, each call only recomputes adjusted demand, modeled demand
    ''' when a model is given, and seepage coefficients when a practice is active.
    ''' </summary>
    Public Sub AdjustDataModelVariables_NORMAL(ByVal startDate As Date, ByVal endDate As Date, Optional ByRef mi As Melvorix.Modsim.ModsimModel.Model = Nothing, Optional ByVal m_AdjustType As AdjustType = AdjustType.Full_Init)

        Dim path As String
        Dim MODSIMDbUtil As MyDBUtils

        If Not processingExport Then

            If m_ActScenario("CalibMode") = "OFF" Then 'Call current calibration
                path = GetMODSIMNetPath(NetTypes.Calibration)
                calibNetOutputFile = CheckMODSIMOutputFileExist(path)
                MODSIMDbUtil = New MyDBUtils(calibNetOutputFile, False)
                m_BaseTSTable = MODSIMDbUtil.GetTableFromDB("SELECT * FROM TimeSteps", "BaseTimeSteps", False)
            End If

            InitializeRiverLinksTable()

            ExportScenariosData()
            CheckActiveScenarios()
            m_originalDemandsTable = m_dbUtils.GetTableFromDB("SELECT Modsim_Demands.MOD_Name FROM Modsim_Demands", "DemandNodes", False)

            processingExport = True
        End If

        SetAdjustedDemand()
        If Not mi Is Nothing Then SetModeledDemand(mi)
        If active_RechSeepPump Then SetAdjustedSeepageCoeff()

    End Sub

    ''' <summary>
    ''' Loads demand and seepage from an earlier base run: the _Prev network when simulating, the
    ''' scenario's base network otherwise. That OUTPUT database is opened once and then read at the
    ''' time step closest to startDate on each call.
    ''' </summary>
    Public Sub SetDataModelFromPrevRun(ByVal startDate As Date, ByVal endDate As Date, ByVal simulation As Boolean)

        Dim prevMcNo As Integer
        Dim path As String
        Dim MODSIMDbUtil As MyDBUtils


        ' This routine never sets processingExport, so export and flag checks repeat on every call
        ' until another routine sets it.
        If Not processingExport Then
            ExportScenariosData()
            CheckActiveScenarios()
        End If

        If Not prevInitialize Then
            If simulation Then
                path = GetMODSIMNetPath(NetTypes.PrevBaseNetwork)
            Else
                path = GetMODSIMNetPath(NetTypes.BaseNetwork)
            End If
            ' Replaces m_BaseTSTable with the base network's time steps, which FindClosestTimeStep
            ' then searches.
            baseNetOutputFile = CheckMODSIMOutputFileExist(path)
            MODSIMDbUtil = New MyDBUtils(baseNetOutputFile, False)
            m_BaseTSTable = MODSIMDbUtil.GetTableFromDB("SELECT * FROM TimeSteps", "BaseTimeSteps", False)

            InitializeRiverLinksTable()

            prevInitialize = True

        End If


        prevMcNo = FindClosestTimeStep(startDate)
        SetBufferPumping(startDate, endDate, m_timeSeriesDBName)

        'Updates RiverLinks Table Flows
        riverLinksTable = UpdateRiverLinksTableFlows(baseNetOutputFile, prevMcNo)

        SetPrevDemand(prevMcNo, baseNetOutputFile)
        SetPreviousSeepage(prevMcNo, baseNetOutputFile)

    End Sub

    ''' <summary>
    ''' Maps a network path to its output database by keeping the text before the first ".xy" and
    ''' appending OUTPUT.mdb, so nets\Ark_S1.xy becomes nets\Ark_S1OUTPUT.mdb; a missing file
    ''' throws.
    ''' </summary>
    Private Function CheckMODSIMOutputFileExist(ByVal Netpath As String) As String
        Dim mdbPath As String = Split(Path.GetFullPath(Netpath), ".xy")(0) & "OUTPUT.mdb"
        If Not File.Exists(mdbPath) Then Throw New Exception("MODSIM calibration network OUTPUT is not available." & vbCrLf & mdbPath & vbCrLf & "  Try running the base network first.")
        Return mdbPath
    End Function

    Public Sub CheckActiveScenarios()
        'This function sets the active variables for the different practices based in the selected values
        'for a given scenario,  this is used mostly in the LITE and NORMAL runs.

        Dim query As String

        ' Sums the column over the active scenario's rows, and only a positive total marks the
        ' practice active, so percentages that cancel to zero or below count as inactive.
        If scenariosCanals.Compute("sum(Rech_Red)", "[ScenarioName] = '" & Replace(ComboBoxActScenario.Text, "'", "''") & "'") > 0 Then
            active_Rech = True
        Else
            active_Rech = False
            RadioButtonRech_ANN.Checked = False
        End If
        If scenariosCanals.Compute("sum(Seep_Red)", "[ScenarioName] = '" & Replace(ComboBoxActScenario.Text, "'", "''") & "'") > 0 Then
            active_Seep = True
        Else
            active_Seep = False
            RadioButtonSeep_ANN.Checked = False
        End If
        If scenariosBAreas.Compute("sum(Pump_Incr)", "[ScenarioName] = '" & Replace(ComboBoxActScenario.Text, "'", "''") & "'") > 0 Then
            active_Pump = True
        Else
            active_Pump = False
            ' With no pumping increase, every demand's added pumping is zeroed so values from a
            ' previous scenario do not carry over.
            query = "UPDATE Modsim_Demands SET Modsim_Demands.MOD_AddPumping = 0;"
            m_dbUtils.ExecuteQuery(query, False)

        End If

        If scenariosBAreas.Compute("sum(Drain_Int)", "[ScenarioName] = '" & Replace(ComboBoxActScenario.Text, "'", "''") & "'") > 0 Then
            active_Drain = True
        Else
            active_Drain = False
        End If

        ' With none of pumping, recharge or seepage active, diversion reductions are cleared and
        ' the adjusted seepage coefficient falls back to each demand's own MOD_SeepCoeff.
        If Not active_Pump And Not active_Rech And Not active_Seep Then
            active_RechSeepPump = False
            query = "UPDATE Modsim_Demands SET Modsim_Demands.MOD_DiverRed = 0;"
            m_dbUtils.ExecuteQuery(query, False)
            query = "UPDATE Modsim_Demands SET Modsim_Demands.MOD_AdjSeep = Modsim_Demands!MOD_SeepCoeff;"
            m_dbUtils.ExecuteQuery(query, True)
        Else
            active_RechSeepPump = True
        End If

    End Sub

    ''' <summary>
    ''' Copies each demand node's Surf_In at time step m_TS into MOD_BaseOutput, matching MOD_Number
    ''' to NNo; demands without a DEMOutput row at that step keep their old value.
    ''' </summary>
    Private Sub SetBaseFlows(ByVal m_TS As Integer, ByVal baseNetOutputFile As String)
        Dim query As String
        query = "UPDATE Modsim_Demands INNER JOIN [(SELECT * FROM DEMOutput IN '" & baseNetOutputFile & "') ]. AS DEMOutput "
        query = query & " ON Modsim_Demands.MOD_Number = DEMOutput.NNo SET Modsim_Demands.MOD_BaseOutput = [DEMOutput]![Surf_In]"
        query = query & " WHERE (((DEMOutput.TSIndex)=" & m_TS & "));"
        m_dbUtils.ExecuteQuery(query, False)
    End Sub

    ''' <summary>
    ''' Same join as SetBaseFlows, but stores the node's CanalSeepage in MOD_BaseSeepOutput.
    ''' </summary>
    Private Sub SetBaseSeepage(ByVal m_TS As Integer, ByVal baseNetOutputFile As String)
        Dim query As String
        query = "UPDATE Modsim_Demands INNER JOIN [(SELECT * FROM DEMOutput IN '" & baseNetOutputFile & "') ]. AS DEMOutput "
        query = query & " ON Modsim_Demands.MOD_Number = DEMOutput.NNo SET Modsim_Demands.MOD_BaseSeepOutput = [DEMOutput]![CanalSeepage]"
        query = query & " WHERE (((DEMOutput.TSIndex)=" & m_TS & "));"
        m_dbUtils.ExecuteQuery(query, False)
    End Sub

    ''' <summary>
    ''' Stores seepage as a share of inflow, so CanalSeepage 30 over Surf_In 600 gives an
    ''' MOD_AdjSeep of 0.05; zero inflow gives 0 instead of dividing by zero.
    ''' </summary>
    Private Sub SetPreviousSeepage(ByVal m_TS As Integer, ByVal baseNetOutputFile As String)
        Dim query As String
        query = "UPDATE Modsim_Demands INNER JOIN [(SELECT * FROM DEMOutput IN '" & baseNetOutputFile & "') ]. AS DEMOutput "
        query = query & " ON Modsim_Demands.MOD_Number = DEMOutput.NNo SET Modsim_Demands.MOD_AdjSeep = "
        query = query & " IIF([DEMOutput]![Surf_In]>0,[DEMOutput]![CanalSeepage]/[DEMOutput]![Surf_In],0)"
        query = query & " WHERE (((DEMOutput.TSIndex)=" & m_TS & "));"
        m_dbUtils.ExecuteQuery(query, False)
    End Sub

    ''' <summary>
    ''' Sets MOD_Output to the node's Surf_In at the given step of the chosen output database.
    ''' </summary>
    Private Sub SetPrevDemand(ByVal m_TS As Integer, ByVal baseNetOutputFile As String)
        Dim query As String
        query = "UPDATE Modsim_Demands INNER JOIN [(SELECT * FROM DEMOutput IN '" & baseNetOutputFile & "') ]. AS DEMOutput "
        query = query & " ON Modsim_Demands.MOD_Number = DEMOutput.NNo SET Modsim_Demands.MOD_Output = [DEMOutput]![Surf_In]"
        query = query & " WHERE (((DEMOutput.TSIndex)=" & m_TS & "));"
        m_dbUtils.ExecuteQuery(query, False)
    End Sub

    ''' <summary>
    ''' Builds a temporary Pumped2Months table holding, per DemandID, the well pumping scaled by
    ''' MOD_PumpInc and prorated by days. It then copies the totals into MOD_AddPumping, matched on
    ''' HydroID, and drops the table.
    ''' </summary>
    Private Sub SetAdditionalPumping(ByVal startDate As Date, ByVal endDate As Date, ByVal m_timeSeriesDBName As String)

        'First calculate total pumping for the 2 months
        Dim totalDays As Object
        ' Days are counted from the start of each month, so a period crossing a month boundary is
        ' split between the two monthly records.
        Dim nDaysStartMonth, nDaysEndMonth As Integer
        Dim query As String

        'Calculate monthly pumping %

        totalDays = endDate.Subtract(startDate).TotalDays
        nDaysStartMonth = DateTime.DaysInMonth(startDate.Year, startDate.Month)


        'Calculate by demandID
        m_dbUtils.DeleteExistingTables("Pumped2Months")

        ' Within one month the total is scaled by elapsed days over days in the month, so 1 March
        ' to 16 March takes 15/31 of March's pumping.
        If startDate.Month = endDate.Month Then
            query = "SELECT Sum(AllPumped.AF_PUMP*PumpingWells.MOD_PumpInc)*" & totalDays & "/" & nDaysStartMonth & " AS Pump_Total, PumpingWells.DemandID AS DemandID INTO Pumped2Months "
            query = query & " FROM [(SELECT * FROM " & m_pumpTableName & " IN  '" & m_PumpingWellsDBName & "') ]. AS PumpingWells "
            query = query & " INNER JOIN [(SELECT * FROM AllPumped  IN '" & m_timeSeriesDBName & "')]. AS AllPumped ON PumpingWells.IDENT=AllPumped.IDENT"
            query = query & " WHERE(((AllPumped.MonthOf) = #" & startDate.Month & "/1/" & startDate.Year & "#))"
            query = query & " GROUP BY PumpingWells.DemandID;"
        Else
            Dim nDaysStartMonthPump As Object
            ' From 20 January the start month contributes 31 - 20 + 1 = 12 days, so 12/31 of
            ' January's pumping; ending 10 February adds 10 - 1 = 9 days, so 9/28 of February's in
            ' a 28-day year.
            nDaysStartMonthPump = nDaysStartMonth - startDate.Day + 1
            nDaysEndMonth = endDate.Day - 1
            Dim nDaysEndMonthNormalize As Integer
            nDaysEndMonthNormalize = DateTime.DaysInMonth(endDate.Year, endDate.Month)
            query = "SELECT SumPumped!SumOfAF_PUMP*" & nDaysStartMonthPump & "/" & nDaysStartMonth & " + SumPumped_2!SumOfAF_PUMP*" & nDaysEndMonth & "/" & nDaysEndMonthNormalize & " AS Pump_Total, SumPumped_2.DemandID INTO Pumped2Months"
            query = query & "  FROM ( SELECT Sum(AllPumped.AF_PUMP*PumpingWells.MOD_PumpInc) AS SumOfAF_PUMP, PumpingWells.DemandID"
            query = query & "  FROM [(SELECT * FROM " & m_pumpTableName & " IN  '" & m_PumpingWellsDBName & "') ]. AS PumpingWells"
            query = query & "  INNER JOIN [(SELECT * FROM AllPumped  IN '" & m_timeSeriesDBName & "')]. AS AllPumped ON PumpingWells.IDENT=AllPumped.IDENT"
            query = query & "  WHERE(((AllPumped.MonthOf) = #" & startDate.Month & "/1/" & startDate.Year & "#))"
            query = query & "  GROUP BY PumpingWells.DemandID"
            query = query & "  ) AS SumPumped INNER JOIN ( SELECT Sum(AllPumped.AF_PUMP*PumpingWells.MOD_PumpInc) AS SumOfAF_PUMP, PumpingWells.DemandID"
            query = query & "  FROM [(SELECT * FROM " & m_pumpTableName & " IN  '" & m_PumpingWellsDBName & "' )]. AS PumpingWells"
            query = query & "  INNER JOIN [(SELECT * FROM AllPumped  IN '" & m_timeSeriesDBName & "')]. AS AllPumped ON PumpingWells.IDENT=AllPumped.IDENT"
            query = query & "  WHERE(((AllPumped.MonthOf) = #" & endDate.Month & "/1/" & endDate.Year & "#))"
            query = query & "  GROUP BY PumpingWells.DemandID"
            ' The inner join keeps only demands that have pumping records in both months; a demand
            ' with pumping in just one month gets no row.
            query = query & "  ) AS SumPumped_2 ON SumPumped.DemandID = SumPumped_2.DemandID;"
        End If
        m_dbUtils.ExecuteQuery(query, False)

        query = "UPDATE Modsim_Demands INNER JOIN Pumped2Months ON Modsim_Demands.HydroID = Pumped2Months.DemandID"
        query = query & "  SET Modsim_Demands.MOD_AddPumping = Pumped2Months!Pump_Total;"
        m_dbUtils.ExecuteQuery(query, False)

        query = "DROP TABLE Pumped2Months"
        m_dbUtils.ExecuteQuery(query, True)

    End Sub

End Class
