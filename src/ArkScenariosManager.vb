' Manages a set of named scenarios held in three in-memory DataTables: one row of settings per
' scenario, per-canal recharge and seepage reductions, and basin-area drainage and pumping values
' (twenty areas for each new scenario). CreateNewScenariosTable loads each table from the project
' database, or builds its schema when the table is absent, then attaches the grid styles and fills
' the scenario combo box. It must run before the button handlers, because they use scenariosTable
' directly. Picking a scenario filters all three grids to that name and copies its settings row
' into the text boxes. New and delete change only the in-memory tables until SaveScenariosTable
' replaces the stored tables with them, and the events tell clients about the changes.
Option Strict Off
Option Explicit On

Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase

Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Framework

Imports System.Data.OleDb

Partial Public Class ArkScenariosManager
    Inherits System.Windows.Forms.UserControl


    ''' <summary>
    ''' Signature for changeSelectedScenario; the selection handler passes the combo box text, so
    ''' the argument can be a name with no matching row.
    ''' </summary>
    Public Delegate Sub changeSelectedScenarioEventHandler(ByVal newActiveScenarioName As String)
    ''' <summary>
    ''' Signature for updateScenarioList; ButtonnewScenario_Click raises it with every item
    ''' currently in the combo box, in combo order.
    ''' </summary>
    Public Delegate Sub updateScenarioListEventHandler(ByVal scenariosName As String())
    Public Delegate Sub messageEventHandler(ByVal msg As String)

    Public Event changeSelectedScenario As changeSelectedScenarioEventHandler  'clients subscribe to this if they need to know when the selected scenario changes
    Public Event updateScenarioList As updateScenarioListEventHandler  'clients subscribe to this if they need to know when the scenario list changes
    Public Event message As messageEventHandler    'message to be sent out.

    ''' <summary>
    ''' No local variable is declared here, so this uses the class-level m_dbUtils. Other methods
    ''' declare a local m_dbutils, which shadows it because Visual Basic names are case-insensitive.
    ''' It stores the Info_Value of the MODSIMInfo row whose Info_Item is 'Active Network' in
    ''' baseNet.
    ''' </summary>
    Public Sub ReloadBaseNetwork()
        baseNet = m_dbUtils.GetSingleRowValueFromDB(" SELECT * FROM MODSIMInfo WHERE Info_Item = 'Active Network'", "Info_Value")
    End Sub

    Public Sub CreateNewScenariosTable()

        ' LoadScenariosTable returns Nothing when the database has no such table, and only then is
        ' the schema built below. A loaded table keeps whatever columns and keys came from the
        ' database.
        scenariosTable = LoadScenariosTable("GEODSS_Scenarios")
        Dim PKColumn(0) As DataColumn

        If scenariosTable Is Nothing Then
            scenariosTable = New DataTable("GEODSS_Scenarios")

            'first column (scenario name)
            Dim m_column As New DataColumn
            m_column.ColumnName = "ScenarioName"
            m_column.DataType = Type.GetType("System.String")
            ' The unique primary key makes adding a second row with the same ScenarioName throw,
            ' which is why ButtonnewScenario_Click checks for the name with Select before adding.
            m_column.Unique = True
            scenariosTable.Columns.Add(m_column)
            PKColumn(0) = scenariosTable.Columns("ScenarioName")
            scenariosTable.PrimaryKey = PKColumn

            m_column = New DataColumn
            m_column.ColumnName = "EXE_Active"
            m_column.DataType = Type.GetType("System.Boolean")
            ' DataColumn converts the default to the column's type, so the Integer 1 becomes True
            ' and each new scenario starts as active for execution.
            m_column.DefaultValue = 1
            scenariosTable.Columns.Add(m_column)

            'second column
            m_column = New DataColumn
            m_column.ColumnName = "DepercFrac"
            m_column.DataType = Type.GetType("System.Single")
            ' Stores the depercolation fraction as a Single, starting at 0. It is one of the few
            ' settings the user can edit in the grid.
            m_column.DefaultValue = 0
            scenariosTable.Columns.Add(m_column)

            m_column = New DataColumn
            m_column.ColumnName = "ANNModule"
            m_column.DataType = Type.GetType("System.String")
            ' The module and mode switches are stored as the strings "ON" or "OFF" rather than
            ' Booleans. These defaults are what a newly added scenario row receives.
            m_column.DefaultValue = "ON"
            scenariosTable.Columns.Add(m_column)

            'Third column
            m_column = New DataColumn
            m_column.ColumnName = "WQModule"
            m_column.DataType = Type.GetType("System.String")
            m_column.DefaultValue = "ON"
            scenariosTable.Columns.Add(m_column)

            m_column = New DataColumn
            m_column.ColumnName = "JMRTransport"
            m_column.DataType = Type.GetType("System.String")
            m_column.DefaultValue = "ON"
            scenariosTable.Columns.Add(m_column)

            m_column = New DataColumn
            m_column.ColumnName = "JMRTranportMeasConc"
            m_column.DataType = Type.GetType("System.String")
            m_column.DefaultValue = "OFF"
            scenariosTable.Columns.Add(m_column)

            'third column
            m_column = New DataColumn
            m_column.ColumnName = "CalibMode"
            m_column.DataType = Type.GetType("System.String")
            m_column.DefaultValue = "OFF"
            scenariosTable.Columns.Add(m_column)

            m_column = New DataColumn
            m_column.ColumnName = "WQCalibMode"
            m_column.DataType = Type.GetType("System.String")
            m_column.DefaultValue = "OFF"
            scenariosTable.Columns.Add(m_column)

            m_column = New DataColumn
            m_column.ColumnName = "UseCalibNet"
            m_column.DataType = Type.GetType("System.String")
            m_column.DefaultValue = "ON"
            scenariosTable.Columns.Add(m_column)

            m_column = New DataColumn
            m_column.ColumnName = "CalibNetName"
            m_column.DataType = Type.GetType("System.String")
            ' File paths and base names start as empty strings. The selection handler copies them
            ' into text boxes with ToString, so they show up blank there.
            m_column.DefaultValue = ""
            scenariosTable.Columns.Add(m_column)


            m_column = New DataColumn
            m_column.ColumnName = "MODFLOWSolution"
            m_column.DataType = Type.GetType("System.String")
            m_column.DefaultValue = ""
            scenariosTable.Columns.Add(m_column)

            m_column = New DataColumn
            m_column.ColumnName = "MODFLOWQualityOuput"
            m_column.DataType = Type.GetType("System.String")
            m_column.DefaultValue = ""
            scenariosTable.Columns.Add(m_column)

            m_column = New DataColumn
            m_column.ColumnName = "MODFLOWRiverFile"
            m_column.DataType = Type.GetType("System.String")
            m_column.DefaultValue = ""
            scenariosTable.Columns.Add(m_column)

            m_column = New DataColumn
            m_column.ColumnName = "GWR_ANNFilesPath"
            m_column.DataType = Type.GetType("System.String")
            m_column.DefaultValue = ""
            scenariosTable.Columns.Add(m_column)


            m_column = New DataColumn
            m_column.ColumnName = "GWR_ANNBaseName"
            m_column.DataType = Type.GetType("System.String")
            m_column.DefaultValue = ""
            scenariosTable.Columns.Add(m_column)

            m_column = New DataColumn
            m_column.ColumnName = "RTrans_ANNFilesPath"
            m_column.DataType = Type.GetType("System.String")
            m_column.DefaultValue = ""
            scenariosTable.Columns.Add(m_column)

            m_column = New DataColumn
            m_column.ColumnName = "RTrans_ANNBaseName"
            m_column.DataType = Type.GetType("System.String")
            m_column.DefaultValue = ""
            scenariosTable.Columns.Add(m_column)

            m_column = New DataColumn
            m_column.ColumnName = "VertDrainage"
            m_column.DataType = Type.GetType("System.Boolean")
            ' VertDrainage is the only setting besides EXE_Active stored as a Boolean. The
            ' selection handler checks it for DBNull before CBool, because converting DBNull would
            ' throw.
            m_column.DefaultValue = False
            scenariosTable.Columns.Add(m_column)

            m_column = New DataColumn
            m_column.ColumnName = "Rech_ANNFilesPath"
            m_column.DataType = Type.GetType("System.String")
            m_column.DefaultValue = ""
            scenariosTable.Columns.Add(m_column)

            m_column = New DataColumn
            m_column.ColumnName = "Rech_ANNBaseName"
            m_column.DataType = Type.GetType("System.String")
            m_column.DefaultValue = ""
            scenariosTable.Columns.Add(m_column)

            m_column = New DataColumn
            m_column.ColumnName = "ChnLoss_ANNFilesPath"
            m_column.DataType = Type.GetType("System.String")
            m_column.DefaultValue = ""
            scenariosTable.Columns.Add(m_column)

            m_column = New DataColumn
            m_column.ColumnName = "ChnLoss_ANNBaseName"
            m_column.DataType = Type.GetType("System.String")
            m_column.DefaultValue = ""
            scenariosTable.Columns.Add(m_column)


            'New Tributary columns
            m_column = New DataColumn
            m_column.ColumnName = "GWR_ANNBaseNameTRIB"
            m_column.DataType = Type.GetType("System.String")
            m_column.DefaultValue = ""
            scenariosTable.Columns.Add(m_column)

        End If


        'now create the DataGrid Style.  For later uses
        If DataGridScnPrefs.TableStyles.Contains(m_scenariosGridStyle) Then
            DataGridScnPrefs.TableStyles.Remove(m_scenariosGridStyle)
        End If
        m_scenariosGridStyle = New DataGridTableStyle()
        With m_scenariosGridStyle

            ' The mapping name must equal the DataTable name so the grid applies this style to the
            ' view it is bound to. Only the columns added below appear in the grid; the file and
            ' ANN settings are shown only in the text boxes.
            .MappingName = "GEODSS_Scenarios"
            With .GridColumnStyles
                Dim TxtCol As DataGridBoolColumn
                TxtCol = New DataGridBoolColumn()
                TxtCol.MappingName = "EXE_Active"
                TxtCol.HeaderText = "Exec.Active"
                TxtCol.Width = 60
                .Add(TxtCol)

                Dim TextCol As New DataGridTextBoxColumn
                ' When m_enhanced is True, the DepercFrac, ANNModule and JMRTransport columns are
                ' left out of the grid, although the table still holds them.
                If m_enhanced = False Then
                    TextCol.MappingName = "DepercFrac"
                    TextCol.HeaderText = "Depercolation Fraction"
                    TextCol.Width = 70
                    .Add(TextCol)
                    TextCol = New DataGridTextBoxColumn
                    TextCol.MappingName = "ANNModule"
                    TextCol.HeaderText = "ANN Module"
                    TextCol.Width = 65
                    ' Module and mode columns are read-only in the grid. The only editable ones
                    ' are EXE_Active, DepercFrac (when shown) and CalibNetName.
                    TextCol.ReadOnly = True
                    .Add(TextCol)
                End If
                TextCol = New DataGridTextBoxColumn
                TextCol.MappingName = "WQModule"
                TextCol.HeaderText = "WQ Module"
                TextCol.Width = 65
                TextCol.ReadOnly = True
                .Add(TextCol)
                If m_enhanced = False Then
                    TextCol = New DataGridTextBoxColumn
                    TextCol.MappingName = "JMRTransport"
                    TextCol.HeaderText = "JMR WQ Transp"
                    TextCol.Width = 65
                    TextCol.ReadOnly = True
                    .Add(TextCol)
                End If
                TextCol = New DataGridTextBoxColumn
                TextCol.MappingName = "CalibMode"
                TextCol.HeaderText = "Calib.Mode"
                TextCol.Width = 65
                TextCol.ReadOnly = True
                .Add(TextCol)
                TextCol = New DataGridTextBoxColumn
                TextCol.MappingName = "WQCalibMode"
                TextCol.HeaderText = "WQ Calib.Mode"
                TextCol.Width = 65
                TextCol.ReadOnly = True
                .Add(TextCol)
                TextCol = New DataGridTextBoxColumn
                TextCol.MappingName = "UseCalibNet"
                TextCol.HeaderText = "Use Calib.Net"
                TextCol.Width = 65
                TextCol.ReadOnly = True
                .Add(TextCol)
                TextCol = New DataGridTextBoxColumn
                TextCol.MappingName = "CalibNetName"
                TextCol.HeaderText = "Calib.Net Name"
                TextCol.Width = 100
                TextCol.ReadOnly = False
                .Add(TextCol)

            End With

        End With
        DataGridScnPrefs.TableStyles.Add(m_scenariosGridStyle)

        ' Rebuilds the combo box from scenariosTable, so its item order follows the table's row
        ' order.
        Me.GenerateScenariosLocalList()
        DataGridScnPrefs.Refresh()



        'Canals model
        scenariosCanals = LoadScenariosTable("GEODSS_Ark_Scenarios_Canals")
        If scenariosCanals Is Nothing Then
            CreateScenariosCanalsTable()
        End If
        AddGridStyleCanals()

        'Basin area model
        scenariosBAreas = LoadScenariosTable("GEODSS_Ark_Scenarios_BAreas")
        If scenariosBAreas Is Nothing Then
            CreateScenariosBAreasTable()
        End If
        AddGridStyleBAreas()


    End Sub


    ''' <summary>
    ''' Builds the canal table schema with no key, because each scenario owns one row per canal. The
    ''' reductions are stored as whole numbers; the import handler fills them with database
    ''' fractions times 100.
    ''' </summary>
    Private Sub CreateScenariosCanalsTable()

        scenariosCanals = New DataTable("GEODSS_Ark_Scenarios_Canals")

        'first column (scenario name)
        Dim m_column As New DataColumn
        m_column.ColumnName = "ScenarioName"
        m_column.DataType = Type.GetType("System.String")
        scenariosCanals.Columns.Add(m_column)

        'following columns are the canal name (previously created as from the RRBs table) and associated values
        scenariosCanals.Columns.Add("CanalName", Type.GetType("System.String"))
        scenariosCanals.Columns.Add("Rech_Red", Type.GetType("System.Int32"))
        scenariosCanals.Columns.Add("Seep_Red", Type.GetType("System.Int32"))

    End Sub


    Private Sub AddGridStyleCanals()

        ' On the first call there is no earlier style to remove, hence the Nothing check.
        ' ScenarioName is left out of the grid because the view is already filtered to one
        ' scenario.
        If Not m_canalsGridStyle Is Nothing Then DataGridCanals.TableStyles.Remove(m_canalsGridStyle)
        m_canalsGridStyle = New DataGridTableStyle
        With m_canalsGridStyle
            .MappingName = "GEODSS_Ark_Scenarios_Canals"
            With .GridColumnStyles
                Dim TextCol As New DataGridTextBoxColumn
                TextCol.MappingName = "CanalName"
                TextCol.HeaderText = "Canal Name"
                TextCol.Width = 75
                ' The canal name is read-only so each row stays tied to the canal it was created
                ' for; only the two reduction values are edited.
                TextCol.ReadOnly = True
                .Add(TextCol)
                TextCol = New DataGridTextBoxColumn
                TextCol.MappingName = "Rech_Red"
                TextCol.HeaderText = "Recharge Reduction"
                TextCol.Width = 90
                .Add(TextCol)
                TextCol = New DataGridTextBoxColumn
                TextCol.MappingName = "Seep_Red"
                TextCol.HeaderText = "Seepage Reduction"
                TextCol.Width = 85
                .Add(TextCol)

            End With
        End With
        DataGridCanals.TableStyles.Add(m_canalsGridStyle)

    End Sub


    ''' <summary>
    ''' Builds the basin-area schema. AreaID is a String column, so the integers 1 to 20 written by
    ''' createAreasRows are stored as their text, "1" to "20".
    ''' </summary>
    Private Sub CreateScenariosBAreasTable()

        scenariosBAreas = New DataTable("GEODSS_Ark_Scenarios_BAreas")

        'first column (scenario name)
        Dim m_column As New DataColumn
        m_column.ColumnName = "ScenarioName"
        m_column.DataType = Type.GetType("System.String")
        scenariosBAreas.Columns.Add(m_column)

        scenariosBAreas.Columns.Add("AreaID", Type.GetType("System.String"))
        scenariosBAreas.Columns.Add("Drain_Int", Type.GetType("System.Int32"))
        scenariosBAreas.Columns.Add("Pump_Incr", Type.GetType("System.Int32"))

    End Sub


    Private Sub AddGridStyleBAreas()

        ' Same pattern as the canal style: replace any earlier style, keep AreaID read-only and
        ' leave the drainage and pumping values editable.
        If Not m_areasGridStyle Is Nothing Then DataGridAreas.TableStyles.Remove(m_areasGridStyle)
        m_areasGridStyle = New DataGridTableStyle
        With m_areasGridStyle
            .MappingName = "GEODSS_Ark_Scenarios_BAreas"
            With .GridColumnStyles
                Dim TextCol As New DataGridTextBoxColumn
                TextCol.MappingName = "AreaID"
                TextCol.HeaderText = "AreaID"
                TextCol.Width = 35
                TextCol.ReadOnly = True
                .Add(TextCol)
                TextCol = New DataGridTextBoxColumn
                TextCol.MappingName = "Drain_Int"
                TextCol.HeaderText = "Drainage Intensity"
                TextCol.Width = 85
                .Add(TextCol)
                TextCol = New DataGridTextBoxColumn
                TextCol.MappingName = "Pump_Incr"
                TextCol.HeaderText = "Pumping Percent"
                TextCol.Width = 90
                .Add(TextCol)

            End With
        End With
        DataGridAreas.TableStyles.Add(m_areasGridStyle)

    End Sub


    Private Sub ComboBoxActScenario_SelectedIndexChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ComboBoxActScenario.SelectedIndexChanged

        'Canals and Basins Areas Tabs
        LoadTableData(scenariosCanals, DataGridCanals, scenariosViewCanals)
        LoadTableData(scenariosBAreas, DataGridAreas, scenariosViewArea)


        LoadTableData(scenariosTable, DataGridScnPrefs, scenariosView)
        ' When no row matches, m_ActScenario keeps the row from an earlier selection (none after a
        ' delete), so the text boxes show that row's values.
        If Not m_ActScenario Is Nothing Then
            Me.MODFLOWFileNameLabel.Text = m_ActScenario("MODFLOWSolution").ToString
            Me.MODFLOWConcentrationFile.Text = m_ActScenario("MODFLOWQualityOuput").ToString
            Me.MODFLOWRiverFileName.Text = m_ActScenario("MODFLOWRiverFile").ToString
            Me.TextBoxGWR_ANNFilesPath.Text = m_ActScenario("GWR_ANNFilesPath").ToString
            Me.TextBoxGWR_ANNBaseName.Text = m_ActScenario("GWR_ANNBaseName").ToString
            'NEW TRIBUTARY BASENAME
            Me.TextBoxGWR_ANNBaseNameTRIB.Text = m_ActScenario("GWR_ANNBaseNameTRIB").ToString
            'NEW TRIBUTARY BASENAME
            Me.TextBoxRTran_ANNFilesPath.Text = m_ActScenario("RTrans_ANNFilesPath").ToString
            Me.TextBoxRTrans_ANNBaseName.Text = m_ActScenario("RTrans_ANNBaseName").ToString

            ' CBool on a DBNull value throws, so a missing value is shown as an unchecked box
            ' instead.
            If Not IsDBNull(m_ActScenario("VertDrainage")) Then
                Me.CheckBoxIrrigPumping.Checked = CBool(m_ActScenario("VertDrainage"))
            Else
                Me.CheckBoxIrrigPumping.Checked = False
            End If

            Me.TextBoxRech_ANNPath.Text = m_ActScenario("Rech_ANNFilesPath").ToString
            Me.TextBoxRech_ExpPrefix.Text = m_ActScenario("Rech_ANNBaseName").ToString
            Me.TextBoxChnLoss_ANNPath.Text = m_ActScenario("ChnLoss_ANNFilesPath").ToString
            Me.TextBoxChnLoss_Basename.Text = m_ActScenario("ChnLoss_ANNBaseName").ToString

        End If

        ' Raised after every run of this handler, including when the canal import calls it
        ' directly with Nothing arguments to rebind the grids.
        RaiseEvent changeSelectedScenario(ComboBoxActScenario.Text)
        ' processingExport is cleared at the end of each selection, whatever the selection was.
        processingExport = False

    End Sub

    ''' <summary>
    ''' Because m_view is passed ByRef, the caller's view field is replaced with a new DataView on
    ''' each call. With no matching rows, the new view has no table, so the grid shows nothing.
    ''' </summary>
    Private Sub LoadTableData(ByRef m_Table As DataTable, ByRef m_grid As DataGrid, ByRef m_view As DataView)

        'now show the selected scenario.
        If Not m_Table Is Nothing Then

            Dim SQLStr As String
            Dim m_drw() As DataRow
            ' Single quotes are doubled for the filter expression. For example, the name O'Neil
            ' gives [ScenarioName] = 'O''Neil', so a quote cannot end the literal early.
            SQLStr = "[ScenarioName] = '" & Replace(ComboBoxActScenario.Text, "'", "''") & "'"
            m_drw = m_Table.Select(SQLStr)
            m_view = New DataView
            If m_drw.Length > 0 Then
                m_view.Table = m_Table
                m_view.RowFilter = SQLStr
                ' The view blocks adding and deleting rows from the grid, so rows are created and
                ' removed only by the New and Delete buttons, while cell values stay editable.
                m_view.AllowNew = False
                m_view.AllowDelete = False
                m_ActScenario = m_drw(0)
            End If
            m_grid.DataSource = m_view
            m_grid.Update()
            m_grid.Refresh()

        End If

    End Sub


    Private Sub ButtonnewScenario_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonnewScenario.Click
        Dim m_newScenario As New NewScenario
        m_newScenario.ShowDialog()
        ' canceled and m_Name are read from the dialog after ShowDialog returns; a canceled dialog
        ' leaves every table unchanged.
        If m_newScenario.canceled = False Then

            Dim m_name As String
            Dim sqlStr As String
            Dim m_drw() As DataRow
            m_name = m_newScenario.m_Name


            'New scenario point
            sqlStr = "[ScenarioName] = '" & Replace(m_name, "'", "''") & "'"
            ' Checks for an existing row with the same name before adding, so the primary key
            ' constraint is never hit. A found name only produces the message below.
            m_drw = scenariosTable.Select(sqlStr)
            If m_drw.Length = 0 Then

                ' The new row receives the column defaults, such as EXE_Active True and the
                ' "ON"/"OFF" switches, since only ScenarioName is set.
                Dim newRow As DataRow = scenariosTable.NewRow
                newRow("ScenarioName") = m_name
                scenariosTable.Rows.Add(newRow)

                ComboBoxActScenario.Items.Add(m_name)

                ' Adds the scenario's child rows in memory at the same time as its settings row,
                ' so the canal and area grids have rows to show once it is selected.
                createCanalsRows(m_name)
                createAreasRows(m_name)

                ComboBoxActScenario.Text = m_name
                Dim list() As String
                ' ReDim takes the upper bound, so Count - 1 gives an array with exactly Count
                ' slots for CopyTo.
                ReDim list(ComboBoxActScenario.Items.Count - 1)
                ComboBoxActScenario.Items.CopyTo(list, 0)
                RaiseEvent updateScenarioList(list)

                ' With cloning chosen, all three in-memory tables are written to the database
                ' before CloneCanals receives the name of the source scenario.
                If m_newScenario.CheckBoxCloneScen.Checked = True Then
                    'but first...save this edits
                    Me.SaveScenariosTable()
                    CloneCanals(m_newScenario.ComboBoxExistScenario.Text)
                End If

            Else
                MessageBox.Show("Scenario Creation Failed.  The name already exist in the project." & vbNewLine & "  Select a different name", "Scenario Creation Failed", MessageBoxButtons.OK)
            End If
        End If

    End Sub


    Private Sub CloneCanals(ByVal scnName As String)

        Dim m_dbutils As New MyDBUtils(dBName, False)
        Dim tableName As String = "Modsim_Demands"

    End Sub


    ''' <summary>
    ''' Creates one zero-valued canal row for each row of Modsim_Demands, named from its MOD_Name.
    ''' When that table does not exist, the scenario simply gets no canal rows.
    ''' </summary>
    Private Sub createCanalsRows(ByVal thisScenarioName As String)

        Dim m_dbutils As New MyDBUtils(dBName, False)

        Dim tableName As String = "Modsim_Demands"
        Dim wdlTable As DataTable
        If m_dbutils.TableExist(tableName) Then
            wdlTable = m_dbutils.GetTableFromDB("SELECT * FROM " & tableName, tableName, False)
        Else
            Exit Sub
        End If

        For Each m_rw As DataRow In wdlTable.Rows()
            Dim newRow As DataRow = scenariosCanals.NewRow
            newRow("ScenarioName") = thisScenarioName
            newRow("CanalName") = m_rw("MOD_Name")
            newRow("Rech_Red") = 0
            newRow("Seep_Red") = 0
            scenariosCanals.Rows.Add(newRow)

        Next

    End Sub

    ''' <summary>
    ''' Creates exactly twenty basin-area rows, AreaID 1 through 20, each starting with zero
    ''' drainage intensity and zero pumping percent.
    ''' </summary>
    Private Sub createAreasRows(ByVal thisScenarioName As String)

        For i As Int32 = 1 To 20

            Dim newRow As DataRow = scenariosBAreas.NewRow
            newRow("ScenarioName") = thisScenarioName
            newRow("AreaID") = i
            newRow("Drain_Int") = 0
            newRow("Pump_Incr") = 0
            scenariosBAreas.Rows.Add(newRow)

        Next

    End Sub

    Private Sub ButtonDelScenario_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDelScenario.Click
        Dim m_result As DialogResult
        m_result = MessageBox.Show("Do you want to delete the scenario: " & ComboBoxActScenario.Text, "Delete Scenario", MessageBoxButtons.YesNo)
        If m_result = Windows.Forms.DialogResult.Yes Then
            Dim sqlStr As String
            Dim m_drw() As DataRow
            ' The filter is built from the combo text before that text is cleared below, so the
            ' canal and area deletes further down still target the scenario being removed.
            sqlStr = "[ScenarioName] = '" & Replace(ComboBoxActScenario.Text, "'", "''") & "'"
            m_drw = scenariosTable.Select(sqlStr)
            ' The settings row is removed only when exactly one row matches. The child rows below
            ' are removed either way.
            If m_drw.Length = 1 Then
                scenariosTable.Rows.Remove(m_drw(0))
                ' The removed row has no data left, so it is no longer the active one.
                m_ActScenario = Nothing
                ' The combo box is rebuilt from the table here, but no updateScenarioList event is
                ' raised in this handler.
                GenerateScenariosLocalList()
                ComboBoxActScenario.Text = ""

            End If

            'now remove the entries in the canals table
            m_drw = scenariosCanals.Select(sqlStr)
            If m_drw.Length > 0 Then
                For j As Int32 = 0 To m_drw.Length - 1
                    scenariosCanals.Rows.Remove(m_drw(j))
                Next
            End If

            'now remove the entries in the basin areas table
            m_drw = scenariosBAreas.Select(sqlStr)
            If m_drw.Length > 0 Then
                For j As Int32 = 0 To m_drw.Length - 1
                    scenariosBAreas.Rows.Remove(m_drw(j))
                Next
            End If

        End If
    End Sub


    ''' <summary>
    ''' Clears and refills the combo box with one item per scenario row, in table order. An empty
    ''' table leaves the box empty.
    ''' </summary>
    Private Sub GenerateScenariosLocalList(Optional ByVal activeRun As Boolean = False)

        ComboBoxActScenario.Items.Clear()
        For i As Int32 = 0 To scenariosTable.Rows.Count - 1
            ComboBoxActScenario.Items.Add(scenariosTable.Rows(i)("ScenarioName"))
        Next

    End Sub

    ''' <summary>
    ''' Returns Nothing rather than an empty table when the table is missing, and callers use that
    ''' to decide whether to build the schema themselves.
    ''' </summary>
    Private Function LoadScenariosTable(ByVal tableName As String) As DataTable

        Dim m_dbutils As New MyDBUtils(dBName, False)
        If m_dbutils.TableExist(tableName) Then
            Return m_dbutils.GetTableFromDB("SELECT * FROM " & tableName, tableName, False)
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' Each stored table is dropped, recreated from the DataTable's schema and refilled with all
    ''' its current rows. The database then mirrors memory exactly, and changes made directly in the
    ''' database since loading are overwritten.
    ''' </summary>
    Public Sub SaveScenariosTable()

        Dim m_dbutils As New MyDBUtils(dBName, False)

        'Scenario
        m_dbutils.DeleteExistingTables("GEODSS_Scenarios")
        m_dbutils.CreateTableInDB(scenariosTable)
        m_dbutils.InsertValuesInDBTable(scenariosTable)

        'Canals
        m_dbutils.DeleteExistingTables("GEODSS_Ark_Scenarios_Canals")
        m_dbutils.CreateTableInDB(scenariosCanals)
        m_dbutils.InsertValuesInDBTable(scenariosCanals)

        'BasinAreas
        m_dbutils.DeleteExistingTables("GEODSS_Ark_Scenarios_BAreas")
        m_dbutils.CreateTableInDB(scenariosBAreas)
        m_dbutils.InsertValuesInDBTable(scenariosBAreas)

    End Sub

    Private Sub ButtonSaveScenario_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonSaveScenario.Click
        SaveScenariosTable()
    End Sub

    Private Sub ButtonCanalsImport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCanalsImport.Click

        Dim m_dbutils As New MyDBUtils(dBName, False)

        Dim sqlQuery As String
        ' Joins each canal row to the Modsim_Demands row whose MOD_Name matches its CanalName and
        ' converts fractions to percents. For example, a MOD_SeepRed of 0.25 gives Seep_Red 25.
        sqlQuery = "UPDATE Modsim_Demands INNER JOIN GEODSS_Ark_Scenarios_Canals ON Modsim_Demands.MOD_Name = GEODSS_Ark_Scenarios_Canals.CanalName"
        sqlQuery = sqlQuery & " SET GEODSS_Ark_Scenarios_Canals.Seep_Red = [Modsim_Demands].[MOD_SeepRed]*100, GEODSS_Ark_Scenarios_Canals.Rech_Red = [Modsim_Demands].[MOD_RechRed]*100"
        sqlQuery = sqlQuery & " WHERE (((GEODSS_Ark_Scenarios_Canals.ScenarioName)='" & Replace(ComboBoxActScenario.Text, "'", "''") & "'));"

        ' The update runs against the stored table, so it affects only the canal rows of the
        ' selected scenario that have already been saved.
        m_dbutils.ExecuteQuery(sqlQuery, False)

        ' Reloading replaces the in-memory canal table with the stored one, dropping any unsaved
        ' canal edits; the existing grid style still applies because the table name is unchanged.
        scenariosCanals = LoadScenariosTable("GEODSS_Ark_Scenarios_Canals")
        If scenariosCanals Is Nothing Then CreateScenariosCanalsTable()
        ' Calling the selection handler directly rebinds all three grids to the reloaded data and
        ' raises changeSelectedScenario again.
        ComboBoxActScenario_SelectedIndexChanged(Nothing, Nothing)

    End Sub

    Private Sub ButtonCanalsExport_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCanalsExport.Click

        'Save First
        Dim m_result As DialogResult
        m_result = MessageBox.Show("The scenario data will be saved to perform this operation." & vbNewLine & " Do you wish to continue?", "Export Sceanrios To Data-model", MessageBoxButtons.YesNo)
        ' Answering No returns before ExportScenariosData runs, so nothing is exported.
        If m_result = Windows.Forms.DialogResult.No Then Exit Sub

        ExportScenariosData()

    End Sub

End Class
