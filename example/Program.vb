Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports Melvorix.GEODSS.ANNGeoInputs
Imports Melvorix.Modsim.ModsimModel

''' <summary>
''' Does the host's part: opens a project folder, building its databases from the sample scripts
''' when they are absent, and shows the scenario manager and the ANN prerequisites with their
''' messages in a window, over a GIS application whose map holds the project's layers. Run builds a
''' model of the project and lets the scenario manager write its diversions to it.
''' </summary>
Public Module Program
    ''' <summary>
    ''' Windows Forms needs the main thread to run in a single-threaded apartment.
    ''' </summary>
    <STAThread>
    Sub Main(ByVal args As String())
        ' The first argument, when given, is the project folder. Otherwise a fixed folder under
        ' the temp path is used, so later runs reuse the databases built by the first one.
        Dim folder As String = If(args.Length > 0, args(0), Path.Combine(Path.GetTempPath(), "geodss-sample"))
        Dim project As String = Path.Combine(folder, "ArkDataModel.mdb")
        Dim wells As String = Path.Combine(folder, "Wells.mdb")
        Dim timeSeries As String = Path.Combine(folder, "TimeSeries.mdb")
        ' Each database is built only when its file is missing, so changes from an earlier run are
        ' kept, and deleting a file makes the next start rebuild it. These calls run before
        ' BuildMap opens layers from the project, wells and buffers databases.
        LoadScript(project, "project.sql")
        LoadScript(wells, "wells.sql")
        LoadScript(timeSeries, "timeseries.sql")
        LoadScript(Path.Combine(folder, "ArkBase_CalibOUTPUT.mdb"), "output.sql")
        LoadScript(Path.Combine(folder, "buffers.mdb"), "buffers.sql")
        ' The project names its networks relative to its folder.
        Directory.SetCurrentDirectory(folder)
        Dim app As Application = BuildMap(folder)
        ' The data-management form is given the application, so it is created after the map has
        ' been built.
        Dim settings As DataManagement = NewDataManagement(app, folder)

        Dim window As New Form With {.Text = "GEODSS scenarios: " & project, .ClientSize = New Size(720, 680)}
        Dim messages As New ListBox With {.Dock = DockStyle.Bottom, .Height = 110}
        Dim run As New Button With {.Text = "Run", .Dock = DockStyle.Bottom}
        Dim manager As New ArkScenariosManager With {.Dock = DockStyle.Fill}
        Dim tabs As New TabControl With {.Dock = DockStyle.Fill}
        Dim dataButton As New Button With {.Text = "Data management...", .Dock = DockStyle.Bottom}
        AddHandler dataButton.Click, Sub() settings.ShowDialog()
        AddHandler manager.message, Sub(msg) messages.Items.Add(msg)
        AddHandler manager.changeSelectedScenario, Sub(name) messages.Items.Add("Selected scenario: " & name)
        AddHandler run.Click,
            Sub()
                Try
                    ' Each click builds a new model from the project, so diversions written by an
                    ' earlier click are not carried into this one.
                    Dim model As Model = BuildModel(project)
                    manager.UpdateDiversions(model)
                    For Each name As String In NodeNames(project)
                        Dim node As Node = model.FindNode(name)
                        ' Both series of a node are listed, and the label is chosen by comparing
                        ' the series reference with adaDemandsM.
                        For Each series As TimeSeries In {node.m.adaDemandsM, node.m.adaInflowsM}
                            For Each row As DataRow In series.GetTable().Rows
                                messages.Items.Add(String.Format("{0} {1}: {2:d} {3}", name, If(series Is node.m.adaDemandsM, "demand", "inflow"), row(0), row(1)))
                            Next
                        Next
                    Next
                Catch ex As Exception
                    ' A failure while building, updating or reading is shown as a message and does
                    ' not end the program.
                    messages.Items.Add(ex.Message)
                End Try
            End Sub
        ' The Scenarios page gets index 0 and the ANN prerequisites page gets index 1, and the
        ' later Controls.Add calls rely on those indexes.
        tabs.TabPages.Add("Scenarios")
        tabs.TabPages(0).Controls.Add(manager)
        tabs.TabPages.Add("ANN prerequisites")
        ' Docking is laid out starting from the control added last. So the message list takes the
        ' bottom edge, Run and the data button stack above it, and the tabs fill the space that
        ' remains.
        window.Controls.Add(tabs)
        window.Controls.Add(dataButton)
        window.Controls.Add(run)
        window.Controls.Add(messages)
        ' The project is loaded before a scenario is selected and before the prerequisites panel
        ' is built from the manager.
        manager.InitializeProject(project, wells, "PumpingWells", timeSeries, Path.Combine(folder, "ANN_IO.mdb"))
        ' The first scenario is selected only when the list has items, which keeps the index in
        ' range when there are none.
        If manager.ComboBoxActScenario.Items.Count > 0 Then manager.ComboBoxActScenario.SelectedIndex = 0
        Dim preReqs As New ANNProcessingPreReqs(manager, settings, app)
        AddHandler preReqs.message, Sub(msg) messages.Items.Add(msg)
        tabs.TabPages(1).Controls.Add(preReqs)
        ' The check runs after its message handler is attached, so the messages it raises reach
        ' the list.
        preReqs.CheckANNInputsProceInitialize()
        ' Application is fully qualified because the bare name refers to the GIS application type
        ' used above.
        System.Windows.Forms.Application.Run(window)
    End Sub

    ''' <summary>Makes the database from its script, one statement per ";" at a line end.</summary>
    Public Sub LoadScript(ByVal database As String, ByVal script As String)
        ' An existing file is left as it is, so a script is only ever applied to a newly created
        ' database.
        If File.Exists(database) Then Return
        Directory.CreateDirectory(Path.GetDirectoryName(database))
        Dim catalog As New ADOX.Catalog
        ' The Jet 4.0 OLE DB provider creates an empty Access database file at this path.
        catalog.Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & database & ";")
        Dim db As New MyDBUtils(database)
        Dim text As String = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sample", script))
        ' Splitting on a semicolon followed by a line feed keeps any semicolon inside a line
        ' within its statement. Empty pieces and whitespace-only pieces are not executed.
        For Each statement As String In text.Split({";" & vbLf}, StringSplitOptions.RemoveEmptyEntries)
            If statement.Trim() <> "" Then db.ExecuteQuery(statement)
        Next
    End Sub

    ''' <summary>The GIS application, with a map of the project's layers.</summary>
    Public Function BuildMap(ByVal folder As String) As Application
        Dim app As New Application
        ' All layers are added to the first map of the application's document.
        Dim map As Map = CType(app.Document, MxDocument).MapList(0)
        Dim layers As New Dictionary(Of String, String()) From {
            {"ArkDataModel.mdb", {"Modsim_Demands", "Modsim_ReservoirNodes", "Modsim_Gauges", "Modsim_Sinks", "Modsim_NonStorage", "MODSIM_Network_Net_Junctions", "Modsim_Canals", "IrrigatedFields"}},
            {"Wells.mdb", {"PumpingWells"}},
            {"buffers.mdb", {"All_Buffers_FC", "ClippedBuffers"}}}
        ' Each database is opened once, and its feature classes are added in the order they are
        ' listed.
        For Each source As KeyValuePair(Of String, String()) In layers
            Dim workspace As IFeatureWorkspace = dbutilities.OpenAccessDatabase(Path.Combine(folder, source.Key))
            For Each name As String In source.Value
                map.AddLayer(New FeatureLayer With {.Name = name, .FeatureClass = workspace.OpenFeatureClass(name)})
            Next
        Next
        Return app
    End Function

    ''' <summary>The data-management form, set to the project's layers and buffers database.</summary>
    Public Function NewDataManagement(ByVal app As IApplication, ByVal folder As String) As DataManagement
        Dim settings As New DataManagement(app)
        Dim values As New Dictionary(Of String, String) From {
            {"OutPath", folder & Path.DirectorySeparatorChar}, {"TextBoxBuffersDatabase", "buffers.mdb"},
            {"ComboBoxBFields", "IrrigatedFields"}, {"ComboBoxPumpWells", "PumpingWells"}, {"ComboBoxCanals", "Modsim_Canals"},
            {"TextBoxRasterPrestring", "Prec"}, {"TextBoxPrecipitationDatabase", "precipitation.mdb"}}
        ' Controls are matched by Name anywhere in the form's tree, and names that are not found
        ' are skipped. OutPath ends with a separator so that file names can be appended to it.
        For Each control As Control In AllControls(settings)
            If values.ContainsKey(control.Name) Then control.Text = values(control.Name)
        Next
        Return settings
    End Function

    ''' <summary>
    ''' Traverses depth-first with each parent before its children. For example, a panel holding a
    ''' text box yields the panel, then the text box.
    ''' </summary>
    Public Iterator Function AllControls(ByVal parent As Control) As IEnumerable(Of Control)
        For Each child As Control In parent.Controls
            Yield child
            For Each grandChild As Control In AllControls(child)
                Yield grandChild
            Next
        Next
    End Function

    ''' <summary>The project's demand nodes and the nodes that ANN returns flow to.</summary>
    Public Function NodeNames(ByVal project As String) As List(Of String)
        Dim names As New List(Of String)
        For Each row As DataRow In New MyDBUtils(project).GetTableFromDB("SELECT MOD_Name FROM Modsim_Demands", "D").Rows
            names.Add(CStr(row(0)))
        Next
        ' Demand names come first, in query order. A return node is added only if its name is not
        ' already in the list.
        For Each row As DataRow In GISUtilities.GetANNReturnNodes(project).Rows
            If Not names.Contains(CStr(row("ToNode"))) Then names.Add(CStr(row("ToNode")))
        Next
        Return names
    End Function

    ''' <summary>A model of the project: its nodes, a demand link each, and two monthly steps of 2010.</summary>
    Public Function BuildModel(ByVal project As String) As Model
        Dim model As New Model
        For Each name As String In NodeNames(project)
            ' Each node gets a link named after it and marked as its demand link. For example,
            ' node A gets the link A_demand.
            model.AddNode(name).mnInfo.demLink = model.AddLink(name & "_demand")
        Next
        ' The two steps cover February and March 2010, and each step ends on the date the next one
        ' starts.
        model.TimeStepManager.AddTimeStep(#2/1/2010#, #3/1/2010#)
        model.TimeStepManager.AddTimeStep(#3/1/2010#, #4/1/2010#)
        Return model
    End Function
End Module
