' Stand-in for the GIS host program's ESRI.ArcGIS.Display: the screen display and the symbols
' that src draws with.
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Display
    Public Interface IScreenDisplay
        ReadOnly Property ActiveCache As Short
        ReadOnly Property DisplayTransformation As IDisplayTransformation
        Sub DrawPoint(ByVal geometry As IGeometry)
        Sub DrawPolygon(ByVal geometry As IGeometry)
        Sub DrawPolyline(ByVal geometry As IGeometry)
        Sub FinishDrawing()
        Sub SetSymbol(ByVal symbol As ISymbol)
        Sub StartDrawing(ByVal hDC As Integer, ByVal cacheID As Short)
    End Interface

    Public Interface IDisplayTransformation
        ReadOnly Property DeviceFrame As tagRECT
        ReadOnly Property VisibleBounds As IEnvelope
    End Interface

    ''' <summary>
    ''' Only left and right are kept; the Windows RECT that ArcObjects returns also has top and
    ''' bottom.
    ''' </summary>
    Public Structure tagRECT
        Public left As Integer
        Public right As Integer
    End Structure

    Public Interface ISymbol
        Property ROP2 As esriRasterOpCode
    End Interface

    Public Interface ISimpleLineSymbol
        Property Width As Double
    End Interface

    Public Interface ISimpleFillSymbol
        Property Outline As Object
    End Interface

    Public Interface ISimpleMarkerSymbol
        Property Style As esriSimpleMarkerStyle
    End Interface

    Public Interface IRgbColor
        Property Green As Integer
    End Interface

    Public Enum esriRasterOpCode
        esriROPNotXOrPen = 10
    End Enum

    Public Enum esriSimpleMarkerStyle
        esriSMSCircle = 0
    End Enum

    ''' <summary>
    ''' The screen display of the host's map: the device frame and visible bounds the host sets.
    ''' Drawing shows nothing; each geometry drawn is kept, for the host to read.
    ''' </summary>
    Public Class ScreenDisplay
        Implements IScreenDisplay, IDisplayTransformation

        Public Property DeviceFrame As tagRECT Implements IDisplayTransformation.DeviceFrame
        Public Property VisibleBounds As IEnvelope Implements IDisplayTransformation.VisibleBounds
        Public ReadOnly Drawn As New List(Of IGeometry)
        Public Symbol As ISymbol

        Public ReadOnly Property ActiveCache As Short Implements IScreenDisplay.ActiveCache
            Get
                Return 0
            End Get
        End Property

        Public ReadOnly Property DisplayTransformation As IDisplayTransformation Implements IScreenDisplay.DisplayTransformation
            Get
                Return Me
            End Get
        End Property

        Public Sub StartDrawing(ByVal hDC As Integer, ByVal cacheID As Short) Implements IScreenDisplay.StartDrawing
        End Sub

        Public Sub FinishDrawing() Implements IScreenDisplay.FinishDrawing
        End Sub

        Public Sub SetSymbol(ByVal symbol As ISymbol) Implements IScreenDisplay.SetSymbol
            Me.Symbol = symbol
        End Sub

        Public Sub DrawPoint(ByVal geometry As IGeometry) Implements IScreenDisplay.DrawPoint
            ' Each draw is appended even when a NotXOrPen symbol is set, so drawing a geometry
            ' twice leaves it in Drawn twice, whereas on a real display the second XOR draw erases
            ' the first.
            Drawn.Add(geometry)
        End Sub

        Public Sub DrawPolyline(ByVal geometry As IGeometry) Implements IScreenDisplay.DrawPolyline
            Drawn.Add(geometry)
        End Sub

        Public Sub DrawPolygon(ByVal geometry As IGeometry) Implements IScreenDisplay.DrawPolygon
            Drawn.Add(geometry)
        End Sub
    End Class

    Public Class SimpleLineSymbolClass
        Implements ISimpleLineSymbol, ISymbol

        Public Property Width As Double Implements ISimpleLineSymbol.Width
        Public Property ROP2 As esriRasterOpCode Implements ISymbol.ROP2
    End Class

    Public Class SimpleFillSymbolClass
        Implements ISimpleFillSymbol, ISymbol

        Public Property Outline As Object Implements ISimpleFillSymbol.Outline
        Public Property ROP2 As esriRasterOpCode Implements ISymbol.ROP2
    End Class

    Public Class SimpleMarkerSymbolClass
        Implements ISimpleMarkerSymbol, ISymbol

        Public Property Style As esriSimpleMarkerStyle Implements ISimpleMarkerSymbol.Style
        Public Property ROP2 As esriRasterOpCode Implements ISymbol.ROP2
    End Class

    Public Class RgbColorClass
        Implements IRgbColor

        Public Property Green As Integer Implements IRgbColor.Green
    End Class
End Namespace
