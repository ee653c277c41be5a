Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Display
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports Melvorix.GEODSS.ANNGeoInputs

''' <summary>The GIS helpers (G2-G4): layers, rasters, identify and flash, output names, workspaces.</summary>
Public Class GisHelperTests
    ''' <summary>
    ''' xUnit creates a new instance for each test, so each test works in a folder of its own.
    ''' </summary>
    Private ReadOnly dir As String = TestFiles.NewFolder()
    ''' <summary>
    ''' One helper instance per test; its last error code and message carry over between calls,
    ''' which G3 relies on.
    ''' </summary>
    Private ReadOnly db As New dbutilities

    ''' <summary>A 3 by 2 ASCII grid, row by row from the top: 1 2 3 / 4 5 6.</summary>
    Private Function WriteGrid(ByVal folder As String, ByVal name As String) As String
        ' A GRID is a folder, so the .asc file goes in a subfolder named after the grid, and that
        ' folder's path is returned. The header puts the lower left corner at (100, 200) with
        ' 10-unit cells and -9999 as no-data; the bottom-right cell holds 6.
        Directory.CreateDirectory(Path.Combine(folder, name))
        File.WriteAllLines(Path.Combine(folder, name, name & ".asc"), {"ncols 3", "nrows 2", "xllcorner 100", "yllcorner 200", "cellsize 10", "NODATA_value -9999", "1 2 3 ", "4 5 6 "})
        Return Path.Combine(folder, name)
    End Function

    <Fact>
    Public Sub G2_LayersRastersClosestFeatureAndFlash()
        Dim app As New Application
        Dim map As Map = CType(app.Document, MxDocument).MapList(0)
        Dim gdb As String = Path.Combine(dir, "layers.mdb")
        ' Gauge OIDs follow the WKT order: OID 1 at (10 10), OID 2 at (30 0). The canal runs along
        ' y = 2, and the sink polygon covers every other shape.
        Dim gauges As IFeatureClass = FeatureClassOf(gdb, "Gauges", esriGeometryType.esriGeometryPoint, "POINT (10 10)", "POINT (30 0)")
        Dim canals As IFeatureClass = FeatureClassOf(gdb, "Canals", esriGeometryType.esriGeometryPolyline, "LINESTRING (0 2, 40 2)")
        Dim sinks As IFeatureClass = FeatureClassOf(gdb, "Sinks", esriGeometryType.esriGeometryPolygon, "POLYGON ((-10 -10, 50 -10, 50 50, -10 50, -10 -10))")
        Dim group As New GroupLayer With {.Name = "Network"}
        ' Gauges and canals sit inside a group layer, so GetLayer must search inside groups to
        ' find them.
        group.LayerList.AddRange({New FeatureLayer With {.Name = "Modsim_Gauges", .FeatureClass = gauges}, New FeatureLayer With {.Name = "Modsim_Canals", .FeatureClass = canals}})
        map.AddLayer(group)
        ' AddLayer puts the newest layer at index 0, so Sinks becomes LayerList(0) and the group
        ' moves down.
        map.AddLayer(New FeatureLayer With {.Name = "Modsim_Sinks", .FeatureClass = sinks})

        ' GetLayer ignores case and looks inside group layers; a missing name is said unless silent.
        Assert.Same(map.LayerList(0), GISUtilities.GetLayer(app, "MODSIM_SINKS"))
        Assert.Same(group.LayerList(1), GISUtilities.GetLayer(app, "modsim_canals"))
        ' Without the silent flag, the not-found message box opens; Answering closes it and
        ' returns its text.
        Assert.Equal({"Layer: Nope not found in the active map.  Check the name"}, Dialogs.Answering(Sub() Assert.Null(GISUtilities.GetLayer(app, "Nope"))))
        Assert.Empty(Dialogs.Answering(Sub() Assert.Null(GISUtilities.GetLayer(app, "Nope", True))))
        ' IsPopulatedField on a missing layer goes through the same not-found dialog and then
        ' gives False.
        Dialogs.Answering(Sub() Assert.False(GISUtilities.IsPopulatedField(app, "Nope", "BufferID")))
        ' The envelope from (0,0) to (20,20) holds only gauge 1 at (10,10). The empty where clause
        ' adds no attribute filter.
        Assert.Equal(1, CType(GISUtilities.SelectFeatures("", gauges, New Envelope With {.XMax = 20, .YMax = 20}), IFeatureCursor).NextFeature().OID)
        ' A "MODSIM_" prefix in any case counts, and so does "Ark_Net_Junctions"; a plain "Gauges"
        ' name does not.
        Assert.True(GISUtilities.IsAModsimLayer("MODSIM_GAUGES"))
        Assert.True(GISUtilities.IsAModsimLayer("Ark_Net_Junctions"))
        Assert.False(GISUtilities.IsAModsimLayer("Gauges"))

        ' Raster layers by file, by raster, and found by their exact name.
        Dim rasters As String = Path.Combine(dir, "rasters")
        WriteGrid(rasters, "rain")
        Dim utilities As New GISUtilities
        ' The folder is passed with a trailing slash and joined with the grid name. A grid that
        ' doesn't exist gives Nothing.
        Assert.Null(utilities.RasterLayerFromFile(rasters & "/", "nothing"))
        Dim rain As IRasterLayer = utilities.RasterLayerFromFile(rasters & "/", "rain")
        utilities.AddRasterLayerFromFile(app, rasters & "/", "rain")
        ' Unlike GetLayer, GetRasterLayer matches the name exactly, so "RAIN" is not found.
        Assert.NotNull(GISUtilities.GetRasterLayer(app, "rain"))
        Assert.Null(GISUtilities.GetRasterLayer(app, "RAIN"))
        utilities.AddRasterLayer(app, rain.Raster)
        ' Four layers: the group, Sinks, and the two rain raster layers.
        Assert.Equal(4, map.LayerCount)

        ' Permanent copies: a GRID without an extension, TIFF and IMAGINE files, nothing else.
        Dim out As String = Path.Combine(dir, "out")
        Directory.CreateDirectory(out)
        Assert.True(GISUtilities.MakePermanentRaster(rain.Raster, out, "rain2"))
        Assert.True(GISUtilities.MakePermanentRaster(rain.Raster, out, "rain.tif"))
        Assert.True(GISUtilities.MakePermanentRaster(rain.Raster, out, "rain.img"))
        Assert.Equal({"Make Permanent Raster: Unsupported file extension"}, Dialogs.Answering(Sub() Assert.False(GISUtilities.MakePermanentRaster(rain.Raster, out, "rain.bmp"))))
        ' An empty name gives False without a message box; only an unsupported extension is
        ' reported.
        Assert.False(GISUtilities.MakePermanentRaster(rain.Raster, out, ""))
        GISUtilities.MakePermanentGrid(rain.Raster, out, "rain3")
        Dim values As Array = Nothing
        Dim reader As New RasterUtilsClass
        ' Reading the TIFF copy back and finding 6 in row 2, column 3 (the bottom-right cell of
        ' the ASCII grid) shows that the copy kept the values in place.
        reader.ReadFFromFile(Path.Combine(out, "rain.tif"), values, Nothing, True)
        reader.ValuesRaster = values
        Assert.Equal(6.0, reader.CellValue(2, 3))
        Assert.True(Directory.Exists(Path.Combine(out, "rain2")) AndAlso Directory.Exists(Path.Combine(out, "rain3")) AndAlso File.Exists(Path.Combine(out, "rain.img")))

        ' 4 pixels of a 500-pixel frame over 1000 map units make an 8-unit search box.
        Dim display As ScreenDisplay = CType(map.ScreenDisplay, ScreenDisplay)
        ' A frame 500 pixels wide over bounds 1000 units wide gives 2 map units per pixel, so 5
        ' pixels convert to 10.
        display.DeviceFrame = New tagRECT With {.left = 0, .right = 500}
        display.VisibleBounds = New Envelope With {.XMax = 1000}
        Assert.Equal(10.0, GISUtilities.ConvertPixelsToMapUnits(map, 5))
        Dim selected As Collection = Nothing, closest As IFeature = Nothing
        ' At (10,6), gauge 1 is 4 units away, the canal at y = 2 is also 4 away, and the sink
        ' polygon contains the point. All three are selected, and the point feature is returned
        ' even though the polygon is nearer.
        GISUtilities.GetClosestFeature(map, New Point With {.X = 10, .Y = 6}, selected, closest)
        ' A point beats the nearer line and polygon within the search distance.
        Assert.Equal(3, selected.Count)
        Assert.Equal(esriGeometryType.esriGeometryPoint, closest.Shape.GeometryType)
        ' (25,2) lies on the canal. Gauge 2 at (30,0) is 5 units off in x, outside the 8-unit box,
        ' so the line beats the containing polygon.
        GISUtilities.GetClosestFeature(map, New Point With {.X = 25, .Y = 2}, selected, closest)
        Assert.Equal(esriGeometryType.esriGeometryPolyline, closest.Shape.GeometryType)
        ' Beyond the search distance the nearest feature wins.
        Dim far As New Collection
        far.Add(gauges.Search(Nothing, False).NextFeature())
        ' Gauge 1 at (10,10) is the only candidate and lies well beyond the distance of 1 given,
        ' yet it is still returned.
        GISUtilities.GetClosestFeatureInCollection(1, far, New Point With {.X = 100, .Y = 100}, closest)
        Assert.Equal(1, closest.OID)

        ' The key joins the class ID and the OID with an underscore; the second argument leaves no
        ' trace in the result here.
        Assert.Equal(gauges.FeatureClassID & "_1", GISUtilities.GetKey(closest, 9))
        Assert.Equal("1", GISUtilities.GetString(closest))
        GISUtilities.FlashFeature(map, closest)
        ' One flash draws on the screen display twice.
        Assert.Equal(2, display.Drawn.Count)

        ' NewFeatureLayer hands back a new layer, cleared; the map's layers keep their own.
        Dim other As New Application
        Dim first As New FeatureLayer With {.Name = "Gauges", .FeatureClass = gauges}
        Dim holder As New GroupLayer With {.Name = "Group"}
        holder.LayerList.Add(first)
        CType(other.Document, MxDocument).MapList(0).AddLayer(holder)
        ' Even with a feature layer already in the map, a new layer comes back: unnamed, with no
        ' feature class and not visible.
        Dim made As IFeatureLayer = GISUtilities.NewFeatureLayer(other)
        Assert.NotSame(first, made)
        Assert.Equal({Nothing, Nothing, False}, {made.Name, made.FeatureClass, made.Visible})
        Assert.Equal({"Gauges", gauges}, {first.Name, first.FeatureClass})
    End Sub

    <Fact>
    Public Sub G3_OutputLocationsAndNames()
        ' A path inside a .mdb supports Access output, but the .mdb itself does not; the extension
        ' is recognised in upper case too.
        Assert.True(db.LocationSupportsAccess(dir & "\g.mdb\ds1"))
        Assert.False(db.LocationSupportsAccess(dir & "\G.MDB"))
        Assert.True(db.LocationSupportsSDE("Database Connections\x.sde"))
        Assert.True(db.LocationSupportsShapefiles(dir))
        Assert.True(db.LocationSupportsRasters(dir))
        Assert.True(db.LocationSupportsTins(dir))
        ' Rasters can be written to a folder but not into a personal geodatabase.
        Assert.False(db.LocationSupportsRasters(dir & "\g.mdb"))
        ' A path that doesn't exist yet, in a plain folder, is categorised as FOLDER.
        Assert.Equal("FOLDER", db.GetWorkspaceCategory(dir & "\roads"))
        ' The .mdb is created first, so the path inside it resolves as a personal geodatabase.
        NewDatabase(Path.Combine(dir, "g.mdb"))
        Assert.Equal("PERSONAL GEODATABASE", db.GetWorkspaceCategory(dir & "\g.mdb\fc"))
        Dim category As String = "", workspace As String = "", dataset As String = "", className As String = ""
        ' The output path is split into category, workspace (the .mdb path), dataset and class
        ' name, all returned ByRef.
        Assert.True(db.ResolveOutputFeatureClassName(dir & "\g.mdb\rivers", category, workspace, dataset, className, False))
        Assert.Equal({"PERSONAL GEODATABASE", "rivers"}, {category, className})
        Assert.EndsWith("g.mdb", workspace)

        ' An existing output is refused, or replaced when the user agrees; a missing folder is refused.
        File.WriteAllText(Path.Combine(dir, "out.txt"), "x")
        Assert.False(db.CanCreateFile(dir & "\out.txt", "FILE", "", "", False))
        ' Reading the error code clears it: 1 first, then 0. The message is still there
        ' afterwards.
        Assert.Equal(1, db.GetErrorCode())
        Assert.Equal(0, db.GetErrorCode())
        Assert.Equal("Specified output already exists.", db.GetErrorMessage())
        Dim result As Boolean = True
        ' When asked, answering No refuses the output and sets error code 2.
        Assert.Equal({"Specified output exists. Overwrite?"}, Dialogs.Answering(Sub() result = db.CanCreateFile(dir & "\out.txt", "FILE", "", "", True), "No"))
        Assert.False(result)
        Assert.Equal(2, db.GetErrorCode())
        ' Answering Yes accepts the output and deletes the existing file at once, as the next
        ' assertion shows.
        Dialogs.Answering(Sub() result = db.CanCreateFile(dir & "\out.txt", "FILE", "", "", True), "Yes")
        Assert.True(result)
        Assert.False(File.Exists(Path.Combine(dir, "out.txt")))
        Assert.False(db.CanCreateFile(dir & "\none\x", "FILE", "", "", False))
        Assert.Equal("Specified output directory not found.", db.GetErrorMessage())
        Assert.True(db.CanCreateFile(dir & "\new.txt", "FILE", "", "", False))

        ' Grid names: temporary ones pass, then at most 13 characters and no spaces.
        Assert.True(db.ResolveOutputRasterName("<Temporary>x", "", "", False))
        ' "elevation_out1" has 14 characters, one over the limit, while "elev1" below passes.
        Assert.False(db.ResolveOutputRasterName(dir & "\elevation_out1", "", "", False))
        Assert.Equal("The output grid name (excluding path) can't exceed 13 characters", db.GetErrorMessage())
        Assert.False(db.ResolveOutputRasterName(dir & "\my grid", "", "", False))
        Assert.True(db.ResolveOutputRasterName(dir & "\elev1", "", "", False))
        ' A shapefile name gets .shp before the existence check.
        db.CreateShapefile(dir, "roads", esriGeometryType.esriGeometryPolyline, False, False, Nothing)
        ' "roads" finds roads.shp, made just above, so the overwrite prompt appears.
        Assert.Equal({"Specified output exists. Overwrite?"}, Dialogs.Answering(Sub() result = db.ResolveOutputShapefileName(dir & "\roads", "", ""), "No"))
        Assert.True(db.ResolveOutputShapefileName(dir & "\rivers", "", ""))

        ' Names are "ai" plus the first free number, and the folder works with or without a
        ' trailing backslash: ai1 at first, then ai2 once an ai1 folder exists.
        Assert.Equal("ai1", db.GetUniqueFileName(dir & "\"))
        Directory.CreateDirectory(Path.Combine(dir, "ai1"))
        Assert.Equal("ai2", db.GetUniqueFileName(dir))
        Dim gdb As IFeatureWorkspace = dbutilities.OpenAccessDatabase(Path.Combine(dir, "g.mdb"))
        FeatureClassOf(Path.Combine(dir, "g.mdb"), "fc1", esriGeometryType.esriGeometryPoint)
        ' fc1 exists, so fc2 comes next. In a shapefile folder, numbering also starts at 1 and
        ' .shp is appended, giving rivers1.shp even though no rivers file exists.
        Assert.Equal("fc2", db.GetUniqueFeatureClassName(gdb, "fc"))
        Assert.Equal("rivers1.shp", db.GetUniqueFeatureClassName(db.OpenShapefileWorkspace(dir), "rivers"))
    End Sub

    <Fact>
    Public Sub G4_WorkspacesFeatureClassesAndRasters()
        ' Personal geodatabases, with and without overwrite.
        Dim ws As IWorkspace = db.CreateAccessDatabase(dir, "made", False)
        ' The name gets ".mdb" appended and the file is made in the given folder.
        Assert.Equal(Path.Combine(dir, "made.mdb"), ws.PathName)
        ' Making the same database again without overwrite throws a COM error; with overwrite it
        ' succeeds.
        Assert.Throws(Of Runtime.InteropServices.COMException)(Sub() db.CreateAccessDatabase(dir, "made", False))
        Assert.NotNull(db.CreateAccessDatabase(dir, "made", True))

        ' Output classes in a folder and in a geodatabase, with their M and Z flags.
        Dim shp As IFeatureClass = db.CreateOutFClass("FOLDER", dir, "", "wells", esriGeometryType.esriGeometryPoint, True, False, Nothing)
        Dim fc As IFeatureClass = db.CreateOutFClass("PERSONAL GEODATABASE", Path.Combine(dir, "made.mdb"), "", "areas", esriGeometryType.esriGeometryPolygon, False, True, Nothing)
        Assert.True(File.Exists(Path.Combine(dir, "wells.shp")))
        Assert.Equal({True, False, False, True}, {db.FeatureClassHasM(shp), db.FeatureClassHasZ(shp), db.FeatureClassHasM(fc), db.FeatureClassHasZ(fc)})
        Assert.Equal(esriGeometryType.esriGeometryPoint, db.OpenShapeFile(dir, "wells").ShapeType)
        ' A shapefile that doesn't exist opens as Nothing rather than throwing.
        Assert.Null(db.OpenShapeFile(dir, "none"))

        ' Fields and shapes, with values, one or several at a time.
        dbutilities.AddField(fc, "Name", True, esriFieldType.esriFieldTypeString, 20)
        dbutilities.AddField(fc, "Depth", True, esriFieldType.esriFieldTypeDouble, 8)
        ' The bag's two polygons have areas 100 and 50, and each add call below writes one feature
        ' per geometry.
        Dim bag As New GeometryBag
        bag.AddGeometry(Shapes.FromWkt("POLYGON ((0 0, 10 0, 10 10, 0 10, 0 0))"))
        bag.AddGeometry(Shapes.FromWkt("POLYGON ((20 0, 30 0, 30 5, 20 5, 20 0))"))
        db.AddShapeToFeatureClass(bag, fc)
        ' A single value is suffixed with the geometry's index, giving pond_0 and pond_1. The
        ' Multiple variant below takes one value per geometry, in order.
        db.AddShapeToFeatureClassAndValue(bag, fc, "Name", "pond")
        db.AddMultipleShapeToFeatureClassAndValues(bag, fc, "Name", New Collection From {"lake", "marsh"})
        Dim rows As DataRow() = New MyDBUtils(Path.Combine(dir, "made.mdb")).GetTableFromDB("SELECT * FROM areas ORDER BY OBJECTID", "A").Select()
        ' Rows come back by OBJECTID in insertion order, so the areas alternate 100, 50 across the
        ' three pairs.
        Assert.Equal({100.0, 50.0, 100.0, 50.0, 100.0, 50.0}, rows.Select(Function(r) CDbl(r("Shape_Area"))))
        Assert.Equal({"", "", "pond_0", "pond_1", "lake", "marsh"}, rows.Select(Function(r) If(IsDBNull(r("Name")), "", CStr(r("Name")))))
        Assert.Equal(fc.FeatureClassID, db.OpenAccessFeatureClass(Path.Combine(dir, "made.mdb"), "areas").FeatureClassID)

        Dim copied As New Collection
        Dim target As IFeatureClass = db.CreateOutFClass("PERSONAL GEODATABASE", Path.Combine(dir, "made.mdb"), "", "copy", esriGeometryType.esriGeometryPolygon, False, False, Nothing)
        ' Both user fields, Name and Depth, are copied onto the target and listed in copied.
        db.CopyFeatureClassFields(fc, target, 0, copied)
        Assert.Equal(2, copied.Count)
        Assert.True(target.FindField("Name") >= 0 AndAlso target.FindField("Depth") >= 0)

        ' Datasets by name, and deletion.
        Assert.True(dbutilities.DataSetExist(ws, "areas"))
        dbutilities.DeleteDataSet(ws, "copy")
        Assert.False(dbutilities.DataSetExist(ws, "copy"))
        ' Deleting a dataset that is already gone reports "Delete dataset copy failed" in a
        ' message box instead of throwing.
        Assert.Equal({"Delete dataset copy failed"}, Dialogs.Answering(Sub() dbutilities.DeleteDataSet(ws, "copy")))

        ' Rasters: made, read as pixels, and deleted like shapefiles and plain files.
        Dim grid As IRasterDataset = db.CreateRasterSurf(dir, "surf", "GRID", New Point With {.X = 0, .Y = 0}, 4, 3, 5, 5, 0, Nothing, True)
        ' Band 0's raw pixels also serve as raster properties, whose width is the 4 columns
        ' requested.
        Dim pixels As ESRI.ArcGIS.DataSourcesRaster.IRawPixels = db.GetRawPixels(grid, 0)
        Assert.Equal(4, CType(pixels, IRasterProps).Width)
        Dim cols As Double, rowCount As Double
        ' The column and row counts come back ByRef, and the array is indexed (column, row). So
        ' block(3, 2) is the last cell of the 4 by 3 grid, read as -9999.
        Dim block As Double(,) = db.ReadRasterPixelsSafeArray(New Raster(db.GetRasterDataset(dir, "surf")), 0, cols, rowCount)
        Assert.Equal({4.0, 3.0, -9999.0}, {cols, rowCount, block(3, 2)})
        File.WriteAllText(Path.Combine(dir, "plain.txt"), "x")
        ' DeleteFile takes a shapefile's base name, a GRID folder or a plain file with its
        ' extension. It gives False only when nothing matches.
        Assert.True(db.DeleteFile(dir, "wells"))
        Assert.True(db.DeleteFile(dir, "surf"))
        Assert.True(db.DeleteFile(dir, "plain.txt"))
        Assert.False(db.DeleteFile(dir, "nothing"))
        Assert.False(File.Exists(Path.Combine(dir, "wells.shp")) OrElse Directory.Exists(Path.Combine(dir, "surf")) OrElse File.Exists(Path.Combine(dir, "plain.txt")))

        Dim layer As New FeatureLayer With {.FeatureClass = fc}
        ' The class was made with no spatial reference, so its layer reports Nothing.
        Assert.Null(db.GetLayerSourceSpatialRef(layer))
    End Sub
End Class
