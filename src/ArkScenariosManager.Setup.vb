Partial Public Class ArkScenariosManager
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Sets up the scenarios control in two stages: the constructor builds only the form controls,
    ''' and the host must then call InitializeProject to supply the database names.
    ''' InitializeProject stores those names and builds one MyDBUtils helper each for the project
    ''' and pumping-wells databases. It then runs ReloadBaseNetwork, CheckRequiredFields and
    ''' CreateNewScenariosTable, in that order. The browse buttons share BrowseFolder to put a
    ''' chosen folder into their ANN path text boxes. The grid styles and data views below are
    ''' per-control state kept between calls.
    ''' </summary>
    Private m_scenariosGridStyle As New DataGridTableStyle
    ''' <summary>
    ''' Unlike m_scenariosGridStyle, which is created with the control, these two styles start as
    ''' Nothing and must be assigned before any code reads them.
    ''' </summary>
    Private m_canalsGridStyle As DataGridTableStyle
    Private m_areasGridStyle As DataGridTableStyle
    Private m_enhanced As Boolean
    Private scenariosView As DataView
    Private scenariosViewCanals As DataView
    Private scenariosViewArea As DataView

    ''' <summary>
    ''' No database state is set here: dBName, the stored names and both MyDBUtils helpers stay
    ''' unset until InitializeProject runs, so scenario work must wait for that call.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub

    ''' <summary>
    ''' Called by the host once it has the project: the data-model database, the pumping wells
    ''' database and its table, the time-series database and the ANN input/output database.
    ''' </summary>
    Public Sub InitializeProject(ByVal projectDBName As String, ByVal pumpingWellsDBName As String, ByVal pumpTableName As String, ByVal timeSeriesDBName As String, ByVal annIODatabase As String)
        ' Every name is stored before the helpers are built, because both MyDBUtils objects are
        ' created from the stored fields, not from the arguments.
        dBName = projectDBName
        m_PumpingWellsDBName = pumpingWellsDBName
        m_pumpTableName = pumpTableName
        m_timeSeriesDBName = timeSeriesDBName
        ANN_IO_Database = annIODatabase
        ' The project and pumping-wells databases each get their own helper object, held in
        ' separate fields.
        m_dbUtils = New MyDBUtils(dBName, False)
        m_pumpingWellsDBUtils = New MyDBUtils(m_PumpingWellsDBName, False)

        ' These three calls come last, after every name and helper above has been set, and they
        ' run in the order shown.
        ReloadBaseNetwork()
        CheckRequiredFields()
        CreateNewScenariosTable()
    End Sub

    ''' <summary>
    ''' Returns the selected folder path when the dialog is confirmed; any other result yields
    ''' Nothing, so callers must accept a missing value.
    ''' </summary>
    Private Function BrowseFolder() As String
        Dim folderDialog As New FolderBrowserDialog
        ' A cancelled dialog returns Nothing, as OpenMODFLOWFile does.
        If folderDialog.ShowDialog() = Windows.Forms.DialogResult.OK Then
            Return folderDialog.SelectedPath
        Else
            Return Nothing
        End If
    End Function

    Private Sub ButtonBrowseANNs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonBrowseANNs.Click
        ' Assigning Nothing to TextBox.Text leaves it empty, so cancelling the dialog erases any
        ' path that was already in the box; the other three browse handlers behave the same way.
        TextBoxGWR_ANNFilesPath.Text = BrowseFolder()
    End Sub

    Private Sub ButtonBrowseRTransANNs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonBrowseRTransANNs.Click
        TextBoxRTran_ANNFilesPath.Text = BrowseFolder()
    End Sub

    Private Sub ButtonBrowseRechANNs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonBrowseRechANNs.Click
        TextBoxRech_ANNPath.Text = BrowseFolder()
    End Sub

    Private Sub ButtonBrowseChnLossANNs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonBrowseChnLossANNs.Click
        TextBoxChnLoss_ANNPath.Text = BrowseFolder()
    End Sub

    ''' <summary>
    ''' WithEvents is what lets the Handles clauses above bind to these controls; a handler fires
    ''' only for the instance held in the field when the event is raised.
    ''' </summary>
    Friend WithEvents ButtonANNSimulDataset As System.Windows.Forms.Button
    Friend WithEvents ButtonApplyCnst As System.Windows.Forms.Button
    Friend WithEvents ButtonBrowseANNs As System.Windows.Forms.Button
    Friend WithEvents ButtonBrowseChnLossANNs As System.Windows.Forms.Button
    Friend WithEvents ButtonBrowseMODFLOWSolution As System.Windows.Forms.Button
    Friend WithEvents ButtonBrowseRTransANNs As System.Windows.Forms.Button
    Friend WithEvents ButtonBrowseRechANNs As System.Windows.Forms.Button
    Friend WithEvents ButtonCanalsExport As System.Windows.Forms.Button
    Friend WithEvents ButtonCanalsImport As System.Windows.Forms.Button
    Friend WithEvents ButtonDelScenario As System.Windows.Forms.Button
    Friend WithEvents ButtonMODFLOWConc As System.Windows.Forms.Button
    Friend WithEvents ButtonMODFLOWRiver As System.Windows.Forms.Button
    Friend WithEvents ButtonSaveScenario As System.Windows.Forms.Button
    Friend WithEvents ButtonnewScenario As System.Windows.Forms.Button
    Friend WithEvents CheckBoxANNPrefs As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxChnLoss_DBugOn As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxGWR_DBugOn As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxRTran_DBugOn As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxRech_ANNDebug As System.Windows.Forms.CheckBox
    Friend WithEvents DataGridAreas As System.Windows.Forms.DataGrid
    Friend WithEvents DataGridCanals As System.Windows.Forms.DataGrid
    Friend WithEvents DataGridScnPrefs As System.Windows.Forms.DataGrid
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox13 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox4 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox5 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox6 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox7 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBox9 As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBoxRechANN As System.Windows.Forms.GroupBox
    Friend WithEvents GroupBoxScenarios As System.Windows.Forms.GroupBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents Label16 As System.Windows.Forms.Label
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents Label24 As System.Windows.Forms.Label
    Friend WithEvents Label28 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents PanelAreas As System.Windows.Forms.Panel
    Friend WithEvents PanelCanals As System.Windows.Forms.Panel
    Friend WithEvents PanelCanalsGrid As System.Windows.Forms.Panel
    Friend WithEvents TabControlANNPrefs As System.Windows.Forms.TabControl
    Friend WithEvents TabControlPrefs As System.Windows.Forms.TabControl
    Friend WithEvents TabPageANNPrefs As System.Windows.Forms.TabPage
    Friend WithEvents TabPageChnLoss As System.Windows.Forms.TabPage
    Friend WithEvents TabPageConstValues As System.Windows.Forms.TabPage
    Friend WithEvents TabPageDrainPump As System.Windows.Forms.TabPage
    Friend WithEvents TabPageGW As System.Windows.Forms.TabPage
    Friend WithEvents TabPageMODFLOW As System.Windows.Forms.TabPage
    Friend WithEvents TabPageRech As System.Windows.Forms.TabPage
    Friend WithEvents TabPageRechSeep As System.Windows.Forms.TabPage
    Friend WithEvents TabPageResWQ As System.Windows.Forms.TabPage
End Class
