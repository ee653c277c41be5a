' Stand-in for the GIS host program's rasters (ESRI.ArcGIS.DataSourcesRaster, the raster parts of
' Geodatabase and Carto): a raster workspace is a folder, and a raster dataset is kept in the ESRI
' ASCII grid form that RasterUtilsClass reads. A GRID named N is the folder N holding N.asc; a
' TIFF or IMAGINE image is the file of its own name holding the same text.
Imports System.Globalization
Imports System.IO
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Geodatabase
    Public Class DblPnt
        Implements IPnt

        Public Property X As Double Implements IPnt.X
        Public Property Y As Double Implements IPnt.Y
    End Class

    ''' <summary>A raster dataset: its grid of values and where they lie.</summary>
    Public Class RasterDataset
        Implements IRasterDataset, ITemporaryDataset, IRasterBandCollection, IGeoDataset, IDataset

        Private Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture
        Friend ReadOnly Folder As String
        Friend ReadOnly FileName As String
        Friend Cols, Rows As Integer
        Friend XLL, YLL, CellSize, NoData As Double
        ''' <summary>Values(col, row), row 0 at the top.</summary>
        Friend Values As Double(,)

        ''' <summary>The dataset named fileName in folder: a GRID folder or a file.</summary>
        Friend Sub New(ByVal folder As String, ByVal fileName As String)
            Me.Folder = folder
            Me.FileName = fileName
            If Not IO.Directory.Exists(GridFolder) AndAlso Not IO.File.Exists(PathOf(folder, fileName)) Then Throw New COMException("The raster dataset " & fileName & " was not found.")
            Dim lines As String() = IO.File.ReadAllLines(DataFile)
            Dim header = Function(i As Integer) lines(i).Split({" "c}, StringSplitOptions.RemoveEmptyEntries)(1)
            Cols = Integer.Parse(header(0), Inv)
            Rows = Integer.Parse(header(1), Inv)
            XLL = Double.Parse(header(2), Inv)
            YLL = Double.Parse(header(3), Inv)
            CellSize = Double.Parse(header(4), Inv)
            NoData = Double.Parse(header(5), Inv)
            ReDim Values(Cols - 1, Rows - 1)
            For r As Integer = 0 To Rows - 1
                Dim cells As String() = lines(6 + r).Split({" "c}, StringSplitOptions.RemoveEmptyEntries)
                For c As Integer = 0 To Cols - 1
                    Values(c, r) = Double.Parse(cells(c), Inv)
                Next
            Next
        End Sub

        Friend Shared Function PathOf(ByVal folder As String, ByVal name As String) As String
            Return IO.Path.Combine(folder.Replace("\"c, IO.Path.DirectorySeparatorChar), name)
        End Function

        Private ReadOnly Property GridFolder As String
            Get
                Return PathOf(Folder, FileName)
            End Get
        End Property

        Private ReadOnly Property DataFile As String
            Get
                Return If(IO.Directory.Exists(GridFolder), IO.Path.Combine(GridFolder, FileName & ".asc"), GridFolder)
            End Get
        End Property

        ''' <summary>Writes a grid in ASCII form: as a GRID folder, or as a file of the given name.</summary>
        Friend Shared Sub Write(ByVal folder As String, ByVal name As String, ByVal grid As Boolean, ByVal cols As Integer, ByVal rows As Integer, ByVal xll As Double, ByVal yll As Double, ByVal cellSize As Double, ByVal noData As Double, ByVal values As Double(,))
            Dim target As String = PathOf(folder, name)
            If grid Then
                IO.Directory.CreateDirectory(target)
                target = IO.Path.Combine(target, name & ".asc")
            End If
            Dim lines As New List(Of String) From {
                "ncols " & cols, "nrows " & rows, "xllcorner " & xll.ToString(Inv), "yllcorner " & yll.ToString(Inv),
                "cellsize " & cellSize.ToString(Inv), "NODATA_value " & noData.ToString(Inv)}
            For r As Integer = 0 To rows - 1
                Dim row As New Text.StringBuilder
                For c As Integer = 0 To cols - 1
                    row.Append(If(values Is Nothing, noData, values(c, r)).ToString(Inv)).Append(" ")
                Next
                lines.Add(row.ToString())
            Next
            IO.File.WriteAllLines(target, lines)
        End Sub

        Public Function CanCopy() As Boolean Implements IRasterDataset.CanCopy
            Return True
        End Function

        ''' <summary>Copies the dataset as a GRID into the workspace's folder.</summary>
        Public Function Copy(ByVal name As String, ByVal workspace As IWorkspace) As IDataset Implements IRasterDataset.Copy
            Dim target As String = CType(workspace, DataSourcesRaster.RasterWorkspace).Folder
            Write(target, name, True, Cols, Rows, XLL, YLL, CellSize, NoData, Values)
            Return New RasterDataset(target, name)
        End Function

        ''' <summary>Stores the dataset under name (extension included) in the workspace's folder.</summary>
        Public Function MakePermanentAs(ByVal name As String, ByVal workspace As IWorkspace, ByVal format As String) As IDataset Implements ITemporaryDataset.MakePermanentAs
            Dim target As String = CType(workspace, DataSourcesRaster.RasterWorkspace).Folder
            ' Any format other than GRID is written as ASCII grid text under the given name, not
            ' in the TIFF or IMAGINE encoding that ArcObjects writes.
            Write(target, name, format = "GRID", Cols, Rows, XLL, YLL, CellSize, NoData, Values)
            Return New RasterDataset(target, name)
        End Function

        Public ReadOnly Property Item(ByVal index As Integer) As IRasterBand Implements IRasterBandCollection.Item
            Get
                ' The index is ignored, and a band over the whole dataset comes back for any
                ' index; ArcObjects returns the band at that index.
                Return New RasterBand(Me)
            End Get
        End Property

        Public ReadOnly Property SpatialReference As ISpatialReference Implements IGeoDataset.SpatialReference
            Get
                ' SpatialReference is always Nothing in this stub, whereas ArcObjects gives the
                ' dataset's spatial reference object.
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property Name As String Implements IDataset.Name
            Get
                Return FileName
            End Get
        End Property

        Public ReadOnly Property Category As String Implements IDataset.Category
            Get
                Return "Raster Dataset"
            End Get
        End Property

        Public ReadOnly Property Workspace As IWorkspace Implements IDataset.Workspace
            Get
                Return New DataSourcesRaster.RasterWorkspace(Folder)
            End Get
        End Property

        Public Sub Delete() Implements IDataset.Delete
            If IO.Directory.Exists(GridFolder) Then IO.Directory.Delete(GridFolder, True) Else IO.File.Delete(GridFolder)
        End Sub
    End Class

    ''' <summary>A raster: the dataset it reads.</summary>
    Public Class Raster
        Implements IRaster, IRasterBandCollection

        Friend ReadOnly Dataset As RasterDataset

        Public Sub New(ByVal dataset As IRasterDataset)
            Me.Dataset = CType(dataset, RasterDataset)
        End Sub

        Public ReadOnly Property Item(ByVal index As Integer) As IRasterBand Implements IRasterBandCollection.Item
            Get
                ' The index is ignored here too, unlike ArcObjects, which returns the raster's
                ' band at that index.
                Return New RasterBand(Dataset)
            End Get
        End Property
    End Class

    Public Class RasterBand
        Implements IRasterBand, DataSourcesRaster.IRawPixels, IRasterProps

        Private ReadOnly m_dataset As RasterDataset

        Friend Sub New(ByVal dataset As RasterDataset)
            m_dataset = dataset
        End Sub

        Public ReadOnly Property RasterDataset As IRasterDataset Implements IRasterBand.RasterDataset
            Get
                Return m_dataset
            End Get
        End Property

        Public ReadOnly Property Width As Integer Implements IRasterProps.Width
            Get
                Return m_dataset.Cols
            End Get
        End Property

        Public ReadOnly Property Height As Integer Implements IRasterProps.Height
            Get
                Return m_dataset.Rows
            End Get
        End Property

        Public ReadOnly Property MeanCellSize As IPnt Implements IRasterProps.MeanCellSize
            Get
                Return New DblPnt With {.X = m_dataset.CellSize, .Y = m_dataset.CellSize}
            End Get
        End Property

        Public ReadOnly Property PixelType As rstPixelType Implements IRasterProps.PixelType
            Get
                ' PixelType is always PT_FLOAT here, whatever values the grid holds, unlike
                ' ArcObjects, which reports the band's actual pixel type.
                Return rstPixelType.PT_FLOAT
            End Get
        End Property

        ''' <summary>A block of size.X columns and size.Y rows.</summary>
        Public Function CreatePixelBlock(ByVal size As IPnt) As IPixelBlock Implements DataSourcesRaster.IRawPixels.CreatePixelBlock
            Return New PixelBlock(CInt(size.X), CInt(size.Y))
        End Function

        ''' <summary>Fills the block from the pixel at column topLeft.X, row topLeft.Y.</summary>
        Public Sub Read(ByVal topLeft As IPnt, ByVal block As IPixelBlock) Implements DataSourcesRaster.IRawPixels.Read
            Dim b As PixelBlock = CType(block, PixelBlock)
            For c As Integer = 0 To b.Values.GetLength(0) - 1
                For r As Integer = 0 To b.Values.GetLength(1) - 1
                    b.Values(c, r) = m_dataset.Values(CInt(topLeft.X) + c, CInt(topLeft.Y) + r)
                Next
            Next
        End Sub
    End Class

    Public Class PixelBlock
        Implements IPixelBlock

        Friend ReadOnly Values As Double(,)

        Friend Sub New(ByVal cols As Integer, ByVal rows As Integer)
            ReDim Values(cols - 1, rows - 1)
        End Sub

        ''' <summary>The block's values, indexed (column, row).</summary>
        Public ReadOnly Property SafeArray(ByVal plane As Integer) As Object Implements IPixelBlock.SafeArray
            Get
                Return Values
            End Get
        End Property
    End Class
End Namespace

Namespace ESRI.ArcGIS.DataSourcesRaster
    ''' <summary>A folder of rasters.</summary>
    Public Class RasterWorkspace
        Implements IWorkspace, IRasterWorkspace, IRasterWorkspace2

        Friend ReadOnly Folder As String

        Friend Sub New(ByVal folder As String)
            Me.Folder = folder
        End Sub

        Public ReadOnly Property PathName As String Implements IWorkspace.PathName
            Get
                Return Folder
            End Get
        End Property

        Public ReadOnly Property ConnectionProperties As esriSystem.IPropertySet Implements IWorkspace.ConnectionProperties
            Get
                Dim p As New esriSystem.PropertySet
                p.SetProperty("DATABASE", Folder)
                Return p
            End Get
        End Property

        Public ReadOnly Property Datasets(ByVal datasetType As esriDatasetType) As IEnumDataset Implements IWorkspace.Datasets
            Get
                ' This stub always returns an empty enumeration, for any datasetType, while
                ' ArcObjects lists the workspace's datasets of that type.
                Return New EnumDataset(New List(Of IDataset))
            End Get
        End Property

        Public Function OpenRasterDataset(ByVal name As String) As IRasterDataset Implements IRasterWorkspace.OpenRasterDataset
            Return New RasterDataset(Folder, name)
        End Function

        ''' <summary>A new raster of NoData cells, the origin its lower left corner.</summary>
        Public Function CreateRasterDataset(ByVal name As String, ByVal format As String, ByVal origin As IPoint, ByVal columnCount As Integer, ByVal rowCount As Integer, ByVal cellsizeX As Double, ByVal cellsizeY As Double, ByVal numBands As Integer, ByVal pixelType As rstPixelType, ByVal spatialReference As ISpatialReference, ByVal permanent As Boolean) As IRasterDataset Implements IRasterWorkspace2.CreateRasterDataset
            ' Only GRID is told apart from other formats, which are all written as ASCII text.
            ' numBands, pixelType, spatialReference, permanent and cellsizeY are ignored, and
            ' NoData is fixed at -9999, unlike ArcObjects, which honours these arguments.
            RasterDataset.Write(Folder, name, format = "GRID", columnCount, rowCount, origin.X, origin.Y, cellsizeX, -9999, Nothing)
            Return New RasterDataset(Folder, name)
        End Function
    End Class

    Public Class RasterWorkspaceFactory
        Inherits FolderWorkspaceFactory

        Protected Overrides Function OpenFolder(ByVal folder As String) As IWorkspace
            Return New RasterWorkspace(folder)
        End Function
    End Class
End Namespace

Namespace ESRI.ArcGIS.Carto
    Public Class RasterLayerClass
        Implements ILayer, IRasterLayer

        Public Property Name As String Implements ILayer.Name
        Private m_raster As Raster

        ''' <summary>A layer over the raster at path: a GRID folder or a raster file.</summary>
        Public Sub CreateFromFilePath(ByVal path As String) Implements IRasterLayer.CreateFromFilePath
            Dim full As String = path.Replace("\"c, IO.Path.DirectorySeparatorChar).TrimEnd(IO.Path.DirectorySeparatorChar)
            m_raster = New Raster(New RasterDataset(IO.Path.GetDirectoryName(full), IO.Path.GetFileName(full)))
            Name = IO.Path.GetFileName(full)
        End Sub

        Public Sub CreateFromRaster(ByVal raster As IRaster) Implements IRasterLayer.CreateFromRaster
            m_raster = CType(raster, Raster)
            Name = m_raster.Dataset.Name
        End Sub

        Public ReadOnly Property Raster As IRaster Implements IRasterLayer.Raster
            Get
                Return m_raster
            End Get
        End Property
    End Class
End Namespace
