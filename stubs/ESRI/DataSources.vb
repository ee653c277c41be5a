' Stand-in for the GIS host program's workspace factories (ESRI.ArcGIS.DataSourcesGDB,
' DataSourcesFile, DataSourcesRaster) and raster workspaces, with the members that src calls.
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.DataSourcesRaster
    Public Interface IRawPixels
        Function CreatePixelBlock(ByVal size As IPnt) As IPixelBlock
        Sub Read(ByVal topLeftCorner As IPnt, ByVal block As IPixelBlock)
    End Interface

    Public Interface IRasterWorkspace
        Function OpenRasterDataset(ByVal name As String) As IRasterDataset
    End Interface

    Public Interface IRasterWorkspace2
        Function CreateRasterDataset(ByVal name As String, ByVal format As String, ByVal origin As IPoint, ByVal columnCount As Integer, ByVal rowCount As Integer, ByVal cellsizeX As Double, ByVal cellsizeY As Double, ByVal numBands As Integer, ByVal pixelType As rstPixelType, ByVal spatialReference As ISpatialReference, ByVal permanent As Boolean) As IRasterDataset
    End Interface

End Namespace

Namespace ESRI.ArcGIS.Geodatabase
    ''' <summary>A factory of workspaces that are folders: the DATABASE property or the path names one.</summary>
    Public MustInherit Class FolderWorkspaceFactory
        Implements IWorkspaceFactory

        Protected MustOverride Function OpenFolder(ByVal folder As String) As IWorkspace

        Public Function IsWorkspace(ByVal fileName As String) As Boolean Implements IWorkspaceFactory.IsWorkspace
            Return IO.Directory.Exists(Gdb.Path(fileName))
        End Function

        Public Function OpenFromFile(ByVal fileName As String, ByVal hWnd As Integer) As IWorkspace Implements IWorkspaceFactory.OpenFromFile
            If Not IsWorkspace(fileName) Then Throw New COMException("The folder " & fileName & " was not found.")
            Return OpenFolder(fileName)
        End Function

        Public Function Open(ByVal connectionProperties As esriSystem.IPropertySet, ByVal hWnd As Integer) As IWorkspace Implements IWorkspaceFactory.Open
            Return OpenFromFile(CStr(CType(connectionProperties, esriSystem.PropertySet).GetProperty("DATABASE")), hWnd)
        End Function

        Public Function Create(ByVal parentDirectory As String, ByVal name As String, ByVal connectionProperties As esriSystem.IPropertySet, ByVal hWnd As Integer) As IWorkspaceName Implements IWorkspaceFactory.Create
            ' Always throws, unlike the ArcObjects shapefile factory, which makes the folder and
            ' returns its workspace name.
            Throw New COMException("A workspace of this kind is a folder: make the folder.")
        End Function
    End Class
End Namespace

Namespace ESRI.ArcGIS.DataSourcesFile
    ''' <summary>
    ''' Folders of shapefiles: the shapefile N is the file N.shp in the folder, itself a personal
    ''' geodatabase file holding the one feature class N.
    ''' </summary>
    Public Class ShapefileWorkspaceFactory
        Inherits FolderWorkspaceFactory

        Protected Overrides Function OpenFolder(ByVal folder As String) As IWorkspace
            Return New ShapefileWorkspace(folder)
        End Function
    End Class

    Public Class ShapefileWorkspace
        Implements IWorkspace, IFeatureWorkspace, IDataset

        Private ReadOnly m_folder As String

        Friend Sub New(ByVal folder As String)
            m_folder = folder
        End Sub

        Private Function FileOf(ByVal name As String) As String
            Return IO.Path.Combine(Gdb.Path(m_folder), IO.Path.GetFileNameWithoutExtension(name) & ".shp")
        End Function

        Public Function OpenFeatureClass(ByVal name As String) As IFeatureClass Implements IFeatureWorkspace.OpenFeatureClass
            If Not IO.File.Exists(FileOf(name)) Then Throw New COMException("The shapefile " & name & " was not found.")
            Return New Workspace(FileOf(name)).OpenFeatureClass(IO.Path.GetFileNameWithoutExtension(name))
        End Function

        Public Function CreateFeatureClass(ByVal name As String, ByVal fields As IFields, ByVal clsid As esriSystem.UID, ByVal extclsid As esriSystem.UID, ByVal featureType As esriFeatureType, ByVal shapeFieldName As String, ByVal configKeyword As String) As IFeatureClass Implements IFeatureWorkspace.CreateFeatureClass
            If IO.File.Exists(FileOf(name)) Then Throw New COMException("The shapefile " & name & " already exists.")
            ' Only the one .shp file is written, with no .shx or .dbf beside it, unlike a
            ' shapefile made by ArcObjects.
            IO.File.WriteAllBytes(FileOf(name), New Byte() {})
            Return New Workspace(FileOf(name)).CreateFeatureClass(IO.Path.GetFileNameWithoutExtension(name), fields, clsid, extclsid, featureType, shapeFieldName, configKeyword)
        End Function

        Public Function OpenFeatureDataset(ByVal name As String) As IFeatureDataset Implements IFeatureWorkspace.OpenFeatureDataset
            Throw New COMException("A folder holds no feature datasets.")
        End Function

        Public ReadOnly Property PathName As String Implements IWorkspace.PathName
            Get
                Return m_folder
            End Get
        End Property

        Public ReadOnly Property ConnectionProperties As esriSystem.IPropertySet Implements IWorkspace.ConnectionProperties
            Get
                Dim p As New esriSystem.PropertySet
                p.SetProperty("DATABASE", m_folder)
                Return p
            End Get
        End Property

        Public ReadOnly Property Category As String Implements IDataset.Category
            Get
                Return "Shapefile Workspace"
            End Get
        End Property

        Public ReadOnly Property Name As String Implements IDataset.Name
            Get
                Return IO.Path.GetFileName(Gdb.Path(m_folder))
            End Get
        End Property

        Private ReadOnly Property DatasetWorkspace As IWorkspace Implements IDataset.Workspace
            Get
                Return Me
            End Get
        End Property

        Public Sub Delete() Implements IDataset.Delete
            IO.Directory.Delete(Gdb.Path(m_folder), True)
        End Sub

        Public ReadOnly Property Datasets(ByVal datasetType As esriDatasetType) As IEnumDataset Implements IWorkspace.Datasets
            Get
                Dim classes As New List(Of IDataset)
                ' datasetType is ignored and each .shp file is listed as a feature class, whereas
                ' ArcObjects returns only datasets of the type asked for.
                For Each file As String In IO.Directory.GetFiles(Gdb.Path(m_folder), "*.shp")
                    classes.Add(CType(OpenFeatureClass(IO.Path.GetFileName(file)), IDataset))
                Next
                Return New EnumDataset(classes)
            End Get
        End Property
    End Class

    ''' <summary>Folders of TINs. Nothing in this code makes a TIN, so none is ever found.</summary>
    Public Class TinWorkspaceFactory
        Inherits FolderWorkspaceFactory
        Implements IWorkspace, ITinWorkspace

        ''' <summary>
        ''' The factory serves as its own workspace, so every folder opened gives back this same
        ''' object, unlike ArcObjects, where each open gives a separate workspace.
        ''' </summary>
        Protected Overrides Function OpenFolder(ByVal folder As String) As IWorkspace
            Return Me
        End Function

        Public Function IsTin(ByVal name As String) As Boolean Implements ITinWorkspace.IsTin
            Return False
        End Function

        Public Function OpenTin(ByVal name As String) As ITin Implements ITinWorkspace.OpenTin
            Throw New COMException("The TIN " & name & " was not found.")
        End Function

        Public ReadOnly Property PathName As String Implements IWorkspace.PathName
            Get
                ' Empty whatever folder was opened, unlike ArcObjects, where PathName gives the
                ' workspace folder.
                Return ""
            End Get
        End Property

        Public ReadOnly Property ConnectionProperties As esriSystem.IPropertySet Implements IWorkspace.ConnectionProperties
            Get
                Return New esriSystem.PropertySet
            End Get
        End Property

        Public ReadOnly Property Datasets(ByVal datasetType As esriDatasetType) As IEnumDataset Implements IWorkspace.Datasets
            Get
                Return New EnumDataset(New List(Of IDataset))
            End Get
        End Property
    End Class

    ''' <summary>ArcInfo coverages. Nothing in this code makes one, so none is ever found.</summary>
    Public Class ArcInfoWorkspaceFactory
        Implements IWorkspaceFactory

        Public Function IsWorkspace(ByVal fileName As String) As Boolean Implements IWorkspaceFactory.IsWorkspace
            Return False
        End Function

        Public Function OpenFromFile(ByVal fileName As String, ByVal hWnd As Integer) As IWorkspace Implements IWorkspaceFactory.OpenFromFile
            Throw New COMException("The coverage workspace " & fileName & " was not found.")
        End Function

        Public Function Open(ByVal connectionProperties As esriSystem.IPropertySet, ByVal hWnd As Integer) As IWorkspace Implements IWorkspaceFactory.Open
            Throw New COMException("The coverage workspace was not found.")
        End Function

        Public Function Create(ByVal parentDirectory As String, ByVal name As String, ByVal connectionProperties As esriSystem.IPropertySet, ByVal hWnd As Integer) As IWorkspaceName Implements IWorkspaceFactory.Create
            Throw New COMException("Coverages are not made here.")
        End Function
    End Class
End Namespace
