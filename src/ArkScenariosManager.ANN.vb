' Part of the ArkScenariosManager user control that handles the ANN-related scenario settings and
' the data built from them. The text boxes and radio buttons write their values into the active
' scenario row, m_ActScenario, whenever they change, and do nothing when no scenario is active.
' AssignANNReturnIDToLinks copies return flags from the stream and canal tables onto the network
' links, then rebuilds RiverLinksBufferID, which pairs the grid IDs of each flagged link's
' from-node and to-node. GetCurrentCanalSeepageTbl reads the demands table and adds a total
' seepage column, computed either analytically or from an ANN object. The dataset button runs two
' ANNSimulDataset builds and forwards their events to the progress bar and to this control's
' message event.
Option Explicit On 

Imports System.Windows.Forms
Imports System.Data
Imports ADODB
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports Melvorix.Modsim.ModsimModel

Partial Public Class ArkScenariosManager
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Rows are read and edited in place by AssignALLCalibNets, which overwrites CalibNetName on
    ''' every row.
    ''' </summary>
    Public scenariosTable As DataTable
    ''' <summary>
    ''' Passed as the database argument to both ANNSimulDataset builds started by
    ''' ButtonANNSimulDataset_Click.
    ''' </summary>
    Dim ANN_IO_Database As String

    Friend WithEvents ProgressBarScenarios As System.Windows.Forms.ProgressBar
    Friend WithEvents TextBoxGWR_ANNBaseName As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxGWR_ANNFilesPath As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxRTran_ANNFilesPath As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxRTrans_ANNBaseName As System.Windows.Forms.TextBox
    Public WithEvents TextBoxRech_ExpPrefix As System.Windows.Forms.TextBox
    Public WithEvents TextBoxRech_ANNPath As System.Windows.Forms.TextBox
    Public WithEvents TextBoxChnLoss_Basename As System.Windows.Forms.TextBox
    Public WithEvents TextBoxChnLoss_ANNPath As System.Windows.Forms.TextBox
    Public WithEvents RadioButtonSeep_Anal As System.Windows.Forms.RadioButton
    Friend WithEvents TextBoxGWR_ANNBaseNameTRIB As System.Windows.Forms.TextBox

    ''' <summary>
    ''' AssignANNReturnIDToLinks: Matches the FromGridID where the River gages sit to the River Links upstream. It also prints these to table RiverLinksBufferID
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function AssignANNReturnIDToLinks(ByVal m_DataModel As String) As DataTable
        ' Runs its queries in a fixed order: clear the link flags, copy them from streams and then
        ' canals, and rebuild RiverLinksBufferID from the flagged links.
        Dim myDBUtils As New MyDBUtils(m_DataModel, False)

        Dim query As String = ""
        '-- Clear the existing ANNReturn & ARK_ReturnType values
        query = "UPDATE Modsim_Streams INNER JOIN MODSIM_SYNC_Network_LINK ON Modsim_Streams.MOD_Name = MODSIM_SYNC_Network_LINK.Name " &
                "SET MODSIM_SYNC_Network_LINK.ANNReturn = null, MODSIM_SYNC_Network_LINK.ARK_ReturnType = null;"
        ' Links that match a stream by name are reset to null first, so a stream whose flags are
        ' now empty does not leave old values on its link.
        myDBUtils.ExecuteQuery(query, False)

        '-- Update the ANNReturn & ARK_ReturnType Fields of the Links with data from streams.
        query = "UPDATE Modsim_Streams INNER JOIN MODSIM_SYNC_Network_LINK " & _
                " ON Modsim_Streams.MOD_Name = MODSIM_SYNC_Network_LINK.Name " & _
                " SET MODSIM_SYNC_Network_LINK.ANNReturn = [Modsim_Streams].[ANNReturn]" & _
                " , MODSIM_SYNC_Network_LINK.ARK_ReturnType = [Modsim_Streams].[ARK_ReturnType];"
        ' Links are matched by equality of the link Name and the stream MOD_Name; unmatched links
        ' keep whatever the previous step left.
        myDBUtils.ExecuteQuery(query, False)

        query = "UPDATE Modsim_canals INNER JOIN MODSIM_SYNC_Network_LINK " & _
                " ON Modsim_canals.MOD_Name = MODSIM_SYNC_Network_LINK.Name " & _
                " SET MODSIM_SYNC_Network_LINK.ANNReturn = [Modsim_canals].[ANNReturn]"
        ' Canals set only ANNReturn, so a link matched by a canal keeps its existing
        ' ARK_ReturnType.
        myDBUtils.ExecuteQuery(query, False)

        ' The target table is dropped first because SELECT ... INTO creates the table and cannot
        ' write into one that already exists.
        myDBUtils.DeleteExistingTables("RiverLinksBufferID")
        ' Every row starts with Flow 0.0; the other columns come from the two subqueries joined
        ' below.
        query = " SELECT RiverLinksFrom.LinkName, RiverLinksFrom.FromGridID, RiverLinksTo.ToGridID, RiverLinksFrom.FromNodeType, 0.0 AS Flow INTO RiverLinksBufferID"
        query = query & " FROM ("
        ' The grid ID is the numeric value of the first two characters of the from-node BufferID:
        ' "07..." gives 7 through Val, a non-numeric start gives 0, and a null BufferID gives 0
        ' through the IIf.
        query = query & " SELECT MODSIM_SYNC_Network_LINK.Name AS LinkName, IIf(MODSIM_SYNC_Network_NODE!BufferID Is Not Null,Val(Left(MODSIM_SYNC_Network_NODE!BufferID,2)),0) AS FromGridID"
        query = query & " , MODSIM_SYNC_Network_NODE.NodeType AS FromNodeType"
        query = query & " FROM MODSIM_SYNC_Network_LINK INNER JOIN MODSIM_SYNC_Network_NODE ON MODSIM_SYNC_Network_LINK.FromNode = MODSIM_SYNC_Network_NODE.NodeName"
        ' ANNReturn is compared with the text 'True', so only links flagged by the update steps
        ' above take part.
        query = query & " WHERE(((MODSIM_SYNC_Network_LINK.ANNReturn) = 'True')"
        query = query & " )"
        query = query & " ORDER BY MODSIM_SYNC_Network_LINK.Name"
        query = query & " ) AS  RiverLinksFrom INNER JOIN ("
        ' Built the same way as FromGridID, but joined through the link's ToNode instead of its
        ' FromNode.
        query = query & " SELECT MODSIM_SYNC_Network_LINK.Name AS LinkName, IIf(MODSIM_SYNC_Network_NODE!BufferID Is Not Null,Val(Left(MODSIM_SYNC_Network_NODE!BufferID,2)),0) AS ToGridID"
        query = query & " FROM MODSIM_SYNC_Network_NODE INNER JOIN MODSIM_SYNC_Network_LINK ON MODSIM_SYNC_Network_NODE.NodeName = MODSIM_SYNC_Network_LINK.ToNode"
        query = query & " WHERE(((MODSIM_SYNC_Network_LINK.ANNReturn) = 'True')"
        query = query & " )"
        query = query & " ORDER BY MODSIM_SYNC_Network_LINK.Name"
        ' The inner join on LinkName drops any flagged link whose from-node or to-node has no
        ' match in the node table.
        query = query & " ) AS RiverLinksTo ON RiverLinksFrom.LinkName = RiverLinksTo.LinkName;"
        myDBUtils.ExecuteQuery(query, False)

        ' The caller gets the rows just written, read back from the database, not a table built in
        ' memory.
        Return myDBUtils.GetTableFromDB("SELECT * FROM RiverLinksBufferID", "riverLinksTable", False)

    End Function
    Public Enum AdjustType
        Full_Init
        Lite_CalibNet
        Normal_Iteration
        Normal_WithANN
    End Enum

    Public Enum NetTypes
        Calibration
        BaseNetwork
        PrevBaseNetwork
    End Enum

    ''' <summary>
    ''' Every handler below follows one rule: with no active scenario it ignores the change;
    ''' otherwise each edit writes the control's value straight into one column of the active row.
    ''' </summary>
    Private Sub TextBoxGWR_ANNFilesPath_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxGWR_ANNFilesPath.TextChanged
        If m_ActScenario Is Nothing Then Exit Sub
        m_ActScenario.Item("GWR_ANNFilesPath") = TextBoxGWR_ANNFilesPath.Text
    End Sub
    Private Sub TextBoxGWR_ANNBaseName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxGWR_ANNBaseName.TextChanged
        If m_ActScenario Is Nothing Then Exit Sub
        m_ActScenario.Item("GWR_ANNBaseName") = TextBoxGWR_ANNBaseName.Text
    End Sub

    ''' <summary>
    ''' The checkbox state is stored in the VertDrainage column as a Boolean.
    ''' </summary>
    Private Sub CheckBoxIrrigPumping_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxIrrigPumping.CheckedChanged
        If m_ActScenario Is Nothing Then Exit Sub
        m_ActScenario.Item("VertDrainage") = CheckBoxIrrigPumping.Checked
    End Sub
    Private Sub TextBoxRech_ANNPath_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxRech_ANNPath.TextChanged
        If m_ActScenario Is Nothing Then Exit Sub
        m_ActScenario.Item("Rech_ANNFilesPath") = TextBoxRech_ANNPath.Text
    End Sub

    ''' <summary>
    ''' The prefix box feeds the Rech_ANNBaseName column.
    ''' </summary>
    Private Sub TextBoxRech_ExpPrefix_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxRech_ExpPrefix.TextChanged
        If m_ActScenario Is Nothing Then Exit Sub
        m_ActScenario.Item("Rech_ANNBaseName") = TextBoxRech_ExpPrefix.Text
    End Sub

    Private Sub TextBoxRTran_ANNFilesPath_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxRTran_ANNFilesPath.TextChanged
        If m_ActScenario Is Nothing Then Exit Sub
        m_ActScenario.Item("RTrans_ANNFilesPath") = TextBoxRTran_ANNFilesPath.Text
    End Sub

    Private Sub TextBoxRTrans_ANNBaseName_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxRTrans_ANNBaseName.TextChanged
        If m_ActScenario Is Nothing Then Exit Sub
        m_ActScenario.Item("RTrans_ANNBaseName") = TextBoxRTrans_ANNBaseName.Text
    End Sub

    Private Sub TextBoxChnLoss_ANNPath_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxChnLoss_ANNPath.TextChanged
        If m_ActScenario Is Nothing Then Exit Sub
        m_ActScenario.Item("ChnLoss_ANNFilesPath") = TextBoxChnLoss_ANNPath.Text
    End Sub
    Private Sub TextBoxChnLoss_Basename_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxChnLoss_Basename.TextChanged
        If m_ActScenario Is Nothing Then Exit Sub
        m_ActScenario.Item("ChnLoss_ANNBaseName") = TextBoxChnLoss_Basename.Text
    End Sub

    ''' <summary>
    ''' Expects an active scenario; every row, the active one included, gets the active scenario's
    ''' name as its CalibNetName.
    ''' </summary>
    Public Sub AssignALLCalibNets()
        Dim rows As DataRow() = scenariosTable.Select
        For i As Integer = 0 To rows.Length - 1
            rows(i).Item("CalibNetName") = m_ActScenario("ScenarioName")
        Next
    End Sub


    ''' <summary>
    ''' Returns a copy of the demands table with an added m_TotSeepage column; throws when the ANN
    ''' option is chosen but m_ANNAquiferSeep is Nothing.
    ''' </summary>
    Public Function GetCurrentCanalSeepageTbl(ByVal mi As Model, ByVal m_ANNAquiferSeep As Object) As DataTable
        ' Get the current canal seepage table
        If RadioButtonSeep_ANN.Checked = False Then 'it is Analytical
            ' This branch runs only when the ANN seepage option is not checked, and it calls
            ' AdjustDataModelVariables_LITE before the demands table is read.
            Dim EndCurrentTS As Date = mi.TimeStepManager.Index2Date(mi.mInfo.CurrentModelTimeStepIndex, TypeIndexes.ModsimTimeStepIndex)
            Dim EndNextTS As Date = mi.TimeStepManager.Index2EndDate(mi.mInfo.CurrentModelTimeStepIndex, TypeIndexes.ModsimTimeStepIndex)
            '' Adjust The linked DataModel Variables if necessary
            AdjustDataModelVariables_LITE(mi)
        End If

        ' m_DemTblWSeep is replaced with a fresh demands table on each call, so adding the
        ' m_TotSeepage column below does not meet a column of the same name from an earlier call.
        m_DemTblWSeep = GetDataModelDemandsTable()

        '' Add Actual River Seepage to Demand Table
        Dim col As New DataColumn("m_TotSeepage", System.Type.GetType("System.Single"))
        m_DemTblWSeep.Columns.Add(col)

        ' In the analytical case the column is an expression that DataTable evaluates per row, for
        ' example MOD_Output 100 and MOD_AdjSeep 0.05 give 5.
        If RadioButtonSeep_Anal.Checked = True Then 'it is Analytical
            'Actual River Seepage
            m_DemTblWSeep.Columns("m_TotSeepage").Expression = "[MOD_Output]*[MOD_AdjSeep]"
        Else 'it is ANN based
            ' m_ANNAquiferSeep is typed Object, so GetCanalSeepage is resolved at run time and is
            ' called once per row with that row's MOD_Name.
            If Not m_ANNAquiferSeep Is Nothing Then
                For i As Integer = 0 To m_DemTblWSeep.Rows.Count - 1
                    m_DemTblWSeep.Rows(i)("m_TotSeepage") = m_ANNAquiferSeep.GetCanalSeepage(m_DemTblWSeep.Rows(i)("MOD_Name").ToString)
                Next
            Else
                Throw New Exception(" ANN not available for seepage - Use analytical approach. Execution Aborted.")
            End If
        End If ' analytical or ANN river losses
        ' A copy is returned, so a caller's changes do not reach the m_DemTblWSeep field.
        Return m_DemTblWSeep.Copy
    End Function

    ''' <summary>
    ''' Set Rech_ANNFilesPath to Rech_ANNFilesPath TextBox if Anal
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks></remarks>
    Private Sub RadioButtonRech_Anal_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RadioButtonRech_Anal.CheckedChanged
        ' Only a switch to analytical writes the recharge path; a switch away from it changes
        ' nothing in the scenario.
        If m_ActScenario Is Nothing Then Exit Sub
        If RadioButtonRech_Anal.Checked = True Then
            m_ActScenario.Item("Rech_ANNFilesPath") = TextBoxRech_ANNPath.Text
        Else

        End If
    End Sub

    ''' <summary>
    ''' The ANN option is enabled or disabled as asked; isON False selects analytical, and otherwise
    ''' ANN is selected even if it was just disabled, which raises the CheckedChanged handlers.
    ''' </summary>
    Public Sub ChangeANNRechEnabled(ByVal isEnabled As Boolean, Optional ByVal isON As Boolean = True)
        Me.RadioButtonRech_ANN.Enabled = isEnabled
        If isON = False Then
            RadioButtonRech_Anal.Checked = True
            Exit Sub
        End If

        RadioButtonRech_ANN.Checked = True
    End Sub
    ''' <summary>
    ''' Same pattern as ChangeANNRechEnabled, applied to the seepage radio buttons.
    ''' </summary>
    Public Sub ChangeANNSeepEnabled(ByVal isEnabled As Boolean, Optional ByVal isON As Boolean = True)
        Me.RadioButtonSeep_ANN.Enabled = isEnabled
        If isON = False Then
            RadioButtonSeep_Anal.Checked = True
            Exit Sub
        End If

        RadioButtonSeep_ANN.Checked = True
    End Sub

    Private Sub TextBoxGWR_ANNBaseNameTRIB_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxGWR_ANNBaseNameTRIB.TextChanged
        If m_ActScenario Is Nothing Then Exit Sub
        m_ActScenario.Item("GWR_ANNBaseNameTRIB") = TextBoxGWR_ANNBaseNameTRIB.Text
    End Sub

    ''' <summary>
    ''' A single field holds the current builder and is reassigned for the main build and then the
    ''' TRIB build.
    ''' </summary>
    Private WithEvents m_SimDataset As ANNSimulDataset
    Private Sub ButtonANNSimulDataset_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonANNSimulDataset.Click

        Try
            ' Detaches from the builder held since the previous click; on the first click the
            ' field is Nothing, and the empty Catch absorbs the resulting exception.
            RemoveHandler m_SimDataset.message, AddressOf OnMessage
            RemoveHandler m_SimDataset.IniProgress, AddressOf OnIniprogress
            RemoveHandler m_SimDataset.StepProgress, AddressOf onStepProgress
        Catch ex As Exception
        End Try

        ' The main build uses the GWR path and base name.
        m_SimDataset = New ANNSimulDataset(TextBoxGWR_ANNFilesPath.Text, TextBoxGWR_ANNBaseName.Text, baseNet, ANN_IO_Database)
        AddHandler m_SimDataset.message, AddressOf OnMessage
        AddHandler m_SimDataset.IniProgress, AddressOf OnIniprogress
        AddHandler m_SimDataset.StepProgress, AddressOf onStepProgress

        ' The progress and message events raised during this call update the bar and are passed
        ' on.
        m_SimDataset.CreateDataset()

        ' Same as just copied for the Trib
        m_SimDataset = New ANNSimulDataset(TextBoxGWR_ANNFilesPath.Text, TextBoxGWR_ANNBaseNameTRIB.Text, baseNet, ANN_IO_Database)
        AddHandler m_SimDataset.message, AddressOf OnMessage
        AddHandler m_SimDataset.IniProgress, AddressOf OnIniprogress
        AddHandler m_SimDataset.StepProgress, AddressOf onStepProgress

        m_SimDataset.CreateDataset()
    End Sub

    Private Sub OnMessage(ByVal msg As String)
        ' Builder messages are raised again as this control's own message event.
        RaiseEvent message(msg)
    End Sub

    Private Sub OnIniprogress(ByVal max As Integer)
        ' Each build resets the bar: the builder reports its total step count, and the bar
        ' restarts at zero.
        ProgressBarScenarios.Maximum = max
        ProgressBarScenarios.Value = 0
    End Sub

    Private Sub onStepProgress()
        ' PerformStep advances by the bar's Step value, and Refresh redraws the control after each
        ' step.
        ProgressBarScenarios.PerformStep()
        Me.Refresh()
    End Sub
End Class
