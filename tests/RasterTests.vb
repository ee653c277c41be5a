Imports Melvorix.GEODSS.ANNGeoInputs

''' <summary>
''' RasterUtilsClass (G1) on ESRI ASCII grids. Its fixed log paths (I:\temp, c:\tmp) are relative
''' folders under MONO_IOMAP, made here in the working folder.
''' </summary>
Public Class RasterTests
    Private ReadOnly dir As String = TestFiles.NewFolder()

    Public Sub New()
        ' Forward slashes make a relative folder under the working directory. CreateDirectory does
        ' nothing if the folder exists, so each new instance may call it again.
        Directory.CreateDirectory("I:/temp")
        Directory.CreateDirectory("c:/tmp")
    End Sub

    Private Function WriteGrid(ByVal name As String, ParamArray rows() As String) As String
        Dim file As String = Path.Combine(dir, name)
        ' ncols is fixed at 3 whatever the rows hold. nrows counts the rows passed, so a short row
        ' is caught by the reader, not the header.
        IO.File.WriteAllLines(file, {"ncols 3", "nrows " & rows.Length, "xllcorner 500.5", "yllcorner 100", "cellsize 4", "NODATA_value -9999"}.Concat(rows).ToArray())
        Return file
    End Function

    Private Shared Function LogText() As String
        ' Reads the whole log, so Contains matches any entry written so far, including earlier
        ' tests'.
        Return File.ReadAllText("I:\temp\NexradLog.txt")
    End Function

    <Fact>
    Public Sub G1_ReadsGridIntoRowsFromIndexOne()
        Dim file As String = WriteGrid("rain.asc", "1.5 2 3", "4 5 6.25")
        Dim r As New RasterUtilsClass
        Dim values As Array = Nothing
        ' values is filled by reference. True takes the size from the header.
        r.ReadFFromFile(file, values, New ProgressBar, True)

        Assert.Equal(CShort(3), r.NCols)
        Assert.Equal(CShort(2), r.NRows)
        Assert.Equal(500.5, r.XLLCorner)
        Assert.Equal(4.0, CDbl(r.CellSize))
        Assert.Equal(CShort(-9999), r.NoDataValue)
        r.ValuesRaster = values
        ' CellValue is 1-based (row, column), so (1, 1) is the first value, 1.5.
        Assert.Equal(1.5, r.CellValue(1, 1))
        Assert.Equal(6.25, r.CellValue(2, 3))
        r.SetCell(2, 3, 7.0)
        Assert.Equal(7.0, r.CellValue(2, 3))

        ' NewRC False keeps the caller's size instead of the header's.
        r.ReadFFromFile(file, values, Nothing, False, 1, 2)
        Assert.Equal(CShort(1), r.NRows)
        ' The row array has one slot more than the 2 columns asked for.
        Assert.Equal(2, CType(values(1), Double()).Length - 1)
    End Sub

    <Fact>
    Public Sub G1_WritesFewerRowsKeepingTopEdgeAndReadsThemBack()
        Dim r As New RasterUtilsClass
        Dim values As Array = Nothing
        r.ReadFFromFileDays(WriteGrid("day1.asc", "1 2 3 ", "4 5 6 ", "7 8 9 "), values, New ProgressBar, True, 3, 3)
        ' Rows start at 1 and columns at 0: row 3, index 2 holds the 9 of the third column.
        Assert.Equal(9.0, CType(values(3), Double())(2))
        ' A later day of the same grid skips its header.
        r.ReadFFromFileDays(WriteGrid("day2.asc", "2 2 2 ", "3 3 3 ", "4 4 4 "), values, New ProgressBar, True, 3, 3, False)
        Assert.Equal(2.0, CType(values(1), Double())(0))
        ' Reading day 1 again restores 1 to 9 before the write.
        r.ReadFFromFileDays(WriteGrid("day1.asc", "1 2 3 ", "4 5 6 ", "7 8 9 "), values, New ProgressBar, True, 3, 3)

        Dim out As String = Path.Combine(dir, "out.asc")
        ' Asks for 3 columns and 2 rows, so only rows 1 and 2 of the three are written.
        r.WriteToFIle(out, False, 3, 2, values)
        Dim lines As String() = File.ReadAllLines(out)
        ' Two of three rows: the lower corner moves up one cell of 4.
        Assert.Contains("104.000000", lines(3))
        Assert.Equal("1.0000 2.0000 3.0000 ", lines(6))

        Dim back As Array = Nothing
        Dim again As New RasterUtilsClass
        again.ReadFFromFileDays(out, back, New ProgressBar, True, 2, 3)
        Assert.Equal(CShort(2), again.NRows)
        Assert.Equal(104.0, again.YLLCorner)
        ' Row 2's last value is the 6 of the second grid row.
        Assert.Equal(6.0, CType(back(2), Double())(2))
    End Sub

    <Fact>
    Public Sub G1_ReadErrorsAreLoggedNotThrown()
        Dim r As New RasterUtilsClass
        Dim values As Array = Nothing
        ' A missing file raises nothing, so the log holds the only trace.
        r.ReadFFromFile(Path.Combine(dir, "missing.asc"), values, Nothing, True)
        Assert.Contains("Missing file: " & Path.Combine(dir, "missing.asc"), LogText())

        ' A short row is logged, and ReadFFromFileDays without a progress bar logs its error and
        ' leaves the zero grid of the size asked for.
        r.ReadFFromFileDays(WriteGrid("short.asc", "1 2 ", "4 5 6 "), values, New ProgressBar, True, 2, 3)
        Assert.Contains("Error reading values in file :" & Path.Combine(dir, "short.asc"), LogText())
        r.ReadFFromFileDays(WriteGrid("nobar.asc", "1 2 3 "), values, Nothing, True, 2, 3)
        Assert.Contains("Reading Error:" & Path.Combine(dir, "nobar.asc"), LogText())
        Assert.Equal(0.0, CType(values(2), Double())(2))
    End Sub

    <Fact>
    Public Sub G1_ParseStringCountsFieldsFromOne()
        Dim r As New RasterUtilsClass
        ' Fields count from 1.
        Assert.Equal("b", r.ParseString("a b c", " ", 2))
        Assert.Equal("c", r.ParseString("a b c", " ", 3))
        ' The index past the last field, a string without the delimiter and an empty string all
        ' give Nothing.
        Assert.Null(r.ParseString("a b c", " ", 4))
        Assert.Null(r.ParseString("abc", " ", 1))
        Assert.Null(r.ParseString("", " ", 1))
    End Sub

    <Fact>
    Public Sub G1_WritesAmlScriptAndLogEntries()
        Directory.CreateDirectory(Path.Combine(dir, "Raster"))
        Dim r As New RasterUtilsClass
        ' The folder is passed with a trailing backslash, and the AML paths are built from it.
        r.WriteAML(dir & "\", "in.asc", "rain1")
        Dim aml As String() = File.ReadAllLines(Path.Combine(dir, "Raster", "GenRaster.aml"))
        Assert.Equal("ASCIIGRID in.asc " & dir & "\Raster\Temp Float", aml(1))
        Assert.Equal("Project GRID " & dir & "\Raster\Temp " & dir & "\Raster\rain1 # NEAREST ", aml(12))

        Dim w As New StringWriter
        ' The False form writes just "  :" and the text. True adds a "Log Entry : " line before it
        ' and a dashed line after.
        RasterUtilsClass.Log("plain", w, False)
        Assert.Equal("  :plain" & Environment.NewLine, w.ToString())
        RasterUtilsClass.Log("framed", w, True)
        Assert.Contains("Log Entry : ", w.ToString())
        Assert.EndsWith("  :framed" & Environment.NewLine & "-------------------------------" & Environment.NewLine, w.ToString())
    End Sub
End Class
