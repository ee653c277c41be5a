' Shared helpers for an ArcMap extension: finding layers by name across every map in the document,
' building, adding and saving raster layers and datasets, choosing the feature nearest a clicked
' point, flashing a feature on screen, and running an overlay and two queries. The layer lookups
' walk IMxDocument.Maps and each map's top-level layers, going one level into group layers.
' GetClosestFeature sizes a search box with ConvertPixelsToMapUnits, gathers identified features
' inside it, and passes them to GetClosestFeatureInCollection to pick one. FlashFeature sends a
' feature to FlashLine, FlashPolygon or FlashPoint by its geometry type. Option Strict Off lets
' layers, maps and tables be assigned across interfaces without explicit casts, so a wrong
' interface shows up only as a runtime error.
Option Strict Off
Option Explicit On

Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geometry
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.CatalogUI
Imports System.Runtime.InteropServices.Marshal
Imports System.Threading
Imports System.Windows.Forms

Public Class GISUtilities

    ''' <summary>
    ''' Returns a new feature layer with its properties cleared. The first map is read for its first
    ''' layer, or the first member when that layer is a group, so it must hold at least one layer.
    ''' </summary>
    Public Shared Function NewFeatureLayer(ByVal Application As IApplication) As IFeatureLayer
        ' Create a new feature layer object
        Dim pFLayer As IFeatureLayer
        Dim pMxDoc As IMxDocument
        Dim pMap As IMap
        Dim pLayer As ILayer
        Dim pMaps As IMaps

        pFLayer = New FeatureLayerClass
        pMxDoc = Application.Document
        pMaps = pMxDoc.Maps
        pMap = pMxDoc.Maps.Item(0)
        ' Layer(0) is read without a count check, so an empty first map raises an error here,
        ' before the Try below.
        If (TypeOf pMap.Layer(0) Is ICompositeLayer) Then
            Dim pCL As ICompositeLayer = pMap.Layer(0)
            pLayer = pCL.Layer(0)
        Else
            pLayer = pMap.Layer(0)
        End If

        ' With Option Strict Off, each Nothing becomes its property's default: null for the object
        ' and string properties, False for the Boolean flags and 0 for the scales. The first
        ' assignment that throws skips all the later ones, and the empty Catch hides the error.
        Try
            pFLayer.Cached = False
            pFLayer.DataSourceType = Nothing
            pFLayer.DisplayField = Nothing
            pFLayer.FeatureClass = Nothing
            pFLayer.MaximumScale = Nothing
            pFLayer.MinimumScale = Nothing
            pFLayer.Name = Nothing
            pFLayer.ScaleSymbols = Nothing
            pFLayer.Selectable = Nothing
            pFLayer.ShowTips = Nothing
            pFLayer.SpatialReference = Nothing
            pFLayer.Visible = Nothing
        Catch
        End Try

        NewFeatureLayer = pFLayer
    End Function
    ''' <summary>
    ''' Name matching ignores case. Maps are searched in order, and within each map its layers in
    ''' order, so the first match wins when names repeat. A group layer's own name is tested before
    ''' its members, and only direct members are searched, not groups nested inside them.
    ''' </summary>
    Public Shared Function GetLayer(ByVal Application As IApplication, ByVal str As String, Optional ByVal silent As Boolean = False) As ILayer
        On Error GoTo ErrorHandler

        Dim j As Long
        Dim pLayer As ILayer
        Dim pCLayer As ICompositeLayer
        Dim pMxDoc As IMxDocument
        Dim pMap As IMap
        Dim pMaps As IMaps
        Dim i, k, m, nMaps As Long
        Dim sMsg As String

        pMxDoc = Application.Document
        pMaps = pMxDoc.Maps
        nMaps = pMaps.Count
        For i = 0 To nMaps - 1
            pMap = pMxDoc.Maps.Item(i)
            m = pMap.LayerCount
            For j = 0 To m - 1
                pLayer = pMap.Layer(j)
                If (TypeOf pLayer Is ICompositeLayer) Then
                    ' A group whose own name matches is returned as the group itself, not as one
                    ' of its members.
                    If (UCase(pLayer.Name) = UCase(str)) Then
                        GetLayer = pLayer
                        Exit Function
                    End If
                    pCLayer = pLayer
                    Dim nLayers As Long = pCLayer.Count
                    For k = 0 To nLayers - 1
                        If (UCase(pCLayer.Layer(k).Name) = UCase(str)) Then
                            GetLayer = pCLayer.Layer(k)
                            Exit Function
                        End If
                    Next
                Else
                    If (UCase(pLayer.Name) = UCase(str)) Then
                        GetLayer = pLayer
                        Exit Function
                    End If
                End If
            Next
        Next

        ' Reaching this line means no match was found, so GetLayer is still Nothing and the caller
        ' gets Nothing after the optional message.
        If (Not IsNothing(GetLayer)) Then Exit Function
        sMsg = "Layer: " & str & " not found in the active map.  Check the name"
        ' With silent = True a missing layer returns Nothing without a dialog; errors raised
        ' during the search still show a message box through the handler below.
        If Not silent Then
            MessageBox.Show(sMsg)
        End If
        Exit Function

ErrorHandler:
        MsgBox(Err().Description)
        GetLayer = Nothing
    End Function
    ''' <summary>
    ''' Same walk as GetLayer, but names must match exactly, including case, and a missing layer
    ''' returns Nothing without any message.
    ''' </summary>
    Public Shared Function GetRasterLayer(ByVal Application As IApplication, ByVal str As String) As IRasterLayer
        On Error GoTo ErrorHandler

        Dim j As Long
        Dim pLayer As ILayer
        Dim pCLayer As ICompositeLayer
        Dim pMxDoc As IMxDocument
        Dim pMap As IMap
        Dim pMaps As IMaps
        Dim i, k, m, nMaps As Long

        pMxDoc = Application.Document
        pMaps = pMxDoc.Maps
        nMaps = pMaps.Count
        For i = 0 To nMaps - 1
            pMap = pMxDoc.Maps.Item(i)
            m = pMap.LayerCount
            For j = 0 To m - 1
                pLayer = pMap.Layer(j)
                If (TypeOf pLayer Is ICompositeLayer) Then
                    If (pLayer.Name = str) Then
                        ' A matching group is cast straight to IRasterLayer; any failure in the
                        ' search jumps to the handler, which shows the error and returns Nothing.
                        GetRasterLayer = CType(pLayer, IRasterLayer)
                        Exit Function
                    End If
                    pCLayer = pLayer
                    Dim nLayers As Long = pCLayer.Count
                    For k = 0 To nLayers - 1
                        If (pCLayer.Layer(k).Name = str) Then
                            GetRasterLayer = pCLayer.Layer(k)
                            Exit Function
                        End If
                    Next
                Else
                    If (pLayer.Name = str) Then
                        GetRasterLayer = pLayer
                        Exit Function
                    End If
                End If
            Next
        Next
        Exit Function

ErrorHandler:
        MsgBox(Err().Description)
        GetRasterLayer = Nothing
    End Function
    ''' <summary>
    ''' An instance member, unlike most of this class, so callers need a GISUtilities object. The
    ''' layer goes into the focus map, then the view and the table of contents are refreshed so it
    ''' appears at once.
    ''' </summary>
    Public Sub AddRasterLayer(ByVal pApp As IApplication, ByVal pRaster As ESRI.ArcGIS.Geodatabase.IRaster)

        On Error GoTo ErrorHandler

        Dim pRasterLayer As IRasterLayer = New RasterLayerClass

        ' Create the raster layer from pRaster (above)
        pRasterLayer.CreateFromRaster(pRaster)

        ' Add the layer to ArcMap (need to set a couple variables first)
        Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument
        pMxDoc = CType(pApp.Document, IMxDocument)
        Dim pMap As IBasicMap = pMxDoc.FocusMap
        Dim pView As IActiveView = pMxDoc.ActiveView
        pMap.AddLayer(pRasterLayer)
        pView.Refresh()
        pMxDoc.UpdateContents()

        Exit Sub

ErrorHandler:
        MsgBox("Failed to Add Raster Layer." & Err().Description)

        Exit Sub
    End Sub
    ''' <summary>
    ''' sPath and sFileName are joined with no separator, so sPath must already end with one. There
    ''' is no error handler, so a bad path throws to the caller.
    ''' </summary>
    Public Sub AddRasterLayerFromFile(ByVal pApp As IApplication, ByVal sPath As String, ByVal sFileName As String)

        Dim pRasterLayer As IRasterLayer = New RasterLayerClass

        ' Create the raster layer from the file
        pRasterLayer.CreateFromFilePath(sPath & sFileName)

        ' Add the layer to ArcMap (need to set a couple variables first)
        Dim pMxDoc As IMxDocument
        pMxDoc = CType(pApp.Document, IMxDocument)
        Dim pMap As IMap = pMxDoc.FocusMap
        pMap.AddLayer(pRasterLayer)
        pMxDoc.ActiveView.Refresh()
    End Sub
    Public Function RasterLayerFromFile(ByVal sPath As String, ByVal sFileName As String) As IRasterLayer
        Try
            Dim pRasterLayer As IRasterLayer = New RasterLayerClass

            ' A layer is returned only when the joined path exists as a directory; any other path,
            ' and any exception (after a message box), gives Nothing.
            If System.IO.Directory.Exists(sPath & sFileName) Then
                pRasterLayer.CreateFromFilePath(sPath & sFileName)
                Return pRasterLayer
            End If
        Catch ex As Exception
            MessageBox.Show(ex.ToString)
        End Try
        Return Nothing
    End Function
    ''' <summary>
    ''' The output format comes from the text after the first dot in sOutputName, and the match is
    ''' case-sensitive. For example, "dem.tif" gives "tif" and TIFF output, "dem" gives GRID, while
    ''' "dem.TIF" or "a.b.tif" (which yields "b.tif") are rejected with a message and return False.
    ''' </summary>
    Public Shared Function MakePermanentRaster(ByVal pRaster As IRaster, ByVal sOutputPath As String, ByVal sOutputName As String) As Boolean
        On Error GoTo ErrorHandler

        Dim nIndex As Integer
        Dim pRawRasterBands As IRasterBand
        Dim pRasterBandCollection As IRasterBandCollection
        Dim pRasterDS As IRasterDataset
        Dim pOutputWS As IWorkspace
        Dim sExt As String
        Dim sFileType As String
        Dim pTempRasterDS As ITemporaryDataset

        '   Check the validity of the input
        If sOutputPath = "" Or sOutputName = "" Then
            Return False
        Else
            '   Get the file extension
            nIndex = InStr(sOutputName, ".")
            If nIndex > 0 Then
                sExt = Mid(sOutputName, nIndex + 1)
            Else
                sExt = ""
            End If

            '   Get the output file type
            Select Case sExt
                Case ""
                    sFileType = "GRID"

                Case "tif"
                    sFileType = "TIFF"

                Case "img"
                    sFileType = "IMAGINE Image"

                Case Else
                    MsgBox("Make Permanent Raster: Unsupported file extension")
                    Return False
            End Select
        End If


        '   Get the output workspace
        pOutputWS = SetRasterWorkspace(sOutputPath)

        '   Get the raster dataset to save
        pRasterBandCollection = CType(pRaster, IRasterBandCollection)
        ' The dataset is reached through band 0, so the raster needs at least one band; all bands
        ' share that dataset.
        pRawRasterBands = pRasterBandCollection.Item(0)
        pRasterDS = pRawRasterBands.RasterDataset

        If sFileType = "GRID" Then
            ' GRID output copies the dataset under the new name when it can be copied, and returns
            ' False otherwise; other formats convert the temporary dataset in place with the
            ' chosen format string.
            If pRasterDS.CanCopy Then pRasterDS.Copy(sOutputName, pOutputWS) Else Return False
        Else
            '   Make the raster dataset permanent
            pTempRasterDS = CType(pRasterDS, ITemporaryDataset)
            pTempRasterDS.MakePermanentAs(sOutputName, pOutputWS, sFileType)
        End If

        MakePermanentRaster = True
        Exit Function

ErrorHandler:
        MsgBox("Make Permanent Raster:" & Err().Description)
        MakePermanentRaster = False
    End Function
    ''' <summary>
    ''' Same as the GRID path of MakePermanentRaster, but sOutName is used as given and nothing
    ''' reports success; a dataset that cannot be copied returns quietly, and errors only show a
    ''' message box.
    ''' </summary>
    Public Shared Sub MakePermanentGrid(ByVal pRaster As IRaster, ByVal sOutPath As String, ByVal sOutName As String)

        On Error GoTo ErrorHandler

        Dim pRawRasterBands As IRasterBand
        Dim pRasterBandCollection As IRasterBandCollection
        Dim pRasterDS As IRasterDataset
        Dim pOutputWS As IWorkspace

        '   Get the output workspace
        pOutputWS = SetRasterWorkspace(sOutPath)

        '   Get the raster dataset to save
        pRasterBandCollection = CType(pRaster, IRasterBandCollection)
        pRawRasterBands = pRasterBandCollection.Item(0)
        pRasterDS = pRawRasterBands.RasterDataset

        If pRasterDS.CanCopy Then pRasterDS.Copy(sOutName, pOutputWS) Else Return

        Exit Sub

ErrorHandler:
        MsgBox("Make Permanent Grid:" & Err().Description)
    End Sub
    ''' <summary>
    ''' Returns Nothing, rather than throwing, both when the folder is not a raster workspace and
    ''' when opening it fails. The 0 passed to OpenFromFile is the parent window handle.
    ''' </summary>
    Public Shared Function SetRasterWorkspace(ByVal sPath As String) As IWorkspace
        On Error GoTo ErrHandler

        Dim pWF As IWorkspaceFactory
        pWF = New RasterWorkspaceFactory
        If pWF.IsWorkspace(sPath) Then
            Return pWF.OpenFromFile(sPath, 0)
        Else
            Return Nothing
        End If

ErrHandler:
        Return Nothing
    End Function
    ''' <summary>
    ''' Returns Nothing when sPath is not a raster workspace, since the function exits without a
    ''' value, and also when opening the workspace or the dataset raises an error.
    ''' </summary>
    Public Shared Function OpenRasterDataset(ByVal sPath As String, ByVal sRasterName As String) As IRasterDataset
        On Error GoTo ErrorHandler : Dim pWF As IWorkspaceFactory
        pWF = New RasterWorkspaceFactory
        If pWF.IsWorkspace(sPath) Then
            Dim pRWS As IRasterWorkspace = pWF.OpenFromFile(sPath, 0)
            Return pRWS.OpenRasterDataset(sRasterName)
        End If
        Exit Function

ErrorHandler:
        Return Nothing
    End Function
    ''' <summary>
    ''' pSelected is rebuilt and pFeatureClosest cleared on every call, so callers always get fresh
    ''' results. With IsMODSIM = True only layers named by IsAModsimLayer are searched; with False
    ''' every layer yielded by the enumeration is searched.
    ''' </summary>
    Public Shared Sub GetClosestFeature(ByVal pMap As IMap, ByVal pSearchPt As IPoint, ByRef pSelected As Collection, ByRef pFeatureClosest As IFeature, Optional ByVal IsMODSIM As Boolean = True, Optional ByVal prefix As String = "Modsim_")

        pSelected = New Collection
        pFeatureClosest = Nothing

        Dim pEnumLayer As IEnumLayer
        Dim pLayer As ILayer
        Dim pEnv As IEnvelope

        pEnv = pSearchPt.Envelope
        ' The search box is 4 pixels wide at the current scale. For example, 800 device pixels
        ' over a visible width of 2000 map units makes a pixel 2.5 units, so the box is 10 by 10
        ' units centred on the click.
        Dim dblSearchDist As Double = 4
        ' pMap is passed where an IActiveView is expected; Option Strict Off lets the map object
        ' be used through that interface at run time.
        dblSearchDist = ConvertPixelsToMapUnits(pMap, dblSearchDist)
        pEnv.Width = dblSearchDist
        pEnv.Height = dblSearchDist
        pEnv.CenterAt(pSearchPt)

        Dim pUID As New UID
        pUID.Value = "{E156D7E5-22AF-11D3-9F99-00C04F6BC78E}"
        ' True makes the enumeration recursive, so members of group layers are yielded as well as
        ' the groups themselves.
        pEnumLayer = pMap.Layers(pUID, True)
        pLayer = pEnumLayer.Next

        Do While (Not pLayer Is Nothing)
            Dim bIsANNLayer = False
            If TypeOf pLayer Is ICompositeLayer Then
                Dim pCLayer As ICompositeLayer = pLayer
                ' bIsANNLayer is overwritten on each pass, so after the loop only the last
                ' member's result remains. In non-MODSIM mode a BDMS_ID field found at any index
                ' above 0 sets it to True.
                For i As Integer = 0 To pCLayer.Count - 1
                    Dim pFL As IFeatureLayer = pCLayer.Layer(i)
                    bIsANNLayer = IsAModsimLayer(pFL.Name, prefix)
                    If Not IsMODSIM Then
                        Dim findex As Integer = pFL.FeatureClass.Fields.FindField("BDMS_ID")
                        If findex > 0 Then bIsANNLayer = True
                    End If
                Next
            Else
                Dim pFL As IFeatureLayer = pLayer
                bIsANNLayer = IsAModsimLayer(pFL.Name, prefix)
            End If

            ' When IsMODSIM is False this test is always True, so the name checks above do not
            ' filter anything in that mode.
            If (bIsANNLayer Or Not IsMODSIM) Then
                Dim pFL As IGeoFeatureLayer = pLayer
                ' Hidden, non-selectable or unbound layers are skipped, so only features the user
                ' can see and select are collected.
                If (pFL.Selectable And pFL.Visible And Not pFL.FeatureClass Is Nothing) Then
                    Dim pId As IIdentify2 = pFL
                    Dim pArray As IArray = pId.Identify(pEnv, Nothing)
                    If (Not pArray Is Nothing) Then
                        For i As Long = 0 To pArray.Count - 1
                            If (TypeOf pArray.Element(i) Is IFeatureIdentifyObj) Then
                                Dim pFId As IFeatureIdentifyObj = pArray.Element(i)
                                Dim pRid As IRowIdentifyObject = pFId
                                Dim pF As IFeature = pRid.Row
                                pSelected.Add(pF)
                            End If
                        Next
                        ' Clears the identify results once the features have been copied into
                        ' pSelected.
                        pArray.RemoveAll()
                    End If
                End If
            End If
            pLayer = pEnumLayer.Next
        Loop
        ' The search distance passed here is the same map-unit size used for the box, so "within
        ' range" below matches the box width.
        GetClosestFeatureInCollection(dblSearchDist, pSelected, pSearchPt, pFeatureClosest)

    End Sub
    ''' <summary>
    ''' Matching ignores case. Seven names are the prefix plus a fixed suffix, but "Net_Junctions"
    ''' matches as a suffix of any name, whatever the prefix. For example, with the default prefix,
    ''' "MODSIM_STREAMS" and "Other_Net_Junctions" both return True.
    ''' </summary>
    Public Shared Function IsAModsimLayer(ByVal layerName As String, Optional ByVal prefix As String = "Modsim_") As Boolean
        If (UCase(layerName) = UCase(prefix & "Demands") Or _
            UCase(layerName) = UCase(prefix & "Gauges") Or _
            UCase(layerName) = UCase(prefix & "Sinks") Or _
            UCase(layerName) = UCase(prefix & "ReservoirNodes") Or _
            UCase(layerName).EndsWith(UCase("Net_Junctions")) Or _
            UCase(layerName) = UCase(prefix & "NonStorage") Or _
            UCase(layerName) = UCase(prefix & "Canals") Or _
            UCase(layerName) = UCase(prefix & "Streams")) Then
            Return True
        Else
            Return False
        End If
    End Function
    ''' <summary>
    ''' Among features closer than searchDist, a point wins over a line and a line over a polygon,
    ''' each being the nearest of its type. For example, with searchDist 10, a point 3 units away is
    ''' chosen over a polygon at 0. When nothing of those types is in range, pFeature keeps the
    ''' nearest feature found outside it. An empty collection leaves pFeature unchanged.
    ''' </summary>
    Public Shared Sub GetClosestFeatureInCollection(ByVal searchDist As Double, ByVal searchCollection As Collection, ByVal pPoint As IPoint, ByRef pFeature As IFeature)

        If (searchCollection.Count < 1) Then Exit Sub
        Dim dblBestPolyDist As Double = -1
        Dim dblBestPtDist As Double = -1
        Dim dblBestLineDist As Double = -1
        Dim pFeatClosestPoly As IFeature
        Dim pFeatClosestPt As IFeature
        Dim pFeatClosestLine As IFeature
        Dim dblAnyBestDist As Double = -1

        Dim pProx As IProximityOperator
        pProx = pPoint
        ' Visual Basic Collection indexes start at 1.
        For i As Long = 1 To searchCollection.Count
            Dim pF As IFeature = searchCollection(i)
            Dim pGeom As IGeometry = pF.Shape
            Dim dblDist As Double = pProx.ReturnDistance(pGeom)
            If (dblDist < searchDist) Then
                Select Case pGeom.GeometryType
                    Case esriGeometryType.esriGeometryPoint
                        ' A best distance of -1 means none yet; setting it to dblDist + 1 makes
                        ' the first candidate of each type win the comparison below.
                        If (dblBestPtDist < 0) Then dblBestPtDist = dblDist + 1
                        If (dblDist < dblBestPtDist) Then
                            dblBestPtDist = dblDist
                            pFeatClosestPt = pF
                        End If
                    Case esriGeometryType.esriGeometryPolyline
                        If (dblBestLineDist < 0) Then dblBestLineDist = dblDist + 1
                        If (dblDist < dblBestLineDist) Then
                            dblBestLineDist = dblDist
                            pFeatClosestLine = pF
                        End If
                    Case esriGeometryType.esriGeometryPolygon
                        If (dblBestPolyDist < 0) Then dblBestPolyDist = dblDist + 1
                        If (dblDist < dblBestPolyDist) Then
                            dblBestPolyDist = dblDist
                            pFeatClosestPoly = pF
                        End If
                End Select
            Else
                ' Out-of-range features go into pFeature directly; the checks after the loop
                ' replace it whenever an in-range point, line or polygon was found.
                If (dblAnyBestDist < 0) Then dblAnyBestDist = dblDist + 1
                If (dblDist < dblAnyBestDist) Then
                    dblAnyBestDist = dblDist
                    pFeature = pF
                End If
            End If
        Next
        If (Not pFeatClosestPt Is Nothing) Then
            pFeature = pFeatClosestPt
        ElseIf (Not pFeatClosestLine Is Nothing) Then
            pFeature = pFeatClosestLine
        ElseIf (Not pFeatClosestPoly Is Nothing) Then
            pFeature = pFeatClosestPoly
        End If
    End Sub
    ''' <summary>
    ''' The map size of one pixel is the visible map width divided by the device frame width in
    ''' pixels. For example, 1000 map units over 500 pixels gives 2 units per pixel, so 4 pixels
    ''' become 8 map units. A zero-width device frame divides by zero.
    ''' </summary>
    Public Shared Function ConvertPixelsToMapUnits(ByVal pActiveView As IActiveView, ByVal pixelUnits As Double) As Double

        ' Uses a PixelUnits value to calculate the MapUnits equilvalent
        Dim deviceRECT As tagRECT
        Dim pixelExtent As Integer
        Dim realWorldDisplayExtent As Double
        Dim sizeOfOnePixel As Double

        deviceRECT = pActiveView.ScreenDisplay.DisplayTransformation.DeviceFrame

        pixelExtent = deviceRECT.right - deviceRECT.left

        realWorldDisplayExtent = pActiveView.ScreenDisplay.DisplayTransformation.VisibleBounds.Width
        sizeOfOnePixel = realWorldDisplayExtent / pixelExtent

        ConvertPixelsToMapUnits = pixelUnits * sizeOfOnePixel

    End Function
    ''' <summary>
    ''' Builds a key of the form class + "_" + id, such as "12_345". A negative class ID is replaced
    ''' by the class alias name, and features without an OID use iFCount instead, so the caller must
    ''' make that count unique.
    ''' </summary>
    Public Shared Function GetKey(ByVal pFeature As IFeature, ByVal iFCount As Long) As String
        Dim sClass As String
        If (pFeature.Class.ObjectClassID < 0) Then
            sClass = pFeature.Class.AliasName
        Else
            sClass = pFeature.Class.ObjectClassID
        End If
        If (pFeature.HasOID) Then
            GetKey = sClass & "_" & pFeature.OID
        Else
            GetKey = sClass & "_" & iFCount
        End If
    End Function
    ''' <summary>
    ''' Returns the value of the first string field, in field order, that is not null and is not the
    ''' shape field; with no such value it returns the OID as text. The shape field is found by
    ''' comparing each field's alias, ignoring case, with the class's shape field name.
    ''' </summary>
    Public Shared Function GetString(ByVal pFeature As IFeature) As String
        Dim i As Long
        For i = 0 To pFeature.Fields.FieldCount - 1
            Dim pFC As IFeatureClass = pFeature.Class
            If (UCase(pFeature.Fields.Field(i).AliasName) <> UCase(pFC.ShapeFieldName)) Then
                If (pFeature.Fields.Field(i).Type = esriFieldType.esriFieldTypeString) Then
                    If Not (IsDBNull(pFeature.Value(i))) Then
                        GetString = pFeature.Value(i)
                        Exit Function
                    End If
                End If
            End If
        Next
        GetString = pFeature.OID
    End Function
    ''' <summary>
    ''' Geometry types other than polyline, polygon and point draw nothing, but the Start and
    ''' FinishDrawing pair still runs.
    ''' </summary>
    Public Shared Sub FlashFeature(ByVal pActiveView As IActiveView, ByVal pFeature As IFeature)
        Dim pScreenDisplay As IScreenDisplay = pActiveView.ScreenDisplay
        pActiveView.ScreenDisplay.StartDrawing(0, pScreenDisplay.ActiveCache)
        Select Case pFeature.Shape.GeometryType
            Case esriGeometryType.esriGeometryPolyline
                FlashLine(pActiveView.ScreenDisplay, pFeature.Shape)
            Case esriGeometryType.esriGeometryPolygon
                FlashPolygon(pActiveView.ScreenDisplay, pFeature.Shape)
            Case esriGeometryType.esriGeometryPoint
                FlashPoint(pActiveView.ScreenDisplay, pFeature.Shape)
        End Select
        pActiveView.ScreenDisplay.FinishDrawing()
    End Sub
    ''' <summary>
    ''' The not-XOR raster operation means drawing the same shape twice puts back the original
    ''' pixels, so the two draws 300 ms apart make the shape blink and then vanish. The calling
    ''' thread blocks during the pause.
    ''' </summary>
    Public Shared Sub FlashLine(ByVal pDisplay As IScreenDisplay, ByVal pGeometry As IGeometry)
        Dim pSimpleLineSym As ISimpleLineSymbol
        pSimpleLineSym = New SimpleLineSymbolClass
        pSimpleLineSym.Width = 4

        Dim pRGBColor As IRgbColor
        pRGBColor = New RgbColorClass
        pRGBColor.Green = 128

        With pSimpleLineSym
            Dim pSym As ISymbol
            pSym = pSimpleLineSym
            pSym.ROP2 = esriRasterOpCode.esriROPNotXOrPen
        End With

        pDisplay.SetSymbol(pSimpleLineSym)
        pDisplay.DrawPolyline(pGeometry)
        Thread.Sleep(300)
        pDisplay.DrawPolyline(pGeometry)
    End Sub
    Public Shared Sub FlashPolygon(ByVal pDisplay As IScreenDisplay, ByVal pGeometry As IGeometry)
        Dim pSimpleFillSym As ISimpleFillSymbol
        pSimpleFillSym = New SimpleFillSymbolClass
        ' No outline, so only the fill is drawn by the two XOR passes.
        pSimpleFillSym.Outline = Nothing

        Dim pRGBColor As IRgbColor
        pRGBColor = New RgbColorClass
        pRGBColor.Green = 128

        With pSimpleFillSym
            Dim pSym As ISymbol
            pSym = pSimpleFillSym
            pSym.ROP2 = esriRasterOpCode.esriROPNotXOrPen
        End With

        pDisplay.SetSymbol(pSimpleFillSym)
        pDisplay.DrawPolygon(pGeometry)
        Thread.Sleep(300)
        pDisplay.DrawPolygon(pGeometry)
    End Sub
    Public Shared Sub FlashPoint(ByVal pDisplay As IScreenDisplay, ByVal pGeometry As IGeometry)
        Dim pSimpleMarkerSym As ISimpleMarkerSymbol
        pSimpleMarkerSym = New SimpleMarkerSymbolClass
        ' A circle marker is drawn twice with the same XOR trick as FlashLine.
        pSimpleMarkerSym.Style = esriSimpleMarkerStyle.esriSMSCircle

        Dim pRGBColor As IRgbColor
        pRGBColor = New RgbColorClass
        pRGBColor.Green = 128

        With pSimpleMarkerSym
            Dim pSym As ISymbol
            pSym = pSimpleMarkerSym
            pSym.ROP2 = esriRasterOpCode.esriROPNotXOrPen
        End With

        pDisplay.SetSymbol(pSimpleMarkerSym)
        pDisplay.DrawPoint(pGeometry)
        Thread.Sleep(300)
        pDisplay.DrawPoint(pGeometry)
    End Sub
    ''' <summary>
    ''' Returns False for an empty layer name, a missing layer or a missing field. Otherwise it is
    ''' True at the first non-null value, which scans the whole class when every value is null.
    ''' </summary>
    Public Shared Function IsPopulatedField(ByVal m_app As IApplication, ByVal layerName As String, ByVal fieldName As String) As Boolean
        If (layerName <> "") Then
            ' GetLayer is called without silent, so a missing layer shows its message box before
            ' this returns False.
            Dim pLayer As ILayer = GetLayer(m_app, layerName)
            Dim pFL As IFeatureLayer = pLayer
            If pFL Is Nothing Then Return False
            Dim pFC As IFeatureClass = pFL.FeatureClass
            Dim index As Integer = pFC.FindField(fieldName)
            If (index = -1) Then Return False
            ' A non-recycling cursor over every feature in the class, read until the first
            ' non-null value in the field.
            Dim pFCursor As IFeatureCursor = pFC.Search(Nothing, False)
            Dim pF As IFeature = pFCursor.NextFeature
            Try
                Do Until pF Is Nothing
                    If (Not IsDBNull(pF.Value(index))) Then Return True
                    pF = pFCursor.NextFeature
                Loop
            Finally
                ' Runs on both the early Return True and the end of the loop, releasing the COM
                ' cursor.
                If IsComObject(pFCursor) Then ReleaseComObject(pFCursor)
            End Try
        End If
        Return False
    End Function
    ''' <summary>
    ''' Intersects the source layer's features with the catchment layer and writes the result as a
    ''' new feature class named NameFeatClassOut. The result keeps the source's shape type and is
    ''' returned; a layer that cannot be used as a table shows a message and returns Nothing.
    ''' </summary>
    Public Shared Function SetCatchmentID(ByVal CatchmentFL As IFeatureLayer, ByVal SourceFLayer As IFeatureLayer, ByVal NameFeatClassOut As String, ByVal pWS As IWorkspace, ByVal m_app As IApplication) As IFeatureClass

        m_app.StatusBar.Message(0) = "Intersecting layers with Buffers"

        ' The progress bar runs from 0 to 2 in steps of 1 and is advanced once before the
        ' intersect, then hidden after it.
        m_app.StatusBar.ShowProgressBar("Intersecting layers with Buffers", 0, 2, 1, True)

        Dim pGPbasic As IBasicGeoprocessor
        Dim pTmpDSName As IDatasetName
        Dim pTmpFCName As IFeatureClassName
        Dim pInputWSName As IWorkspaceName
        Dim pInputFC As IFeatureClass
        Dim pIntersectFC As IFeatureClass
        Dim pMxDoc As ESRI.ArcGIS.ArcMapUI.IMxDocument
        Dim pInputTable As ITable
        Dim pOverlayTable As ITable

        pMxDoc = m_app.Document
        pInputTable = SourceFLayer
        pInputFC = SourceFLayer.FeatureClass
        pOverlayTable = CatchmentFL
        If (pInputTable Is Nothing) Then
            MsgBox("Input Table QI failed")
            Exit Function
        End If
        If (pOverlayTable Is Nothing) Then
            MsgBox("Overlay Table QI failed")
            Exit Function
        End If

        pTmpFCName = New ESRI.ArcGIS.Geodatabase.FeatureClassName
        With pTmpFCName
            .FeatureType = ESRI.ArcGIS.Geodatabase.esriFeatureType.esriFTSimple
            .ShapeFieldName = "Shape"
            .ShapeType = pInputFC.ShapeType
        End With

        pInputWSName = New WorkspaceName
        ' The output workspace reuses pWS's connection properties with the Access workspace
        ' factory, so pWS must be a workspace those properties can reopen through that factory.
        pInputWSName.ConnectionProperties = pWS.ConnectionProperties
        pInputWSName.WorkspaceFactoryProgID = "esriDataSourcesGDB.AccessWorkspaceFactory.1"

        pTmpDSName = pTmpFCName
        pTmpDSName.Name = NameFeatClassOut
        pTmpDSName.WorkspaceName = pInputWSName
        Dim xtol As Double = 0
        m_app.StatusBar.StepProgressBar()
        pGPbasic = New BasicGeoprocessor
        ' Tolerance 0 leaves the cluster tolerance to the geoprocessor; the two False arguments
        ' use all features of each input rather than only selected ones.
        pIntersectFC = pGPbasic.Intersect(pInputTable, False, pOverlayTable, False, xtol, pTmpFCName)
        SetCatchmentID = pIntersectFC
        m_app.StatusBar.HideProgressBar()

    End Function
    ''' <summary>
    ''' For each ToNode reached by a link marked ANNReturn = 'True', it returns the first node's
    ''' buffer ID, read as the number in the first two characters of BufferID. Nodes with a null
    ''' BufferID are left out, and rows are grouped and ordered by ToNode.
    ''' </summary>
    Public Shared Function GetANNReturnNodes(ByVal m_DataModel As String, Optional ByVal nodeType As String = "") As System.Data.DataTable
        Dim dbu As New MyDBUtils(m_DataModel, False)
        ' The SQL uses Access functions (First, Val, Left) and its [table]![field] syntax.
        Dim strSQL As String = "SELECT MODSIM_SYNC_Network_LINK.ToNode, First(Val(Left([MODSIM_SYNC_Network_NODE]![BufferID],2))) AS m_BufferID"
        strSQL &= " FROM MODSIM_SYNC_Network_LINK INNER JOIN MODSIM_SYNC_Network_NODE ON MODSIM_SYNC_Network_LINK.ToNode = MODSIM_SYNC_Network_NODE.NodeName"
        strSQL &= " WHERE (((MODSIM_SYNC_Network_LINK.ANNReturn)='True') AND ((MODSIM_SYNC_Network_NODE.BufferID) Is Not Null) "
        If (nodeType <> "") Then
            ' Single quotes in nodeType are doubled so the value stays one SQL string literal.
            ' This clause must be added before the closing parenthesis appended next, which closes
            ' the WHERE group.
            strSQL &= "AND ((MODSIM_SYNC_Network_NODE.NodeType)='" & nodeType.Replace("'", "''") & "')"
        End If
        strSQL &= ")"
        strSQL &= " GROUP BY MODSIM_SYNC_Network_LINK.ToNode"
        strSQL &= " ORDER BY MODSIM_SYNC_Network_LINK.ToNode;"
        ' Returns a copy of the fetched DataTable, so the caller's table does not share rows with
        ' the one dbu returned.
        Return dbu.GetTableFromDB(strSQL, "returnNodes", False).Copy
    End Function
    ''' <summary>
    ''' Returns an open, non-recycling cursor over features of pFeatureClassFROM that intersect
    ''' m_space and meet m_where; the caller must read and release it. The filter names the geometry
    ''' field "SHAPE", so the class's shape field must have that name.
    ''' </summary>
    Public Shared Function SelectFeatures(ByVal m_where As String, ByVal pFeatureClassFROM As IFeatureClass, ByVal m_space As IGeometry) As Object
        Dim pSpatialFilter As ISpatialFilter
        Dim pFeatureCursor As IFeatureCursor
        pSpatialFilter = New SpatialFilterClass

        With pSpatialFilter
            .Geometry = m_space
            .GeometryField = "SHAPE"
            .SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects
            .WhereClause = m_where
        End With

        pFeatureCursor = pFeatureClassFROM.Search(pSpatialFilter, False)
        Return pFeatureCursor

    End Function
End Class
