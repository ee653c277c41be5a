' Stand-in for the GIS host program's ESRI.ArcGIS.Carto: maps, layers, identify and the
' overlay geoprocessor, with the members that src calls.
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Display

Namespace ESRI.ArcGIS.Carto
    Public Interface ILayer
        Property Name As String
    End Interface

    ''' <summary>
    ''' Unlike ArcObjects, where IFeatureLayer extends ILayer, this interface stands alone and
    ''' repeats Name, so the compiler does not treat an IFeatureLayer value as an ILayer.
    ''' </summary>
    Public Interface IFeatureLayer
        Property Cached As Boolean
        Property DataSourceType As String
        Property DisplayField As String
        Property FeatureClass As IFeatureClass
        Property MaximumScale As Double
        Property MinimumScale As Double
        Property Name As String
        Property ScaleSymbols As Boolean
        Property Selectable As Boolean
        Property ShowTips As Boolean
        WriteOnly Property SpatialReference As ISpatialReference
        Property Visible As Boolean
    End Interface

    Public Interface IGeoFeatureLayer
        Property FeatureClass As IFeatureClass
        Property Selectable As Boolean
        Property Visible As Boolean
    End Interface

    Public Interface ICompositeLayer
        ReadOnly Property Count As Integer
        ReadOnly Property Layer(ByVal index As Integer) As ILayer
    End Interface

    Public Interface IMap
        Sub AddLayer(ByVal layer As ILayer)
        ReadOnly Property Layer(ByVal index As Integer) As ILayer
        ReadOnly Property LayerCount As Integer
        ReadOnly Property Layers(ByVal uid As UID, ByVal recursive As Boolean) As IEnumLayer
    End Interface

    Public Interface IMaps
        ReadOnly Property Count As Integer
        ReadOnly Property Item(ByVal index As Integer) As IMap
    End Interface

    Public Interface IBasicMap
        Sub AddLayer(ByVal layer As ILayer)
    End Interface

    Public Interface IActiveView
        Sub Refresh()
        ReadOnly Property ScreenDisplay As IScreenDisplay
    End Interface

    Public Interface IEnumLayer
        Function [Next]() As ILayer
    End Interface

    Public Interface IRasterLayer
        Sub CreateFromFilePath(ByVal path As String)
        Sub CreateFromRaster(ByVal raster As IRaster)
        ReadOnly Property Raster As IRaster
    End Interface

    Public Interface ITinLayer
        ReadOnly Property Dataset As ITin
    End Interface

    Public Interface IIdentify2
        Function Identify(ByVal geometry As IGeometry, ByVal trackCancel As Object) As IArray
    End Interface

    Public Interface IFeatureIdentifyObj
    End Interface

    Public Interface IRowIdentifyObject
        ReadOnly Property Row As IFeature
    End Interface

    Public Interface IBasicGeoprocessor
        Function Intersect(ByVal inputTable As ITable, ByVal useSelectedInput As Boolean, ByVal overlayTable As ITable, ByVal useSelectedOverlay As Boolean, ByVal tolerance As Double, ByVal outputName As IFeatureClassName) As IFeatureClass
    End Interface


End Namespace
