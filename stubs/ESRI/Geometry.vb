' Stand-in for the GIS host program's ESRI.ArcGIS.Geometry: points, envelopes, geometry
' collections and spatial references, with the members that src calls.
Namespace ESRI.ArcGIS.Geometry
    Public Enum esriGeometryType
        esriGeometryNull = 0
        esriGeometryPoint = 1
        esriGeometryPolyline = 3
        esriGeometryPolygon = 4
    End Enum

    Public Interface IGeometry
        ReadOnly Property GeometryType As esriGeometryType
    End Interface

    Public Interface IPoint
        ReadOnly Property Envelope As IEnvelope
        Property X As Double
        Property Y As Double
    End Interface

    Public Interface IEnvelope
        Sub CenterAt(ByVal p As IPoint)
        Property Height As Double
        Property Width As Double
    End Interface

    Public Interface IGeometryCollection
        Sub AddGeometry(ByVal geometry As IGeometry, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing)
        ReadOnly Property Geometry(ByVal index As Integer) As IGeometry
        ReadOnly Property GeometryCount As Integer
    End Interface

    Public Interface IProximityOperator
        Function ReturnDistance(ByVal other As IGeometry) As Double
    End Interface

    Public Interface ISpatialReference
        ReadOnly Property ZCoordinateUnit As ILinearUnit
    End Interface

    Public Interface ISpatialReference2
        Inherits ISpatialReference
    End Interface

    Public Interface ILinearUnit
    End Interface

    ''' <summary>A point: its coordinates as the host keeps them.</summary>
    Public Class Point
        Implements IPoint

        Public Property X As Double Implements IPoint.X
        Public Property Y As Double Implements IPoint.Y

        Public ReadOnly Property Envelope As IEnvelope Implements IPoint.Envelope
            Get
                Throw New NotImplementedException("ESRI.ArcGIS.Geometry.Point.Envelope stand-in")
            End Get
        End Property
    End Class

    Public Class GeometryBag
        Public Sub New()
            Throw New NotImplementedException("ESRI.ArcGIS.Geometry.GeometryBag stand-in")
        End Sub
    End Class
End Namespace
