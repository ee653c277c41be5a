' Stand-in for the GIS host program's application, map document, maps and layers
' (ESRI.ArcGIS.Framework, ArcMapUI and Carto): held in memory and built by the host.
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

Namespace ESRI.ArcGIS.Framework
    Public Class Application
        Implements IApplication

        Public ReadOnly Property Document As IDocument = New MxDocument Implements IApplication.Document
        Public ReadOnly Property StatusBar As IStatusBar = New StatusBar Implements IApplication.StatusBar
    End Class

    ''' <summary>The status bar: what it shows is kept, for the host to read.</summary>
    Public Class StatusBar
        Implements IStatusBar

        Public ReadOnly Messages As New List(Of String)
        Public ProgressVisible As Boolean
        Public ProgressSteps As Integer

        ''' <summary>
        ''' The pane argument is ignored: the getter gives the last message set in any pane and the
        ''' setter only appends to Messages, while ArcObjects keeps one message per pane.
        ''' </summary>
        Public Property Message(ByVal pane As Integer) As String Implements IStatusBar.Message
            Get
                Return Messages.LastOrDefault()
            End Get
            Set(ByVal value As String)
                Messages.Add(value)
            End Set
        End Property

        Public Sub ShowProgressBar(ByVal msg As String, ByVal min As Integer, ByVal max As Integer, ByVal stp As Integer, ByVal onePanel As Boolean) Implements IStatusBar.ShowProgressBar
            ' The message, range and step are ignored, so ProgressSteps counts calls to
            ' StepProgressBar rather than advancing by the step size as ArcObjects' bar does.
            ProgressVisible = True
            ProgressSteps = 0
        End Sub

        Public Sub StepProgressBar() Implements IStatusBar.StepProgressBar
            ProgressSteps += 1
        End Sub

        Public Sub HideProgressBar() Implements IStatusBar.HideProgressBar
            ProgressVisible = False
        End Sub
    End Class
End Namespace

Namespace ESRI.ArcGIS.ArcMapUI
    Public Class MxDocument
        Implements IMxDocument, Framework.IDocument

        Public ReadOnly MapList As New List(Of Map) From {New Map With {.Name = "Layers"}}

        Public ReadOnly Property Maps As IMaps Implements IMxDocument.Maps
            Get
                Return New Carto.Maps(MapList)
            End Get
        End Property

        Public ReadOnly Property FocusMap As IMap Implements IMxDocument.FocusMap
            Get
                Return MapList(0)
            End Get
        End Property

        Public ReadOnly Property ActiveView As IActiveView Implements IMxDocument.ActiveView
            Get
                Return MapList(0)
            End Get
        End Property

        ''' <summary>
        ''' An empty body: ArcObjects redraws the table of contents here, but this stub has none to
        ''' redraw.
        ''' </summary>
        Public Sub UpdateContents() Implements IMxDocument.UpdateContents
        End Sub
    End Class
End Namespace

Namespace ESRI.ArcGIS.Carto
    Public Class Maps
        Implements IMaps

        Private ReadOnly m_maps As List(Of Map)

        Friend Sub New(ByVal maps As List(Of Map))
            m_maps = maps
        End Sub

        Public ReadOnly Property Count As Integer Implements IMaps.Count
            Get
                Return m_maps.Count
            End Get
        End Property

        Public ReadOnly Property Item(ByVal index As Integer) As IMap Implements IMaps.Item
            Get
                Return m_maps(index)
            End Get
        End Property
    End Class

    Public Class Map
        Implements IMap, IBasicMap, IActiveView

        Public Name As String
        Public ReadOnly LayerList As New List(Of ILayer)

        Public Sub AddLayer(ByVal layer As ILayer) Implements IMap.AddLayer, IBasicMap.AddLayer
            LayerList.Insert(0, layer)
        End Sub

        Public ReadOnly Property Layer(ByVal index As Integer) As ILayer Implements IMap.Layer
            Get
                Return LayerList(index)
            End Get
        End Property

        Public ReadOnly Property LayerCount As Integer Implements IMap.LayerCount
            Get
                Return LayerList.Count
            End Get
        End Property

        ''' <summary>The feature layers, those inside group layers too when recursive.</summary>
        Public ReadOnly Property Layers(ByVal uid As UID, ByVal recursive As Boolean) As IEnumLayer Implements IMap.Layers
            Get
                ' The uid is ignored and only feature layers are returned, group layers never;
                ' ArcObjects filters by the layer type the UID names and returns every layer when
                ' it is Nothing.
                Dim found As New List(Of ILayer)
                Dim add As Action(Of IEnumerable(Of ILayer)) = Nothing
                add = Sub(members)
                          For Each l As ILayer In members
                              If TypeOf l Is IFeatureLayer Then found.Add(l)
                              If recursive AndAlso TypeOf l Is GroupLayer Then add(CType(l, GroupLayer).LayerList)
                          Next
                      End Sub
                add(LayerList)
                Return New EnumLayer(found)
            End Get
        End Property

        ''' <summary>Nothing is drawn, so there is nothing to refresh.</summary>
        Public Sub Refresh() Implements IActiveView.Refresh
        End Sub

        Public Property ScreenDisplay As IScreenDisplay = New ScreenDisplay Implements IActiveView.ScreenDisplay
    End Class

    Public Class EnumLayer
        Implements IEnumLayer

        Private ReadOnly m_layers As List(Of ILayer)
        Private m_next As Integer

        Friend Sub New(ByVal layers As List(Of ILayer))
            m_layers = layers
        End Sub

        Public Function [Next]() As ILayer Implements IEnumLayer.Next
            If m_next >= m_layers.Count Then Return Nothing
            m_next += 1
            Return m_layers(m_next - 1)
        End Function
    End Class

    Public Class GroupLayer
        Implements ILayer, ICompositeLayer

        Public Property Name As String Implements ILayer.Name
        Public ReadOnly LayerList As New List(Of ILayer)

        Public ReadOnly Property Count As Integer Implements ICompositeLayer.Count
            Get
                Return LayerList.Count
            End Get
        End Property

        Public ReadOnly Property Layer(ByVal index As Integer) As ILayer Implements ICompositeLayer.Layer
            Get
                Return LayerList(index)
            End Get
        End Property
    End Class

    ''' <summary>A layer over a feature class.</summary>
    Public Class FeatureLayer
        Implements ILayer, IFeatureLayer, IGeoFeatureLayer, ITable, IIdentify2

        Public Property Name As String Implements ILayer.Name, IFeatureLayer.Name
        Public Property FeatureClass As IFeatureClass Implements IFeatureLayer.FeatureClass, IGeoFeatureLayer.FeatureClass
        Public Property Selectable As Boolean = True Implements IFeatureLayer.Selectable, IGeoFeatureLayer.Selectable
        Public Property Visible As Boolean = True Implements IFeatureLayer.Visible, IGeoFeatureLayer.Visible
        Public Property Cached As Boolean Implements IFeatureLayer.Cached
        Public Property DataSourceType As String Implements IFeatureLayer.DataSourceType
        Public Property DisplayField As String Implements IFeatureLayer.DisplayField
        Public Property MaximumScale As Double Implements IFeatureLayer.MaximumScale
        Public Property MinimumScale As Double Implements IFeatureLayer.MinimumScale
        Public Property ScaleSymbols As Boolean Implements IFeatureLayer.ScaleSymbols
        Public Property ShowTips As Boolean Implements IFeatureLayer.ShowTips

        ''' <summary>
        ''' The value is dropped, while ArcObjects sets the spatial reference the layer is drawn in.
        ''' </summary>
        Public WriteOnly Property SpatialReference As ISpatialReference Implements IFeatureLayer.SpatialReference
            Set(ByVal value As ISpatialReference)
            End Set
        End Property

        ''' <summary>The features whose shapes meet the geometry, or Nothing when none does.</summary>
        Public Function Identify(ByVal geometry As IGeometry, ByVal trackCancel As Object) As IArray Implements IIdentify2.Identify
            Dim filter As New SpatialFilter With {.Geometry = geometry, .SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects}
            Dim found As New ArrayClass
            Dim cursor As IFeatureCursor = FeatureClass.Search(filter, False)
            Dim f As IFeature = cursor.NextFeature
            While f IsNot Nothing
                found.Items.Add(New FeatureIdentifyObj(f))
                f = cursor.NextFeature
            End While
            Return If(found.Items.Count = 0, Nothing, found)
        End Function
    End Class

    Public Class FeatureIdentifyObj
        Implements IFeatureIdentifyObj, IRowIdentifyObject

        Private ReadOnly m_feature As IFeature

        Friend Sub New(ByVal feature As IFeature)
            m_feature = feature
        End Sub

        Public ReadOnly Property Row As IFeature Implements IRowIdentifyObject.Row
            Get
                Return m_feature
            End Get
        End Property
    End Class

    Public Class FeatureLayerClass
        Inherits FeatureLayer
    End Class
End Namespace
