Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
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

    ''' <summary>A feature class in the geodatabase file (made when absent), with a Cell number a shape.</summary>
    Public Function FeatureClassOf(ByVal file As String, ByVal name As String, ByVal type As esriGeometryType, ParamArray wkt() As String) As IFeatureClass
        If Not IO.File.Exists(file) Then NewDatabase(file)
        Dim fields As New FieldsClass
        fields.AddField(New Field With {.Name = "Cell", .Type = esriFieldType.esriFieldTypeInteger})
        fields.AddField(New Field With {.Name = "SHAPE", .Type = esriFieldType.esriFieldTypeGeometry, .GeometryDef = New GeometryDef With {.GeometryType = type}})
        Dim fc As IFeatureClass = dbutilities.OpenAccessDatabase(file).CreateFeatureClass(name, fields, Nothing, Nothing, esriFeatureType.esriFTSimple, "SHAPE", "")
        For i As Integer = 0 To wkt.Length - 1
            Dim buffer As IFeatureBuffer = fc.CreateFeatureBuffer()
            buffer.Value(buffer.Fields.FindField("Cell")) = i + 1
            buffer.Shape = Shapes.FromWkt(wkt(i))
            fc.Insert(True).InsertFeature(buffer)
        Next
        Return fc
    End Function
End Module
