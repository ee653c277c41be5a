Imports Melvorix.GEODSS.ANNGeoInputs

''' <summary>Scratch folders, and databases written the way the program writes them.</summary>
Public Module TestFiles
    Public Function NewFolder() As String
        Dim folder As String = Path.Combine(Path.GetTempPath(), "anngeo-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(folder)
        Return folder
    End Function

    ''' <summary>A table from "Name:Type ..." (System types) and rows of values.</summary>
    Public Function Table(ByVal name As String, ByVal columns As String, ParamArray rows()() As Object) As DataTable
        Dim t As New DataTable(name)
        For Each spec As String In columns.Split(" "c)
            t.Columns.Add(spec.Split(":"c)(0), Type.GetType("System." & spec.Split(":"c)(1)))
        Next
        For Each values As Object() In rows
            t.Rows.Add(values)
        Next
        Return t
    End Function

    ''' <summary>A new database file holding the tables, made as ANNSimulDataset and MyDBUtils make them.</summary>
    Public Function NewDatabase(ByVal file As String, ParamArray tables() As DataTable) As MyDBUtils
        Directory.CreateDirectory(Path.GetDirectoryName(file))
        Dim catalog As New ADOX.Catalog
        catalog.Create("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" & file & ";")
        Dim db As New MyDBUtils(file)
        For Each t As DataTable In tables
            db.CreateTableInDB(t)
            db.InsertValuesInDBTable(t)
        Next
        Return db
    End Function
End Module
