' Rebuilds a MODSIM model's demand and inflow time series for the active scenario, one model time
' step at a time. UpdateDiversions walks every time step and lets AdjustDataModelVariables refresh
' the scenario data. It then appends one row per node to tables gathered in a single Collection
' keyed by node name. Only after the loop does it push copies of those tables back into the nodes.
' Demand nodes take adjusted or base demands, and well nodes take pumping or drain inflows.
' ReadANN_CONST loads the comma-separated constant drain-area table used by the drain branch.
Partial Public Class ArkScenariosManager
    Inherits System.Windows.Forms.UserControl

#Region " Windows Form Designer generated code "

    ''' <summary>
    ''' Only the month and day of this picker matter: UpdateDiversions rewrites its year at every
    ''' time step, so the recharge window repeats every year.
    ''' </summary>
    Public WithEvents DateTimePickerStartRech As System.Windows.Forms.DateTimePicker
    Public WithEvents DateTimePickerStopRech As System.Windows.Forms.DateTimePicker
#End Region

    ''' <summary>
    ''' Does nothing unless the recharge and seepage analysis options are both checked and CalibMode
    ''' is "OFF". Progress is reported on ProgressBarScenarios, and the node tables in mi are
    ''' replaced only after every time step has been processed.
    ''' </summary>
    Public Sub UpdateDiversions(ByRef mi As Modsim.ModsimModel.Model, Optional ByVal WQActive As Boolean = False, Optional ByVal resetDemands As Boolean = True)
        'Description:  write diversions, pumping, recharge, drains, and seepage to their appropriate data models and tables
        If Me.RadioButtonRech_Anal.Checked And Me.RadioButtonSeep_Anal.Checked Then
            If m_ActScenario("CalibMode") = "OFF" Then
                ' With resetDemands False and no seepage, recharge or pumping scenario active, the
                ' model is left unchanged.
                If resetDemands Or Me.active_Seep Or Me.active_Rech Or Me.active_Pump Then

                    Me.ProgressBarScenarios.Minimum = 0
                    Me.ProgressBarScenarios.Value = 0
                    Me.ProgressBarScenarios.Step = 1

                    ' Holds one DataTable per node name, with demand tables and inflow tables
                    ' sharing the same key space; Collection.Add raises an error if a name is
                    ' added twice.
                    Dim newDemandTables As New Collection
                    Dim wellsTable As DataTable
                    ' Each row links a buffer group (m_BufferID) to a well node (ToNode), and both
                    ' the pumping and the drain branches use it to spread group totals over wells.
                    wellsTable = GISUtilities.GetANNReturnNodes(Me.dBName, "NonStorage")

                    Call Me.CheckActiveScenarios()
                    'Add check to make sure that Depercolation Fraction has been specified.  If not throw an exception
                    If IsDBNull(m_ActScenario("DepercFrac")) And Me.RadioButtonRech_Anal.Checked And Me.active_Rech Then
                        Throw New Exception(" Depercolation Fraction not specified.  It's required for Recharge Reduction Scenarios.  Aborting execution.")
                    End If

                    Dim t As Integer
                    Dim QualTable As DataTable
                    If WQActive Then
                        QualTable = New DataTable
                        QualTable.Columns.Add("m_Date", Type.GetType("System.DateTime"))
                        QualTable.Columns.Add("Concentration", System.Type.GetType("System.Single"))

                        Dim newdate As DataRow = QualTable.NewRow
                        ' t still holds its default 0 here, so the single concentration row is
                        ' dated at the first step's start; each well node later gets its own copy
                        ' of this table.
                        newdate.Item("m_Date") = mi.TimeStepManager.Index2Date(t, Modsim.ModsimModel.TypeIndexes.StartDates)
                        newdate.Item("Concentration") = 0
                        QualTable.Rows.Add(newdate)
                    End If

                    ' One PerformStep per loop pass, so the maximum equals the last step index.
                    Me.ProgressBarScenarios.Maximum = mi.TimeStepManager.noModelTimeSteps - 1
                    Me.processingExport = False

                    Dim drainsConstTable As DataTable
                    If Me.active_Drain Then
                        ' The drain-area table is read once per update from a fixed CSV path;
                        ' ReadANN_CONST throws if the file does not exist.
                        drainsConstTable = Me.ReadANN_CONST("I:\GISArkansasRiver\BasinScale\HydroNetwork\SecondPass_V4_B2\All_Scen_Drain_AreasCONST.csv")
                    End If

                    Dim demandsTable As DataTable
                    For t = 0 To mi.TimeStepManager.noModelTimeSteps - 1

                        ' Get time record for SetDemandTS
                        Dim dateIn As Date
                        dateIn = mi.TimeStepManager.Index2Date(t, Modsim.ModsimModel.TypeIndexes.StartDates)

                        ' Keeps the picker's month and day but moves it into the current step's
                        ' year, so that the comparison on the demand row tests only the seasonal
                        ' window.
                        Me.DateTimePickerStartRech.Value = New Date(dateIn.Year, Me.DateTimePickerStartRech.Value.Month, Me.DateTimePickerStartRech.Value.Day)
                        Me.DateTimePickerStopRech.Value = New Date(dateIn.Year, Me.DateTimePickerStopRech.Value.Month, Me.DateTimePickerStopRech.Value.Day)
                        Dim dateOut As Date

                        dateOut = mi.TimeStepManager.Index2EndDate(t, Modsim.ModsimModel.TypeIndexes.StartDates)

                        'adjust pumping
                        If Me.active_Pump Then
                            ' The outer condition guarantees the recharge analysis option is
                            ' checked, so whenever pumping is inactive the Normal_Iteration branch
                            ' always runs.
                            Me.AdjustDataModelVariables(dateIn, dateOut, AdjustType.Full_Init, t)
                        ElseIf Me.RadioButtonRech_Anal.Checked Then
                            Me.AdjustDataModelVariables(dateIn, dateOut, AdjustType.Normal_Iteration, t)
                        End If

                        'decrement based on timestep
                        demandsTable = Me.GetDataModelDemandsTable
                        Dim m As Integer
                        For m = 0 To demandsTable.Rows.Count - 1
                            ' On the first step each demand node's existing table is emptied and
                            ' registered under the node name; every later step appends one row to
                            ' it. A MOD_Name that first appears after step 0 would not be found in
                            ' the Collection.
                            If t = 0 Then
                                Dim nd As Modsim.ModsimModel.Node
                                nd = mi.FindNode(demandsTable.Rows(m).Item("MOD_Name"))
                                Dim dbDemands As DataTable
                                dbDemands = nd.m.adaDemandsM.GetTable()
                                dbDemands.Rows.Clear()
                                newDemandTables.Add(dbDemands, nd.name)
                            End If
                            Dim dbDemands2 As DataTable
                            dbDemands2 = newDemandTables.Item(demandsTable.Rows(m).Item("MOD_Name"))
                            Dim newdate As DataRow = dbDemands2.NewRow
                            newdate.Item(0) = dateIn
                            ' Inside the window the adjusted output is used; otherwise, or when no
                            ' adjusted value exists, the base output is used. For example, with a
                            ' window of April 1 to October 31, a step starting in June takes
                            ' MOD_Output and one starting in November takes MOD_BaseOutput.
                            If dateIn >= Me.DateTimePickerStartRech.Value And dateIn <= Me.DateTimePickerStopRech.Value And Not IsDBNull(demandsTable.Rows(m).Item("MOD_Output")) Then
                                ' Math.Round without a MidpointRounding argument rounds halves to
                                ' the nearest even number, so 2.5 becomes 2.
                                newdate.Item(1) = Math.Round(demandsTable.Rows(m).Item("MOD_Output"))
                            Else
                                newdate.Item(1) = Math.Round(demandsTable.Rows(m).Item("MOD_BaseOutput"))
                            End If

                            If Not IsDBNull(demandsTable.Rows(m).Item("MOD_Output")) Then
                                If demandsTable.Rows(m).Item("MOD_Output") > demandsTable.Rows(m).Item("MOD_BaseOutput") Then
                                    ' Only a warning: it shows a blocking dialog for each
                                    ' offending node and step, and the row is still written.
                                    MessageBox.Show("Found adjusted demand larger than base demand" & vbNewLine & demandsTable.Rows(m).Item("MOD_Name") & " TS:" & t)
                                End If
                            End If
                            dbDemands2.Rows.Add(newdate)
                        Next

                        ' Wells
                        Dim pumpsTable As DataTable
                        ' Well inflows are written here only when the irrigation pumping box is
                        ' unchecked.
                        If Me.active_Pump And Not Me.CheckBoxIrrigPumping.Checked Then
                            pumpsTable = Me.GetPumpingWellsSummaryTable(True)

                            For Each Row As DataRow In pumpsTable.Rows
                                Dim ws() As DataRow = wellsTable.Select("m_BufferID = " & Row("m_BufferID"))
                                Dim pumpFactor As Single = GetPumpingFactor(Row("m_BufferID"))

                                If ws.Length > 0 Then
                                    ' The group total is scaled by the group's pumping factor and
                                    ' shared evenly among its wells; for example, a total of 1000
                                    ' with a factor of 0.8 over 3 wells gives 800 / 3 = 266.67,
                                    ' stored as 267 in every well.
                                    Dim newVal As Integer = Math.Round((Row("SumOfPump_Total") * pumpFactor) / ws.Length)  'Use maximum irrigation for all wells in group (model uses "struct.angwinpump")
                                    Dim r As DataRow
                                    For Each r In ws
                                        Dim NodeName As String
                                        NodeName = (r.Item("ToNode"))
                                        ' As with demands, the first step clears each well node's
                                        ' inflow table and registers it, and the optional
                                        ' concentration series is attached at the same time.
                                        If t = 0 Then
                                            Dim nd As Modsim.ModsimModel.Node
                                            nd = mi.FindNode(NodeName)
                                            Dim NodeInflows As DataTable
                                            NodeInflows = nd.m.adaInflowsM.GetTable()
                                            NodeInflows.Rows.Clear()
                                            newDemandTables.Add(NodeInflows, NodeName)

                                            If WQActive Then
                                                nd.Tag.InflowConcentration = New Modsim.ModsimModel.TimeSeries(True)
                                                nd.Tag.InflowConcentration.VariesByYear = True
                                                nd.Tag.InflowConcentration.settable(QualTable.Copy)
                                            End If
                                        End If
                                        Dim NodeInflows2 As DataTable
                                        NodeInflows2 = newDemandTables.Item(NodeName)
                                        Dim newdate As DataRow = NodeInflows2.NewRow
                                        newdate.Item(0) = dateIn
                                        newdate.Item(1) = newVal
                                        NodeInflows2.Rows.Add(newdate)
                                    Next
                                End If
                            Next
                        End If

                        If Me.active_Drain Then

                            Dim i As Integer

                            ' Drain groups are the fixed buffer IDs 1 through 20; IDs with no
                            ' wells are skipped.
                            For i = 1 To 20
                                Dim ws() As DataRow = wellsTable.Select("m_BufferID = " & i)
                                Dim drainArea() As DataRow = drainsConstTable.Select("RetHydroID = " & i)
                                Dim drainAreaCum As Single = 0

                                If drainArea.Length > 0 Then
                                    ' Only the first matching row is used, and its two
                                    ' irrigated-area columns are summed; with no matching row the
                                    ' area stays 0, so the computed inflow is 0.
                                    drainAreaCum = drainArea(0).Item("IrrgArea_0") + drainArea(0).Item("IrrgArea_1")
                                End If

                                ' drainFactor is computed for every group, but none of the
                                ' formulas below use it.
                                Dim drainFactor As Single = GetDrainageFactor(i)


                                If ws.Length > 0 Then  'Assign actual irrigation pumping to the wells in that
                                    Dim month As Integer
                                    Dim newVal As Integer  'Use maximum irrigation for all wells in group (model uses "struct.angwinpump")

                                    month = dateIn.Month

                                    ' Select Case True picks the first case whose scenario name
                                    ' equals the combo box text exactly; any other name falls to
                                    ' Case Else and writes zero inflow.
                                    Select Case True
                                        'drain 50 galPerDay
                                        Case Me.ComboBoxActScenario.Text = "drain50"
                                            ' A quartic in the month number, negated, scaled by
                                            ' the group's irrigated area and split across its
                                            ' wells. For month 1 the polynomial is -0.0025 +
                                            ' 0.0719 - 0.5822 + 0.9716 - 3.0081 = -2.5493, so with
                                            ' an area of 100 and 2 wells the result is 254.93 / 2
                                            ' = 127.465, stored as 127.
                                            newVal = Math.Round((-1 * (-0.0025 * month ^ 4 + 0.0719 * month ^ 3 - 0.5822 * month ^ 2 + 0.9716 * month - 3.0081) * drainAreaCum) / (ws.Length))

                                            'drain 75 galPerDay
                                        Case Me.ComboBoxActScenario.Text = "drain75"
                                            newVal = Math.Round((-1 * (-0.0018 * month ^ 4 + 0.0542 * month ^ 3 - 0.4421 * month ^ 2 + 0.6867 * month - 2.26) * drainAreaCum) / (ws.Length))

                                        Case Me.ComboBoxActScenario.Text = "drain100"
                                            newVal = Math.Round((-1 * (-0.0015 * month ^ 4 + 0.0453 * month ^ 3 - 0.3715 * month ^ 2 + 0.5609 * month - 1.817) * drainAreaCum) / (ws.Length))

                                            'Drain 150 galPerDay
                                        Case Me.ComboBoxActScenario.Text = "Drain150"
                                            newVal = Math.Round((-1 * (-0.0014 * month ^ 4 + 0.0413 * month ^ 3 - 0.3571 * month ^ 2 + 0.6991 * month - 1.4271) * drainAreaCum) / (ws.Length))

                                            'Seas 50 galPerDay Drain 100
                                        Case Me.ComboBoxActScenario.Text = "Seep50Drain100"
                                            newVal = Math.Round((-1 * (-0.0011 * month ^ 4 + 0.0337 * month ^ 3 - 0.3104 * month ^ 2 + 0.8828 * month - 2.0733) * drainAreaCum) / (ws.Length))

                                            'Rech 80%, Seas 90%, AND Drain50
                                        Case Me.ComboBoxActScenario.Text = "Rech80Seep90Drain50"
                                            '90% withdrawal of seepage and Eff 50% ANN
                                            newVal = Math.Round((-1 * (0.0001492 * month ^ 6 - 0.005824 * month ^ 5 + 0.08774 * month ^ 4 - 0.6413 * month ^ 3 + 2.335 * month ^ 2 - 3.801 * month + 0.3152) * drainAreaCum) / (ws.Length))


                                            'Rech 80% AND Drain 50%
                                        Case Me.ComboBoxActScenario.Text = "Rech80Drain50"
                                            '775 acres, 3429 demand reduction by drain50
                                            newVal = Math.Round((-1 * (0.0034 * month ^ 3 - 0.0237 * month ^ 2 - 0.2543 * month - 1.834) * drainAreaCum) / (ws.Length))

                                            'Rech 30% and Drain100% 
                                        Case Me.ComboBoxActScenario.Text = "Rech30Drain100"
                                            ' Same shape as the drain-only scenarios, with
                                            ' coefficients specific to this combined recharge and
                                            ' drain case.
                                            newVal = Math.Round((-1 * (-0.0011 * month ^ 4 + 0.0335 * month ^ 3 - 0.2865 * month ^ 2 + 0.4814 * month - 1.6406) * drainAreaCum) / (ws.Length))

                                            'rech30 Seep50 Drain100
                                        Case Me.ComboBoxActScenario.Text = "rech30Seep50Drain100"
                                            ' Sixth-degree fit in the month number; only the
                                            ' coefficients differ from the other combined seepage
                                            ' scenarios.
                                            newVal = Math.Round((-1 * (0.00009173 * month ^ 6 - 0.003506 * month ^ 5 + 0.05106 * month ^ 4 - 0.351 * month ^ 3 + 1.145 * month ^ 2 - 1.624 * month - 0.5423) * drainAreaCum) / (ws.Length))
                                            'Rech50 Drain50 
                                        Case Me.ComboBoxActScenario.Text = "rech50Drain50"
                                            newVal = Math.Round((-1 * (-0.0012 * month ^ 4 + 0.036 * month ^ 3 - 0.2996 * month ^ 2 + 0.4564 * month - 2.447) * drainAreaCum) / (ws.Length))

                                            'Seep90 Drain50
                                        Case Me.ComboBoxActScenario.Text = "Seep90Drain50"

                                            newVal = Math.Round((-1 * (0.0001651 * month ^ 6 - 0.006459 * month ^ 5 + 0.09616 * month ^ 4 - 0.6747 * month ^ 3 + 2.251 * month ^ 2 - 3.304 * month - 0.4567) * drainAreaCum) / (ws.Length))

                                        Case Me.ComboBoxActScenario.Text = "rech50Seep90Drain50"
                                            newVal = Math.Round((-1 * (0.000156 * month ^ 6 - 0.006055 * month ^ 5 + 0.09029 * month ^ 4 - 0.6479 * month ^ 3 + 2.289 * month ^ 2 - 3.606 * month + 0.02306) * drainAreaCum) / (ws.Length))

                                        Case Else
                                            newVal = 0

                                    End Select

                                    ' Each well in the group gets the same per-well value, written
                                    ' into the same inflow tables the pumping branch uses.
                                    Dim r As DataRow
                                    For Each r In ws
                                        Dim NodeName As String
                                        NodeName = (r.Item("ToNode"))
                                        ' This registration uses the same Collection keys as the
                                        ' pumping branch, so a well node can be registered by only
                                        ' one of the two branches.
                                        If t = 0 Then
                                            Dim nd As Modsim.ModsimModel.Node
                                            nd = mi.FindNode(NodeName)
                                            Dim NodeInflows As DataTable
                                            NodeInflows = nd.m.adaInflowsM.GetTable()
                                            NodeInflows.Rows.Clear()
                                            newDemandTables.Add(NodeInflows, NodeName)
                                            If WQActive Then
                                                nd.Tag.InflowConcentration = New Modsim.ModsimModel.TimeSeries(True)
                                                nd.Tag.InflowConcentration.VariesByYear = True
                                                nd.Tag.InflowConcentration.settable(QualTable.Copy)
                                            End If
                                        End If
                                        Dim NodeInflows2 As DataTable
                                        NodeInflows2 = newDemandTables.Item(NodeName)
                                        Dim newdate As DataRow = NodeInflows2.NewRow
                                        newdate.Item(0) = dateIn
                                        newdate.Item(1) = newVal
                                        NodeInflows2.Rows.Add(newdate)
                                    Next
                                End If
                            Next
                        End If

                        Me.ProgressBarScenarios.PerformStep()
                    Next
                    ' Uses demandsTable from the last time step to list demand nodes, so the same
                    ' MOD_Name set is expected at every step; each node gets a copy of its
                    ' accumulated table.
                    If Me.active_Seep Or Me.active_Rech Then
                        Dim m As Integer
                        For m = 0 To demandsTable.Rows.Count - 1
                            Dim ds As Modsim.ModsimModel.Node
                            ds = mi.FindNode(demandsTable.Rows(m).Item("MOD_Name"))
                            ds.m.adaDemandsM.SetTable(newDemandTables.Item(ds.name).copy)
                        Next
                    End If
                    ' VB gives And priority over Or, so this reads as (pumping active and
                    ' irrigation box unchecked) or drains active.
                    If Me.active_Pump And Not Me.CheckBoxIrrigPumping.Checked Or Me.active_Drain Then
                        Dim m As Integer
                        For m = 0 To wellsTable.Rows.Count - 1
                            Dim nd As Modsim.ModsimModel.Node
                            nd = mi.FindNode(wellsTable.Rows(m).Item("ToNode"))
                            ' Every well node in wellsTable is updated, so each must have been
                            ' registered in the Collection during step 0.
                            nd.m.adaInflowsM.VariesByYear = True
                            nd.m.adaInflowsM.SetTable(newDemandTables.Item(nd.name).copy)
                        Next
                    End If
                End If
            End If
        End If

    End Sub

    ''' <summary>
    ''' Parses a comma-separated file whose first line names the columns. Every column is typed
    ''' Single unless asText is True, in which case values are kept as strings.
    ''' </summary>
    Private Function ReadANN_CONST(ByVal fileName As String, Optional ByVal asText As Boolean = False) As DataTable
        Dim dt As New DataTable
        If System.IO.File.Exists(fileName) Then
            Using sr As New System.IO.StreamReader(fileName)
                Dim words As String()

                Dim s As String = sr.ReadLine
                ' A plain split on commas, so quoted fields or embedded commas are not handled.
                For Each columnName As String In s.Split(",")
                    Dim n As New DataColumn
                    n.ColumnName = columnName
                    If asText Then
                        n.DataType = GetType(String)
                    Else
                        n.DataType = GetType(Single)
                    End If
                    dt.Columns.Add(n)
                Next
                s = sr.ReadLine
                Do Until IsNothing(s)
                    Dim row As DataRow = dt.NewRow
                    words = s.Split(",")
                    ' Each data line must have at least as many fields as the header, or indexing
                    ' words throws.
                    For i As Integer = 0 To dt.Columns.Count - 1
                        If asText = False Then
                            ' In numeric mode an empty field is stored as 0 rather than DBNull.
                            If words(i) = "" Then
                                row(i) = 0
                            Else
                                ' CSng parses using the current culture's number format.
                                row(i) = CSng(words(i))
                            End If
                        Else
                            row(i) = words(i)
                        End If

                    Next
                    dt.Rows.Add(row)
                    s = sr.ReadLine
                Loop
            End Using
            Return dt
        Else
            ' A missing file aborts the caller with the file name in the message rather than
            ' returning an empty table.
            Throw New Exception("File: " & fileName & " Not found.  Aborting execution.")
        End If
    End Function

    Public Sub InitializeRiverLinksTable()
        ' Rebuilds riverLinksTable from the database named by dBName, replacing any earlier table.
        Me.riverLinksTable = AssignANNReturnIDToLinks(Me.dBName)
    End Sub
End Class
