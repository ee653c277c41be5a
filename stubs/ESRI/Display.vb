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

    Public Class SimpleLineSymbolClass
        Public Sub New()
            Throw New NotImplementedException("ESRI.ArcGIS.Display.SimpleLineSymbolClass stand-in")
        End Sub
    End Class

    Public Class SimpleFillSymbolClass
        Public Sub New()
            Throw New NotImplementedException("ESRI.ArcGIS.Display.SimpleFillSymbolClass stand-in")
        End Sub
    End Class

    Public Class SimpleMarkerSymbolClass
        Public Sub New()
            Throw New NotImplementedException("ESRI.ArcGIS.Display.SimpleMarkerSymbolClass stand-in")
        End Sub
    End Class

    Public Class RgbColorClass
        Public Sub New()
            Throw New NotImplementedException("ESRI.ArcGIS.Display.RgbColorClass stand-in")
        End Sub
    End Class
End Namespace
