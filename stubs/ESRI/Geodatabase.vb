' Stand-in for the GIS host program's ESRI.ArcGIS.Geodatabase: workspaces, feature classes,
' fields, cursors, filters and rasters, with the members that src calls.
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.esriSystem

Namespace ESRI.ArcGIS.Geodatabase
    Public Enum esriSpatialRelEnum
        esriSpatialRelIntersects = 1
        esriSpatialRelTouches = 4
        esriSpatialRelOverlaps = 5
        esriSpatialRelCrosses = 6
        esriSpatialRelWithin = 7
        esriSpatialRelContains = 8
    End Enum

    Public Enum esriFieldType
        esriFieldTypeInteger = 1
        esriFieldTypeDouble = 3
        esriFieldTypeString = 4
        esriFieldTypeDate = 5
        esriFieldTypeOID = 6
        esriFieldTypeGeometry = 7
    End Enum

    Public Enum esriDatasetType
        esriDTFeatureClass = 5
    End Enum

    Public Enum esriFeatureType
        esriFTSimple = 1
    End Enum

    Public Enum rstPixelType
        PT_UNKNOWN = 0
        PT_FLOAT = 9
    End Enum

    Public Interface IFeatureWorkspace
        Function CreateFeatureClass(ByVal name As String, ByVal fields As IFields, ByVal clsid As UID, ByVal extclsid As UID, ByVal featureType As esriFeatureType, ByVal shapeFieldName As String, ByVal configKeyword As String) As IFeatureClass
        Function OpenFeatureClass(ByVal name As String) As IFeatureClass
        Function OpenFeatureDataset(ByVal name As String) As IFeatureDataset
    End Interface

    ''' <summary>
    ''' Unlike ArcObjects, where IFeatureClass extends IObjectClass, this interface stands alone, so
    ''' the compiler does not treat a value typed as this interface as an IObjectClass.
    ''' </summary>
    Public Interface IFeatureClass
        Sub AddField(ByVal field As IField)
        ReadOnly Property AliasName As String
        Function CreateFeatureBuffer() As IFeatureBuffer
        ReadOnly Property FeatureClassID As Integer
        ''' <summary>
        ''' FeatureCount and Search take an ISpatialFilter, whereas ArcObjects takes any
        ''' IQueryFilter, so a filter with only a where clause still has to be a spatial filter
        ''' here.
        ''' </summary>
        Function FeatureCount(ByVal filter As ISpatialFilter) As Integer
        ReadOnly Property Fields As IFields
        Function FindField(ByVal name As String) As Integer
        Function Insert(ByVal useBuffering As Boolean) As IFeatureCursor
        Function Search(ByVal filter As ISpatialFilter, ByVal recycling As Boolean) As IFeatureCursor
        ReadOnly Property ShapeFieldName As String
        ReadOnly Property ShapeType As esriGeometryType
    End Interface

    Public Interface IFeatureCursor
        Sub Flush()
        Function InsertFeature(ByVal buffer As IFeatureBuffer) As Object
        Function NextFeature() As IFeature
    End Interface

    Public Interface IObjectClass
        ReadOnly Property AliasName As String
        ReadOnly Property ObjectClassID As Integer
    End Interface

    Public Interface IFeature
        ReadOnly Property [Class] As IObjectClass
        ReadOnly Property Fields As IFields
        ReadOnly Property HasOID As Boolean
        ReadOnly Property OID As Integer
        Property Shape As IGeometry
        Sub Store()
        Property Value(ByVal index As Integer) As Object
    End Interface

    Public Interface IFeatureBuffer
        ReadOnly Property Fields As IFields
        Property Shape As IGeometry
        Property Value(ByVal index As Integer) As Object
    End Interface

    Public Interface ISpatialFilter
        Property Geometry As IGeometry
        Property GeometryField As String
        Property SpatialRel As esriSpatialRelEnum
        Property WhereClause As String
    End Interface

    Public Interface IWorkspace
        ReadOnly Property PathName As String
        ReadOnly Property ConnectionProperties As IPropertySet
        ReadOnly Property Datasets(ByVal datasetType As esriDatasetType) As IEnumDataset
    End Interface

    Public Interface IWorkspaceEdit
        Sub StartEditing(ByVal withUndoRedo As Boolean)
        Sub StopEditing(ByVal saveEdits As Boolean)
        Function IsBeingEdited() As Boolean
    End Interface

    Public Interface IWorkspaceFactory
        Function Create(ByVal parentDirectory As String, ByVal name As String, ByVal connectionProperties As IPropertySet, ByVal hWnd As Integer) As IWorkspaceName
        Function IsWorkspace(ByVal fileName As String) As Boolean
        Function Open(ByVal connectionProperties As IPropertySet, ByVal hWnd As Integer) As IWorkspace
        Function OpenFromFile(ByVal fileName As String, ByVal hWnd As Integer) As IWorkspace
    End Interface

    Public Interface IFields
        ReadOnly Property Field(ByVal index As Integer) As IField
        ReadOnly Property FieldCount As Integer
        Function FindField(ByVal name As String) As Integer
    End Interface

    Public Interface IFieldsEdit
        Sub AddField(ByVal field As IField)
    End Interface

    Public Interface IField
        ReadOnly Property AliasName As String
        ReadOnly Property GeometryDef As IGeometryDef
        ReadOnly Property Name As String
        ReadOnly Property Type As esriFieldType
    End Interface

    Public Interface IFieldEdit
        Property AliasName As String
        Property Editable As Boolean
        Property GeometryDef As IGeometryDef
        Property IsNullable As Boolean
        Property Length As Integer
        Property Name As String
        Property Precision As Integer
        Property Scale As Integer
        Property Type As esriFieldType
    End Interface

    Public Interface IGeometryDef
        ReadOnly Property HasM As Boolean
        ReadOnly Property HasZ As Boolean
    End Interface

    Public Interface IGeometryDefEdit
        Property GeometryType As esriGeometryType
        Property HasM As Boolean
        Property HasZ As Boolean
        Property SpatialReference As ISpatialReference
    End Interface

    Public Interface IFeatureDataset
        Function CreateFeatureClass(ByVal name As String, ByVal fields As IFields, ByVal clsid As UID, ByVal extclsid As UID, ByVal featureType As esriFeatureType, ByVal shapeFieldName As String, ByVal configKeyword As String) As IFeatureClass
    End Interface

    Public Interface IDataset
        ReadOnly Property Workspace As IWorkspace
        ReadOnly Property Category As String
        Sub Delete()
        ReadOnly Property Name As String
    End Interface

    Public Interface IEnumDataset
        Function [Next]() As IDataset
    End Interface

    Public Interface IFeatureClassContainer
        ReadOnly Property ClassByName(ByVal name As String) As IFeatureClass
    End Interface

    Public Interface IGeoDataset
        ReadOnly Property SpatialReference As ISpatialReference
    End Interface

    Public Interface IRasterDataset
        Function CanCopy() As Boolean
        Function Copy(ByVal name As String, ByVal workspace As IWorkspace) As IDataset
    End Interface

    Public Interface ITemporaryDataset
        Function MakePermanentAs(ByVal name As String, ByVal workspace As IWorkspace, ByVal format As String) As IDataset
    End Interface

    Public Interface IRaster
    End Interface

    Public Interface IRasterBand
        ReadOnly Property RasterDataset As IRasterDataset
    End Interface

    Public Interface IRasterBandCollection
        ReadOnly Property Item(ByVal index As Integer) As IRasterBand
    End Interface

    Public Interface ITable
    End Interface

    Public Interface IDatasetName
        Property Name As String
        Property WorkspaceName As IWorkspaceName
    End Interface

    Public Interface IFeatureClassName
        Property FeatureType As esriFeatureType
        Property ShapeFieldName As String
        Property ShapeType As esriGeometryType
    End Interface

    Public Interface IWorkspaceName
        Property ConnectionProperties As IPropertySet
        Property WorkspaceFactoryProgID As String
    End Interface

    Public Interface ITin
    End Interface

    Public Interface ITinWorkspace
        Function IsTin(ByVal name As String) As Boolean
        Function OpenTin(ByVal name As String) As ITin
    End Interface

    Public Interface IPnt
        Property X As Double
        Property Y As Double
    End Interface

    Public Interface IPixelBlock
        ReadOnly Property SafeArray(ByVal plane As Integer) As Object
    End Interface

    Public Interface IRasterProps
        ReadOnly Property Height As Integer
        ReadOnly Property MeanCellSize As IPnt
        ReadOnly Property PixelType As rstPixelType
        ReadOnly Property Width As Integer
    End Interface

End Namespace
