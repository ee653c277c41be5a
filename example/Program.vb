Imports Melvorix.GEODSS.ANNGeoInputs

''' <summary>
''' Does the host's part: opens a project folder, building its databases from the sample scripts
''' when they are absent, and shows the scenario manager with its messages in a window.
''' </summary>
Public Module Program
    <STAThread>
    Sub Main(ByVal args As String())
        Dim folder As String = If(args.Length > 0, args(0), Path.Combine(Path.GetTempPath(), "geodss-sample"))
        Dim project As String = Path.Combine(folder, "ArkDataModel.mdb")
        Dim wells As String = Path.Combine(folder, "Wells.mdb")
        LoadScript(project, "project.sql")
        LoadScript(wells, "wells.sql")

        Dim window As New Form With {.Text = "GEODSS scenarios: " & project, .ClientSize = New Size(720, 640)}
        Dim messages As New ListBox With {.Dock = DockStyle.Bottom, .Height = 90}
        Dim manager As New ArkScenariosManager With {.Dock = DockStyle.Fill}
        AddHandler manager.message, Sub(msg) messages.Items.Add(msg)
        AddHandler manager.changeSelectedScenario, Sub(name) messages.Items.Add("Selected scenario: " & name)
        window.Controls.Add(manager)
        window.Controls.Add(messages)
        manager.InitializeProject(project, wells, "PumpingWells", Path.Combine(folder, "TimeSeries.mdb"), Path.Combine(folder, "ANN_IO.mdb"))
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
End Module
