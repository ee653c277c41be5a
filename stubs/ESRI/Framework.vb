' Stand-in for the GIS host program's ESRI.ArcGIS.Framework and ArcMapUI interfaces: the
' application, its document and status bar, with the members that src calls.
Namespace ESRI.ArcGIS.Framework
    Public Interface IApplication
        ReadOnly Property Document As IDocument
        ReadOnly Property StatusBar As IStatusBar
    End Interface

    Public Interface IDocument
    End Interface

    Public Interface IStatusBar
        Property Message(ByVal pane As Integer) As String
        Sub ShowProgressBar(ByVal msg As String, ByVal min As Integer, ByVal max As Integer, ByVal stp As Integer, ByVal onePanel As Boolean)
        Sub StepProgressBar()
        Sub HideProgressBar()
    End Interface
End Namespace

Namespace ESRI.ArcGIS.ArcMapUI
    Public Interface IMxDocument
        ReadOnly Property ActiveView As ESRI.ArcGIS.Carto.IActiveView
        ReadOnly Property FocusMap As ESRI.ArcGIS.Carto.IMap
        ReadOnly Property Maps As ESRI.ArcGIS.Carto.IMaps
        Sub UpdateContents()
    End Interface
End Namespace
