Imports Melvorix.GEODSS.ANNGeoInputs

''' <summary>
''' MODFLOW output readers (M1-M4) on small files written here in the layouts that the readers
''' describe: 2 layers, 2 rows and 3 columns, so 6 cells a layer.
''' </summary>
Public Class ModflowTests
    ''' <summary>
    ''' Three columns and two rows give 6 cells a layer, the NumCells the readers report; with 2
    ''' layers a full array holds 12 values.
    ''' </summary>
    Private Const NCOL As Integer = 3, NROW As Integer = 2, NLAY As Integer = 2
    ''' <summary>
    ''' xUnit creates a new instance of the class for each test, so this initializer runs again for
    ''' every test.
    ''' </summary>
    Private ReadOnly dir As String = TestFiles.NewFolder()

    ' Per layer, cells 1..6: the river leakage of step 1; step 2 doubles it.
    Private Shared ReadOnly River1 As Single() = {-1, -2, 3, 4, 5, 6}
    ''' <summary>
    ''' Layer 2's values, indexed like River1. Layer 0 sums cell 1 to -1 + -10 = -11 in step 1. Cell
    ''' 2 mixes an outflow of -2 with an inflow of 20.
    ''' </summary>
    Private Shared ReadOnly River2 As Single() = {-10, 20, 30, 40, 50, 60}

    ''' <summary>Ten Fortran records a step, each a 36-byte header and a full array.</summary>
    Private Sub WriteCcf40(ByVal steps As Integer)
        ' Each label's index r sets the value of every non-river cell, r * 100 + layer * 10 +
        ' cell. WELLS is r = 0, so cell 6 holds 16 in layer 1 and 26 in layer 2. These values do
        ' not change with the step.
        Dim labels As String() = {"WELLS", "RIVER LEAKAGE", "ET", "DRAINS", "RECHARGE", "HEAD DEP BOUNDS", "STORAGE", "CONSTANT HEAD", "FLOW RIGHT FACE", "FLOW FRONT FACE"}
        Using w As New BinaryWriter(File.Create(Path.Combine(dir, "model40.CCF")))
            For s As Integer = 1 To steps
                For r As Integer = 0 To labels.Length - 1
                    ' The marker 36 opens the header record. Its 36 bytes are the integers 1 and s
                    ' (8), the 16-byte label and the three dimensions (12). The same marker closes
                    ' the record.
                    w.Write(36) : w.Write(1) : w.Write(s)
                    ' Writing a Char() puts out the encoded characters with no length prefix,
                    ' which Write(String) would add. ASCII labels take one byte each, so the label
                    ' fills exactly 16 bytes. PadLeft right-aligns the shorter labels.
                    w.Write(labels(r).PadLeft(16).ToCharArray())
                    w.Write(NCOL) : w.Write(NROW) : w.Write(NLAY) : w.Write(36)
                    ' The array record's marker is 3 * 2 * 2 * 4 = 48 bytes, one Single for each
                    ' of the 12 cells, layer 1 first.
                    w.Write(NCOL * NROW * NLAY * 4)
                    For l As Integer = 1 To NLAY
                        For c As Integer = 0 To NCOL * NROW - 1
                            If labels(r) = "RIVER LEAKAGE" Then
                                ' An Integer times a Single is a Single, so each value is written
                                ' in 4 bytes. For example, step 2, layer 2, cell 2 gives 2 * 20 =
                                ' 40.
                                w.Write(s * If(l = 1, River1(c), River2(c)))
                            Else
                                ' Without CSng the Integer would still take 4 bytes, but as an
                                ' integer bit pattern rather than a float.
                                w.Write(CSng(r * 100 + l * 10 + c + 1))
                            End If
                        Next
                    Next
                    w.Write(NCOL * NROW * NLAY * 4)
                Next
            Next
        End Using
    End Sub

    ''' <summary>
    ''' Writes the budget file and reads it through the same three calls, in the order M1 uses them.
    ''' </summary>
    Private Function ReadOldFormat(Optional ByVal steps As Integer = 2) As MODFLOWUtil
        WriteCcf40(steps)
        Dim m As New MODFLOWUtil
        m.AssignFileName(Path.Combine(dir, "model40.CCF"), False)
        m.MODFLOWGeneralInfo()
        m.MODFLOWReadFlowData()
        Return m
    End Function

    ''' <summary>
    ''' Concentrations of two steps, the second doubled. Cell 1: 3 and 5; cell 2: -999 (no data)
    ''' and 4; cell 3: -1 (not valid) and 6.
    ''' </summary>
    Private Sub ReadConcentration(ByVal m As MODFLOWUtil)
        ' Twelve values a step: indexes 0 to 5 are layer 1 and 6 to 11 are layer 2. So "3 and 5"
        ' are the two layers of cell 1.
        Dim conc As Single() = {3, -999, -1, 1, 1, 1, 5, 4, 6, 1, 1, 1}
        ' Each record here is 12 Singles, 48 bytes.
        Dim total As Integer = conc.Length * 4
        m.conFileName = Path.Combine(dir, "model.ucn")
        Using w As New BinaryWriter(File.Create(m.conFileName))
            ' 152 zero bytes come before the first step's records.
            w.Write(New Byte(151) {})
            For s As Integer = 1 To 2
                ' From the second step on, a 4-byte integer 7 separates the steps.
                If s > 1 Then w.Write(7)
                ' Each step starts with a framed record of 48 zero bytes, ahead of the
                ' concentration record.
                w.Write(total) : w.Write(New Byte(total - 1) {}) : w.Write(total)
                w.Write(total)
                ' Multiplying by s also scales the markers in step 2: -999 becomes -1998 and -1
                ' becomes -2.
                For Each c As Single In conc : w.Write(c * s) : Next
                w.Write(total)
            Next
        End Using
        ' Reads from conFileName, so that field is set before the file is written.
        m.MODFLOWReadConcentrationDataBIN()
    End Sub

    ''' <summary>
    ''' Arguments come in pairs of cell and area. An odd count puts the last i + 1 past the array's
    ''' end.
    ''' </summary>
    Private Shared Function Cells(ParamArray cellAndArea() As Double) As DataRow()
        Dim t As New DataTable
        t.Columns.Add("Cell", GetType(Integer))
        t.Columns.Add("Shape_Area", GetType(Double))
        For i As Integer = 0 To cellAndArea.Length - 1 Step 2
            t.Rows.Add(CInt(cellAndArea(i)), cellAndArea(i + 1))
        Next
        ' Select with no filter returns every row, in insertion order.
        Return t.Select()
    End Function

    <Fact>
    Public Sub M1_ReadsBudgetFileAndAggregatesCells()
        WriteCcf40(2)
        Dim m As New MODFLOWUtil
        m.AssignFileName(Path.Combine(dir, "model40.CCF"), False)
        m.MODFLOWGeneralInfo()
        ' One step for each pass of WriteCcf40's outer loop.
        Assert.Equal(2, m.NumTS)
        Assert.Equal(6, m.NumCells)
        Assert.Equal(NLAY, m.Nlay)
        m.MODFLOWReadFlowData()

        ' Layer 0 sums the layers; outOnly keeps the negative ones; a layer gives its own value.
        Assert.Equal(-11.0F, CSng(m.RiverFluxValue(1, 1)))
        ' Cell 2 in step 1 is -2 in layer 1 and +20 in layer 2. outOnly keeps only the -2.
        Assert.Equal(-2.0F, CSng(m.RiverFluxValue(1, 2, 0, True)))
        ' Step 2 doubles layer 2's 20 of cell 2.
        Assert.Equal(40.0F, CSng(m.RiverFluxValue(2, 2, 2)))
        ' WELLS cells do not depend on the step, so step 2 gives the same 16 + 26 as step 1.
        Assert.Equal(16.0F + 26.0F, CSng(m.WellsFluxValue(2, 6)))
        ' Step 0 precedes the first step and reads as 0.
        Assert.Equal(0, CInt(m.DrainFluxValue(0, 1)))

        ' Cell 2 is cut to a quarter of its area: only its flux is scaled.
        Dim orig As New Collection
        ' The original areas are keyed by the cell number as a string, which matches the Cell
        ' column of the rows passed in.
        orig.Add(10000.0, "1")
        orig.Add(10000.0, "2")
        ' The split follows each cell's layer-summed flux. Cell 1's -11 is an outflow, kept whole.
        ' Cell 2's -2 + 20 = 18 is an inflow, scaled by 2500 / 10000 to 4.5.
        Dim agg As Collection = m.ComputeAgregate(Cells(1, 10000, 2, 2500), 1, MODFLOWUtil.MODFLOWDataType.RiverFlux, orig)
        Assert.Equal(4.5F, CSng(agg("FluxIn")))
        Assert.Equal(-11.0F, CSng(agg("FluxOut")))
        ' No concentration file has been read, so the concentration is 0.
        Assert.Equal(0, CInt(agg("Concentration")))
    End Sub

    <Fact>
    Public Sub M1_ReadsCompactBudgetFile()
        ' n is the cell count of one layer. Flat cell numbers n + 1 to 2 * n fall in layer 2.
        Dim n As Integer = NCOL * NROW
        Using w As New BinaryWriter(File.Create(Path.Combine(dir, "run.CCF")))
            For sp As Integer = 1 To 2
                Dim period As Integer = sp
                ' The compact header has no Fortran markers. It holds 1, the period, the 16-byte
                ' label, columns, rows, the layer count written negative, then 1 and three floats
                ' of 1.0.
                Dim header = Sub(label As String)
                                 w.Write(1) : w.Write(period) : w.Write(label.PadLeft(16).ToCharArray())
                                 w.Write(NCOL) : w.Write(NROW) : w.Write(-NLAY)
                                 w.Write(1) : w.Write(1.0F) : w.Write(1.0F) : w.Write(1.0F)
                             End Sub
                header("STORAGE")
                ' Flat values 1 to 12: cell 3 holds 3 in layer 1 and 9 in layer 2, the 3 + 9
                ' checked below.
                For i As Integer = 1 To n * NLAY : w.Write(CSng(i)) : Next
                ' This label already has 16 characters, so PadLeft adds nothing and it stays
                ' left-aligned. Its values of 99 are not checked.
                header("FLOW RIGHT FACE ")
                For i As Integer = 1 To n * NLAY : w.Write(99.0F) : Next
                header("WELLS")
                ' One value a cell, no names; cell 4 twice is summed. Cells n and 2 * n end layers 1 and 2.
                w.Write(1) : w.Write(3)
                ' Flat cell 2 * n is cell 6 of layer 2. Its -7 * sp gives -14 in period 2.
                w.Write(4) : w.Write(-1.5F) : w.Write(4) : w.Write(-2.0F) : w.Write(2 * n) : w.Write(-7.0F * sp)
                header("RIVER LEAKAGE")
                ' Two entries: flat n + 5 is cell 5 of layer 2 at 3 * sp (6 in period 2), and flat
                ' n is cell 6 of layer 1 at -5.
                w.Write(1) : w.Write(2) : w.Write(n + 5) : w.Write(3.0F * sp) : w.Write(n) : w.Write(-5.0F)
                header("RECHARGE")
                ' First a layer number for each of the n cells, then the n rates. Cell 3's rate is
                ' 0.5 * 3 = 1.5 and cell 5's is 2.5.
                For i As Integer = 1 To n : w.Write(If(i = 5, 2, 1)) : Next
                For i As Integer = 1 To n : w.Write(0.5F * i) : Next
            Next
        End Using
        Dim m As New MODFLOWUtil
        Dim messages As New List(Of String)
        ' The lambda fills a local list, so the Single below sees only this read's messages.
        AddHandler m.MessageOut, Sub(msg) messages.Add(msg)
        m.AssignFileName(Path.Combine(dir, "run.CCF"), True)
        ' Per NewScenario's summary, Answering returns the messages shown while the action runs.
        ' Empty means the read raised none.
        Assert.Empty(Dialogs.Answering(Sub() m.MODFLOWReadFlowData6(2)))

        Assert.Equal(2, m.NumTS)
        ' One message for the whole read, naming the last of the two periods.
        Assert.Contains("Last Stress Period = 2", messages.Single())
        Assert.Equal(-3.5F, CSng(m.WellsFluxValue(1, 4)))
        Assert.Equal(-14.0F, CSng(m.WellsFluxValue(2, n, 2)))
        Assert.Equal(6.0F, CSng(m.RiverFluxValue(2, 5)))
        Assert.Equal(0.0F, CSng(m.RiverFluxValue(2, 5, 1)))
        Assert.Equal(-5.0F, CSng(m.RiverFluxValue(2, n, 1)))
        ' The recharge of cell 5 lands in layer 2, the others in layer 1.
        Assert.Equal(2.5F, CSng(m.RechFluxValue(1, 5, 2)))
        Assert.Equal(1.5F, CSng(m.RechFluxValue(1, 3, 1)))
        Assert.Equal(CSng(3 + 9), CSng(m.CellStorage(1, 3)))
        ' Masses read the same flat layout: -5 leaves cell 6 of layer 1 at concentration 2.
        ReadConcentration(m)
        ' Cell 6 has no river entry in layer 2, so only layer 1 adds to the layer-0 mass.
        Assert.Equal(-10.0F, CSng(m.RiverMassValue(2, n)))
    End Sub

    <Fact>
    Public Sub M2_ReadsConcentrationAndMasses()
        ' Two budget steps, matching the two concentration steps written next.
        Dim m As MODFLOWUtil = ReadOldFormat()
        ReadConcentration(m)

        ' Layer 0 averages the layers: (3 + 5) / 2 = 4.
        Assert.Equal(4.0F, CSng(m.ConcentrationValue(1, 1)))
        ' The -999 of layer 1 drops out of the mean and leaves layer 2's 4.
        Assert.Equal(4.0F, CSng(m.ConcentrationValue(1, 2)))
        ' Layer 2 of cell 3 is 6, doubled in step 2.
        Assert.Equal(12.0F, CSng(m.ConcentrationValue(2, 3, 2)))
        ' Outflows -1 at 3 and -10 at 5; layer -1 stops at the first.
        Assert.Equal(-53.0F, CSng(m.RiverMassValue(1, 1)))
        Assert.Equal(-3.0F, CSng(m.RiverMassValue(1, 1, -1)))
        ' Cell 2's outflow in layer 1 has no concentration, so it carries no mass.
        Assert.Equal(0.0F, CSng(m.RiverMassValue(1, 2)))

        ' No original areas are passed here.
        Dim agg As Collection = m.ComputeAgregate(Cells(1, 100), 1, MODFLOWUtil.MODFLOWDataType.RiverFlux)
        Assert.Equal(-53.0F, CSng(agg("MassOut")))
        ' The aggregate concentration is MassOut / FluxOut = -53 / -11, about 4.818, checked to 4
        ' decimals.
        Assert.Equal(53.0F / 11.0F, CSng(agg("Concentration")), 4)
    End Sub

    <Fact>
    Public Sub M3_ReadsGridRiverCellsAndActiveCells()
        ' The DIM line gives 3 columns and 2 rows. Three and then two coordinate values follow.
        File.WriteAllLines(Path.Combine(dir, "grid.2dg"), {"grid", "units", "origin", "X 100.5 200.5", "rotation", "DIM 3 2", "0", "100", "200", "0", "100"})
        ' After the "10 3" line, each entry gives layer, row and column. A cell is (row - 1) * 3 +
        ' column, so row 1, column 3 is cell 3.
        File.WriteAllLines(Path.Combine(dir, "grid.RIV"), {"10 3", "1 2 1 1.0 2.0 3.0", "2 2 1 1.0 2.0 3.0", "2 1 3 1.0 2.0 3.0"})
        ' The third line's 2, 2, 3 gives the layer count the reader reports as Nlay.
        File.WriteAllLines(Path.Combine(dir, "grid.bas"), {"title", "title", "         2         2         3", "options", "0", "INTERNAL 1 (FREE) 3", "1 1 0 ", "1 0 1 ", "INTERNAL 1 (FREE) 3", "0 0 0 ", "1 1 1 ", "  -999.0", "INTERNAL 1.0 (FREE) 3"})
        Dim m As New MODFLOWUtil
        m.AssignFileName(Path.Combine(dir, "grid.2dg"), True)
        m.MODFLOWRead2dgInfo()
        Assert.Equal(3, m.NumColumns)
        Assert.Equal(6, m.NumCells)

        m.MODFLOWRiverCells()
        Assert.True(m.RiverCellsAvailable)
        ' Row 2, column 1 is cell 4, listed in layers 1 and 2: kept once, with layer 1.
        Assert.Equal(2, m.RiverCellsNumber)
        ' RiverCells is indexed from 1, in the order the file first lists each cell.
        Assert.Equal(4, CInt(m.RiverCells(1)))
        Assert.Equal(3, CInt(m.RiverCells(2)))
        ' RiverCellsLayer is keyed by the cell number as a string.
        Assert.Equal(1, CInt(m.RiverCellsLayer("4")))
        Assert.Equal(2, CInt(m.RiverCellsLayer("3")))

        m.MODFLOWReadBASData()
        Assert.Equal(2, m.Nlay)
        File.WriteAllLines(Path.Combine(dir, "grid.bas"), {"title", "title", "         2         2         3", "options", "0", "CONSTANT 1"})
        ' Assert.Throws matches the exact type, so the reader must throw a plain Exception, not a
        ' subclass.
        Dim ex = Assert.Throws(Of Exception)(Sub() m.MODFLOWReadBASData())
        Assert.Contains("initial INTERNAL expected", ex.Message)
    End Sub

    <Fact>
    Public Sub M4_ReadsChangesAndWritesRecharge()
        Dim m As MODFLOWUtil = ReadOldFormat()
        ' Step 2 reuses step 1's array, so a change to it shows in both steps.
        File.WriteAllLines(Path.Combine(dir, "model.RCH"), {"         1         0", "         1         0", "INTERNAL  1.0  (FREE)  -1", "0.5 0.25 1.5", "2 0.125 4", "        -1         0"})
        m.MODFLOWRechargeRead()
        m.RechChangeValue(2, 6, 8)
        m.RechChangeValue(1, 2, 0.75)
        ' The expected text below shows each array row rewritten in E notation with 15 decimals
        ' and a trailing space. The integer lines lose their leading spaces.
        m.MODFLOWRechargeWrite()
        Assert.Equal({"1 0", "1 0", "INTERNAL  1.0  (FREE)  -1",
                      "5.000000000000000E-001 7.500000000000000E-001 1.500000000000000E+000 ",
                      "2.000000000000000E+000 1.250000000000000E-001 8.000000000000000E+000 ",
                      "-1 0"}, File.ReadAllLines(Path.Combine(dir, "model.RCH")))
    End Sub

    <Fact>
    Public Sub M4_ReadsGridSizeFromRechargeFile()
        ' Expected: 3 columns from the three values a row, 6 cells from the two array rows, and 2
        ' steps.
        File.WriteAllLines(Path.Combine(dir, "m.RCH"), {"         1        50", "INTERNAL  1.0  (FREE)  -1", " 0.5 0.25 1.5", " 2 0.125 4", "         1         0     timestep    1", "INTERNAL  1.0  (FREE)  -1", " 1 1 1", " 1 1 1", "         1         0     timestep    2", "CONSTANT 0.5"})
        Dim m As New MODFLOWUtil
        m.AssignFileName(Path.Combine(dir, "m.RCH"), True)
        m.GetRowColFromRchFile()
        Assert.Equal(3, m.NumColumns)
        Assert.Equal(6, m.NumCells)
        Assert.Equal(2, m.NumTS)
    End Sub

    <Fact>
    Public Sub M4_ReadsEvapotranspirationStepByStep()
        ' Three budget steps, as many as the ET file has step records.
        Dim m As MODFLOWUtil = ReadOldFormat(3)
        ' Step 1: surface, rate and depth arrays; step 2: a constant rate only; step 3 reuses the rate.
        File.WriteAllLines(Path.Combine(dir, "model.ET"), {" 1 0", " 1 0 1 0", "INTERNAL", "1 1 1", "1 1 1", "INTERNAL", "0.1 0.1 0.1", "0.2 0.2 0.2", "INTERNAL", "3 3 3", "3 3 3", "-1 0 -1 0", "CONSTANT     0.001", "-1 -1 -1 0"})
        Dim steps As Integer = 0
        ' Counts one event for each ET step read.
        AddHandler m.StepProgressBar, Sub() steps += 1
        m.MODFLOWETRead()
        Assert.Equal(3, steps)
    End Sub
End Class
