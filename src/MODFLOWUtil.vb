''' <summary>
''' Loads MODFLOW budget output and recharge, ET, river, basic and grid input files for one model.
''' It answers flux, concentration and mass queries by time step, cell number and layer, and gives
''' totals over GIS grid cells. AssignFileName has to run first: it stores the base path that most
''' readers add their suffix to, and it sets the flag that tells CalcFlux whether each step's values
''' form one flat array over all layers or an array of per-layer arrays. The flow readers,
''' MODFLOWGeneralInfo and the .bas, .2dg and .RCH readers set Ncol, Nrow, Nlay or Kstps, and the
''' recharge, ET, river-cell and concentration readers depend on those values. The public flux and
''' mass properties route through CalcFlux and CalcMass, ComputeAgregate totals them over the rows
''' GetIntersectCells selects, and progress and status text leave through the three events.
''' </summary>
Public Class MODFLOWUtil
    '*****************************************************************
    '* Public Properties
    Public Event ShowProgressBar(ByVal msg As String, ByVal noTS As Integer)
    Public Event StepProgressBar()
    Public Event MessageOut(ByVal msg As String)
    'true if reading MODFLOW 2000 v1.18
    Private MODFLOWVer2k As Boolean
    ''' <summary>
    ''' A side result of ConcentrationValue: it is True unless the value just returned was negative,
    ''' and CalcMass tests it straight after that call.
    ''' </summary>
    Private validConc As Boolean
    ''' <summary>
    ''' OpenProcess access right that allows waiting on the process; INFINITE makes
    ''' WaitForSingleObject wait with no timeout.
    ''' </summary>
    Private Const SYNCHRONIZE As Integer = &H100000
    Private Const INFINITE As Integer = -1
    ''' <summary>
    ''' Win32 calls used by ShellAndWait; process ids and handles are passed as 32-bit Integers.
    ''' </summary>
    Private Declare Function OpenProcess Lib "kernel32" ( _
                 ByVal dwDesiredAccess As Integer, _
                 ByVal bInheritHandle As Integer, _
                 ByVal dwProcessId As Integer) As Integer

    Private Declare Function WaitForSingleObject Lib "kernel32" ( _
                 ByVal hHandle As Integer, _
                 ByVal dwMilliseconds As Integer) As Integer

    Private Declare Function CloseHandle Lib "kernel32" ( _
                 ByVal hObject As Integer) As Integer
    '*****************************************************************
    '* Private Variables
    Private Kstps As Double
    Private Kper As Integer
    ''' <summary>
    ''' Grid size per layer and the layer count. Cell numbers are 1-based and row-major inside a
    ''' layer, so a layer holds Nrow*Ncol cells. Several readers overwrite these fields, and the
    ''' last one run wins.
    ''' </summary>
    Private Ncol As Integer
    Private Nrow As Integer
    Public Nlay As Integer

    ''' <summary>
    ''' Budget values, one slot per time step or stress period. Each slot holds either one flat
    ''' Single array over all layers (MODFLOWReadFlowData6) or an array of per-layer Single arrays
    ''' (MODFLOWReadFlowData). Index 0 of every inner array is left unused because cells count from
    ''' 1, and steps with no record stay Nothing.
    ''' </summary>
    Private WellsFluxVals() As Object
    Public RiverFluxVals() As Object
    Private RechFluxVals() As Object
    Private ETFluxVals() As Object
    Private DrainFluxVals() As Object
    ''' <summary>
    ''' Concentrations are always in the per-layer layout [step][layer][cell], whatever MODFLOWVer2k
    ''' says. ComputeAgregate computes mass only when this array has been filled.
    ''' </summary>
    Private Concentration() As Object
    Private StorageVals() As Object
    Private GHeadsFluxVals() As Object
    ''' <summary>
    ''' One Boolean array per layer from the .bas file, indexed by cell number minus 1.
    ''' </summary>
    Private activeCells() As Object

    ''' <summary>
    ''' RivCells keeps each distinct river cell number once, in file order. RivCellsLayer maps the
    ''' cell number, used as a string key, to the layer of its first entry.
    ''' </summary>
    Private RivCellsLayer As Collection
    Private RivCells As Collection
    ''' <summary>
    ''' Directory plus file name without extension, and for older runs without the part from '40'
    ''' on. Readers append '.RCH', '.ET', '40.CCF' and similar suffixes.
    ''' </summary>
    Private FileNameBase As String
    Public conFileName As String

    ''' <summary>
    ''' RechargeFile keeps the .RCH header and control lines in order, with 'T' plus a step number
    ''' standing where that step's array goes. RechargeValues and ETValues hold one Collection of
    ''' Nrow*Ncol values per step.
    ''' </summary>
    Private RechargeFile As Collection
    Private RechargeValues As Collection
    Private ETValues As Collection

    Public RiverCellsAvailable As Boolean
    '*****************************************************************
    '* Private Functions

    Public ReadOnly Property RiverCellsNumber() As Integer
        Get
            ' RivCells is created by MODFLOWRiverCells, so that method must have run before this
            ' property is read.
            Return RivCells.Count
        End Get
    End Property

    ''' <summary>
    ''' Index is 1-based, as with any VB Collection, and the result is a flat cell number rather
    ''' than a layer.
    ''' </summary>
    Default Public ReadOnly Property RiverCells(ByVal Index As Integer) As Object
        Get
            Return RivCells.Item(Index)
        End Get
    End Property

    ''' <summary>
    ''' Index is the cell number as a string, e.g. "45"; the result is the layer read for that cell.
    ''' </summary>
    Public ReadOnly Property RiverCellsLayer(ByVal Index As String) As Object
        Get
            Return RivCellsLayer.Item(Index)
        End Get
    End Property

    ''' <summary>
    ''' Returns one cell's value for a time step. Layer 0 adds the cell over layers 1 to Nlay and
    ''' can keep only negative values; any other layer returns that layer's value unchanged. Both
    ''' storage layouts are read, and m_Values itself is never changed.
    ''' </summary>
    Private Function CalcFlux(ByRef m_Values As Object, ByVal TimeStep As Integer, ByVal CellNum As Integer, ByVal layer As Integer, ByVal negOnly As Boolean) As Object
        Dim value As Single

        CalcFlux = 0
        If layer = 0 Then           'when the layer cero parameter is omitted the results of all layers are added (flux in or out MODFLOW value)
            For layer = 1 To Me.Nlay
                If MODFLOWVer2k Then
                    ' Flat layout: with 10 rows by 20 columns, layer 2, cell 45 sits at
                    ' (2-1)*200+45 = 245.
                    value = m_Values(TimeStep)((layer - 1) * (Me.Nrow * Me.Ncol) + CellNum)
                Else
                    value = m_Values(TimeStep)(layer)(CellNum)
                End If
                ' And binds tighter than Or. With negOnly False every value counts, and with
                ' negOnly True only values below zero do, so layers holding -3 and 5 give 2 or -3.
                If negOnly And value < 0 Or Not negOnly Then CalcFlux += value
            Next layer
        Else   'MODFLOW value according to third parameter "layer" (also used for concentration)
            If MODFLOWVer2k Then
                CalcFlux = m_Values(TimeStep)((layer - 1) * (Me.Nrow * Me.Ncol) + CellNum)
            Else
                CalcFlux = m_Values(TimeStep)(layer)(CellNum)
            End If
        End If
    End Function

    ''' <summary>
    ''' outOnly reaches CalcFlux as negOnly, so outflow here means negative values. Unlike the other
    ''' flux properties, the result is converted to Single.
    ''' </summary>
    Public ReadOnly Property RiverFluxValue(ByVal TimeStep As Integer, ByVal CellNum As Integer, Optional ByVal layer As Integer = 0, Optional ByVal outOnly As Boolean = False) As Object
        Get
            Return CSng(CalcFlux(RiverFluxVals, TimeStep, CellNum, layer, outOnly))
        End Get
    End Property

    Public ReadOnly Property RechFluxValue(ByVal TimeStep As Integer, ByVal CellNum As Integer, Optional ByVal layer As Integer = 0, Optional ByVal outOnly As Boolean = False) As Object
        Get
            Return CalcFlux(RechFluxVals, TimeStep, CellNum, layer, outOnly)
        End Get
    End Property

    Public ReadOnly Property ETFluxValue(ByVal TimeStep As Integer, ByVal CellNum As Integer, Optional ByVal layer As Integer = 0, Optional ByVal outOnly As Boolean = False) As Object
        Get
            Return CalcFlux(ETFluxVals, TimeStep, CellNum, layer, outOnly)
        End Get
    End Property

    Public ReadOnly Property WellsFluxValue(ByVal TimeStep As Integer, ByVal CellNum As Integer, Optional ByVal layer As Integer = 0, Optional ByVal outOnly As Boolean = False) As Object
        Get
            Return CalcFlux(WellsFluxVals, TimeStep, CellNum, layer, outOnly)
        End Get
    End Property
    ''' <summary>
    ''' Returns 0 when the step has no drain record or when any exception is raised, such as a step
    ''' index past the array end or arrays not yet loaded.
    ''' </summary>
    Public ReadOnly Property DrainFluxValue(ByVal TimeStep As Integer, ByVal CellNum As Integer, Optional ByVal layer As Integer = 0, Optional ByVal outOnly As Boolean = False) As Object
        Get
            Try
                DrainFluxValue = 0
                If DrainFluxVals(TimeStep) IsNot Nothing Then
                    DrainFluxValue = CalcFlux(DrainFluxVals, TimeStep, CellNum, layer, outOnly)
                    Exit Property
                End If
            Catch ex As Exception

            End Try
        End Get
    End Property

    ''' <summary>
    ''' Layer 0 gives the mean over layers whose value is not -999, so layers holding 2.0, -999 and
    ''' 4.0 give (2+4)/2 = 3. A positive layer returns that layer's value. The property always reads
    ''' the per-layer layout and sets validConc as a side effect.
    ''' </summary>
    Public ReadOnly Property ConcentrationValue(ByVal TimeStep As Integer, ByVal CellNum As Integer, Optional ByVal layer As Integer = 0) As Object
        Get
            Dim phi As Single
            validConc = True
            If layer = 0 Then
                ConcentrationValue = 0
                Dim nlayers As Integer = 0
                For layer = 1 To Me.Nlay
                    phi = Concentration(TimeStep)(layer)(CellNum)
                    If phi <> -999 Then
                        ConcentrationValue = ConcentrationValue + phi
                        nlayers += 1
                    End If
                Next layer
                ' When every layer is -999, nlayers stays 0 and the result is 0 without any
                ' division.
                If nlayers > 0 Then ConcentrationValue /= nlayers
            Else
                ConcentrationValue = Concentration(TimeStep)(layer)(CellNum)
            End If
            ' Any negative result, including -999 asked for a single layer, sets validConc to
            ' False for the caller.
            If ConcentrationValue < 0 Then
                Me.validConc = False
            End If
        End Get
    End Property
    ''' <summary>
    ''' Storage and general-head values route through CalcFlux exactly like the flux properties.
    ''' </summary>
    Public ReadOnly Property CellStorage(ByVal TimeStep As Integer, ByVal CellNum As Integer, Optional ByVal layer As Integer = 0, Optional ByVal outOnly As Boolean = False) As Object
        Get
            CellStorage = CalcFlux(StorageVals, TimeStep, CellNum, layer, outOnly)
        End Get
    End Property

    Public ReadOnly Property CellGHeadsValue(ByVal TimeStep As Integer, ByVal CellNum As Integer, Optional ByVal layer As Integer = 0, Optional ByVal outOnly As Boolean = False) As Object
        Get
            CellGHeadsValue = CalcFlux(GHeadsFluxVals, TimeStep, CellNum, layer, outOnly)
        End Get
    End Property

    ''' <summary>
    ''' Mass for a cell as flux times concentration. Layers 0 and -1 count only negative flux where
    ''' the layer's concentration is not negative: 0 sums all such layers, -1 returns the first one.
    ''' A positive layer multiplies that layer's value and concentration as they are. Values are
    ''' read through CalcFlux, so both budget layouts serve.
    ''' </summary>
    Private Function CalcMass(ByRef m_Values As Object, ByVal TimeStep As Integer, ByVal CellNum As Integer, ByVal layer As Integer, Optional ByVal DrainVOL As Boolean = False) As Object
        Dim lay As Integer
        Dim phi As Single
        Dim flx As Single
        Dim vol As Single
        CalcMass = 0    'intilizes function result

        If layer = 0 Or layer = -1 Then                            'when the layer cero parameter is omitted the mass corresponds to the sum of mass of all layers  in or out and negOnly will be set to false
            'and when the layer is -1 all out flux are added but when one - result is stored in mass without adding to successive layers

            For lay = 1 To Me.Nlay
                ' ConcentrationValue sets validConc, which the test below reads. This call must
                ' therefore stay directly before that check, for the same layer.
                phi = Me.ConcentrationValue(TimeStep, CellNum, lay)
                flx = CalcFlux(m_Values, TimeStep, CellNum, lay, False)
                ' Example with two layers: flux -2 at concentration 3 and flux +1 at concentration
                ' 5 give -6, because the positive flux is skipped. A layer whose concentration is
                ' negative is skipped as well.
                If validConc And flx < 0 Then
                    CalcMass += flx * phi
                    ' With layer -1 the loop stops at the first qualifying layer and returns that
                    ' layer's mass alone.
                    If layer = -1 Then Return CalcMass
                End If
            Next lay
        Else                                                        '1) Mass for a layer and those inputs from  them

            phi = Me.ConcentrationValue(TimeStep, CellNum, layer)
            ' When the asked layer's concentration is negative, the mass stays 0.
            If Me.validConc Then
                If DrainVOL Then           'for Drain Cells, ck>0 -> Gck = Vk * Ck+1   (Ck+1 non lineary increased with Vk) Ck = Gck / Vk
                    ' Every layer's outflow is multiplied by the asked layer's concentration.
                    ' Concentration 0.5 with layer fluxes -4 and +1 gives -2.
                    For lay = 1 To Me.Nlay
                        vol = CalcFlux(m_Values, TimeStep, CellNum, lay, False)
                        'only concentration in header cell
                        If validConc And vol < 0 Then
                            'only exit water carries mass
                            CalcMass += CalcFlux(m_Values, TimeStep, CellNum, lay, False) * phi
                        End If
                    Next lay
                Else
                    ' No sign filter applies here, so flux +3 at concentration 2 gives +6.
                    CalcMass = CalcFlux(m_Values, TimeStep, CellNum, layer, False) * phi
                End If
            Else                                                    'the velocity vector in the MT3D files have a different sign, so the mass calculation is the STORAGE DS6 minus the mass input (in stream any interface and ET)
                'the plus cell flows are negative
            End If
        End If
    End Function

    ''' <summary>
    ''' Layer 0, the default, gives the summed outflow mass over layers as CalcMass computes it.
    ''' These mass properties differ only in the array they pass.
    ''' </summary>
    Public ReadOnly Property RiverMassValue(ByVal TimeStep As Integer, ByVal CellNum As Integer, Optional ByVal layer As Integer = 0) As Object
        Get
            RiverMassValue = Me.CalcMass(RiverFluxVals, TimeStep, CellNum, layer)
        End Get
    End Property

    Public ReadOnly Property RechMassValue(ByVal TimeStep As Integer, ByVal CellNum As Integer, Optional ByVal layer As Integer = 0) As Object
        Get
            RechMassValue = Me.CalcMass(RechFluxVals, TimeStep, CellNum, layer)
        End Get
    End Property

    Public ReadOnly Property ETMassValue(ByVal TimeStep As Integer, ByVal CellNum As Integer, Optional ByVal layer As Integer = 0) As Object
        Get
            ETMassValue = Me.CalcMass(ETFluxVals, TimeStep, CellNum, layer)
        End Get
    End Property

    Public ReadOnly Property WellsMassValue(ByVal TimeStep As Integer, ByVal CellNum As Integer, Optional ByVal layer As Integer = 0) As Object
        Get
            WellsMassValue = Me.CalcMass(WellsFluxVals, TimeStep, CellNum, layer)
        End Get
    End Property

    ''' <summary>
    ''' Passes DrainVOL True, so a positive layer multiplies every layer's drain outflow by that
    ''' layer's concentration. Missing drain data or any exception leaves the result at 0.
    ''' </summary>
    Public ReadOnly Property DrainMassValue(ByVal TimeStep As Integer, ByVal CellNum As Integer, Optional ByVal layer As Integer = 0) As Object
        Get
            Try
                DrainMassValue = 0
                If DrainFluxVals(TimeStep) IsNot Nothing Then
                    DrainMassValue = CalcMass(DrainFluxVals, TimeStep, CellNum, layer, True)
                    Exit Property
                End If
            Catch ex As Exception

            End Try
        End Get
    End Property

    Public ReadOnly Property CellGHeadsMassValue(ByVal TimeStep As Integer, ByVal CellNum As Integer, Optional ByVal layer As Integer = 0) As Object
        Get
            CellGHeadsMassValue = Me.CalcMass(GHeadsFluxVals, TimeStep, CellNum, layer)
        End Get
    End Property

    Public ReadOnly Property CellStorageMassValue(ByVal TimeStep As Integer, ByVal CellNum As Integer, Optional ByVal layer As Integer = 0) As Object
        Get
            CellStorageMassValue = Me.CalcMass(StorageVals, TimeStep, CellNum, layer)
        End Get
    End Property

    ''' <summary>
    ''' Counts the cells in one layer only, not across layers.
    ''' </summary>
    Public ReadOnly Property NumCells() As Integer
        Get
            NumCells = Nrow * Ncol
        End Get
    End Property

    ''' <summary>
    ''' Int drops the fraction of the size-based estimate, so 12.6 gives 12.
    ''' </summary>
    Public ReadOnly Property NumTS() As Integer
        Get
            NumTS = Int(Kstps)
        End Get
    End Property

    Public ReadOnly Property NumColumns() As Integer
        Get
            NumColumns = Ncol
        End Get
    End Property

    Public Sub OutFileNameGeneration(ByRef Addit As String)
        Dim frmSimAdmin2 As Object
        frmSimAdmin2.LabelOutputTrn.Caption = FileNameBase & Addit & ".mda"
    End Sub

    ''' <summary>
    ''' Replaces the value at position CellNum in one step's recharge collection. After Remove, a
    ''' value for the last position is appended; otherwise it is inserted before the item now at
    ''' CellNum, which puts it back at CellNum. With 400 values and CellNum 400, Count becomes 399
    ''' and the value is appended.
    ''' </summary>
    Public Sub RechChangeValue(ByRef TimeStep As Integer, ByRef CellNum As Integer, ByRef value As Double)
        With CType(RechargeValues.Item(TimeStep), Collection)
            .Remove(CellNum)
            If CellNum = .Count + 1 Then
                .Add(value)
            Else
                .Add(value, , CellNum)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Only the values are dropped. RechargeFile and its 'T' markers remain, so
    ''' MODFLOWRechargeWrite needs the values loaded again.
    ''' </summary>
    Public Sub ClearRechVals()
        RechargeValues = New Collection
    End Sub

    ''' <summary>
    ''' Each budget array becomes empty (zero length) rather than Nothing. Concentration and
    ''' activeCells are left as they are.
    ''' </summary>
    Public Sub ClearFluxVals()
        ReDim WellsFluxVals(-1)
        ReDim RiverFluxVals(-1)
        ReDim RechFluxVals(-1)
        ReDim ETFluxVals(-1)
        ReDim DrainFluxVals(-1)
        ReDim StorageVals(-1)
        ReDim GHeadsFluxVals(-1)
    End Sub

    ''' <summary>
    ''' Writes one cell's values for one time step, each summed over layers, to the debug output;
    ''' nothing is returned or stored.
    ''' </summary>
    Public Sub FluxQuery(ByRef QTS As Integer, ByRef QRow As Integer, ByRef QCol As Integer)
        Dim CellNo As Integer

        ' Cell numbers are 1-based and row-major: row 3, column 5 with 20 columns is (3-1)*20+5 =
        ' 45. The values are summed over the layers.
        CellNo = (QRow - 1) * Ncol + QCol
        Debug.Indent()
        Debug.Write("Cell Number: " & CellNo & "/n")
        Debug.Write(" River Rech:  " & RiverFluxValue(QTS, CellNo) & "/n")
        Debug.Write("Rech: " & RechFluxValue(QTS, CellNo) & "/n")
        Debug.Write("Wells: " & WellsFluxValue(QTS, CellNo) & "/n")
        Debug.Write("ET: " & ETFluxValue(QTS, CellNo) & "/n")
        Debug.Write("GenHed: " & DrainFluxValue(QTS, CellNo) & "/n")

        Debug.Unindent()
    End Sub

    ''' <summary>
    ''' Sets the layout flag and the base path. With VER2K, 'dir\model.nam' gives 'dir\model'.
    ''' Otherwise the name is cut at its first '40', so 'dir\model40.ccf' also gives 'dir\model',
    ''' and the older readers add '40.CCF' back to it.
    ''' </summary>
    Public Sub AssignFileName(ByRef FileNameWPath As String, ByVal VER2K As Boolean)
        MODFLOWVer2k = VER2K
        If VER2K Then
            FileNameBase = IO.Path.GetDirectoryName(FileNameWPath) & "\" & IO.Path.GetFileNameWithoutExtension(FileNameWPath)
        Else
            FileNameBase = IO.Path.GetDirectoryName(FileNameWPath) & "\" & Split(IO.Path.GetFileNameWithoutExtension(FileNameWPath), "40")(0)
        End If
    End Sub

    ''' <summary>
    ''' Reads only the first record header of the '40.CCF' file and estimates the number of time
    ''' steps from the file length. The header is three integers, a 16-character label, then Ncol,
    ''' Nrow, Nlay and one more integer. The estimate assumes every step takes the same number of
    ''' bytes.
    ''' </summary>
    Public Sub MODFLOWGeneralInfo()


        Dim FILE_NAME As String
        Dim FILE_NUM As Integer
        Dim Unity As Integer
        Dim TextLine As String
        Dim iostatus As Integer
        Dim temp As Integer
        Dim FileStr As System.IO.FileStream
        Dim BR As IO.BinaryReader
        TextLine = Space(16)
        FILE_NAME = FileNameBase & "40.CCF"
        FILE_NUM = FreeFile()

        Debug.WriteLine("{0} already exists!", FILE_NAME)
        ' A missing file raises MessageOut twice and leaves the grid sizes and Kstps unchanged.
        If Not IO.File.Exists(FILE_NAME) Then
            RaiseEvent MessageOut("File " & FILE_NAME & " doesn't exist")
            RaiseEvent MessageOut(" MODFLOW Output inizialization FAILED")
            Exit Sub
        End If
        FileStr = New System.IO.FileStream(FILE_NAME, IO.FileMode.Open)
        BR = New System.IO.BinaryReader(FileStr)
        iostatus = 1

        Dim FileSize As Long
        Dim FileSizeReal As Long

        temp = BR.ReadInt32
        Unity = BR.ReadInt32
        temp = BR.ReadInt32
        TextLine = BR.ReadChars(16)


        Ncol = BR.ReadInt32
        Nrow = BR.ReadInt32
        Nlay = BR.ReadInt32
        temp = BR.ReadInt32
        FileSize = FileStr.Length
        ' With 2 layers of 10 by 20 cells: 10*400*4 + 10*52 = 16520 bytes per step, so a
        ' 165200-byte file gives Kstps 10. Kstps is a Double, so a length that is not an exact
        ' multiple gives a fraction.
        FileSizeReal = (10 * (Nlay * Nrow * Ncol) * 4) + 10 * 52
        Kstps = FileSize / FileSizeReal
        FileStr.Close()


    End Sub

    ''' <summary>
    ''' Reads the '40.CCF' file record by record until the end. Every record header sets Ncol, Nrow
    ''' and Nlay again, and its third integer, Fsp, is the slot the record goes into. Seven labels
    ''' are kept as per-layer arrays: a leading integer, Nlay*Nrow*Ncol Singles row by row, then a
    ''' trailing integer that must equal the leading one. Records with other labels are skipped by
    ''' seeking.
    ''' </summary>
    Public Sub MODFLOWReadFlowData()
        Dim FILE_NAME As Object
        Dim FILE_NUM As Integer
        Dim n As Integer
        Dim TextLine As String
        Dim Total As Integer
        Dim TempSum As Integer
        Dim i As Integer, j As Integer
        Dim TempSingle As Single
        Dim Readed As Integer
        Dim temp As Integer
        Dim Fsp As Integer
        Dim my_n As Integer
        Dim FileStr As System.IO.FileStream
        Dim BR As IO.BinaryReader
        Dim tempBuff As Object
        Dim tempArr() As Single
        TextLine = Space(16)
        FILE_NAME = FileNameBase & "40.CCF"
        FILE_NUM = FreeFile()

        Debug.WriteLine("{0} already exists!", FILE_NAME)
        If Not IO.File.Exists(FILE_NAME) Then
            RaiseEvent MessageOut("File " & FILE_NAME & " doesn't exist")
            RaiseEvent MessageOut(" MODFLOW Output inizialization FAILED")
            Exit Sub
        End If
        FileStr = New System.IO.FileStream(FILE_NAME, IO.FileMode.Open)
        BR = New System.IO.BinaryReader(FileStr)

        Dim FileSize As Object

        FileSize = FileStr.Length
        ' The loop body runs at least once and repeats while the stream position is short of the
        ' file length.
        Do
            'reads from file the range where the record is located
            TempSum = BR.ReadInt32
            Total = BR.ReadInt32
            ' Fsp selects the destination slot in the arrays sized below.
            Fsp = BR.ReadInt32
            TextLine = BR.ReadChars(16)

            Ncol = BR.ReadInt32
            Nrow = BR.ReadInt32
            Nlay = BR.ReadInt32
            temp = BR.ReadInt32
            'there is a flaw in reading the files now 15 June 2005
            If IsNothing(WellsFluxVals) Then
                'This operation should be accomplished after know the number of stress periods
                Dim FileSizeReal As Integer
                ' Sized once, on the first record, with the same estimate as MODFLOWGeneralInfo.
                ' ReDim rounds the Double to an Integer bound and gives Kstps+1 slots, 0 to Kstps.
                FileSizeReal = (10 * (Nlay * Nrow * Ncol) * 4) + 10 * 52
                Kstps = FileSize / FileSizeReal
                ReDim WellsFluxVals(Kstps)
                ReDim RiverFluxVals(Kstps)
                ReDim ETFluxVals(Kstps)
                ReDim RechFluxVals(Kstps)
                ReDim DrainFluxVals(Kstps)
                ReDim StorageVals(Kstps)
                ReDim GHeadsFluxVals(Kstps)
                RaiseEvent ShowProgressBar("Reading MODFLOW Output.... ", Kstps)
            End If
            ' Labels are right-aligned in 16 characters, so each Case string has to include its
            ' leading spaces to match.
            Select Case TextLine
                Case "           WELLS", "   RIVER LEAKAGE", "              ET", "          DRAINS", "        RECHARGE", " HEAD DEP BOUNDS", "         STORAGE"
                    'WELLS, RIVER LEAKAGE, ET SEGMENTS, DRAINS # cells, RECHARGE, GENERAL HEADS PACKAGE, STORAGE
                    TempSum = BR.ReadInt32
                    ' tempBuff holds one array per layer at indexes 1 to Nlay, and tempArr holds
                    ' one layer at indexes 1 to Nrow*Ncol. Index 0 of each stays unused.
                    ReDim tempBuff(Nlay)
                    'Initialize temporary array Dimension 2
                    ReDim tempArr(Nrow * Ncol)

                    ' tempArr is reused for every layer, so each layer is stored as a clone;
                    ' without cloning, all layers would share the last layer's values.
                    For i = 1 To Nlay
                        For j = 1 To Nrow
                            For n = 1 To Ncol
                                TempSingle = BR.ReadSingle
                                tempArr((j - 1) * Ncol + n) = TempSingle

                            Next
                        Next
                        'Assign Dimension 2 to Dimension 1 ArrayDim Dimension 2
                        tempBuff(i) = tempArr.Clone
                    Next i

                    ' Only WELLS records advance the progress bar.
                    Select Case TextLine 'WELLS
                        Case "           WELLS"
                            RaiseEvent StepProgressBar()
                            WellsFluxVals(Fsp) = tempBuff.clone
                        Case "   RIVER LEAKAGE"
                            RiverFluxVals(Fsp) = tempBuff.Clone
                        Case "              ET"
                            ETFluxVals(Fsp) = tempBuff.Clone
                        Case "          DRAINS"
                            DrainFluxVals(Fsp) = tempBuff.Clone
                        Case "        RECHARGE"
                            RechFluxVals(Fsp) = tempBuff.Clone
                        Case "         STORAGE"
                            StorageVals(Fsp) = tempBuff.Clone
                        Case " HEAD DEP BOUNDS"
                            GHeadsFluxVals(Fsp) = tempBuff.Clone
                        Case Else
                            MsgBox("Error finding corresponding variable value", MsgBoxStyle.Critical)
                            FileStr.Close()
                            Return
                    End Select
                    'read 4 dumy integers
                    Readed = BR.ReadInt32()
                    my_n = my_n + 4

                    If TempSum <> Readed Then
                        MsgBox("The number read from file at time step " & Fsp & vbCr & _
                        "is not the expected. There might be and error reading XXXX.ccf file", MsgBoxStyle.Critical)
                        FileStr.Close()
                        Return
                    End If

                Case Else
                    ' Skips a record with an unlisted label: the Single block plus 8 bytes, the
                    ' same span as the leading integer, values and trailing integer read above.
                    ' For 2 layers of 10 by 20 cells this skips 1600+8 = 1608 bytes.
                    FileStr.Position = FileStr.Position + 1 * Nlay * Nrow * Ncol * 4 + 8
            End Select
        Loop While FileStr.Position < FileStr.Length
        ' Kstps becomes the slot number of the last record read, replacing the size estimate.
        Kstps = Fsp
        FileStr.Close()
    End Sub

    ''' <summary>
    ''' Builds two local collections and reads one item back; no field of the class changes.
    ''' </summary>
    Public Sub MODFLOWRecharge()
        Dim lngnum As Integer
        Dim RechTestValues As Collection
        Dim t_RechargeValues As Collection

        t_RechargeValues = New Collection
        RechTestValues = New Collection
        RechTestValues.Add(1)
        RechTestValues.Add(2)
        t_RechargeValues.Add(RechTestValues)
        lngnum = t_RechargeValues.Item(1).Item(2)


    End Sub


    ''' <summary>
    ''' Reads whitespace-separated tokens from the .RIV file, or from Filename2 when one is given.
    ''' The first token is discarded and the second is the entry count. Each entry is a layer, a
    ''' row, a column and three more tokens that are discarded. Each row and column pair is kept
    ''' once, as a flat cell number with its first layer, and Ncol must already be known.
    ''' </summary>
    Public Sub MODFLOWRiverCells(Optional ByVal Filename2 As String = "")

        Dim FileName As String
        Dim RecCol As Integer
        Dim RecRow As Integer
        Dim FNum As Integer
        Dim textline As String
        Dim i As Integer
        Dim j As Integer
        Dim val(2) As Integer
        Dim presente As Boolean

        If Filename2 = "" Then
            FileName = FileNameBase & ".RIV"
        Else
            FileName = Filename2
        End If


        RivCells = New Collection
        RivCellsLayer = New Collection
        If Ncol = 0 Then
            MsgBox("The number of Columns is 0, read first the flows to obtain the Number of columns", MsgBoxStyle.Critical)
        Else
            FNum = FreeFile()
            FileOpen(FNum, FileName, OpenMode.Input)
            textline = ReadFromFile(FNum)
            textline = ReadFromFile(FNum)
            For i = 1 To CInt(textline)

                val(0) = CInt(ReadFromFile(FNum))
                RecRow = CInt(ReadFromFile(FNum))
                RecCol = CInt(ReadFromFile(FNum))
                textline = ReadFromFile(FNum)
                textline = ReadFromFile(FNum)
                textline = ReadFromFile(FNum)
                ' Row 3, column 5 with Ncol 20 gives (3-1)*20+5 = 45.
                val(1) = (RecRow - 1) * Ncol + RecCol
                presente = False
                ' A linear scan for a cell already kept, so a cell listed in several layers keeps
                ' only its first layer and Add never meets a duplicate key.
                For j = 1 To RivCells.Count()
                    If RiverCells(j) = val(1) Then
                        presente = True
                        Exit For
                    End If
                Next
                If Not presente Then
                    RivCells.Add(val(1))
                    RivCellsLayer.Add(val(0), val(1).ToString)
                End If
            Next i
            Dim myhandles(0) As Integer
            myhandles(0) = FNum
            ' FileClose takes an array of file numbers; only this one is closed.
            FileClose(myhandles)


            ' Set only when the file was read. In the Ncol = 0 branch it keeps its old value,
            ' while RivCells and RivCellsLayer have already been replaced by empty collections.
            RiverCellsAvailable = True

        End If
    End Sub


    ''' <summary>
    ''' Returns the next token. It skips delimiter characters, keeps the first non-delimiter, then
    ''' appends characters until the next delimiter. With input '  12, 7', two calls give '12' then
    ''' '7', and an empty string comes back when the end of file is reached first.
    ''' </summary>
    Public Function ReadFromFile(ByRef Handle As Integer) As String
        Dim character As String
        Dim commaindicator As Boolean
        ReadFromFile = ""
        commaindicator = False
        Do While commaindicator = False And Not EOF(Handle)
            character = InputString(Handle, 1)
            If Is_Delimiter(character) = False Then commaindicator = True
        Loop
        If Not EOF(Handle) Then

            Do While Is_Delimiter(character) = False And Not EOF(Handle)
                ReadFromFile = ReadFromFile & character
                character = InputString(Handle, 1)
            Loop
        End If

    End Function

    ''' <summary>
    ''' Digits, ASCII letters and '-', '+', '.', '_' belong to tokens. Every other character,
    ''' including spaces, commas, tabs and line breaks, separates them.
    ''' </summary>
    Public Function Is_Delimiter(ByRef character As String) As Boolean
        'This function identifies if the strTempStr is a valid name character or
        'is a delimiter between valid characters

        If IsNumeric(character) Or _
                character = "a" Or character = "b" Or character = "c" Or character = "d" Or _
                character = "e" Or character = "f" Or character = "g" Or character = "h" Or _
                character = "i" Or character = "j" Or character = "k" Or character = "l" Or _
                character = "m" Or character = "n" Or character = "o" Or character = "p" Or _
                character = "q" Or character = "r" Or character = "s" Or character = "t" Or _
                character = "u" Or character = "v" Or character = "w" Or character = "x" Or _
                character = "y" Or character = "z" Or _
                character = "A" Or character = "B" Or character = "C" Or character = "D" Or _
                character = "E" Or character = "F" Or character = "G" Or character = "H" Or _
                character = "I" Or character = "J" Or character = "K" Or character = "L" Or _
                character = "M" Or character = "N" Or character = "O" Or character = "P" Or _
                character = "Q" Or character = "R" Or character = "S" Or character = "T" Or _
                character = "U" Or character = "V" Or character = "W" Or character = "X" Or _
                character = "Y" Or character = "Z" Or _
                character = "-" Or character = "+" Or character = "." Or character = "_" Then Is_Delimiter = False Else _
                Is_Delimiter = True
    End Function

    ''' <summary>
    ''' Rewrites the .RCH file from RechargeFile, copying each line except the 'T' markers. Each
    ''' marker is replaced by that step's values, written row by row with at most ten per line.
    ''' Values are removed from the step's collection as they are written, so afterwards those
    ''' collections are empty and must be reloaded before another write.
    ''' </summary>
    Public Sub MODFLOWRechargeWrite()
        Dim FileName As String
        Dim flelen As Integer
        Dim J As Integer
        Dim i As Integer
        Dim FNum As Integer
        Dim Counter As Integer
        Dim TextLine As String
        Dim tmpColl As Collection
        Dim TmpText As String
        Dim cellnum As Integer
        Dim LineNum As Integer
        FileName = FileNameBase & ".RCH"
        If Ncol = 0 Or Kstps = 0 Then
            MsgBox("The number of Columns (Time Steps) is 0, read first the flows to obtain the Number of columns", MsgBoxStyle.Critical)
        Else
            FNum = FreeFile()
            FileOpen(FNum, FileName, OpenMode.Output)
            flelen = RechargeFile.Count
            For n = 1 To flelen
                If Mid(RechargeFile.Item(n), 1, 1) = "T" Then
                    TextLine = RechargeFile.Item(n)
                    ' The text after 'T' is the step number, so 'T7' gives 7, which picks the
                    ' collection in RechargeValues.
                    LineNum = Right(TextLine, Len(TextLine) - 1)

                    tmpColl = New Collection
                    'Start reading from the beggining
                    tmpColl = RechargeValues.Item(LineNum)
                    ' tmpColl is the stored collection itself, not a copy, which is why the Remove
                    ' below empties it.
                    For J = 1 To Nrow
                        TmpText = ""
                        Counter = 0
                        For i = 1 To Ncol
                            cellnum = (J - 1) * Ncol + i
                            Counter = Counter + 1
                            ' Starts a new line after ten values, and every grid row starts on its
                            ' own line, so Ncol 25 prints lines of 10, 10 and 5 values.
                            If Counter > 10 Then
                                PrintLine(FNum, TmpText)
                                TmpText = ""
                                Counter = 1
                            End If

                            ' Each value is written in scientific form with 15 decimals and a
                            ' three-digit exponent, followed by a space. Item(1) is always the
                            ' next value because the previous one was just removed.
                            TmpText = TmpText & Format(tmpColl.Item(1), "0.000000000000000E+000 ")
                            tmpColl.Remove(1)

                        Next i
                        PrintLine(FNum, TmpText)
                    Next J
                Else
                    PrintLine(FNum, CStr(RechargeFile.Item(n)))
                End If
            Next
            Dim myhandles(0) As Integer
            myhandles(0) = FNum
            FileClose(myhandles)
        End If

    End Sub
    ''' <summary>
    ''' Derives Ncol, Nrow and Kstps from the .RCH text. Ncol is the token count on the line after
    ''' the first line starting with 'INTERNAL'. Nrow counts that line and those after it until a
    ''' line containing 'timestep'. Kstps is read from the last five characters of the last
    ''' 'timestep' line, and each grid row must be on one line.
    ''' </summary>
    Public Sub GetRowColFromRchFile()
        Dim reader As New System.IO.StreamReader(FileNameBase & ".RCH")
        Dim StrLine As String
        Do
            StrLine = reader.ReadLine()
        Loop Until StrLine.StartsWith("INTERNAL")
        ' get ncol
        StrLine = reader.ReadLine
        Dim delimiterChars As Char() = CType(" ", Char())
        Dim words As String() = StrLine.Split(delimiterChars, StringSplitOptions.RemoveEmptyEntries)
        Ncol = words.Length
        ' get nrow
        Dim nr As Integer
        ' With 10 data rows, the first is read above for Ncol. The loop then reads rows 2 to 10
        ' and the 'timestep' line, so nr ends at 10.
        Do
            nr += 1
            StrLine = reader.ReadLine
        Loop Until StrLine.Contains("timestep")
        Nrow = nr
        ' get no. of stress periods
        Dim sp As Integer
        Do
            StrLine = reader.ReadLine
            If StrLine.Contains("timestep") Then
                ' A line ending in '   12' gives 12; the last such line in the file wins.
                sp = CInt(StrLine.Substring(StrLine.Length - 5))
            End If
        Loop Until reader.EndOfStream
        Kstps = sp

        reader.Close()
    End Sub
    ''' <summary>
    ''' Reads the .RCH file with free-format Input. Two header integers come first, then for each of
    ''' Kstps steps two integers and, unless the first is negative, a control line and its data. 'I'
    ''' lines are followed by Nrow*Ncol values and get a 'T' marker in RechargeFile. 'C' lines give
    ''' one constant for every cell and get no marker, so MODFLOWRechargeWrite copies only their
    ''' text.
    ''' </summary>
    Public Sub MODFLOWRechargeRead()
        Dim FILE_NAME As String
        Dim tmpsingle As Object
        Dim RchTarget As Integer
        Dim tmpcoll As Collection
        Dim ArrName As Integer
        Dim Val As Integer
        Dim i As Integer
        Dim j As Integer
        Dim tempSng As Single
        Dim FNum As Integer
        Dim InarrDim As Integer, outstr As String
        Dim ModeConst As Boolean
        FILE_NAME = FileNameBase & ".RCH"
        RechargeFile = New Collection
        RechargeValues = New Collection
        'Trap for MODFLOW 2000 Where RCH file doesn't declare Ncol and  or Kstp 
        If Ncol = 0 Or Kstps = 0 Then
            GetRowColFromRchFile()
            ' Gives up only when both values stay unusable: Ncol below 1 and Kstps not positive.
            If Ncol < 1 And Kstps <= 0 Then
                MsgBox("The number of Columns (Time Steps) is 0, read first the flows to obtain the Number of columns", MsgBoxStyle.Critical)
                Return
            End If
        End If
        FNum = FreeFile()
        FileOpen(FNum, FILE_NAME, OpenMode.Input)
        Input(FNum, ArrName)
        Input(FNum, InarrDim)
        RechargeFile.Add(ArrName & " " & InarrDim)
        For j = 1 To Kstps
            ModeConst = True
            Input(FNum, RchTarget)

            Input(FNum, Val)
            RechargeFile.Add(RchTarget & " " & Val)
            ' A negative first integer adds tmpcoll again, which is the same Collection object as
            ' the previous step and not a copy. On the first step tmpcoll is still Nothing.
            If RchTarget < 0 Then
                'In case of ASCII data type constant for all cells in selected time step 
                'puts a small readable dimension in val. Reading process continues
                'in next time step
                RechargeValues.Add(tmpcoll)
            Else
                outstr = LineInput(FNum)
                RechargeFile.Add(outstr)
                tmpcoll = New Collection
                ' The first letter of the control line picks the form. Anything else shows an
                ' error, and no collection is added for this step.
                If Mid(outstr, 1, 1) = "I" Then
                    For i = 1 To Nrow
                        For n = 1 To Ncol
                            Input(FNum, tmpsingle)
                            tmpcoll.Add(CSng(tmpsingle))
                        Next n
                    Next i
                    RechargeValues.Add(tmpcoll)
                    'Add Delimiter 
                    RechargeFile.Add("T" & j)
                ElseIf Mid(outstr, 1, 1) = "C" Then
                    ' Characters 9 to 31 of the line are converted to Single, so the constant has
                    ' to sit in those columns; 'CONSTANT   0.001' gives 0.001.
                    tempSng = Mid(outstr, 9, 23)
                    Dim tempcoll As New Collection
                    For i = 1 To Nrow
                        For n = 1 To Ncol
                            tempcoll.Add(tempSng)
                        Next n
                    Next i
                    RechargeValues.Add(tempcoll)
                    tmpcoll = tempcoll
                Else
                    MsgBox("There has been an error reading the recharge file, Unexpected string ", MsgBoxStyle.Critical)
                End If
            End If

            ' When the first header integer is 2 and the second is positive, one more array per
            ' step is read only to move past it; its values are not kept.
            If ArrName = 2 And InarrDim > 0 Then
                MsgBox("Option of the code NOT TESTED, it could generate errors chr(13)Check that after finishing this cycle continues right")
                outstr = LineInput(FNum)
                RechargeFile.Add(outstr)

                If Mid(outstr, 1, 1) = "I" Then
                    For i = 1 To Nrow
                        For n = 1 To Ncol
                            Input(FNum, tmpsingle)
                        Next n
                    Next i
                ElseIf Mid(outstr, 1, 1) = "C" Then
                Else
                    MsgBox("There has been an error reading the recharge file, Unexpected string ", MsgBoxStyle.Critical)
                End If
            End If
        Next j
        Dim myhandles(0) As Integer
        myhandles(0) = FNum
        FileClose(myhandles)
    End Sub

    ''' <summary>
    ''' Reads the .ET file with free-format Input and keeps only the rate arrays, in ETValues. Each
    ''' step starts with four integers. The first, third and fourth decide whether three other
    ''' arrays follow, and those are read only to move past them. Ncol, Nrow and Kstps must already
    ''' be set.
    ''' </summary>
    Public Sub MODFLOWETRead()
        Dim FILE_NAME As String
        Dim tmpsingle As Object
        Dim tmpcoll As Collection
        Dim i As Integer
        Dim j As Integer
        Dim tempSng As Single
        Dim FNum As Integer, IRCALC As Integer, IRCALC2 As Integer
        Dim TypeEtvdp As Integer, inIrcalc As Integer, outstr As String
        Dim inPEVT As Integer, inEXDP As Integer
        FILE_NAME = FileNameBase & ".ET"
        ETValues = New Collection


        If Ncol = 0 Or Kstps = 0 Then
            MsgBox("The number of Columns (Time Steps) is 0, read first the flows to obtain the Number of columns", MsgBoxStyle.Critical)
            Return
        End If


        FNum = FreeFile()
        FileOpen(FNum, FILE_NAME, OpenMode.Input)
        Input(FNum, IRCALC)
        Input(FNum, IRCALC2)

        For j = 1 To Kstps
            RaiseEvent StepProgressBar()
            Input(FNum, TypeEtvdp)
            Input(FNum, inIrcalc)
            Input(FNum, inPEVT)
            Input(FNum, inEXDP)
            ' A non-negative first integer means an array follows; it is read and dropped.
            If TypeEtvdp >= 0 Then

                outstr = LineInput(FNum)

                If Mid(outstr, 1, 1) = "I" Then
                    For i = 1 To Nrow
                        For n = 1 To Ncol
                            'read integer array of one layer
                            Input(FNum, tmpsingle)
                        Next n
                    Next i
                ElseIf Mid(outstr, 1, 1) = "C" Then
                    MsgBox("There has been an error reading ('C') the ET file; Checks if reading continues right, Unexpected string ", MsgBoxStyle.Critical)
                Else
                    MsgBox("(INSURF)There has been an error reading the ET file, Unexpected string ", MsgBoxStyle.Critical)
                End If
            End If

            ' A negative inIrcalc adds the previous collection object again, or Nothing on the
            ' first step. Otherwise a new rate array is read, either as an 'I' array of Nrow*Ncol
            ' values or as a 'C' constant in characters 9 to 31.
            If inIrcalc < 0 Then
                ETValues.Add(tmpcoll)
            Else
                outstr = LineInput(FNum)

                tmpcoll = New Collection
                If Mid(outstr, 1, 1) = "I" Then
                    For i = 1 To Nrow
                        For n = 1 To Ncol
                            Input(FNum, tmpsingle)
                            tmpcoll.Add(CSng(tmpsingle))
                        Next n
                    Next i
                    ETValues.Add(tmpcoll)
                ElseIf Mid(outstr, 1, 1) = "C" Then
                    tempSng = Mid(outstr, 9, 23)
                    Dim tempcoll As New Collection
                    For i = 1 To Nrow
                        For n = 1 To Ncol
                            tempcoll.Add(tempSng)
                        Next n
                    Next i
                    ETValues.Add(tempcoll)
                    tmpcoll = tempcoll
                Else
                    MsgBox("(INEVTR)There has been an error reading the ET file, Unexpected string ", MsgBoxStyle.Critical)
                End If
            End If

            ' A non-negative inPEVT means another array follows, which is read and dropped; a 'C'
            ' line needs no further reading.
            If inPEVT >= 0 Then
                'ExtDepth
                outstr = LineInput(FNum)

                If Mid(outstr, 1, 1) = "I" Then
                    For i = 1 To Nrow
                        For n = 1 To Ncol
                            Input(FNum, tmpsingle)
                        Next n
                    Next i
                ElseIf Mid(outstr, 1, 1) = "C" Then
                Else
                    MsgBox("(INEXDP)There has been an error reading the ET file, Unexpected string ", MsgBoxStyle.Critical)
                End If
            End If

            ' With IRCALC 2 and a positive inEXDP, a further array follows and is read only to
            ' move past it.
            If inEXDP > 0 And IRCALC = 2 Then
                outstr = LineInput(FNum)
                If Mid(outstr, 1, 1) = "I" Then
                    For i = 1 To Nrow
                        For n = 1 To Ncol
                            Input(FNum, tmpsingle)
                        Next n
                    Next i
                ElseIf Mid(outstr, 1, 1) = "C" Then
                    MsgBox("There has been an error reading ('C') the ET file; Checks if reading continues right, Unexpected string ", MsgBoxStyle.Critical)
                Else
                    MsgBox("(INIEVT)There has been an error reading the ET file, Unexpected string ", MsgBoxStyle.Critical)
                End If
            End If
        Next j
        Dim myhandles(0) As Integer
        myhandles(0) = FNum
        FileClose(myhandles)
    End Sub

    '+-----------------+
    '| Run Modflow     |
    '+-----------------+
    'Runs Modflow
    '
    'return value:
    '    * none
    '
    'post-conditions:
    '    * none
    '
    'modification history:
    '    * 07/31/04 Start
    Public Sub RUN_MODFLOW()
        ' Starts the external model program with the quoted '.mfs' path as its argument and blocks
        ' until it exits.
        Call ShellAndWait("C:\ModelRunner\modflow96 """ & FileNameBase & ".mfs""", AppWinStyle.NormalNoFocus)
    End Sub
    ''' <summary>
    ''' Starts program_name with Shell, which returns the process id. It then opens the process with
    ''' SYNCHRONIZE rights and waits on its handle with no timeout, so the calling thread stays
    ''' blocked until the program ends. A failure to start shows a message box and returns.
    ''' </summary>
    Private Sub ShellAndWait(ByVal program_name As String, ByVal window_style As AppWinStyle)
        Dim process_id As Integer
        Dim process_handle As Integer

        ' Start the program.
        On Error GoTo ShellError

        process_id = Shell(program_name, window_style, False)

        ' Restore error checking.
        On Error GoTo 0

        ' Allow the focus to change.
        System.Windows.Forms.Application.DoEvents()

        ' Wait for the program to finish.
        ' Get the process handle.
        process_handle = OpenProcess(SYNCHRONIZE, 0, process_id)
        ' A zero handle means the process could not be opened, so the wait is skipped and the call
        ' returns at once.
        If process_handle <> 0 Then
            ' Wait for the program to exit.
            WaitForSingleObject(process_handle, INFINITE)

            ' Close the process handle.
            CloseHandle(process_handle)
        End If

        ' Handle errors.
        Exit Sub
ShellError:
        MsgBox("Error starting task " & program_name & vbCrLf & Err.Description, MsgBoxStyle.Exclamation, "Error")
    End Sub
    '*****************************************************************
    '* Class Initialization

    Private Sub Class_Initialize()
        '*****************************************************************
        '* Initialize Local Variables

    End Sub

    ''' <summary>
    ''' Leaves every reader's data empty. RiverCellsAvailable becomes True only after
    ''' MODFLOWRiverCells reads a file.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        Class_Initialize()
        RiverCellsAvailable = False
    End Sub

    ''' <summary>
    ''' Chooses which flux and mass properties ComputeAgregate reads.
    ''' </summary>
    Public Enum MODFLOWDataType
        WellsFlux
        RiverFlux
        RechFlux
        ETFlux
        DrainFlux
        ''' <summary>
        ''' ComputeAgregate has no case for this member, so it adds zero flux for every cell.
        ''' </summary>
        Concentration
        Storage
        GHeads
    End Enum

    ''' <summary>
    ''' Reads concentrations from conFileName into Concentration in the per-layer layout, one slot
    ''' per step from 1 to Kstps; an earlier reader must have set Kstps, Nlay, Nrow and Ncol. Per
    ''' step it skips a block of Total bytes and checks a marker equal to Total. It then reads
    ''' Nlay*Nrow*Ncol Singles, checks another marker and scans forward to the next integer equal to
    ''' Total.
    ''' </summary>
    Public Sub MODFLOWReadConcentrationDataBIN()
        Dim TextLine As String
        Dim Total As Integer
        Dim TempSum As Long
        Dim i As Integer, j As Integer
        Dim TempSingle As Single
        Dim Readed As Long
        Dim Fsp As Integer
        Dim FileStr As System.IO.FileStream
        Dim BR As System.IO.BinaryReader
        Dim n As Integer
        Dim tempBuff As Object
        Dim tempArr As Object
        TextLine = Space(16)

        If Not IO.File.Exists(conFileName) Then
            RaiseEvent MessageOut("File " & conFileName & " doesn't exist")
            RaiseEvent MessageOut(" MODFLOW Output inizialization FAILED")
            Exit Sub
        End If
        FileStr = New System.IO.FileStream(conFileName, IO.FileMode.Open)
        BR = New System.IO.BinaryReader(FileStr)
        ' The Double Kstps is rounded to an Integer bound, giving slots 0 to Kstps. tempBuff has
        ' one slot per layer, with index 0 unused.
        ReDim Concentration(Me.Kstps)
        ReDim tempBuff(Me.Nlay)
        tempArr = New Single(Nrow * Ncol) {}
        'Should be Assigned The Row * Col values
        RaiseEvent ShowProgressBar("Reading Concentration File.... ", Int(Me.Kstps))
        'Read 10
        BR.BaseStream.Position = 152
        'The length of the record is read (Only need to be read once)
        Total = BR.ReadInt32
        ' Int drops any fraction of Kstps.
        For Fsp = 1 To Int(Me.Kstps)
            RaiseEvent StepProgressBar()
            'read header (numbytes)
            'Read the concentrations
            BR.BaseStream.Position += Total
            Readed = BR.ReadInt32
            If Total <> Readed Then
                MsgBox("The number read from file at time step " & Fsp & vbCr & _
                "is not the expected. There might be and error reading XXXX.ccf file", MsgBoxStyle.Critical)
                FileStr.Close()
                Return
            End If
            RaiseEvent StepProgressBar()
            'read header (numbytes)
            TempSum = BR.ReadInt32
            ' A new array per step and a clone per layer keep every layer and step separate.
            tempArr = New Single(Nrow * Ncol) {}
            For i = 1 To Nlay
                For j = 1 To Nrow
                    For n = 1 To Ncol
                        TempSingle = BR.ReadSingle
                        tempArr((j - 1) * Ncol + n) = TempSingle

                    Next
                Next
                'Assign Dimension 2 to Dimension 1 ArrayDim Dimension 2
                tempBuff(i) = tempArr.clone
            Next
            Concentration(Fsp) = tempBuff.clone

            Readed = BR.ReadInt32
            If Total <> Readed Then
                MsgBox("The number read from file at time step " & Fsp & vbCr & _
                "is not the expected. There might be and error reading XXXX.ccf file", MsgBoxStyle.Critical)
                FileStr.Close()
                Return
            End If
            ' Between steps it reads 4-byte integers until one equals Total, which positions the
            ' stream for the next step's skip. No scan is done after the last step.
            If Fsp < Kstps Then
                Do
                    Readed = BR.ReadInt32
                Loop Until Total = Readed
            End If
        Next Fsp
        FileStr.Close()
    End Sub
    ''' <summary>
    ''' Reads the .2dg grid file for Ncol and Nrow. The fourth line's second field goes into a local
    ''' point, and lines are skipped up to the one starting with 'DIM'; 'DIM 20 10' gives Ncol 20
    ''' and Nrow 10. The next Ncol and then Nrow lines are parsed as coordinates into a local
    ''' collection, and only Ncol and Nrow remain after the call.
    ''' </summary>
    Public Sub MODFLOWRead2dgInfo()
        Dim reader As System.IO.StreamReader
        Dim StrLine As String
        Dim ColumnNoInitialCoordinate As Collection
        Dim resultPoint As ESRI.ArcGIS.Geometry.IPoint
        resultPoint = New ESRI.ArcGIS.Geometry.Point
        ColumnNoInitialCoordinate = New Collection()
        Dim UnitNumber As Integer
        UnitNumber = FreeFile()
        ' The ReadLine method reads each line of text and stops when it reaches
        ' the terminating \n newline character.
        reader = New System.IO.StreamReader(FileNameBase & ".2dg")
        Dim words As String
        For i = 1 To 4
            StrLine = reader.ReadLine()
        Next

        ' The line is split on single spaces, so 'A 100.5 200.0' gives '100.5', and two spaces in
        ' a row yield an empty field.
        words = Split(StrLine, " ", 4)(1)
        resultPoint.X = CDbl(words)
        resultPoint.Y = CDbl(words)

        StrLine = reader.ReadLine()
        StrLine = reader.ReadLine()

        Do While Split(StrLine, " ", 3)(0) <> "DIM"
            StrLine = reader.ReadLine()
        Loop
        Ncol = CLng(Split(StrLine, " ", 3)(1))
        Nrow = CLng(Split(StrLine, " ", 3)(2))
        For i = 1 To Ncol

            ColumnNoInitialCoordinate.Add(CDbl(reader.ReadLine))
        Next

        ' The first row coordinate must be 0; otherwise a message is shown and the method returns.
        For i = 1 To Nrow
            ColumnNoInitialCoordinate.Add(CDbl(reader.ReadLine))
            If i = 1 And ColumnNoInitialCoordinate(ColumnNoInitialCoordinate.Count) <> 0 Then
                MsgBox("An inconsistence had been detected reading the initial column coordinates")
                Exit Sub
            End If
        Next
        reader.Close()

    End Sub
    Public Sub MODFLOWReadBASData()
        Dim reader As System.IO.StreamReader
        Dim StrLine As String
        Dim ColumnNoInitialCoordinate As Collection
        Dim resultPoint As ESRI.ArcGIS.Geometry.IPoint
        resultPoint = New ESRI.ArcGIS.Geometry.Point
        ColumnNoInitialCoordinate = New Collection()
        Dim UnitNumber As Integer
        Dim countCells As Integer
        UnitNumber = FreeFile()
        ' The ReadLine method reads each line of text and stops when it reaches
        ' the terminating \n newline character.
        reader = New System.IO.StreamReader(FileNameBase & ".bas")
        StrLine = reader.ReadLine()
        StrLine = reader.ReadLine()

        StrLine = reader.ReadLine()
        ' '         2        10        20' gives Nlay 2, Nrow 10 and Ncol 20, through implicit
        ' conversion of each 10-character slice.
        Nlay = StrLine.Substring(0, 10)
        Nrow = StrLine.Substring(10, 10)
        Ncol = StrLine.Substring(20, 10)
        StrLine = reader.ReadLine()
        StrLine = reader.ReadLine()
        StrLine = reader.ReadLine()

        If Split(StrLine, " ")(0) <> "INTERNAL" Then
            Throw New Exception("An inconsistence had been detected reading *.bas the initial INTERNAL expected")
        End If

        ReDim activeCells(Nlay)
        countCells = 0

        Dim tmpAcArr() As Boolean
        Dim templine() As String
        Dim J As Integer
        For l = 1 To Nlay
            ' countCells starts at 0, so cell n lands at index n-1, and the array has one slot
            ' more than needed.
            ReDim tmpAcArr(Nrow * Ncol)
            Do While countCells < Nrow * Ncol
                StrLine = reader.ReadLine()
                templine = Split(StrLine)
                ' The last field of each line is dropped: '1 1 0 ' splits into '1', '1', '0' and
                ' '', giving True, True, False. Only 1 means active.
                For J = 0 To templine.Length - 2
                    If CInt(templine(J)) = 1 Then
                        tmpAcArr(countCells) = True
                    Else
                        tmpAcArr(countCells) = False
                    End If
                    countCells += 1
                Next
            Loop
            activeCells(l) = tmpAcArr
            ' One line is read and dropped after each layer's flags.
            StrLine = reader.ReadLine()
            countCells = 0

        Next
        StrLine = reader.ReadLine
        If Split(StrLine, " ")(0) <> "INTERNAL" Then
            Throw New Exception("An inconsistence had been detected after reading active cells in *.bas INTERNAL expected")
        End If
        reader.Close()
    End Sub

    ''' <summary>
    ''' Loads the .bas flags and adds an integer field Active_Cell_&lt;layer&gt; for each layer the
    ''' feature class lacks. It then walks Nrow*Ncol features and writes each layer's flag for the
    ''' feature's Cell value. CInt(True) is -1 in Visual Basic, so active cells get -1 and inactive
    ''' ones 0.
    ''' </summary>
    Public Sub SetInactiveCellsFlag(ByVal pFClass As ESRI.ArcGIS.Geodatabase.IFeatureClass)
        Dim j As Integer
        Dim cellField As Integer
        Dim l As Integer
        Dim nCells As Long
        Dim k As Integer
        Dim feature As ESRI.ArcGIS.Geodatabase.IFeature
        Dim FeatureBuffer As ESRI.ArcGIS.Geodatabase.IFeatureBuffer
        Dim newField As ESRI.ArcGIS.Geodatabase.IField
        Dim newFieldEditor As ESRI.ArcGIS.Geodatabase.IFieldEdit
        Dim iFeatureCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor
        MODFLOWReadBASData()

        ' ACTIVE CELLS MANAGEMENT

        ''Adds the active_cells field
        For l = 1 To Me.Nlay
            If pFClass.FindField("Active_Cell_" & l) = -1 Then
                newField = New ESRI.ArcGIS.Geodatabase.Field
                newFieldEditor = newField
                With newFieldEditor
                    .AliasName = "Active_Cell_" & l
                    .Editable = True
                    .IsNullable = True
                    .Length = 8
                    .Name = "Active_Cell_" & l
                    .Scale = 5
                    .Type = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeInteger
                End With
                pFClass.AddField(newField)
            End If
        Next

        ' A recycling cursor reuses one feature object, so each feature is stored before the next
        ' NextFeature call. Flags are looked up through the Cell field, so feature order need not
        ' follow the grid, but exactly Nrow*Ncol features are read.
        iFeatureCursor = pFClass.Search(Nothing, True)
        FeatureBuffer = pFClass.CreateFeatureBuffer
        cellField = pFClass.FindField("Cell")
        'IF layers>1 then the cells must be joined. So if all layers are inactive then the cell is marked as inactive
        nCells = 0

        RaiseEvent ShowProgressBar("Setting flags in active cells... ", Me.Nrow)

        For j = 1 To Me.Nrow
            For k = 1 To Me.Ncol
                feature = iFeatureCursor.NextFeature
                For l = 1 To Me.Nlay
                    ' Cell is 1-based and activeCells is 0-based, hence the minus 1.
                    feature.Value(feature.Fields.FindField("Active_Cell_" & l)) = CInt(Me.activeCells(l)(feature.Value(cellField) - 1))
                    feature.Store()
                    iFeatureCursor.Flush()

                Next

            Next
            RaiseEvent StepProgressBar()
        Next


    End Sub

    ''' <summary>
    ''' Totals one data type over the given grid rows for one time step. Each row's flux is summed
    ''' over layers and scaled by its clipped share of the cell area; positive results go to FluxIn
    ''' and the rest to FluxOut. When concentrations are loaded, the mass and flux of outflowing
    ''' rows are also totalled, and Concentration is their ratio. The returned collection holds
    ''' FluxIn, FluxOut, Concentration and MassOut.
    ''' </summary>
    Public Function ComputeAgregate(ByVal m_Cells() As System.Data.DataRow, ByVal TStep As Integer, ByVal m_DataType As MODFLOWDataType, Optional ByVal origCellArea As Collection = Nothing) As Collection
        Dim F_In As Single
        Dim F_Out As Single
        Dim Conc As Single
        Dim i As Integer
        Dim MassIn As Single
        Dim MassOut As Single
        Dim MassIn_Conc As Single
        Dim MassOut_Conc As Single
        Dim flux As Single

        For i = 0 To m_Cells.Length - 1
            Conc = 0
            flux = 0
            Select Case m_DataType
                Case MODFLOWDataType.WellsFlux
                    flux = Me.WellsFluxValue(TStep, m_Cells(i).Item("Cell"), 0)
                    If Not Concentration Is Nothing Then
                        Conc = Me.WellsMassValue(TStep, m_Cells(i).Item("Cell"), 0)
                    End If
                Case MODFLOWDataType.RiverFlux
                    flux = Me.RiverFluxValue(TStep, m_Cells(i).Item("Cell"), 0)
                    If Not Concentration Is Nothing Then
                        Conc = Me.RiverMassValue(TStep, m_Cells(i).Item("Cell"), 0)
                    End If

                Case MODFLOWDataType.RechFlux
                    flux = Me.RechFluxValue(TStep, m_Cells(i).Item("Cell"), 0)
                    If Not Concentration Is Nothing Then
                        Conc = Me.RechMassValue(TStep, m_Cells(i).Item("Cell"), 0)
                    End If
                Case MODFLOWDataType.ETFlux
                    flux = Me.ETFluxValue(TStep, m_Cells(i).Item("Cell"), 0)
                    If Not Concentration Is Nothing Then
                        Conc = Me.ETMassValue(TStep, m_Cells(i).Item("Cell"), 0)
                    End If
                Case MODFLOWDataType.DrainFlux
                    flux = Me.DrainFluxValue(TStep, m_Cells(i).Item("Cell"), 0)
                    If Not Concentration Is Nothing Then
                        ' Drain mass uses layer 2's concentration with the drain path of CalcMass.
                        Conc = Me.DrainMassValue(TStep, m_Cells(i).Item("Cell"), 2)
                    End If
                Case MODFLOWDataType.Storage
                    flux = Me.CellStorage(TStep, m_Cells(i).Item("Cell"), 0)
                    If Not Concentration Is Nothing Then
                        Conc = Me.CellStorageMassValue(TStep, m_Cells(i).Item("Cell"), 0)
                    End If
                Case MODFLOWDataType.GHeads
                    flux = Me.CellGHeadsValue(TStep, m_Cells(i).Item("Cell"), 0)
                    If Not Concentration Is Nothing Then
                        Conc = Me.CellGHeadsMassValue(TStep, m_Cells(i).Item("Cell"), 0)
                    End If
            End Select
            ' A row with area 25 whose original cell area is 100 gives 0.25, so flux -8 counts as
            ' -2. Larger or equal areas keep a factor of 1, and mass is not scaled.
            Dim areaFactor As Single = 1
            If Not (origCellArea Is Nothing) Then
                If CType(m_Cells(i).Item("Shape_Area"), Double) < origCellArea.Item(CStr(m_Cells(i).Item("Cell"))) Then
                    areaFactor = m_Cells(i).Item("Shape_Area") / origCellArea.Item(CStr(m_Cells(i).Item("Cell")))
                End If
            End If
            flux = areaFactor * flux
            ' Zero flux falls into the else branch and is added to FluxOut.
            If flux <> -999 Then
                If flux > 0 Then
                    MassIn += flux
                Else
                    MassOut += flux
                End If

            End If
            If Not Concentration Is Nothing Then
                If Conc <> -999 And flux <> -999 Then
                    If flux > 0 Then
                        ' Inflowing rows add nothing to the mass totals; only outflow enters the
                        ' concentration ratio.
                        MassIn_Conc += 0
                        F_In += 0
                    Else
                        MassOut_Conc += Conc
                        F_Out += flux
                    End If
                End If
            End If
        Next
        ComputeAgregate = New Collection
        ComputeAgregate.Add(MassIn, "FluxIn")
        ComputeAgregate.Add(MassOut, "FluxOut")
        ' Rows with masses -8 and -18 and fluxes -4 and -6 give -26 / -10 = 2.6. Zero outflow
        ' gives 0.
        If Not F_Out = 0 Then
            ComputeAgregate.Add(MassOut_Conc / F_Out, "Concentration")
        Else
            ComputeAgregate.Add(0, "Concentration")
        End If
        ComputeAgregate.Add(MassOut_Conc, "MassOut")


    End Function

    ''' <summary>
    ''' Select with no filter returns every row of the table as an array.
    ''' </summary>
    Public Shared Function GetIntersectCells(ByVal m_app As ESRI.ArcGIS.Framework.IApplication, ByVal pFeature() As ESRI.ArcGIS.Geodatabase.IFeature, ByVal geometryField As String, ByVal SelectType As String, ByVal gridLayerName As String, Optional ByVal m_where As String = "") As Data.DataRow()
        Return GetIntersectCellsTable(m_app, pFeature, geometryField, SelectType, gridLayerName, m_where).Select

    End Function

    ''' <summary>
    ''' Finds the grid cells of layer gridLayerName that meet the SelectType relation with the given
    ''' features, and returns their Cell and Shape_Area values. All feature shapes go into one
    ''' geometry bag, which serves as the spatial filter together with the optional m_where clause.
    ''' Unknown SelectType values fall back to intersects.
    ''' </summary>
    Public Shared Function GetIntersectCellsTable(ByVal m_app As ESRI.ArcGIS.Framework.IApplication, ByVal pFeature() As ESRI.ArcGIS.Geodatabase.IFeature, ByVal geometryField As String, ByVal SelectType As String, ByVal gridLayerName As String, Optional ByVal m_where As String = "") As System.Data.DataTable

        Dim pLayer As ESRI.ArcGIS.Carto.ILayer
        Dim pFeatureLayer As ESRI.ArcGIS.Carto.IFeatureLayer
        Dim fieldMODFLOWCellNum As Object
        Dim fieldArea As Object
        Dim pFClass As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim GridDT As System.Data.DataTable
        Dim column As DataColumn
        Dim feat As ESRI.ArcGIS.Geodatabase.IFeature
        Dim retDataTable As System.Data.DataTable
        Dim geom As ESRI.ArcGIS.Geometry.IGeometry
        Dim geocol As ESRI.ArcGIS.Geometry.IGeometryCollection
        Dim searchFilter As ESRI.ArcGIS.Geodatabase.ISpatialFilter
        Dim featureCursor As ESRI.ArcGIS.Geodatabase.IFeatureCursor
        Dim row As Data.DataRow
        Dim rowCur() As Data.DataRow
        Dim i As Integer

        pLayer = GISUtilities.GetLayer(m_app, gridLayerName, False)
        pFeatureLayer = pLayer
        pFClass = pFeatureLayer.FeatureClass
        fieldMODFLOWCellNum = pFClass.FindField("Cell")
        fieldArea = pFClass.FindField("Shape_Area")
        GridDT = New System.Data.DataTable
        column = New DataColumn("Cell", Type.GetType("System.Int32"))
        GridDT.Columns.Add(column)
        column = New DataColumn("Shape_Area", Type.GetType("System.Double"))
        GridDT.Columns.Add(column)
        geocol = New ESRI.ArcGIS.Geometry.GeometryBag
        If pFeature.Length > 1 Then
            For i = 0 To pFeature.Length - 1
                geom = pFeature(i).Shape
                geocol.AddGeometry(geom)
            Next
        Else
            geom = pFeature(0).Shape
            geocol.AddGeometry(geom)
        End If
        retDataTable = Nothing
        ' With more than one feature, retDataTable records the cell numbers already added so each
        ' cell is kept once. With one feature, every returned cell is added.
        If pFeature.Length > 1 Then
            retDataTable = New Data.DataTable
            retDataTable.Columns.Add("CellNo", Type.GetType("System.Int32"))
        End If
        If geocol.GeometryCount > 0 Then


            searchFilter = New ESRI.ArcGIS.Geodatabase.SpatialFilter

            ' Set up a spatial filter to get the cell polygons
            searchFilter.Geometry = geocol
            searchFilter.GeometryField = geometryField
            If m_where <> "" Then searchFilter.WhereClause = m_where
            Select Case SelectType
                Case "Overlaps"
                    searchFilter.SpatialRel = ESRI.ArcGIS.Geodatabase.esriSpatialRelEnum.esriSpatialRelOverlaps
                Case "Touches"
                    searchFilter.SpatialRel = ESRI.ArcGIS.Geodatabase.esriSpatialRelEnum.esriSpatialRelTouches
                Case "Contains"
                    searchFilter.SpatialRel = ESRI.ArcGIS.Geodatabase.esriSpatialRelEnum.esriSpatialRelContains
                Case "Crosses"
                    searchFilter.SpatialRel = ESRI.ArcGIS.Geodatabase.esriSpatialRelEnum.esriSpatialRelCrosses
                Case "Within"
                    searchFilter.SpatialRel = ESRI.ArcGIS.Geodatabase.esriSpatialRelEnum.esriSpatialRelWithin
                Case Else
                    searchFilter.SpatialRel = ESRI.ArcGIS.Geodatabase.esriSpatialRelEnum.esriSpatialRelIntersects
            End Select

            featureCursor = pFClass.Search(searchFilter, False)
            ' Search for the feature to be located by the list controll selection
            feat = featureCursor.NextFeature
            Do Until feat Is Nothing
                row = GridDT.NewRow
                If Not retDataTable Is Nothing Then
                    ' Builds a filter such as 'CellNo = 45'.
                    rowCur = retDataTable.Select("CellNo = " & feat.Value(fieldMODFLOWCellNum))
                    If rowCur.Length = 0 Then
                        row.Item("Cell") = feat.Value(fieldMODFLOWCellNum)
                        row.Item("Shape_Area") = feat.Value(fieldArea)
                        GridDT.Rows.Add(row)
                        row = retDataTable.NewRow
                        row.Item("CellNo") = feat.Value(fieldMODFLOWCellNum)
                        retDataTable.Rows.Add(row)
                    Else
                        System.Windows.Forms.MessageBox.Show("found double cell")
                    End If
                Else
                    row.Item("Cell") = feat.Value(fieldMODFLOWCellNum)
                    row.Item("Shape_Area") = feat.Value(fieldArea)
                    GridDT.Rows.Add(row)
                End If
                feat = featureCursor.NextFeature
            Loop
        End If

        Return GridDT


    End Function
    ''' <summary>
    ''' Reads the '.CCF' budget file into flat per-stress-period arrays at index (layer-1)*Nrow*Ncol
    ''' + cell. Each record header gives the stress period, used as the slot, plus a 16-character
    ''' label and the grid size. Full-grid labels are read directly; list labels give cell numbers
    ''' with values that add up per cell, and face-flow and constant-head records are read only to
    ''' move past them. The function returns ETFluxVals and sets Kstps to the last stress period
    ''' read.
    ''' </summary>
    Public Function MODFLOWReadFlowData6(ByVal NumberOfStressPeriods As Integer) As Object
        Dim Arr3dCellNum() As Integer
        Dim Arr3d() As Single
        Dim m As Integer
        Dim FILE_NAME As Object
        Dim TextLine As String
        Dim Total As Integer
        Dim TempSum As Integer
        Dim lastSp As Object
        Dim sp As Integer
        Dim TempSingle As Single
        Dim temp As Integer
        Dim FILE_NUM As Integer
        Dim FileStr As IO.FileStream
        Dim BR As IO.BinaryReader
        Dim FileSize As Object
        Dim row As Integer
        Dim col As Integer
        Dim layer As Integer
        Dim arno As String
        Dim IsNewWriting As Boolean = True

        FILE_NAME = FileNameBase & ".CCF"
        FILE_NUM = FreeFile()

        Debug.WriteLine("{0} already exists!", FILE_NAME)
        FileStr = New System.IO.FileStream(FILE_NAME, IO.FileMode.Open)
        BR = New System.IO.BinaryReader(FileStr)
        FileSize = FileStr.Length
        ' Slots run from 0 to NumberOfStressPeriods, and the stress period in each header is used
        ' directly as the slot.
        ReDim StorageVals(NumberOfStressPeriods)
        ReDim WellsFluxVals(NumberOfStressPeriods)
        ReDim DrainFluxVals(NumberOfStressPeriods)
        ReDim RiverFluxVals(NumberOfStressPeriods)
        ReDim ETFluxVals(NumberOfStressPeriods)
        ReDim GHeadsFluxVals(NumberOfStressPeriods)
        ReDim RechFluxVals(NumberOfStressPeriods)
        RaiseEvent ShowProgressBar("Reading MODFLOW Output.... ", NumberOfStressPeriods)

        Do
            Total = BR.ReadInt32
            'reads from file the range where the record is located
            lastSp = sp
            ' The first integer is read past. The second is the stress period, and a change of
            ' period steps the progress bar.
            sp = BR.ReadInt32

            If sp <> lastSp Then RaiseEvent StepProgressBar()
            TextLine = BR.ReadChars(16)

            Ncol = BR.ReadInt32
            Nrow = BR.ReadInt32
            Nlay = BR.ReadInt32
            ' The header's layer count is negated before use, so a stored -2 gives 2 layers.
            Nlay = Nlay * -1
            ' Arr3d is sized from the first record only, so every record has to describe the same
            ' grid; index 0 stays unused.
            If IsNewWriting Then
                ReDim Arr3dCellNum(Me.Nrow * Me.Ncol)
                ReDim Arr3d(Me.Nlay * Me.Nrow * Me.Ncol)
                IsNewWriting = False
            End If
            ' skip 4 empty records
            For temp = 1 To 4
                TempSingle = BR.ReadSingle
            Next
            Select Case TextLine
                Case "         STORAGE"
                    For layer = 1 To Me.Nlay
                        For row = 1 To Me.Nrow
                            For col = 1 To Me.Ncol
                                TempSingle = BR.ReadSingle
                                Arr3d((layer - 1) * (Me.Nrow * Me.Ncol) + (row - 1) * Me.Ncol + col) = TempSingle
                            Next
                        Next
                    Next


                    StorageVals(sp) = Arr3d.Clone()
                Case "   CONSTANT HEAD"
                    TempSum = BR.ReadInt32
                    ' Each entry is a cell number and a value, and both are dropped.
                    For m = 1 To TempSum
                        temp = BR.ReadInt32
                        TempSingle = BR.ReadSingle
                    Next

                Case "FLOW RIGHT FACE " '15
                    For layer = 1 To Me.Nlay
                        For row = 1 To Me.Nrow
                            For col = 1 To Me.Ncol
                                TempSingle = BR.ReadSingle
                            Next
                        Next
                    Next

                Case "FLOW FRONT FACE " '16
                    For layer = 1 To Me.Nlay
                        For row = 1 To Me.Nrow
                            For col = 1 To Me.Ncol
                                TempSingle = BR.ReadSingle
                            Next
                        Next
                    Next

                Case "FLOW LOWER FACE " '17
                    For layer = 1 To Me.Nlay
                        For row = 1 To Me.Nrow
                            For col = 1 To Me.Ncol
                                TempSingle = BR.ReadSingle
                            Next
                        Next
                    Next

                Case "           WELLS"
                    TempSum = BR.ReadInt32
                    ' A first integer of 2 or 4 is followed by one or three 16-character names,
                    ' which are skipped. The next integer is the number of entries.
                    If TempSum = 2 Then
                        TextLine = BR.ReadChars(16)
                    ElseIf TempSum = 4 Then
                        TextLine = BR.ReadChars(16)
                        TextLine = BR.ReadChars(16)
                        TextLine = BR.ReadChars(16)
                    End If
                    TempSum = BR.ReadInt32
                    For m = 1 To TempSum
                        temp = BR.ReadInt32
                        ' Up to Nrow*Ncol the split gives back the same flat index: with 20
                        ' columns, 45 gives col 5 and row 3, and (3-1)*20+5 is 45 again. Only cell
                        ' numbers in the first two layers are placed.
                        If temp <= Me.Nrow * Me.Ncol Then
                            layer = 1
                            col = temp Mod Me.Ncol
                            row = (temp - col) / Me.Ncol + 1
                        ElseIf temp > Me.Nrow * Me.Ncol And temp <= Me.Nrow * Me.Ncol * 2 Then
                            layer = 2
                            temp = temp - Me.Nrow * Me.Ncol
                            col = temp Mod Me.Ncol
                            row = (temp - col) / Me.Ncol + 1
                        Else
                            System.Windows.Forms.MessageBox.Show("unknown cell number")
                        End If
                        TempSingle = BR.ReadSingle
                        ' Entries that land on the same cell add up, so -3 and -2 for cell 45 give
                        ' -5.
                        If Arr3d((layer - 1) * (Me.Nrow * Me.Ncol) + (row - 1) * Me.Ncol + col) = 0 Then
                            Arr3d((layer - 1) * (Me.Nrow * Me.Ncol) + (row - 1) * Me.Ncol + col) = TempSingle
                        Else
                            Arr3d((layer - 1) * (Me.Nrow * Me.Ncol) + (row - 1) * Me.Ncol + col) += TempSingle
                        End If
                    Next
                    WellsFluxVals(sp) = Arr3d.Clone

                Case "          DRAINS"
                    ' The second integer is the entry count.
                    TempSum = BR.ReadInt32
                    TempSum = BR.ReadInt32
                    For m = 1 To TempSum
                        temp = BR.ReadInt32
                        ' Any number above one layer counts as layer 2, and the index rebuilt
                        ' below equals the cell number: 205 with 200 cells per layer gives 200 + 5
                        ' = 205.
                        If temp <= Me.Nrow * Me.Ncol Then
                            layer = 1
                            col = temp Mod Me.Ncol
                            row = (temp - col) / Me.Ncol + 1
                        ElseIf temp > Me.Nrow * Me.Ncol Then
                            layer = 2
                            temp = temp - Me.Nrow * Me.Ncol
                            col = temp Mod Me.Ncol
                            row = (temp - col) / Me.Ncol + 1
                        End If
                        TempSingle = BR.ReadSingle
                        If Arr3d((layer - 1) * (Me.Nrow * Me.Ncol) + (row - 1) * Me.Ncol + col) = 0 Then
                            Arr3d((layer - 1) * (Me.Nrow * Me.Ncol) + (row - 1) * Me.Ncol + col) = TempSingle
                        Else
                            Arr3d((layer - 1) * (Me.Nrow * Me.Ncol) + (row - 1) * Me.Ncol + col) += TempSingle
                        End If
                    Next
                    DrainFluxVals(sp) = Arr3d.Clone

                ' Only one integer precedes the entries here. Both this label and RIVER LEAKAGE
                ' fill RiverFluxVals(sp), so within a stress period the later of the two records
                ' replaces the earlier.
                Case "  STREAM LEAKAGE"
                    TempSum = BR.ReadInt32
                    For m = 1 To TempSum
                        temp = BR.ReadInt32
                        If temp <= Me.Nrow * Me.Ncol Then
                            layer = 1
                            col = temp Mod Me.Ncol
                            row = (temp - col) / Me.Ncol + 1
                        ElseIf temp > Me.Nrow * Me.Ncol Then
                            layer = 2
                            temp = temp - Me.Nrow * Me.Ncol
                            col = temp Mod Me.Ncol
                            row = (temp - col) / Me.Ncol + 1
                        End If
                        TempSingle = BR.ReadSingle
                        If Arr3d((layer - 1) * (Me.Nrow * Me.Ncol) + (row - 1) * Me.Ncol + col) = 0 Then
                            Arr3d((layer - 1) * (Me.Nrow * Me.Ncol) + (row - 1) * Me.Ncol + col) = TempSingle
                        Else
                            Arr3d((layer - 1) * (Me.Nrow * Me.Ncol) + (row - 1) * Me.Ncol + col) += TempSingle
                        End If
                    Next
                    RiverFluxVals(sp) = Arr3d.Clone

                Case "   RIVER LEAKAGE"
                    TempSum = BR.ReadInt32
                    TempSum = BR.ReadInt32
                    For m = 1 To TempSum
                        temp = BR.ReadInt32
                        If temp <= Me.Nrow * Me.Ncol Then
                            layer = 1
                            col = temp Mod Me.Ncol
                            row = (temp - col) / Me.Ncol + 1
                        ElseIf temp > Me.Nrow * Me.Ncol Then
                            layer = 2
                            temp = temp - Me.Nrow * Me.Ncol
                            col = temp Mod Me.Ncol
                            row = (temp - col) / Me.Ncol + 1
                        End If
                        'get recharge data
                        TempSingle = BR.ReadSingle
                        If Arr3d((layer - 1) * (Me.Nrow * Me.Ncol) + (row - 1) * Me.Ncol + col) = 0 Then
                            Arr3d((layer - 1) * (Me.Nrow * Me.Ncol) + (row - 1) * Me.Ncol + col) = TempSingle
                        Else
                            Arr3d((layer - 1) * (Me.Nrow * Me.Ncol) + (row - 1) * Me.Ncol + col) += TempSingle
                        End If
                    Next
                    RiverFluxVals(sp) = Arr3d.Clone

                Case "              ET" ' 19 ET SEGMENTS
                    ' Only layer 1 is filled, with Nrow*Ncol values row by row.
                    layer = 1
                    For row = 1 To Me.Nrow
                        For col = 1 To Me.Ncol
                            TempSingle = BR.ReadSingle
                            Arr3d((layer - 1) * (Me.Nrow * Me.Ncol) + (row - 1) * Me.Ncol + col) = TempSingle
                        Next
                    Next
                    ETFluxVals(sp) = Arr3d.Clone

                Case " HEAD DEP BOUNDS" ' 21 'GENERAL HEADS PACKAGE
                    TempSum = BR.ReadInt32
                    TempSum = BR.ReadInt32
                    For m = 1 To TempSum
                        temp = BR.ReadInt32
                        If temp <= Me.Nrow * Me.Ncol Then
                            layer = 1
                            col = temp Mod Me.Ncol
                            row = (temp - col) / Me.Ncol + 1
                        ElseIf temp > Me.Nrow * Me.Ncol Then
                            layer = 2
                            temp = temp - Me.Nrow * Me.Ncol
                            col = temp Mod Me.Ncol
                            row = (temp - col) / Me.Ncol + 1
                        End If
                        TempSingle = BR.ReadSingle
                        If Arr3d((layer - 1) * (Me.Nrow * Me.Ncol) + (row - 1) * Me.Ncol + col) = 0 Then
                            Arr3d((layer - 1) * (Me.Nrow * Me.Ncol) + (row - 1) * Me.Ncol + col) = TempSingle
                        Else
                            Arr3d((layer - 1) * (Me.Nrow * Me.Ncol) + (row - 1) * Me.Ncol + col) += TempSingle
                        End If
                    Next
                    GHeadsFluxVals(sp) = Arr3d.Clone

                ' First comes a layer number for every cell, then one value per cell, placed in
                ' that layer. Cell 45 with layer 2 on a 200-cell layer goes to index 245.
                Case "        RECHARGE" ' 32 'RECHARGE
                    For row = 1 To Me.Nrow
                        For col = 1 To Me.Ncol
                            Arr3dCellNum((row - 1) * Me.Ncol + col) = BR.ReadInt32
                        Next
                    Next
                    For row = 1 To Me.Nrow
                        For col = 1 To Me.Ncol
                            layer = Arr3dCellNum((row - 1) * Me.Ncol + col)
                            Arr3d((layer - 1) * (Me.Nrow * Me.Ncol) + (row - 1) * Me.Ncol + col) = BR.ReadSingle
                        Next
                    Next

                    RechFluxVals(sp) = Arr3d.Clone
            End Select
            ' Arr3d is cleared after every record, so each stored clone holds only that record's
            ' values.
            For temp = 1 To Me.Nrow * Me.Ncol * Me.Nlay
                Arr3d(temp) = 0
            Next
        Loop While FileStr.Position < FileStr.Length
        arno = "MODFLOW *.ccf file finished reading successfuly"
        arno = arno + vbCrLf & "   NoRows = " & Me.Nrow
        arno = arno + vbCrLf & "   NoCols = " & Me.Ncol
        arno = arno + vbCrLf & "   NoLayers = " & Me.Nlay
        arno = arno + vbCrLf & "   Last Stress Period = " & sp.ToString
        arno = arno + vbCrLf & "   Last Stress Period = " & sp.ToString
        RaiseEvent MessageOut(arno)
        ' Kstps becomes the stress period of the last record.
        Kstps = sp
        FileStr.Close()
        ' Returns the ET slots; each slot is Nothing or a flat Single array.
        Return ETFluxVals
    End Function
End Class
