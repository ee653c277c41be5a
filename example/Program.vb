Imports Melvorix.GEODSS.ANNGeoInputs
Imports Melvorix.Modsim.ModsimModel

''' <summary>
''' Does the host's part: opens a project folder, building its databases from the sample scripts
''' when they are absent, and shows the scenario manager with its messages in a window. Run builds
''' a model of the project and lets the scenario manager write its diversions to it.
''' </summary>
Public Module Program
    <STAThread>
    Sub Main(ByVal args As String())
        Dim folder As String = If(args.Length > 0, args(0), Path.Combine(Path.GetTempPath(), "geodss-sample"))
        Dim project As String = Path.Combine(folder, "ArkDataModel.mdb")
        Dim wells As String = Path.Combine(folder, "Wells.mdb")
        Dim timeSeries As String = Path.Combine(folder, "TimeSeries.mdb")
        LoadScript(project, "project.sql")
        LoadScript(wells, "wells.sql")
        LoadScript(timeSeries, "timeseries.sql")
        LoadScript(Path.Combine(folder, "ArkBase_CalibOUTPUT.mdb"), "output.sql")
        ' The project names its networks relative to its folder.
        Directory.SetCurrentDirectory(folder)

        Dim window As New Form With {.Text = "GEODSS scenarios: " & project, .ClientSize = New Size(720, 680)}
        Dim messages As New ListBox With {.Dock = DockStyle.Bottom, .Height = 110}
        Dim run As New Button With {.Text = "Run", .Dock = DockStyle.Bottom}
        Dim manager As New ArkScenariosManager With {.Dock = DockStyle.Fill}
        AddHandler manager.message, Sub(msg) messages.Items.Add(msg)
        AddHandler manager.changeSelectedScenario, Sub(name) messages.Items.Add("Selected scenario: " & name)
        AddHandler run.Click,
            Sub()
                Try
                    Dim model As Model = BuildModel(project)
                    manager.UpdateDiversions(model)
                    For Each name As String In NodeNames(project)
                        Dim node As Node = model.FindNode(name)
                        For Each series As TimeSeries In {node.m.adaDemandsM, node.m.adaInflowsM}
                            For Each row As DataRow In series.GetTable().Rows
                                messages.Items.Add(String.Format("{0} {1}: {2:d} {3}", name, If(series Is node.m.adaDemandsM, "demand", "inflow"), row(0), row(1)))
                            Next
                        Next
                    Next
                Catch ex As Exception
                    messages.Items.Add(ex.Message)
                End Try
            End Sub
        window.Controls.Add(manager)
        window.Controls.Add(run)
        window.Controls.Add(messages)
        manager.InitializeProject(project, wells, "PumpingWells", timeSeries, Path.Combine(folder, "ANN_IO.mdb"))
        If manager.ComboBoxActScenario.Items.Count > 0 Then manager.ComboBoxActScenario.SelectedIndex = 0
        Application.Run(window)
    End Sub

    ''' <summary>Makes the database from its script, one statement per ";" at a line end.</summary>
    Public Sub LoadScript(ByVal database As String, ByVal script As String)
        If File.Exists(database) Then Return
        Directory.CreateDirectory(Path.GetDirectoryName(database))
        Dim catalog As New ADOX.Catalog
        catalog.Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & database & ";")
        Dim db As New MyDBUtils(database)
        Dim text As String = File.ReadAllText(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "sample", script))
        For Each statement As String In text.Split({";" & vbLf}, StringSplitOptions.RemoveEmptyEntries)
            If statement.Trim() <> "" Then db.ExecuteQuery(statement)
        Next
    End Sub

    ''' <summary>The project's demand nodes and the nodes that ANN returns flow to.</summary>
    Public Function NodeNames(ByVal project As String) As List(Of String)
        Dim names As New List(Of String)
        For Each row As DataRow In New MyDBUtils(project).GetTableFromDB("SELECT MOD_Name FROM Modsim_Demands", "D").Rows
            names.Add(CStr(row(0)))
        Next
        For Each row As DataRow In GISUtilities.GetANNReturnNodes(project).Rows
            If Not names.Contains(CStr(row("ToNode"))) Then names.Add(CStr(row("ToNode")))
        Next
        Return names
    End Function

    ''' <summary>A model of the project: its nodes, a demand link each, and two monthly steps of 2010.</summary>
    Public Function BuildModel(ByVal project As String) As Model
        Dim model As New Model
        For Each name As String In NodeNames(project)
            model.AddNode(name).mnInfo.demLink = model.AddLink(name & "_demand")
        Next
        model.TimeStepManager.AddTimeStep(#2/1/2010#, #3/1/2010#)
        model.TimeStepManager.AddTimeStep(#3/1/2010#, #4/1/2010#)
        Return model
    End Function
End Module
