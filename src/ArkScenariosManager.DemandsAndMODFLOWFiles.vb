' Prepares demand, seepage and pumping values in the working database for scenario runs, and keeps
' the active scenario's MODFLOW file paths in step with the form. SetBufferPumping builds the
' BufferPumped table, which GetPumpingWellsSummaryTable later reads. One of the reduction methods
' writes MOD_DiverRed, and SetAdjustedDemand subtracts it from MOD_BaseOutput to get MOD_Output.
' SetModeledDemand can overwrite MOD_Output with flows from a solved network, and both
' seepage-coefficient methods divide by whatever MOD_Output holds at that point. The shared state
' is the Modsim_Demands table reached through m_dbUtils and the m_ActScenario row.
Imports ESRI.ArcGIS.Geodatabase


Imports Melvorix.Modsim.ModsimModel
Imports Melvorix.Modsim.NetworkUtils

Imports ADODB
Partial Public Class ArkScenariosManager
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Per-demand table with MOD_Name and m_TotSeepage columns; SetAdjustedSeepageCoeff_ANN does
    ''' nothing while this is Nothing.
    ''' </summary>
    Private m_DemTblWSeep As DataTable

    ''' <summary>
    ''' When checked, both reduction methods add MOD_AddPumping to MOD_DiverRed.
    ''' </summary>
    Public WithEvents CheckBoxIrrigPumping As System.Windows.Forms.CheckBox
    ''' <summary>
    ''' These text boxes are mirrored into m_ActScenario by their TextChanged handlers, so typing a
    ''' path and browsing for one have the same effect.
    ''' </summary>
    Public WithEvents MODFLOWRiverFileName As System.Windows.Forms.TextBox
    Public WithEvents MODFLOWFileNameLabel As System.Windows.Forms.TextBox
    Public WithEvents MODFLOWConcentrationFile As System.Windows.Forms.TextBox
    Friend WithEvents OpenFileDialog1 As System.Windows.Forms.OpenFileDialog
    ''' <summary>
    ''' Gates the recharge term in SetDemandReduction_WANN; unchecked, that term is left out.
    ''' </summary>
    Public WithEvents RadioButtonRech_Anal As System.Windows.Forms.RadioButton

    ''' <summary>
    ''' Totals pumping per BufferID over [startDate, endDate), prorating each calendar month's
    ''' AF_PUMP by the fraction of its days that fall in the range. Any earlier BufferPumped table
    ''' is dropped first so that SELECT INTO can recreate it.
    ''' </summary>
    Private Sub SetBufferPumping(ByVal startDate As DateTime, ByVal endDate As DateTime, ByVal m_timeSeriesDBName As String)
        Dim sqlQuery As String
        Dim m_MonthDays As Integer
        Dim NumDaysStartMonth
        Dim NumDaysEndMonth As Integer
        Dim m_EndMonthDays As Integer

        ' Used only in the same-month branch, where it is the whole span in days and may be
        ' fractional.
        NumDaysStartMonth = endDate.Subtract(startDate).TotalDays
        m_MonthDays = DateTime.DaysInMonth(startDate.Year, startDate.Month)

        m_dbUtils.DeleteExistingTables("BufferPumped")

        ' Same month: 1 Mar to 16 Mar gives 15 days, so each buffer's March total is scaled by
        ' 15/31.
        If startDate.Month = endDate.Month Then
            sqlQuery = "SELECT Sum(AllPumped.AF_PUMP )*" & NumDaysStartMonth & "/" & m_MonthDays & " AS Pump_Total, PumpingWells.BufferID AS BufferID, count(AllPumped.AF_PUMP) AS Pump_No INTO BufferPumped "
            sqlQuery = sqlQuery & " FROM [(SELECT * FROM " & m_pumpTableName & " IN  '" & m_PumpingWellsDBName & "') ]. AS PumpingWells "
            sqlQuery = sqlQuery & " INNER JOIN [(SELECT * FROM AllPumped  IN '" & m_timeSeriesDBName & "')]. AS AllPumped ON PumpingWells.IDENT=AllPumped.IDENT"
            sqlQuery = sqlQuery & " WHERE(((AllPumped.MonthOf) = #" & startDate.Month & "/1/" & startDate.Year & "#))"
            sqlQuery = sqlQuery & " GROUP BY PumpingWells.BufferID;"
        Else
            ' Two months: 20 Jan to 10 Feb gives 31-20+1 = 12 January days (12/31) and 10-1 = 9
            ' February days (9/28 in a non-leap year); the end day itself is excluded.
            NumDaysStartMonth = m_MonthDays - startDate.Day + 1
            NumDaysEndMonth = endDate.Day - 1
            m_EndMonthDays = DateTime.DaysInMonth(endDate.Year, endDate.Month)
            sqlQuery = "SELECT SumPumped!SumOfAF_PUMP*" & NumDaysStartMonth & "/" & m_MonthDays
            sqlQuery = sqlQuery & " + SumPumped_2!SumOfAF_PUMP*" & NumDaysEndMonth & "/" & m_EndMonthDays & " AS Pump_Total, SumPumped_2.BufferID, SumPumped_2.Pump_No INTO BufferPumped"
            sqlQuery = sqlQuery & "  FROM ( SELECT Sum(AllPumped.AF_PUMP ) AS SumOfAF_PUMP, PumpingWells.BufferID"
            sqlQuery = sqlQuery & "  FROM [(SELECT * FROM " & m_pumpTableName & " IN  '" & m_PumpingWellsDBName & "') ]. AS PumpingWells"
            sqlQuery = sqlQuery & "  INNER JOIN [(SELECT * FROM AllPumped  IN '" & m_timeSeriesDBName & "')]. AS AllPumped ON PumpingWells.IDENT=AllPumped.IDENT"
            sqlQuery = sqlQuery & "  WHERE(((AllPumped.MonthOf) = #" & startDate.Month & "/1/" & startDate.Year & "#))"
            sqlQuery = sqlQuery & "  GROUP BY PumpingWells.BufferID"
            sqlQuery = sqlQuery & "  ) AS SumPumped INNER JOIN ( SELECT Sum(AllPumped.AF_PUMP ) AS SumOfAF_PUMP, PumpingWells.BufferID, count(AllPumped.AF_PUMP) AS Pump_No"
            sqlQuery = sqlQuery & "  FROM [(SELECT * FROM " & m_pumpTableName & " IN  '" & m_PumpingWellsDBName & "' )]. AS PumpingWells"
            sqlQuery = sqlQuery & "  INNER JOIN [(SELECT * FROM AllPumped  IN '" & m_timeSeriesDBName & "')]. AS AllPumped ON PumpingWells.IDENT=AllPumped.IDENT"
            sqlQuery = sqlQuery & "  WHERE(((AllPumped.MonthOf) = #" & endDate.Month & "/1/" & endDate.Year & "#))"
            sqlQuery = sqlQuery & "  GROUP BY PumpingWells.BufferID"
            ' An inner join on BufferID keeps only buffers that have pumping rows in both months,
            ' and Pump_No comes from the end month's count.
            sqlQuery = sqlQuery & "  ) AS SumPumped_2 ON SumPumped.BufferID = SumPumped_2.BufferID;"
        End If
        m_dbUtils.ExecuteQuery(sqlQuery, False)
    End Sub

    ''' <summary>
    ''' Diversion reduction = base output times (seepage share times seepage reduction plus
    ''' DepercFrac times recharge reduction times the non-seeping share), plus optional pumping.
    ''' Example: BaseOutput 100, SeepCoeff 0.2, SeepRed 0.5, DepercFrac 0.3, RechRed 0.4 gives
    ''' 100*(0.1+0.3*0.4*0.8) = 19.6.
    ''' </summary>
    Private Sub SetDemandReduction()
        Dim sqlQuery As String
        sqlQuery = "UPDATE Modsim_Demands SET Modsim_Demands.MOD_DiverRed = "
        sqlQuery += " [Modsim_Demands]![MOD_BaseOutput]*([Modsim_Demands]![MOD_SeepCoeff]*[Modsim_Demands]![MOD_SeepRed]+" & m_ActScenario.Item("DepercFrac") & "* [Modsim_Demands]![MOD_RechRed]*(1-[Modsim_Demands]![MOD_SeepCoeff])) "
        If CheckBoxIrrigPumping.Checked = True Then
            sqlQuery += " +[Modsim_Demands]![MOD_AddPumping]"
        End If
        sqlQuery += ";"
        m_dbUtils.ExecuteQuery(sqlQuery, False)
    End Sub

    ''' <summary>
    ''' Variant with no seepage term: the recharge part applies to the base output less base
    ''' seepage, for example (100-20)*0.3*0.4 = 9.6.
    ''' </summary>
    Private Sub SetDemandReduction_WANN()
        Dim sqlQuery As String
        sqlQuery = "UPDATE Modsim_Demands SET Modsim_Demands.MOD_DiverRed = "
        ' anyTerm records whether any term was written. If only pumping is checked, the leading
        ' "+" acts as a unary plus. If nothing is checked, " 0 " keeps the SET clause valid.
        Dim anyTerm As Boolean = False

        If RadioButtonRech_Anal.Checked = True Then
            sqlQuery += " ([Modsim_Demands]![MOD_BaseOutput]-[Modsim_Demands]![MOD_BaseSeepOutput])*(" & m_ActScenario.Item("DepercFrac") & ")*[Modsim_Demands]![MOD_RechRed]  "
            anyTerm = True
        End If
        If CheckBoxIrrigPumping.Checked = True Then
            sqlQuery += " + [Modsim_Demands]![MOD_AddPumping]"
            anyTerm = True
        End If
        If Not anyTerm Then
            sqlQuery += " 0 "
        End If
        sqlQuery += ";"
        m_dbUtils.ExecuteQuery(sqlQuery, False)
    End Sub

    ''' <summary>
    ''' Reads the MOD_DiverRed written by a reduction method, so it gives stale results if none has
    ''' run. Example: 100 - 19.6 = 80.4.
    ''' </summary>
    Private Sub SetAdjustedDemand()
        Dim sqlQuery As String
        sqlQuery = "UPDATE Modsim_Demands SET Modsim_Demands.MOD_Output = [Modsim_Demands]![MOD_BaseOutput]-[Modsim_Demands]![MOD_DiverRed];"
        m_dbUtils.ExecuteQuery(sqlQuery, False)
    End Sub


    ''' <summary>
    ''' Replaces MOD_Output for each demand in m_originalDemandsTable with the solved model's flow.
    ''' The WHERE clause matches on the node's name rather than the row's name.
    ''' </summary>
    Private Sub SetModeledDemand(ByVal mi As Model)
        Dim cdmRow As DataRow
        Dim cdmOutputFlow As Integer
        Dim sqlQuery As String
        Dim nd As Node
        For Each cdmRow In m_originalDemandsTable.Rows
            'Find the node correspoding to the demand and sum the flow (e.g the link flow from the demand link and
            'the groundwater link flow)
            nd = mi.FindNode(cdmRow.Item("MOD_Name").ToString)
            ' The flow is stored in an Integer, so the value written to the table is
            ' whole-numbered.
            cdmOutputFlow = nd.mnInfo.demLink.mlInfo.flow
            If Not (nd.mnInfo.gwoutLink Is Nothing) Then
                cdmOutputFlow += nd.mnInfo.gwoutLink.mlInfo.flow
            End If
            sqlQuery = "UPDATE Modsim_Demands SET Modsim_Demands.MOD_Output = " & cdmOutputFlow
            ' Single quotes are doubled so that names containing an apostrophe still form a valid
            ' SQL string literal.
            sqlQuery += " WHERE (((Modsim_Demands.MOD_Name)= '" & Replace(nd.name, "'", "''") & "' ));"
            m_dbUtils.ExecuteQuery(sqlQuery, False)
        Next
    End Sub

    Private Sub SetAdjustedSeepageCoeff()
        'The reference method updates the adjusted seepage ignoring what was already modeled (use global parameters).
        'Our finesse update the previous value from itterating the reference method with the modeled output from the previous run.
        Dim sqlQuery As String
        If Not (active_RechSeepPump) Then
            sqlQuery = "UPDATE Modsim_Demands SET Modsim_Demands.MOD_AdjSeep = [Modsim_Demands]![MOD_SeepCoeff];"
        Else
            ' Example: BaseOutput 100, SeepCoeff 0.2, SeepRed 0.5, MOD_Output 80 gives
            ' 100*0.2*0.5/80 = 0.125; a zero or negative output yields 0 instead of a division.
            sqlQuery = "UPDATE Modsim_Demands SET Modsim_Demands.MOD_AdjSeep = IIF([Modsim_Demands].[MOD_Output]>0,[Modsim_Demands]![MOD_BaseOutput]*[Modsim_Demands]![MOD_SeepCoeff]*(1-[Modsim_Demands]![MOD_SeepRed])/[Modsim_Demands].[MOD_Output],0);"
        End If
        m_dbUtils.ExecuteQuery(sqlQuery, False)
    End Sub

    ''' <summary>
    ''' Sets MOD_AdjSeep to total seepage divided by current output, one UPDATE per row of
    ''' m_DemTblWSeep; demands absent from that table keep their previous MOD_AdjSeep.
    ''' </summary>
    Private Sub SetAdjustedSeepageCoeff_ANN()
        If Not (m_DemTblWSeep Is Nothing) Then
            Dim sqlQuery As String
            For n As Integer = 0 To m_DemTblWSeep.Rows.Count - 1
                sqlQuery = "UPDATE Modsim_Demands SET Modsim_Demands.MOD_AdjSeep = IIF([Modsim_Demands]![MOD_Output]>0," & m_DemTblWSeep.Rows(n).Item("m_TotSeepage") & " / [Modsim_Demands]![MOD_Output],0)"
                sqlQuery += " WHERE (((Modsim_Demands.MOD_Name)= '" & Replace(m_DemTblWSeep.Rows(n).Item("MOD_Name").ToString, "'", "''") & "' ));"
                m_dbUtils.ExecuteQuery(sqlQuery, False)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Returns the TSIndex of the earliest time step dated at or after m_CurrentDate. The date is
    ''' formatted with the invariant culture because DataTable expressions expect #MM/dd/yyyy#
    ''' literals.
    ''' </summary>
    Private Function FindClosestTimeStep(ByVal m_CurrentDate As DateTime) As Integer
        Dim rowtime As DataRow()
        Dim m_TS As Integer
        rowtime = m_BaseTSTable.Select("TSDate >=#" & m_CurrentDate.ToString("MM/dd/yyyy HH:mm:ss", Globalization.CultureInfo.InvariantCulture) & "#", "TSDate ASC")
        'trap for error
        If rowtime.Length > 0 Then
            m_TS = rowtime(0)("TSIndex")
        Else
            ' Past the last time step, the last row's index is used and a message event is raised
            ' instead of failing.
            m_TS = m_BaseTSTable.Rows(m_BaseTSTable.Rows.Count - 1)("TSIndex")
            RaiseEvent message("Error Finding closest model time step(" + m_CurrentDate.ToShortDateString + "). Using " & m_TS)
        End If
        Return m_TS
    End Function
    ''' <summary>
    ''' Copies each river link's flow at time step m_TS (for example, one from FindClosestTimeStep)
    ''' from the external output database, matching LinkName to LName and then LNumber, and returns
    ''' the refreshed table.
    ''' </summary>
    Private Function UpdateRiverLinksTableFlows(ByVal BaseNetOUTPUTName As String, ByVal m_TS As Integer) As DataTable
        Dim query As String
        query = "UPDATE (RiverLinksBufferID LEFT JOIN ("
        query += " SELECT * FROM LinksInfo IN '" & BaseNetOUTPUTName & "'"
        query += " ) AS m_LinksInfo ON RiverLinksBufferID.LinkName = m_LinksInfo.LName) LEFT JOIN [ ("
        query += " SELECT * FROM LinksOutput IN '" & BaseNetOUTPUTName & "'"
        query += " )]. AS m_LinksOutput ON m_LinksInfo.LNumber = m_LinksOutput.LNumber SET RiverLinksBufferID.Flow =  [m_LinksOutput]![Flow]"
        ' The TSIndex filter also drops links with no output row, so their Flow keeps its earlier
        ' value rather than becoming Null.
        query += " WHERE (((m_LinksOutput.TSIndex)=" & m_TS & "));"
        m_dbUtils.ExecuteQuery(query, False)

        Return m_dbUtils.GetTableFromDB("SELECT * FROM RiverLinksBufferID", "riverLinksTable", False)
    End Function
    Public Function GetDataModelDemandsTable() As DataTable
        ' A copy is returned, so callers can change it without affecting the table held by
        ' m_dbUtils.
        Return m_dbUtils.GetTableFromDB("SELECT * FROM Modsim_Demands", "Modsim_Deamnds", False).Copy
    End Function
    ''' <summary>
    ''' Reads BufferPumped, so SetBufferPumping must have run first.
    ''' </summary>
    Public Function GetPumpingWellsSummaryTable(Optional ByVal grouped As Boolean = False) As DataTable
        Dim sqlQuery As String
        If grouped Then
            ' Grouping uses the numeric value of the first two characters of BufferID: "12A"
            ' becomes 12, and "3B" becomes 3 because Val stops at the first non-digit.
            sqlQuery = "SELECT Sum(BufferPumped.Pump_Total) AS SumOfPump_Total, Val(Left([BufferPumped]![BufferID],2)) AS m_BufferID"
            sqlQuery += " FROM(BufferPumped)"
            sqlQuery += " WHERE(((BufferPumped.BufferID) Is Not Null))"
            sqlQuery += " GROUP BY Val(Left([BufferPumped]![BufferID],2));"
            Return m_dbUtils.GetTableFromDB(sqlQuery, "PumpingWellsSumm", False).Copy
        Else
            Return m_dbUtils.GetTableFromDB("SELECT * FROM BufferPumped", "PumpingWellsSumm", False).Copy
        End If
    End Function

    ''' <summary>
    ''' Skipped when no scenario is active, so text typed then is not stored.
    ''' </summary>
    Private Sub MODFLOWFileNameLabel_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MODFLOWFileNameLabel.TextChanged
        If Not (m_ActScenario Is Nothing) Then
            m_ActScenario.Item("MODFLOWSolution") = Me.MODFLOWFileNameLabel.Text
        End If
    End Sub

    Private Sub MODFLOWRiverFileName_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MODFLOWRiverFileName.TextChanged
        If Not (m_ActScenario Is Nothing) Then
            m_ActScenario.Item("MODFLOWRiverFile") = Me.MODFLOWRiverFileName.Text
        End If
    End Sub

    Private Sub MODFLOWConcentrationFile_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles MODFLOWConcentrationFile.TextChanged
        If Not (m_ActScenario Is Nothing) Then
            m_ActScenario.Item("MODFLOWQualityOuput") = Me.MODFLOWConcentrationFile.Text
        End If
    End Sub

    Private Sub ButtonBrowseMODFLOWSolution_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonBrowseMODFLOWSolution.Click
        MODFLOWFileNameLabel.Text = Me.OpenMODFLOWFile("*40.ccf")
    End Sub
    ''' <summary>
    ''' Returns Nothing on cancel; assigning that to a TextBox's Text clears the box, and the
    ''' TextChanged handler then writes an empty path to the scenario.
    ''' </summary>
    Private Function OpenMODFLOWFile(ByVal ext As String) As String
        OpenFileDialog1.Filter = "MODFLOW File (*." & ext & ")|" & ext
        Dim result As DialogResult = OpenFileDialog1.ShowDialog()
        If result = Windows.Forms.DialogResult.OK Then
            Return OpenFileDialog1.FileName
        Else
            Return Nothing
        End If
    End Function

    Private Sub ButtonMODFLOWRiver_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonMODFLOWRiver.Click
        Me.MODFLOWRiverFileName.Text = Me.OpenMODFLOWFile("*.riv")
    End Sub

    Private Sub ButtonMODFLOWConc_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonMODFLOWConc.Click
        Me.MODFLOWConcentrationFile.Text = Me.OpenMODFLOWFile("*.con")
    End Sub

    ''' <summary>
    ''' These getters read the values the TextChanged handlers store and require m_ActScenario to be
    ''' set.
    ''' </summary>
    Public Function GetMODFLOWSolutionFile() As String
        Return Me.m_ActScenario.Item("MODFLOWSolution").ToString
    End Function
    Public Function GetMODFLOWQualityFile() As String
        Return Me.m_ActScenario.Item("MODFLOWQualityOuput").ToString
    End Function
    Public Function GetMODFLOWRiverFile() As String
        Return Me.m_ActScenario.Item("MODFLOWRiverFile").ToString
    End Function



End Class
