' Stand-in for the GIS host program's overlay geoprocessor (ESRI.ArcGIS.Carto.BasicGeoprocessor)
' and the name objects that say where its output goes (ESRI.ArcGIS.Geodatabase.FeatureClassName,
' WorkspaceName). The intersections themselves are computed by NetTopologySuite.
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Geodatabase
    Public Class FeatureClassName
        Implements IFeatureClassName, IDatasetName

        Public Property FeatureType As esriFeatureType Implements IFeatureClassName.FeatureType
        Public Property ShapeFieldName As String Implements IFeatureClassName.ShapeFieldName
        Public Property ShapeType As esriGeometryType Implements IFeatureClassName.ShapeType
        Public Property Name As String Implements IDatasetName.Name
        Public Property WorkspaceName As IWorkspaceName Implements IDatasetName.WorkspaceName
    End Class

    Public Class WorkspaceName
        Implements IWorkspaceName, IName

        Public Property ConnectionProperties As IPropertySet Implements IWorkspaceName.ConnectionProperties
        Public Property WorkspaceFactoryProgID As String Implements IWorkspaceName.WorkspaceFactoryProgID

        ''' <summary>The personal geodatabase that the connection properties name.</summary>
        Public Function Open() As Object Implements IName.Open
            ' WorkspaceFactoryProgID is not read: every name opens as a personal geodatabase,
            ' whereas ArcObjects picks the factory from that prog ID.
            Return New DataSourcesGDB.AccessWorkspaceFactory().Open(ConnectionProperties, 0)
        End Function
    End Class
End Namespace

Namespace ESRI.ArcGIS.Carto
    Public Class BasicGeoprocessor
        Implements IBasicGeoprocessor

        ''' <summary>
        ''' Writes the pieces where the input's features meet the overlay's, each with the
        ''' attributes of both, into a new feature class named by outputName.
        ''' </summary>
        Public Function Intersect(ByVal inputTable As ITable, ByVal useSelectedInput As Boolean, ByVal overlayTable As ITable, ByVal useSelectedOverlay As Boolean, ByVal tolerance As Double, ByVal outputName As IFeatureClassName) As IFeatureClass Implements IBasicGeoprocessor.Intersect
            ' useSelectedInput, useSelectedOverlay and tolerance are ignored: every feature of
            ' both classes is intersected exactly, whereas ArcObjects can limit each side to its
            ' selection and applies the tolerance.
            Dim input As IFeatureClass = CType(inputTable, IFeatureLayer).FeatureClass
            Dim overlay As IFeatureClass = CType(overlayTable, IFeatureLayer).FeatureClass
            Dim name As FeatureClassName = CType(outputName, FeatureClassName)
            Dim workspace As IFeatureWorkspace = CType(CType(name.WorkspaceName, WorkspaceName).Open(), IFeatureWorkspace)

            ' The attributes of both inputs, the overlay's renamed where they repeat the input's.
            Dim fields As New FieldsClass
            Dim sources As New List(Of Tuple(Of Boolean, Integer))
            For Each side As IFeatureClass In {input, overlay}
                Dim sideFields As IFields = side.Fields
                For i As Integer = 0 To sideFields.FieldCount - 1
                    Dim f As IField = sideFields.Field(i)
                    If f.Type = esriFieldType.esriFieldTypeOID OrElse f.Type = esriFieldType.esriFieldTypeGeometry OrElse f.Name.StartsWith("Shape_", StringComparison.OrdinalIgnoreCase) Then Continue For
                    Dim fieldName As String = f.Name
                    While fields.FindField(fieldName) >= 0
                        fieldName &= "_1"
                    End While
                    fields.AddField(New Field With {.Name = fieldName, .Type = f.Type})
                    sources.Add(Tuple.Create(side Is input, i))
                Next
            Next
            fields.AddField(New Field With {.Name = "SHAPE", .Type = esriFieldType.esriFieldTypeGeometry, .GeometryDef = New GeometryDef With {.GeometryType = name.ShapeType}})
            Dim output As IFeatureClass = workspace.CreateFeatureClass(name.Name, fields, Nothing, Nothing, name.FeatureType, name.ShapeFieldName, "")

            Dim inserter As IFeatureCursor = output.Insert(True)
            Dim inputCursor As IFeatureCursor = input.Search(Nothing, False)
            Dim a As IFeature = inputCursor.NextFeature
            While a IsNot Nothing
                Dim overlayCursor As IFeatureCursor = overlay.Search(Nothing, False)
                Dim b As IFeature = overlayCursor.NextFeature
                While b IsNot Nothing
                    Dim piece As IGeometry = Shapes.Intersection(a.Shape, b.Shape)
                    If piece IsNot Nothing Then
                        Dim buffer As IFeatureBuffer = output.CreateFeatureBuffer()
                        For k As Integer = 0 To sources.Count - 1
                            buffer.Value(buffer.Fields.FindField(fields.Field(k).Name)) = If(sources(k).Item1, a, b).Value(sources(k).Item2)
                        Next
                        buffer.Shape = piece
                        inserter.InsertFeature(buffer)
                    End If
                    b = overlayCursor.NextFeature
                End While
                a = inputCursor.NextFeature
            End While
            Return output
        End Function
    End Class
End Namespace
