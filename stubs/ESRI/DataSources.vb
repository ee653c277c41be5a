' Stand-in for the GIS host program's workspace factories (ESRI.ArcGIS.DataSourcesGDB,
' DataSourcesFile, DataSourcesRaster) and raster workspaces, with the members that src calls.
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

    Public Class RasterWorkspaceFactory
        Public Sub New()
            Throw New NotImplementedException("ESRI.ArcGIS.DataSourcesRaster.RasterWorkspaceFactory stand-in")
        End Sub
    End Class
End Namespace

Namespace ESRI.ArcGIS.DataSourcesFile
    Public Class ShapefileWorkspaceFactory
        Public Sub New()
            Throw New NotImplementedException("ESRI.ArcGIS.DataSourcesFile.ShapefileWorkspaceFactory stand-in")
        End Sub
    End Class

    Public Class TinWorkspaceFactory
        Public Sub New()
            Throw New NotImplementedException("ESRI.ArcGIS.DataSourcesFile.TinWorkspaceFactory stand-in")
        End Sub
    End Class

    Public Class ArcInfoWorkspaceFactory
        Public Sub New()
            Throw New NotImplementedException("ESRI.ArcGIS.DataSourcesFile.ArcInfoWorkspaceFactory stand-in")
        End Sub
    End Class
End Namespace
