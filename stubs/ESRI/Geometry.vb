' Stand-in for the GIS host program's ESRI.ArcGIS.Geometry: points, geometry bags and the shapes
' of features, with the members that src calls. Spatial tests, distances, areas and lengths are
' handed to NetTopologySuite.
Imports NetTopologySuite.Geometries
Imports NetTopologySuite.IO
Imports NtsGeometry = NetTopologySuite.Geometries.Geometry

Namespace ESRI.ArcGIS.Geometry
    ''' <summary>
    ''' Only four of ArcObjects' geometry types are defined here, with ArcObjects' values;
    ''' multipoints, envelopes and bags have no member of their own.
    ''' </summary>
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
        Property SpatialReference As ISpatialReference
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

    ''' <summary>The geometry of a feature: a polyline, a polygon or a point read from its WKT.</summary>
    Public Class Shape
        Implements IGeometry, IProximityOperator

        Friend ReadOnly Nts As NtsGeometry

        Friend Sub New(ByVal nts As NtsGeometry)
            Me.Nts = nts
        End Sub

        Public ReadOnly Property GeometryType As esriGeometryType Implements IGeometry.GeometryType
            Get
                Return Shapes.TypeOf(Nts)
            End Get
        End Property

        Public Function ReturnDistance(ByVal other As IGeometry) As Double Implements IProximityOperator.ReturnDistance
            Return Nts.Distance(Shapes.ToNts(other))
        End Function
    End Class

    Public Class Point
        Implements IPoint, IGeometry, IProximityOperator

        Public Property X As Double Implements IPoint.X
        Public Property Y As Double Implements IPoint.Y

        Public ReadOnly Property GeometryType As esriGeometryType Implements IGeometry.GeometryType
            Get
                Return esriGeometryType.esriGeometryPoint
            End Get
        End Property

        ''' <summary>The point's envelope: no width or height, at the point.</summary>
        Public ReadOnly Property Envelope As IEnvelope Implements IPoint.Envelope
            Get
                Return New Envelope With {.XMin = X, .XMax = X, .YMin = Y, .YMax = Y}
            End Get
        End Property

        Public Function ReturnDistance(ByVal other As IGeometry) As Double Implements IProximityOperator.ReturnDistance
            Return Shapes.ToNts(Me).Distance(Shapes.ToNts(other))
        End Function
    End Class

    ''' <summary>A rectangle; width and height change it about its centre.</summary>
    Public Class Envelope
        Implements IEnvelope, IGeometry

        Public XMin, XMax, YMin, YMax As Double

        Public Property SpatialReference As ISpatialReference Implements IEnvelope.SpatialReference

        Public Property Width As Double Implements IEnvelope.Width
            Get
                Return XMax - XMin
            End Get
            Set(ByVal value As Double)
                Dim c As Double = (XMin + XMax) / 2
                XMin = c - value / 2
                XMax = c + value / 2
            End Set
        End Property

        Public Property Height As Double Implements IEnvelope.Height
            Get
                Return YMax - YMin
            End Get
            Set(ByVal value As Double)
                Dim c As Double = (YMin + YMax) / 2
                YMin = c - value / 2
                YMax = c + value / 2
            End Set
        End Property

        Public Sub CenterAt(ByVal p As IPoint) Implements IEnvelope.CenterAt
            Dim w As Double = Width, h As Double = Height
            XMin = p.X - w / 2
            XMax = p.X + w / 2
            YMin = p.Y - h / 2
            YMax = p.Y + h / 2
        End Sub

        Public ReadOnly Property GeometryType As esriGeometryType Implements IGeometry.GeometryType
            Get
                ' An envelope reports itself as a polygon in this stub, whereas ArcObjects gives
                ' esriGeometryEnvelope; Shapes.ToNts turns it into a rectangle polygon for spatial
                ' tests.
                Return esriGeometryType.esriGeometryPolygon
            End Get
        End Property
    End Class

    ''' <summary>A collection of geometries, which spatial tests read as their union.</summary>
    Public Class GeometryBag
        Implements IGeometryCollection, IGeometry

        Friend ReadOnly Members As New List(Of IGeometry)

        Public Sub AddGeometry(ByVal geometry As IGeometry, Optional ByRef before As Object = Nothing, Optional ByRef after As Object = Nothing) Implements IGeometryCollection.AddGeometry
            ' The before and after arguments are ignored and the geometry is always appended,
            ' unlike ArcObjects, which inserts it before or after the member they index.
            Members.Add(geometry)
        End Sub

        Public ReadOnly Property Geometry(ByVal index As Integer) As IGeometry Implements IGeometryCollection.Geometry
            Get
                Return Members(index)
            End Get
        End Property

        Public ReadOnly Property GeometryCount As Integer Implements IGeometryCollection.GeometryCount
            Get
                Return Members.Count
            End Get
        End Property

        Public ReadOnly Property GeometryType As esriGeometryType Implements IGeometry.GeometryType
            Get
                ' A bag reports esriGeometryNull in this stub, whereas ArcObjects gives
                ' esriGeometryBag, which the enum above does not define.
                Return esriGeometryType.esriGeometryNull
            End Get
        End Property
    End Class

    ''' <summary>Between the stand-in's geometries, NetTopologySuite's and their WKT text.</summary>
    Public NotInheritable Class Shapes
        Private Shared ReadOnly Factory As New GeometryFactory

        Public Shared Function FromWkt(ByVal wkt As String) As IGeometry
            If String.IsNullOrEmpty(wkt) Then Return Nothing
            Dim g As NtsGeometry = New WKTReader().Read(wkt)
            If TypeOf g Is NetTopologySuite.Geometries.Point Then
                Return New Point With {.X = g.Coordinate.X, .Y = g.Coordinate.Y}
            End If
            Return New Shape(g)
        End Function

        Public Shared Function ToWkt(ByVal geometry As IGeometry) As String
            If geometry Is Nothing Then Return Nothing
            Return ToNts(geometry).AsText()
        End Function

        Friend Shared Function ToNts(ByVal geometry As IGeometry) As NtsGeometry
            If TypeOf geometry Is Shape Then Return CType(geometry, Shape).Nts
            If TypeOf geometry Is Point Then
                Dim p As Point = CType(geometry, Point)
                Return Factory.CreatePoint(New Coordinate(p.X, p.Y))
            End If
            If TypeOf geometry Is Envelope Then
                Dim e As Envelope = CType(geometry, Envelope)
                Return Factory.ToGeometry(New NetTopologySuite.Geometries.Envelope(e.XMin, e.XMax, e.YMin, e.YMax))
            End If
            If TypeOf geometry Is GeometryBag Then
                Dim parts As NtsGeometry() = CType(geometry, GeometryBag).Members.Select(AddressOf ToNts).ToArray()
                Return If(parts.Length = 1, parts(0), NetTopologySuite.Operation.Union.UnaryUnionOp.Union(parts))
            End If
            Throw New NotImplementedException("ESRI.ArcGIS.Geometry stand-in: " & geometry.GetType().Name)
        End Function

        Friend Shared Function [TypeOf](ByVal g As NtsGeometry) As esriGeometryType
            If TypeOf g Is NetTopologySuite.Geometries.Point Then Return esriGeometryType.esriGeometryPoint
            If TypeOf g Is ILineal Then Return esriGeometryType.esriGeometryPolyline
            If TypeOf g Is IPolygonal Then Return esriGeometryType.esriGeometryPolygon
            Return esriGeometryType.esriGeometryNull
        End Function

        ''' <summary>Where two shapes meet, in the first one's dimension; Nothing where they do not.</summary>
        Public Shared Function Intersection(ByVal first As IGeometry, ByVal second As IGeometry) As IGeometry
            If first Is Nothing OrElse second Is Nothing Then Return Nothing
            Dim a As NtsGeometry = ToNts(first)
            Dim parts As New List(Of NtsGeometry)
            Dim meet As NtsGeometry = a.Intersection(ToNts(second))
            For i As Integer = 0 To meet.NumGeometries - 1
                If meet.GetGeometryN(i).Dimension = a.Dimension AndAlso Not meet.GetGeometryN(i).IsEmpty Then parts.Add(meet.GetGeometryN(i))
            Next
            If parts.Count = 0 Then Return Nothing
            Dim piece As NtsGeometry = Factory.BuildGeometry(parts)
            If TypeOf piece Is NetTopologySuite.Geometries.Point Then Return New Point With {.X = piece.Coordinate.X, .Y = piece.Coordinate.Y}
            Return New Shape(piece)
        End Function

        Public Shared Function Length(ByVal geometry As IGeometry) As Double
            Return If(geometry Is Nothing, 0, ToNts(geometry).Length)
        End Function

        Public Shared Function Area(ByVal geometry As IGeometry) As Double
            Return If(geometry Is Nothing, 0, ToNts(geometry).Area)
        End Function
    End Class
End Namespace
