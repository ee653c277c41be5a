Imports Melvorix.GEODSS.ANNGeoInputs
Imports Melvorix.GEODSS.ANNGeoInputs.Example

''' <summary>
''' The sample project in a folder of its own, which is the working folder as the example host
''' makes it, and the scenario manager on a form as the host shows it, used through its controls.
''' </summary>
Public MustInherit Class ProjectHost
    Implements IDisposable

    ''' <summary>
    ''' Each fixture gets its folder from TestFiles.NewFolder.
    ''' </summary>
    Protected ReadOnly dir As String = TestFiles.NewFolder()
    Protected ReadOnly project As String = Path.Combine(dir, "ArkDataModel.mdb")
    Protected ReadOnly wells As String = Path.Combine(dir, "Wells.mdb")
    Protected ReadOnly timeSeries As String = Path.Combine(dir, "TimeSeries.mdb")
    ''' <summary>
    ''' The form hosts the manager control as the example host does.
    ''' </summary>
    Protected ReadOnly window As New Form
    Protected manager As ArkScenariosManager
    Protected ReadOnly selected As New List(Of String)
    Protected ReadOnly messages As New List(Of String)
    Private ReadOnly workingFolder As String = Directory.GetCurrentDirectory()

    Public Sub New()
        ' Each database is built from its SQL script. The output and buffers databases are found
        ' by fixed names, so they are created without fields.
        Program.LoadScript(project, "project.sql")
        Program.LoadScript(wells, "wells.sql")
        Program.LoadScript(timeSeries, "timeseries.sql")
        Program.LoadScript(Path.Combine(dir, "ArkBase_CalibOUTPUT.mdb"), "output.sql")
        Program.LoadScript(Path.Combine(dir, "buffers.mdb"), "buffers.sql")
        ' The working directory is process-wide, so Dispose must put it back for later tests.
        Directory.SetCurrentDirectory(dir)
    End Sub

    Protected Sub Open()
        manager = New ArkScenariosManager
        ' Handlers are attached before InitializeProject, so any event it raises is recorded.
        AddHandler manager.changeSelectedScenario, Sub(name) selected.Add(name)
        AddHandler manager.message, Sub(msg) messages.Add(msg)
        ' Clearing first lets a second Open replace the earlier manager on the same form.
        window.Controls.Clear()
        window.Controls.Add(manager)
        window.Show()
        manager.InitializeProject(project, wells, "PumpingWells", timeSeries, "")
    End Sub

    Protected Sub OpenAndSelectBase()
        Open()
        ' Setting the combo box item selects Base through the control, as a user would.
        Find(Of ComboBox)("ComboBoxActScenario").SelectedItem = "Base"
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        window.Dispose()
        Directory.SetCurrentDirectory(workingFolder)
    End Sub

    Protected Function Find(Of T As Control)(ByVal name As String) As T
        ' Single throws unless exactly one control of type T has this name.
        Return Program.AllControls(manager).OfType(Of T)().Single(Function(c) c.Name = name)
    End Function

    ''' <summary>Brings the button's tab to the front, as a user must, and clicks it.</summary>
    Protected Sub Click(ByVal name As String)
        Dim button As Button = Find(Of Button)(name)
        Dim parent As Control = button.Parent
        ' Walks up through every ancestor, so a button in nested tabs gets each enclosing tab
        ' selected.
        While parent IsNot Nothing
            If TypeOf parent Is TabPage Then CType(parent.Parent, TabControl).SelectedTab = CType(parent, TabPage)
            parent = parent.Parent
        End While
        ' WinForms PerformClick does nothing unless the button can be selected, which needs it
        ' visible and enabled. Selecting its tabs above serves that.
        button.PerformClick()
    End Sub

    Protected Function Shown(ByVal grid As String) As DataRowView()
        ' The cast throws InvalidCastException if the grid is bound to anything but a DataView.
        Return CType(Find(Of DataGrid)(grid).DataSource, DataView).Cast(Of DataRowView)().ToArray()
    End Function

    Protected Function Stored(ByVal file As String, ByVal sql As String) As DataRow()
        Return New MyDBUtils(file).GetTableFromDB(sql, "T").Select()
    End Function

    ''' <summary>Creates a scenario through the New Scenario dialog; returns the messages shown.</summary>
    Protected Function NewScenario(ByVal name As String, Optional ByVal cancel As Boolean = False, Optional ByVal clone As Boolean = False) As List(Of String)
        ' The handler returns False for any form other than NewScenario, leaving that form to
        ' Answering.
        Return Dialogs.Answering(Sub() Click("ButtonnewScenario"), handler:=
            Function(f)
                If Not TypeOf f Is NewScenario Then Return False
                ' The dialog has exactly one TextBox and one CheckBox, or Single throws.
                Program.AllControls(f).OfType(Of TextBox)().Single().Text = name
                Program.AllControls(f).OfType(Of CheckBox)().Single().Checked = clone
                Program.AllControls(f).OfType(Of Button)().First(Function(b) b.Text = If(cancel, "Cancel", "Create")).PerformClick()
                Return True
            End Function)
    End Function
End Class
