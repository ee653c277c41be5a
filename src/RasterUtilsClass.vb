' Loads and saves raster grids kept as text. Each file has six "key value" header lines (column
' and row counts, lower-left x and y, cell size, no-data value), followed by one line of
' space-separated numbers per row. The read methods store the header in the private fields and
' return the grid through a ByRef array of row arrays, filled from index 1. WriteToFIle relies on
' those header fields, so a read must come before a write. WriteAML writes a script for an
' external GIS tool, and the shared Log method formats the entries each routine appends to its
' text log.
Imports System.IO
Public Class RasterUtilsClass
    ''' <summary>
    ''' NumCols and NumRows are the dimensions in use, which callers may override. The Orig fields
    ''' keep the header values, which WriteToFIle uses for full-size output and for the y offset.
    ''' </summary>
    Private NumCols As Short
    Private OrigNumCols As Short
    Private NumRows As Short
    Private OrigNumRows As Short
    Private XLLC As Double
    Private YLLC As Double
    Private CS As Double
    Private Nodata As Short
    ''' <summary>
    ''' Each element is expected to be a row array indexed by column, as the read methods produce.
    ''' ValuesRaster, CellValue and SetCell all index it as MainCollect(row)(col).
    ''' </summary>
    Private MainCollect() As Object
    Public Property ValuesRaster() As System.Array
        Get
            ' Array.Clone is shallow, so the caller gets a new outer array but shares the row
            ' arrays; writing into a returned row still changes this raster.
            ValuesRaster = MainCollect.Clone
        End Get
        Set(ByVal Value As System.Array)
            ' Keeps the caller's array itself, not a copy.
            MainCollect = Value
        End Set
    End Property

    Public ReadOnly Property NCols() As Short
        Get
            NCols = NumCols
        End Get
    End Property
    Public ReadOnly Property NRows() As Short
        Get
            NRows = NumRows
        End Get
    End Property
    Public ReadOnly Property XLLCorner() As Double
        Get
            XLLCorner = XLLC
        End Get
    End Property
    Public ReadOnly Property YLLCorner() As Double
        Get
            YLLCorner = YLLC
        End Get
    End Property
    Public ReadOnly Property CellSize()
        Get
            CellSize = CS
        End Get
    End Property
    Public ReadOnly Property NoDataValue() As Short
        Get
            NoDataValue = Nodata
        End Get
    End Property
    Public ReadOnly Property CellValue(ByVal row As Short, ByVal col As Short) As Double
        Get
            ' Row and col use whatever base the stored rows use, so row 0 is an empty slot after
            ' either read method, and so is column 0 after ReadFFromFile.
            CellValue = MainCollect(row)(col)
        End Get
    End Property

    Public Sub SetCell(ByRef row As Short, ByRef col As Short, ByRef NewVal As Object)
        MainCollect(row)(col) = NewVal
    End Sub

    ''' <summary>
    ''' Rows go to MReadvalues(1..NumRows), and within each row the values sit at indices 1..NumCols
    ''' with index 0 left at 0. Any exception, including a malformed header, is logged as a missing
    ''' file and swallowed, so the caller gets no error signal.
    ''' </summary>
    Public Sub ReadFFromFile(ByRef FileName As String, ByRef MReadvalues As System.Array, ByVal Pbar As _
                    System.Windows.Forms.ProgressBar, ByRef NewRC As Boolean, _
                    Optional ByRef NewRows As Short = 0, Optional ByRef NewCols As Short = 0)
        'simply the file to this method and it sets all the necessary statistics
        Dim j As Integer
        Dim TextLine As String
        Dim TRowValues() As Double
        Dim k As Integer
        Dim SrRDr As StreamReader
        Try

            SrRDr = New StreamReader(FileName)
            TextLine = SrRDr.ReadLine
            ' Split with a limit of 2 keeps everything after the first space, e.g. "ncols 120"
            ' gives "120", which is converted to Short on assignment.
            NumCols = Split(TextLine, " ", 2)(1)
            OrigNumCols = NumCols

            TextLine = SrRDr.ReadLine
            NumRows = Split(TextLine, " ", 2)(1)
            OrigNumRows = NumRows
            TextLine = SrRDr.ReadLine
            XLLC = Split(TextLine, " ", 2)(1)
            TextLine = SrRDr.ReadLine
            YLLC = Split(TextLine, " ", 2)(1)
            TextLine = SrRDr.ReadLine
            CS = Split(TextLine, " ", 2)(1)
            TextLine = SrRDr.ReadLine
            Nodata = Split(TextLine, " ", 2)(1)

            ' When NewRC is False, the caller's NewRows and NewCols replace the header dimensions
            ' for reading only, while the Orig fields still hold the header. With the defaults of
            ' 0, no rows are read.
            If NewRC = False Then
                NumCols = NewCols
                NumRows = NewRows
            End If

            If Pbar Is Nothing Then
            Else
                Pbar.Minimum = 1
                Pbar.Maximum = NumRows
                Pbar.Value = 1
                Pbar.Step = 1
            End If

            ' An upper bound of NumRows gives NumRows+1 slots; slot 0 stays Nothing because rows
            ' are stored from 1.
            MReadvalues = New Object(NumRows) {}
            j = 0
            TextLine = SrRDr.ReadLine
            For j = 1 To NumRows
                If Pbar Is Nothing Then
                Else
                    Pbar.PerformStep()
                End If


                ReDim TRowValues(NumCols)
                For k = 1 To NumCols
                    ' A field past the end of the line comes back from ParseString as Nothing,
                    ' which becomes 0 in the Double array.
                    TRowValues(k) = ParseString(TextLine, " ", k)

                Next

                MReadvalues(j) = TRowValues

                TextLine = SrRDr.ReadLine
            Next j
            SrRDr.Close()
        Catch EX As Exception
            Dim Log As StreamWriter
            Log = File.AppendText("I:\temp\NexradLog.txt")
            RasterUtilsClass.Log("Missing file: " & FileName, Log, False)
            Log.Close()
            If Not SrRDr Is Nothing Then SrRDr.Close()
        End Try
    End Sub

    ''' <summary>
    ''' Unlike ReadFFromFile, each row here is 0-based with NumCols values, the layout WriteToFIle
    ''' expects, and Pbar must be supplied. With ReadHeader False, the six header lines are skipped
    ''' and the fields keep the values from an earlier read.
    ''' </summary>
    Public Sub ReadFFromFileDays(ByRef FileName As String, ByRef _
    MReadvalues As System.Array, ByVal Pbar As System.Windows.Forms.ProgressBar, _
    ByRef NewRC As Boolean, Optional ByRef NewRows As Short = 0, _
    Optional ByRef NewCols As Short = 0, _
    Optional ByVal ReadHeader As Boolean = True)
        'simply the file to this method and it sets all the necessary statistics
        Dim j As Integer
        Dim TextLine As String
        Dim TRowValues() As Double
        Dim k As Integer
        Dim SrRDr As StreamReader
        Dim TmpStrs() As String
        Dim LogFile As StreamWriter
        Dim ExpectedCols As Short

        LogFile = File.AppendText("I:\temp\NexradLog.txt")
        Try
            j = 0
            ' This zero-filled NewRows by NewCols grid is replaced at the later allocation. The
            ' caller only sees it when the read fails before that point, e.g. on a missing file.
            MReadvalues = New Object(NewRows) {}
            For j = 1 To NewRows
                ReDim TRowValues(NewCols - 1)
                For k = 0 To NewCols - 1
                    TRowValues(k) = 0
                Next
                MReadvalues(j) = TRowValues
            Next j

            SrRDr = New StreamReader(FileName)
            TextLine = SrRDr.ReadLine
            If ReadHeader Then NumCols = Split(TextLine, " ", 2)(1)
            ' Taken before any NewCols override, so the token check compares against the file's
            ' own column count, or the earlier one when ReadHeader is False.
            ExpectedCols = NumCols

            If ReadHeader Then OrigNumCols = NumCols

            TextLine = SrRDr.ReadLine
            If ReadHeader Then NumRows = Split(TextLine, " ", 2)(1)
            If ReadHeader Then OrigNumRows = NumRows

            TextLine = SrRDr.ReadLine
            If ReadHeader Then XLLC = Split(TextLine, " ", 2)(1)
            TextLine = SrRDr.ReadLine
            If ReadHeader Then YLLC = Split(TextLine, " ", 2)(1)
            TextLine = SrRDr.ReadLine
            If ReadHeader Then CS = Split(TextLine, " ", 2)(1)
            TextLine = SrRDr.ReadLine
            If ReadHeader Then Nodata = Split(TextLine, " ", 2)(1)

            If NewRC = False Then
                NumCols = NewCols
                NumRows = NewRows
            End If
            Pbar.Minimum = 1
            Pbar.Maximum = NumRows
            Pbar.Value = 1
            Pbar.Step = 1

            MReadvalues = New Object(NumRows) {}
            j = 0
            TextLine = SrRDr.ReadLine
            For j = 1 To NumRows
                Pbar.PerformStep()

                ReDim TRowValues(NumCols - 1)

                TmpStrs = TextLine.Split(" ")
                ' WriteToFIle ends every value with a space, so a row of 3 values splits into 4
                ' tokens, the last one empty. A mismatch is only logged and reading continues; a
                ' row with too few tokens fails at TmpStrs(k) and ends in the Catch.
                If TmpStrs.Length <> ExpectedCols + 1 Then
                    'Error
                    RasterUtilsClass.Log("Error reading values in file :" & FileName, LogFile, True)
                End If

                For k = 0 To NumCols - 1
                    TRowValues(k) = CDbl(TmpStrs(k))
                    ' Values above 1000 are kept but logged with their row and column.
                    If TRowValues(k) > 1000 Then
                        RasterUtilsClass.Log("WARNING - Value >1000 in file :" & FileName & " row:" _
                        & j.ToString & "Col:" & k.ToString, LogFile, True)
                    End If

                Next

                MReadvalues(j) = TRowValues

                TextLine = SrRDr.ReadLine
            Next j
            SrRDr.Close()
        Catch EX As Exception
            ' Unlike ReadFFromFile, the logged message includes the exception text.
            RasterUtilsClass.Log("Reading Error:" & FileName & " : " & EX.Message, LogFile, False)
            LogFile.Close()
            If Not SrRDr Is Nothing Then SrRDr.Close()

        End Try
        LogFile.Close()
    End Sub

    ''' <summary>
    ''' Writes rows 1..NumRowsOut of MOutValues with columns 0..NumColsOut-1, the layout
    ''' ReadFFromFileDays produces. Any existing file is deleted first.
    ''' </summary>
    Public Sub WriteToFIle(ByRef FileName As String, ByVal OriginalSize As Boolean, ByVal NumColsOut As Short, ByVal NumRowsOut As Short, ByRef MOutValues As System.Array)


        'NOTES: file path must be in \\filname \\ format.
        Dim i As Integer, j As Integer
        Dim YllcForOutput As Double
        Dim RowVal As String
        Dim TmpVal As Double
        Dim Log As StreamWriter
        Log = File.AppendText("c:\tmp\NexradLog.txt")
        If File.Exists(FileName) Then
            File.Delete(FileName)
        End If
        ' OriginalSize ignores the passed counts and uses the dimensions from the last header
        ' read.
        If OriginalSize Then
            NumRowsOut = OrigNumRows
            NumColsOut = OrigNumCols
        End If
        ' Rows are written top-down and the top edge stays fixed, so dropping rows raises the
        ' lower-left y. With YLLC 0, CS 2, 10 original rows and 6 written, it becomes 8, and 8 +
        ' 6*2 equals the original top of 20.
        YllcForOutput = YLLC + CS * (OrigNumRows - NumRowsOut)

        ' Uses the legacy file number 1, so no other file may hold that number while this runs.
        FileOpen(1, FileName, OpenMode.Output)
        Try
            PrintLine(1, "ncols ", NumColsOut)
            PrintLine(1, "nrows ", NumRowsOut)
            PrintLine(1, "xllcorner ", XLLC.ToString("##.000000"))
            PrintLine(1, "yllcorner", YllcForOutput.ToString("##.000000"))
            PrintLine(1, "cellsize", CS)
            PrintLine(1, "NODATAvalue", Nodata)


            For j = 1 To NumRowsOut
                RowVal = ""
                For i = 0 To NumColsOut - 1
                    TmpVal = MOutValues(j)(i)
                    ' Each value gets four decimals and a trailing space.
                    RowVal = RowVal & (TmpVal.ToString("##0.0000 "))
                Next
                PrintLine(1, RowVal)
            Next j
        Finally
            ' Closes the output even when a row is missing or a value will not convert; the
            ' exception still reaches the caller.
            FileClose(1)
            Log.Close()
        End Try

    End Sub

    Private Sub Class_Initialize()
        ' An upper bound of -1 gives an empty array, and the -9999 values mark a header that has
        ' not been read yet.
        ReDim MainCollect(-1)
        NumRows = -9999
        NumCols = -9999
        XLLC = -9999
        YLLC = -9999
        CS = -9999
        Nodata = -9999
    End Sub
    Public Sub New()
        MyBase.New()
        Class_Initialize()
    End Sub
    ''' <summary>
    ''' Returns the viNumber-th (1-based) field of vsString split on vsDelimiter. It returns Nothing
    ''' when the string is empty, has no delimiter, or viNumber is below 1 or above the counted
    ''' fields. For "5 7 9" and field 2, the first pass counts 3 fields and the second stops after
    ''' two cuts, returning "7".
    ''' </summary>
    Public Function ParseString(ByVal vsString As String, _
        ByVal vsDelimiter As String, _
        ByVal viNumber As Integer) As Object
        Dim FieldCount As Integer
        Dim ResultString As String
        Dim FoundAt As Integer
        Dim PrevFound As Integer
        If Len(vsString) > 0 And _
            InStr(vsString, vsDelimiter) > 0 And _
            viNumber > 0 Then
            'put a break in the string at every occurence of delimitor
            'then extract the portion between the breaks

            FoundAt = 1
            PrevFound = 1
            ' This first pass counts the fields, so a request past the end exits early.
            Do Until InStr(PrevFound + 1, vsString, vsDelimiter) = 0
                PrevFound = FoundAt
                FoundAt = InStr(FoundAt + 1, vsString, vsDelimiter)
                FieldCount = FieldCount + 1
            Loop

            If viNumber > FieldCount Then Exit Function
            FoundAt = 1
            FieldCount = 0
            Do
                PrevFound = FoundAt
                FoundAt = InStr(FoundAt + 1, vsString, vsDelimiter)
                ' The first cut takes everything before the first delimiter. Later cuts take the
                ' text between the previous and current delimiter, or the rest of the line after
                ' the last one.
                If Trim(ResultString) = "" Then
                    ResultString = Mid(vsString, 1, FoundAt - 1)
                    FieldCount = FieldCount + 1
                Else
                    If FoundAt > 0 Then
                        ResultString = Mid(vsString, PrevFound + 1, FoundAt - 1 - PrevFound)
                    Else
                        ResultString = Mid(vsString, PrevFound + 1)
                    End If
                    FieldCount = FieldCount + 1
                End If
                If FieldCount = viNumber Then
                    ParseString = ResultString
                    Exit Do
                End If
            Loop
        End If
        ParseString = ResultString
    End Function

    ''' <summary>
    ''' Path is joined directly to "Raster\", so it must end with a separator. The script imports
    ''' InFile into a temporary grid under Path\Raster, defines its projection, then reprojects it
    ''' with nearest-neighbour resampling into OutGridName. The script file is overwritten on each
    ''' call.
    ''' </summary>
    Sub WriteAML(ByVal Path As String, ByVal InFile As String, _
                ByVal OutGridName As String)

        Dim AMLFile As StreamWriter

        AMLFile = New StreamWriter(Path & "Raster\GenRaster.aml")
        AMLFile.WriteLine("Precision Single Highest ")
        AMLFile.WriteLine("ASCIIGRID " & InFile & " " & Path & "Raster\Temp Float")
        AMLFile.WriteLine("Precision Single Highest ")
        AMLFile.WriteLine("ProjectDefine GRID " & Path & "Raster\Temp")
        AMLFile.WriteLine("PROJECTION POLAR ")
        AMLFile.WriteLine("UNITS meters ")
        AMLFile.WriteLine("PARAMETERS 6371200 6371200 ")
        AMLFile.WriteLine("-105 00 00.0 ")
        AMLFile.WriteLine("60 00 00.0")
        AMLFile.WriteLine("0")
        AMLFile.WriteLine("0")

        AMLFile.WriteLine("Precision Single Highest")
        AMLFile.WriteLine("Project GRID " & Path & "Raster\Temp " & Path & "Raster\" & _
                     OutGridName & " # NEAREST ")

        AMLFile.WriteLine("OUTPUT")
        AMLFile.WriteLine("PROJECTION UTM")
        AMLFile.WriteLine("UNITS meters ")
        AMLFile.WriteLine("ZONE 13 ")
        AMLFile.WriteLine("PARAMETERS 6371200.0000000000  6371200.0000000000 ")
        AMLFile.WriteLine("END ")
        AMLFile.Close()

    End Sub
    ''' <summary>
    ''' With DatenTime True, the entry is framed by a time-and-date header and a dashed line;
    ''' otherwise only the indented message is written.
    ''' </summary>
    Public Shared Sub Log(ByVal logMessage As String, ByVal w As TextWriter, ByVal DatenTime As Boolean)
        'Writes to the log file.
        If (DatenTime = True) Then
            w.Write(ControlChars.Cr + ControlChars.Lf + "Log Entry : ")
            w.WriteLine("{0} {1}", DateTime.Now.ToLongTimeString(), DateTime.Now.ToLongDateString())
            w.WriteLine("  :")
        End If
        ' Update the underlying file.
        w.WriteLine("  :{0}", logMessage)
        If (DatenTime = True) Then
            w.WriteLine("-------------------------------")

        End If
        ' Flushing each entry puts it in the file at once, even if the writer is never closed
        ' after an error.
        w.Flush()
    End Sub
End Class
