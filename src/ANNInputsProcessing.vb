' Builds per-buffer and per-grid-cell input values for an ANN training dataset from buffer-area
' tables, demand results and pumping-well data. The constructor loads paired "All" and
' "ModelClipped" versions of each buffer table, then calls setActiveBufferTables, which points a
' set of working fields at one version. The lookup and averaging functions read only those working
' fields, so switching the version does not reload anything. A lookup that misses raises the
' message event and returns zero instead of throwing. The shared CSV helpers must run in order:
' CreateOutputCVSFiles writes the header, AddRowToCSVFile appends rows, and PopulateDBFromCSV
' bulk-inserts the file into the output table.
Imports System.io
Imports System.Windows.Forms
Imports System.Data
Imports System.Data.OleDb
Imports ADODB
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry
Imports System.Runtime.InteropServices
Imports Melvorix.Geospatial
Imports Melvorix.Modsim
Imports Melvorix.Database
Public Class ANNInputsProcessing
    ''' <summary>
    ''' Unit factors for flows and volumes: 1 cubic foot per second held for a day is about 2446.58
    ''' m3, one acre-foot is about 1233.49 m3, and one second-foot-day is about 1.9834 acre-feet.
    ''' </summary>
    Private Const ConvCFSToM3Day As Single = 2446.5754
    Private Const ConvAFToM3 As Single = 1233.4868
    Private Const ConvAFToSFD As Single = 1.9834
    ''' <summary>
    ''' Raw rows of All_Buffers_FC and ClippedBuffers. The constructor requires both, and
    ''' setActiveBufferTables hands one of them to m_buffersTable for GetBufferArea.
    ''' </summary>
    Private m_ALLBuffersTable As DataTable
    Private m_ClipBuffersTable As DataTable

    'Irrigated fields tables
    Private BFieldsTable_All As DataTable
    ''' <summary>
    ''' One row per (BufferID, DemandID) pair with the summed field area Tot_Area, built by
    ''' GetIrrigFieldsTable. TotalIrriAreasTable holds each demand's total Total_Area, which is the
    ''' denominator when a buffer's share of a demand is computed.
    ''' </summary>
    Private BFieldsTable_ModelClipped As DataTable
    Private TotalIrriAreasTable As DataTable

    'Canal length tables
    Private BCanalLengthTable_All As DataTable
    ''' <summary>
    ''' One row per (BufferID, DemandID) pair with the summed canal length BLength.
    ''' TotalCanalLengthTable holds each demand's total canal length, which is the denominator for
    ''' the length share in AveSeepPerRetArea.
    ''' </summary>
    Private BCanalLengthTable_ModelClipped As DataTable
    Private TotalCanalLengthTable As DataTable

    'stream Length tables
    Private StreamsLength_Ark_All As DataTable
    ''' <summary>
    ''' Stream lengths keyed by GridID with a Shape_Length column. GetStreamLength reads the
    ''' MainRiver pair for StreamType.MainRiver and the Trib pair for StreamType.Tributary.
    ''' </summary>
    Private StreamsLength_Ark_ModelClipped As DataTable
    Private StreamsLength_Trib_All As DataTable
    Private StreamsLength_Trib_ModelClipped As DataTable

    ' River cell elevation
    Private m_riverElevation_ALL As DataTable
    ''' <summary>
    ''' Mean river elevation per grid cell, keyed by GRIDID with a MEAN column, read by
    ''' GetStreamElevation.
    ''' </summary>
    Private m_riverElevation_ModelClipped As DataTable

    'distributed canals lengths
    Private m_ANN_Canals_Distrib_All As DataTable
    ''' <summary>
    ''' Canal lengths spread over buffers, one row per RetHydroID with one BUF_&lt;n&gt; column per
    ''' buffer number, read by GetBCanalLength.
    ''' </summary>
    Private m_ANN_Canals_Distrib_ModelClipped As DataTable

    'BUffer elevation
    Private m_AverageElevAll As DataTable
    ''' <summary>
    ''' Mean land, canal and water-body elevations per buffer, each keyed by BufferID with a MEAN
    ''' column.
    ''' </summary>
    Private m_AverageElevModelClipped As DataTable
    Private m_BCanalsElevAll As DataTable
    Private m_BCanalsElevModelClipped As DataTable
    Private m_BWBodiesElev_All As DataTable
    Private m_BWBodiesElev_ModelClipped As DataTable

    'BUffer WBodies areas
    Private m_BWBodies_All As DataTable
    ''' <summary>
    ''' Summed water-body Shape_Area per BufferID, divided by 1,000,000 in the query that loads it.
    ''' </summary>
    Private m_BWBodies_ModelClipped As DataTable

    ''' <summary>
    ''' The Info table of the buffers database, loaded without a presence check, so it can be
    ''' Nothing when that table is absent.
    ''' </summary>
    Public m_infoTable As DataTable
    'DB
    Private m_dbPumping As MyDBUtils
    Private m_DBBuffer As MyDBUtils
    Private m_DBPrec As MyDBUtils
    ''' <summary>
    ''' Chooses which buffer geometry the working tables and the well-tagging code use: the full
    ''' buffers or the buffers clipped to the model.
    ''' </summary>
    Public Enum TableTypes
        All
        ModelClipped
    End Enum
    ''' <summary>
    ''' GetRiverCells accepts all three values. GetStreamLength has branches only for MainRiver and
    ''' Tributary.
    ''' </summary>
    Public Enum StreamType
        All
        MainRiver
        Tributary
    End Enum
    ''' <summary>
    ''' Progress and warning channel. Missing rows are reported here rather than thrown, so
    ''' listeners see why a value came back as zero.
    ''' </summary>
    Public Event message(ByVal msg As String)

    ''' <summary>
    ''' The wells database and table names are resolved in the constructor from the pumping-wells
    ''' layer chosen in DataManagement. BuffersDatabase is also reopened by AssignBufferIDToLayer
    ''' and by the Recalculate functions.
    ''' </summary>
    Private pWellsTableName As String
    Private pWellsDBName As String
    Private BuffersDatabase As String

    ''' <summary>
    ''' errorMSG collects every failed check in the constructor. A caller must test initializeFAILED
    ''' before using any lookup, because after a failure the working tables may still be Nothing.
    ''' </summary>
    Public errorMSG As String
    Public initializeFAILED As Boolean = False
    ''' <summary>
    ''' Log built during construction and replayed by InitializeCheck. Handlers cannot be attached
    ''' to the event until New returns, so the constructor writes here instead of raising message.
    ''' </summary>
    Private ANNInputsInfo As String
    ''' <summary>
    ''' Loads the tables for both the full and the clipped buffer variants up front, so
    ''' setActiveBufferTables can switch between them without rereading. A missing required table
    ''' sets initializeFAILED and adds to errorMSG. An exception is shown in a message box and sets
    ''' initializeFAILED, so callers check initializeFAILED and errorMSG.
    ''' </summary>
    Public Sub New(ByVal m_DataManagement As DataManagement, Optional ByVal dataPrep As Boolean = False, Optional ByVal tempBuffPath As String = "")
        ' These names are filled only inside the non-dataPrep branch.
        Dim BuffFieldsDBName As String, BFieldsDBTableName As String, DBName As String
        Try

            'If we want to generate inputs by polygon we need to compute formulas using variables extracted from all areas coded even i they are not modeled.
            If tempBuffPath <> "" Then
                ' A non-empty tempBuffPath replaces the buffers database configured in
                ' DataManagement for this instance, including later calls that reopen
                ' BuffersDatabase.
                BuffersDatabase = tempBuffPath
            Else
                BuffersDatabase = m_DataManagement.BuffersDatabase
            End If
            m_DBBuffer = New MyDBUtils(BuffersDatabase, False)
            ANNInputsInfo = ANNInputsInfo & "  Using: " & BuffersDatabase & vbCrLf

            ' With dataPrep True, only BuffersDatabase and m_DBBuffer are set and every table
            ' stays Nothing. Such an instance is usable only for work that goes through
            ' BuffersDatabase or m_DBBuffer, such as RecalculateIrrigatedFields.
            If Not dataPrep Then 'this options is used when data preparation tools are used
                'DB Buffer tables
                m_ALLBuffersTable = m_DBBuffer.GetTableFromDB("SELECT * FROM All_Buffers_FC", "All_Buffers_FC", True)
                m_ClipBuffersTable = m_DBBuffer.GetTableFromDB("SELECT * FROM ClippedBuffers", "ClippedBuffers", True)
                ' This check returns at once, so nothing after it is loaded and
                ' setActiveBufferTables is never reached.
                If m_ALLBuffersTable Is Nothing Or m_ClipBuffersTable Is Nothing Then
                    initializeFAILED = True
                    ANNInputsInfo = ANNInputsInfo & "        " & "Buffer (Clipped) table not found in the buffers database"
                    errorMSG = errorMSG & "Buffer (Clipped) table not found in the buffers database"
                    Return
                End If

                ' The False flag here and on the later optional loads is passed where the required
                ' tables pass True. A missing optional table only leaves its field as Nothing.
                m_infoTable = m_DBBuffer.GetTableFromDB("SELECT * FROM Info", "InfoTable", False)


                'Irrigation fields ( All_buffer and Clipped buffer)
                BFieldsTable_All = GetIrrigFieldsTable("BFieldsAll")
                ' Both field tables come from the buffers database through GetIrrigFieldsTable.
                ' Missing either one stops construction.
                BFieldsTable_ModelClipped = GetIrrigFieldsTable("BFieldsModelClipped")
                ' Like the buffer check, this returns early, so the canal, stream, elevation and
                ' well settings that follow are skipped.
                If BFieldsTable_All Is Nothing Or BFieldsTable_ModelClipped Is Nothing Then
                    initializeFAILED = True
                    errorMSG = errorMSG & "Irrigated fields by Buffer (Clipped) table not found in the buffers database"
                    ANNInputsInfo = ANNInputsInfo & "        " & errorMSG
                    Return
                End If
                ' The field layer's own database is found from the layer name selected in the Data
                ' Manager combo box. The per-demand totals are built there, not in the buffers
                ' database.
                BuffFieldsDBName = m_DataManagement.GetDBNameForLayer(m_DataManagement.ComboBoxBFields.Text)
                Dim m_DBBFields As MyDBUtils = New MyDBUtils(BuffFieldsDBName, False)
                ANNInputsInfo = ANNInputsInfo & "  Using : " & BuffFieldsDBName & vbCrLf

                BFieldsDBTableName = m_DataManagement.GetDBTableNameForLayer(m_DataManagement.ComboBoxBFields.Text)
                ' SELECT ... INTO creates a new table and fails if that table already exists, so
                ' SummaryIrrigAreas is dropped first and rebuilt on every construction.
                m_DBBFields.DeleteExistingTables("SummaryIrrigAreas")
                ' Example: if DemandID 7 owns two field polygons of 300 and 700 area units,
                ' SummaryIrrigAreas gets one row for 7 with Total_Area 1000.
                Dim query As String = "SELECT " & BFieldsDBTableName & ".DemandID, Sum(" & BFieldsDBTableName & ".Shape_Area) AS Total_Area INTO SummaryIrrigAreas FROM " & BFieldsDBTableName & " GROUP BY " & BFieldsDBTableName & ".DemandID;"
                m_DBBFields.ExecuteQuery(query, False)
                query = "SELECT * FROM SummaryIrrigAreas"
                TotalIrriAreasTable = m_DBBFields.GetTableFromDB(query, "SummaryIrrigAreas", False)

                'Create temporal summary of irrigation areas by Demand for each grid cell.

                BCanalLengthTable_All = GetCanalsTable("BCanalsAll")
                ' Unlike the field tables, the canal tables are not checked for Nothing at this
                ' point.
                BCanalLengthTable_ModelClipped = GetCanalsTable("BCanalsModelClipped")
                DBName = m_DataManagement.GetDBNameForLayer("Modsim_Canals")
                Dim m_dbCanals As MyDBUtils = New MyDBUtils(DBName, False)
                ANNInputsInfo = ANNInputsInfo & "  Using : " & DBName & vbCrLf
                ' The same drop-and-rebuild pattern, applied to the fixed layer Modsim_Canals,
                ' gives each DemandID's total canal length.
                m_dbCanals.DeleteExistingTables("SummaryCanalLength")
                ' The table name is fixed here, while the field summary takes its table name from
                ' the Data Manager.
                query = "SELECT " & "Modsim_Canals" & ".DemandID, Sum(" & "Modsim_Canals" & ".Shape_Length) AS Total_Length INTO SummaryCanalLength " & " FROM Modsim_Canals" & " GROUP BY " & "Modsim_Canals" & ".DemandID;"
                m_dbCanals.ExecuteQuery(query, False)
                query = "SELECT * FROM SummaryCanalLength"
                TotalCanalLengthTable = m_dbCanals.GetTableFromDB(query, "TotalCanalLengthTable", False)



                'DB STREAM LENGTH
                StreamsLength_Ark_All = m_DBBuffer.GetTableFromDB("SELECT * FROM streamslength_ArkAll", "StreamsLength_Ark_All", False)
                ' The stream-length tables are optional loads. A missing one leaves its field
                ' Nothing, and that shows up only when GetStreamLength runs.
                StreamsLength_Ark_ModelClipped = m_DBBuffer.GetTableFromDB("SELECT * FROM streamslength_ArkModelClipped", "StreamsLength_Ark_ModelClipped", False)
                StreamsLength_Trib_All = m_DBBuffer.GetTableFromDB("SELECT * FROM streamslength_TribAll", "StreamsLength_Trib_All", False)
                StreamsLength_Trib_ModelClipped = m_DBBuffer.GetTableFromDB("SELECT * FROM streamslength_TribModelClipped", "StreamsLength_Trib_ModelClipped", False)

                'river elevation
                m_riverElevation_ALL = m_DBBuffer.GetTableFromDB("SELECT * FROM RiverElevAll", "RiverElevAll", False)
                ' The river elevation pair, also optional.
                m_riverElevation_ModelClipped = m_DBBuffer.GetTableFromDB("SELECT * FROM RiverElevModelClipped", "RiverElevModelClipped", False)

                'Distributed canal length
                m_ANN_Canals_Distrib_All = m_DBBuffer.GetTableFromDB("SELECT * FROM ANN_Canals_DistribAll", "ANN_Canals_DistribAll", False)
                ' The distributed canal lengths, also optional.
                m_ANN_Canals_Distrib_ModelClipped = m_DBBuffer.GetTableFromDB("SELECT * FROM ANN_Canals_DistribModelClipped", "ANN_Canals_DistribModelClipped", False)

                'buffer elevation
                m_AverageElevAll = m_DBBuffer.GetTableFromDB("SELECT * FROM AverageElevAll", "AverageElevAll", False)
                ' The buffer-average elevation pair, also optional.
                m_AverageElevModelClipped = m_DBBuffer.GetTableFromDB("SELECT * FROM AverageElevModelClipped", "AverageElevModelClipped", False)

                m_BCanalsElevAll = m_DBBuffer.GetTableFromDB("SELECT * FROM BCanalsElevAll", "BCanalsElevAll", False)
                m_BCanalsElevModelClipped = m_DBBuffer.GetTableFromDB("SELECT * FROM BCanalsElevModelClipped", "BCanalsElevModelClipped", False)


                m_BWBodiesElev_All = m_DBBuffer.GetTableFromDB("SELECT * FROM BWBodiesElevAll", "BWBodiesElevAll", False)
                ' The water-body elevation pair, also optional.
                m_BWBodiesElev_ModelClipped = m_DBBuffer.GetTableFromDB("SELECT * FROM BWBodiesElevModelClipped", "BWBodiesModelClipped", False)

                'Buffer Area
                Dim sql As String = "SELECT Sum(BWBodiesAll.Shape_Area)/1000000.0 AS SumOfAreas, BWBodiesAll.BufferID "
                ' The sums are grouped by BufferID, so GetBufferWBodiesArea expects exactly one
                ' row per buffer.
                sql += " FROM (BWBodiesAll) "
                sql += " GROUP BY BWBodiesAll.BufferID"
                m_BWBodies_All = m_DBBuffer.GetTableFromDB(sql, "m_BWBodies_All", False)
                sql = "SELECT Sum(BWBodiesModelClipped.Shape_Area)/1000000.0 AS SumOfAreas, BWBodiesModelClipped.BufferID "
                sql += " FROM (BWBodiesModelClipped) "
                sql += " GROUP BY BWBodiesModelClipped.BufferID"
                m_BWBodies_ModelClipped = m_DBBuffer.GetTableFromDB(sql, "m_BWBodies_ModelClipped", False)

                'new 6-12-2011
                m_BRiverCells = m_DBBuffer.GetTableFromDB("SELECT * FROM BRiverCells", "BRiverCells", True)
                ' The river-cell and grid-cell tables are required, but a failure here does not
                ' return. The remaining checks still run, so errorMSG can list several problems
                ' before the return further down.
                m_BGridCells = m_DBBuffer.GetTableFromDB("SELECT * FROM BGridCells", "BGridCells", True)
                ' Failure of this check sets the flag and keeps going.
                If m_BRiverCells Is Nothing Or m_BGridCells Is Nothing Then
                    initializeFAILED = True
                    errorMSG = errorMSG & "MODFLOW Grid by Buffer (BRiverCells or BGridCells) table(s) not found in the buffers database"
                    ANNInputsInfo = ANNInputsInfo & "        " & errorMSG
                End If
                'new 8-27-2014
                m_BRiverCells_Ark = m_DBBuffer.GetTableFromDB("SELECT * FROM BRiverCells_Ark", "BRiverCells_Ark", True)
                ' The main-river and tributary river-cell tables are required in the same way.
                m_BRiverCells_Trib = m_DBBuffer.GetTableFromDB("SELECT * FROM BRiverCells_Trib", "BRiverCells_Trib", True)
                If m_BRiverCells_Ark Is Nothing Or m_BRiverCells_Trib Is Nothing Then
                    initializeFAILED = True
                    errorMSG = errorMSG & "MODFLOW Grid by Buffer (m_BRiverCells_Trib or m_BRiverCells_Ark) table(s) not found in the buffers database"
                    ANNInputsInfo = ANNInputsInfo & "        " & errorMSG
                End If
                ' The wells database and table come from the pumping-wells combo box. An empty
                ' table name is the only condition checked here.
                pWellsDBName = m_DataManagement.GetDBNameForLayer(m_DataManagement.ComboBoxPumpWells.Text)
                pWellsTableName = m_DataManagement.GetDBTableNameForLayer(m_DataManagement.ComboBoxPumpWells.Text)
                If pWellsTableName = "" Then
                    initializeFAILED = True
                    errorMSG = errorMSG & "MODFLOW Pumping Wells table(s) not found check setting in Data Manager."
                    ANNInputsInfo = ANNInputsInfo & "        " & errorMSG
                End If
                ' precPrefix is the raster name prefix. setActiveBufferTables appends "All" or
                ' "ModelClipped" to it to form precBStr.
                precPrefix = m_DataManagement.TextBoxRasterPrestring.Text
                ' The output path and the file name are joined with no separator added, so OutPath
                ' must already end with a path separator.
                Dim BFieldPrecipDBFileName As String = m_DataManagement.OutPath.Text & m_DataManagement.TextBoxPrecipitationDatabase.Text
                m_DBPrec = New MyDBUtils(BFieldPrecipDBFileName, False)
                ANNInputsInfo = ANNInputsInfo & "  Using : " & BFieldPrecipDBFileName & vbCrLf

                ' setActiveBufferTables runs only when every check passed. Otherwise the working
                ' fields stay Nothing.
                If initializeFAILED Then Return
                setActiveBufferTables(TableTypes.All)
            End If

        Catch exc As Exception
            ' After an exception, every field after the failing step stays Nothing. The message
            ' box is the only place the exception text appears, because errorMSG is not updated
            ' here.
            initializeFAILED = True
            MessageBox.Show(exc.ToString)
        End Try
    End Sub
    ''' <summary>
    ''' Replays the construction log through the message event and then re-tests the required
    ''' tables. Call it after attaching a handler.
    ''' </summary>
    Public Sub InitializeCheck()
        RaiseEvent message(ANNInputsInfo)
        If initializeFAILED Then
            RaiseEvent message("      FAILED TO INITIALIZE ANN INPUTS PROCESSING TOOL.")
        End If

        If m_ALLBuffersTable Is Nothing Or m_ClipBuffersTable Is Nothing Then
            RaiseEvent message("        Buffer (Clipped) table not found in the buffers database")
        End If
        If m_BRiverCells Is Nothing Or m_BGridCells Is Nothing Then
            RaiseEvent message("        MODFLOW Grid by Buffer (BRiverCells or BGridCells) table(s) not found in the buffers database")
        End If

        If BFieldsTable_All Is Nothing Or BFieldsTable_ModelClipped Is Nothing Then
            RaiseEvent message("        Irrigated fields by Buffer (Clipped) table not found in the buffers database")
        End If
        If initializeFAILED Then
            RaiseEvent message("      RESTART the ANN processing GUI to re-initialize the tool.")
        End If
    End Sub
    ''' <summary>
    ''' Creates m_dbPumping before tagging, because AssignBufferIDToLayer clears an existing column
    ''' through it. The chosen type decides both the buffer layer read and the well column written:
    ''' BufferID_All or BufferID_ModelClipped. UpdatePumpingWellsBufferID later copies from the same
    ''' two columns.
    ''' </summary>
    Public Sub assignBuffersToPumpingWells(Optional ByVal m_TableTypes As TableTypes = TableTypes.All, Optional ByVal m_Progressbar As ProgressBar = Nothing)
        m_dbPumping = New MyDBUtils(pWellsDBName, False)
        Select Case m_TableTypes

            Case TableTypes.All
                buffersTableName = "All_Buffers_FC"
                AssignBufferIDToLayer(pWellsDBName, pWellsTableName, "_All", m_Progressbar)
            Case TableTypes.ModelClipped
                buffersTableName = "ClippedBuffers"
                AssignBufferIDToLayer(pWellsDBName, pWellsTableName, "_ModelClipped", m_Progressbar)
        End Select
    End Sub
    ''' <summary>
    ''' Switches the working fields by reference. Nothing is copied, and the source tables are left
    ''' as they are. It also changes buffersTableName, which AssignBufferIDToLayer reads. Example:
    ''' with precPrefix "pr", precBStr becomes "prAll" or "prModelClipped", which
    ''' InitializeTSRasterPrecipitation then extends with a period code.
    ''' </summary>
    Public Sub setActiveBufferTables(ByVal m_TableTypes As TableTypes)
        Select Case m_TableTypes
            Case TableTypes.All
                BFieldsTable = BFieldsTable_All
                BAveSeepFromCanals = BCanalLengthTable_All
                buffersTableName = "All_Buffers_FC"
                StreamsLength_Ark = StreamsLength_Ark_All
                StreamsLength_Trib = StreamsLength_Trib_All
                m_riverElevation = m_riverElevation_ALL
                m_buffersTable = m_ALLBuffersTable
                m_ANN_Canals_Distrib = m_ANN_Canals_Distrib_All
                m_AverageElev = m_AverageElevAll
                m_BCanalsElev = m_BCanalsElevAll
                m_BWBodiesElev = m_BWBodiesElev_All
                m_BWBodies = m_BWBodies_All
                precBStr = precPrefix & "All"
                RaiseEvent message("Buffer-Area areas calculated using All_Buffers_FC")
            Case TableTypes.ModelClipped
                BFieldsTable = BFieldsTable_ModelClipped
                BAveSeepFromCanals = BCanalLengthTable_ModelClipped
                buffersTableName = "ClippedBuffers"
                StreamsLength_Ark = StreamsLength_Ark_ModelClipped
                StreamsLength_Trib = StreamsLength_Trib_ModelClipped
                m_riverElevation = m_riverElevation_ModelClipped
                m_buffersTable = m_ClipBuffersTable
                m_ANN_Canals_Distrib = m_ANN_Canals_Distrib_ModelClipped
                m_AverageElev = m_AverageElevModelClipped
                m_BCanalsElev = m_BCanalsElevModelClipped
                m_BWBodiesElev = m_BWBodiesElev_ModelClipped
                m_BWBodies = m_BWBodies_ModelClipped
                precBStr = precPrefix + "ModelClipped"
                RaiseEvent message("Buffer-Area areas calculated using ClippedBuffers")
        End Select
    End Sub
    'function to check if there is a big difference between _all and clipped area
    'returns true if yes
    Public Function CheckDiffBuffAreas(ByVal gridID As Integer) As Boolean
        ' Sums the full-buffer areas and the clipped areas of one grid cell's buffers, and reports
        ' True when the two sums differ by more than 10 Shape_Area units.
        Dim sqlstr
        sqlstr = "SELECT Sum(All_Buffers_FC.Shape_Area) AS SumOfBuffALL, Sum(SumClippedAreas.SumOfShape_Area) AS SumOfBuffClipped"
        sqlstr += " FROM All_Buffers_FC INNER JOIN ("
        sqlstr += " SELECT ClippedBuffers.BufferID, Sum(ClippedBuffers.Shape_Area) AS SumOfShape_Area"
        sqlstr += " FROM(ClippedBuffers)"
        sqlstr += " GROUP BY ClippedBuffers.BufferID"
        sqlstr += " ) AS SumClippedAreas ON All_Buffers_FC.BufferID = SumClippedAreas.BufferID"
        ' BufferIDs begin with "<gridID>_". The prefix length includes the underscore. Example:
        ' gridID 12 gives Len("12_") = 3, so "12_4" matches but "120_1" does not.
        sqlstr += " WHERE ((Left(All_Buffers_FC.BufferID, " & Len(gridID & "_") & ")='" & gridID & "_'));"

        ' The inner join keeps only buffers that have at least one clipped piece, so a buffer with
        ' no clipped part adds nothing to either sum.
        Dim dt As DataTable = m_DBBuffer.GetTableFromDB(sqlstr, "BuffComp", False)
        Try
            ' When no buffer matches, Sum returns a null SumOfBuffALL, and the function falls
            ' through to False. A failed query also ends in False, after the message box.
            If Not IsDBNull(dt.Rows(0)("SumOfBuffALL")) Then
                ' Example: 1,000,050 against 1,000,030 differs by 20 and returns True. A
                ' difference of 5 returns False.
                If Math.Abs(dt.Rows(0)("SumOfBuffALL") - dt.Rows(0)("SumOfBuffClipped")) > 10 Then Return True
            End If
        Catch exc As Exception
            MessageBox.Show("Buffer-area difference calculation failed" & vbCrLf & exc.Message)
        End Try
        Return False
    End Function
    ''' <summary>
    ''' Groups the intersected field polygons by buffer and demand, summing Shape_Area into
    ''' Tot_Area. OutLayerName is both the source table and the DataTable name. Returns Nothing when
    ''' the query yields no table.
    ''' </summary>
    Private Function GetIrrigFieldsTable(ByVal OutLayerName As String) As DataTable
        'Consolidate irrigated fields by buffer and demand. All buffers.
        Dim query As String = "SELECT " & OutLayerName & ".BufferID, " & OutLayerName & ".DemandID, Sum(" & OutLayerName & ".Shape_Area) AS Tot_Area " & " FROM " & OutLayerName & " GROUP BY " & OutLayerName & ".BufferID, " & OutLayerName & ".DemandID;"
        Dim t As DataTable = m_DBBuffer.GetTableFromDB(query, OutLayerName, True)
        If t Is Nothing Then Return Nothing
        Return t.Copy
    End Function
    ''' <summary>
    ''' Groups canal pieces by buffer and demand, giving the summed length BLength and the average
    ''' SeepagePerc twice, as Ave_Seep and as m_Seepage.
    ''' </summary>
    Private Function GetCanalsTable(ByVal OutLayerName As String) As DataTable

        ' The HAVING clause drops the group whose DemandID is null, so canal pieces with no demand
        ' never reach AveSeepPerRetArea.
        Dim query As String = "SELECT " & OutLayerName & ".BufferID, " & OutLayerName & ".DemandID, Sum(" & OutLayerName & ".Shape_Length) AS BLength, Avg(" & OutLayerName & ".SeepagePerc) AS Ave_Seep, Avg(" & OutLayerName & ".SeepagePerc) AS m_Seepage " & " FROM " & OutLayerName & " GROUP BY " & OutLayerName & ".BufferID, " & OutLayerName & ".DemandID HAVING (((" & OutLayerName & ".DemandID) Is Not Null));"
        Dim t As DataTable = m_DBBuffer.GetTableFromDB(query, OutLayerName, False)

        If t Is Nothing Then Return Nothing
        Return t.Copy
    End Function

    ''' <summary>
    ''' With usePrevFLows False, flows are read live from the model through mi. With True, flows
    ''' come from the table's Flow column.
    ''' </summary>
    Public Overloads Function AveFlowPerRetArea(ByVal gridID As Integer, ByVal m_riverLinksTable As DataTable, ByVal mi As ModsimModel.Model, ByVal usePrevFLows As Boolean) As Single
        Return FlowCalculation(gridID, m_riverLinksTable, mi, usePrevFLows)
    End Function
    ''' <summary>
    ''' Passes Nothing for the model together with True, so only the saved Flow column is read and
    ''' mi is never dereferenced.
    ''' </summary>
    Public Overloads Function AveFlowPerRetArea(ByVal gridID As Integer, ByVal m_riverLinksTable As DataTable) As Single
        Return FlowCalculation(gridID, m_riverLinksTable, Nothing, True)
    End Function
    ''' <summary>
    ''' Returns the plain mean flow of all non-demand links that touch the grid cell, taken over
    ''' internal links and links that cross the cell boundary.
    ''' </summary>
    Private Function FlowCalculation(ByVal gridID As Integer, ByVal m_riverLinksTable As DataTable, ByVal mi As ModsimModel.Model, ByVal useSavedResults As Boolean) As Single
        Dim ave_flowPerArea As Single = 0
        Try
            ' First pass: links that start and end inside this cell.
            Dim tempLinks() As DataRow = m_riverLinksTable.Select("FromGridID = " & gridID & " AND ToGridID = " & gridID)
            Dim counter As Integer = 0
            For Each link As DataRow In tempLinks
                ' Links whose source node type is "Demand" are skipped and not counted.
                If link("FromNodeType") <> "Demand" Then
                    If useSavedResults Then
                        ave_flowPerArea += link("Flow")
                    Else
                        Dim tempLink As ModsimModel.Link = mi.FindLink(link("LinkName"))
                        ave_flowPerArea += tempLink.mlInfo.flow
                    End If
                    counter += 1
                End If
            Next
            ' Second pass: links with exactly one end in this cell. This filter and the first are
            ' disjoint, so no link is counted twice. Example: an internal flow of 10, a crossing
            ' flow of 20 and a crossing demand link give (10 + 20) / 2 = 15.
            tempLinks = m_riverLinksTable.Select("(FromGridID = " & gridID & " AND ToGridID <> " & gridID & " ) OR (FromGridID <> " & gridID & " AND ToGridID = " & gridID & " )")
            For Each link As DataRow In tempLinks
                If link("FromNodeType") <> "Demand" Then
                    If useSavedResults Then
                        ave_flowPerArea += link("Flow")
                    Else
                        Dim tempLink As ModsimModel.Link = mi.FindLink(link("LinkName"))
                        ave_flowPerArea += tempLink.mlInfo.flow
                    End If
                    counter += 1
                End If  'check ***************in case we overcalculated by the node that is not demand
            Next
            ' With no qualifying links the result is 0, not a division by zero.
            If counter > 0 Then
                ave_flowPerArea /= counter
            Else
                ave_flowPerArea = 0
            End If
        Catch exc As Exception
            MessageBox.Show(exc.Message & " " & vbLf & vbLf & exc.ToString, "Error in ANNInputsProcessing.AveFlowPerRetArea")
        End Try


        Return ave_flowPerArea
    End Function

    ''' <summary>
    ''' Tags each well with the BufferID of the buffer polygon containing it, in the field BufferID
    ''' plus suffix. The field is a 15-character string and is created if missing. Where buffers
    ''' overlap, the buffer visited last wins.
    ''' </summary>
    Public Sub AssignBufferIDToLayer(ByVal WellsDBName As String, ByVal pWellsTableName As String, ByVal suffix As String, Optional ByVal m_Progressbar As ProgressBar = Nothing)
        ' The wells feature class is opened through ArcObjects, while the clearing step below goes
        ' through the m_dbPumping connection. m_dbPumping must therefore already exist when the
        ' field is present, as assignBuffersToPumpingWells ensures.
        Dim wWorkspace As ESRI.ArcGIS.Geodatabase.IFeatureWorkspace = dbutilities.OpenAccessDatabase(WellsDBName)
        Dim m_pointLayer As IFeatureClass = wWorkspace.OpenFeatureClass(pWellsTableName)
        ' The suffix chooses between the BufferID_All and BufferID_ModelClipped columns. When the
        ' column exists, its old values are nulled before tagging, so a well outside every buffer
        ' ends up null rather than keeping a stale ID.
        Dim bufferID_fieldIndex As Integer = m_pointLayer.FindField("BufferID" & suffix)
        If bufferID_fieldIndex = -1 Then
            dbutilities.AddField(m_pointLayer, "BufferID" & suffix, True, esriFieldType.esriFieldTypeString, 15)
            bufferID_fieldIndex = m_pointLayer.FindField("BufferID" & suffix)
            'Add field
        Else
            'Clean fields from previous values
            ClearFCField(m_dbPumping, pWellsTableName, "BufferID" & suffix)
        End If
        'Open the buffers layers to get the buffer Id
        Dim m_bufferWsp As IFeatureWorkspace = dbutilities.OpenAccessDatabase(BuffersDatabase)
        ' Which buffer layer is read depends on buffersTableName, as last set by
        ' setActiveBufferTables or assignBuffersToPumpingWells.
        Dim buffersFeatureClass As IFeatureClass = m_bufferWsp.OpenFeatureClass(buffersTableName)
        Dim bufferIDInBufferFieldIndex = buffersFeatureClass.FindField("BufferID")
        If bufferIDInBufferFieldIndex = -1 Then
            Throw New Exception("BufferID field not found in " & buffersFeatureClass.AliasName)
        End If
        ' The buffer cursor walks every buffer once. The progress bar is advanced once per buffer.
        Dim bufferCursor As IFeatureCursor = buffersFeatureClass.Search(Nothing, False)
        Dim bufferFeature As IFeature = bufferCursor.NextFeature
        If Not m_Progressbar Is Nothing Then
            ' The maximum is one more than the number of increments, so the last Increment stays
            ' within range.
            m_Progressbar.Maximum = buffersFeatureClass.FeatureCount(Nothing) + 1
            m_Progressbar.Value = 0
        End If
        Do While Not bufferFeature Is Nothing
            'we are searching for the wells int he area of a buffer then Add BufferID to pumping wells table.
            Dim searchGeometryBag As IGeometryCollection = New GeometryBag

            ' Each buffer polygon is placed alone in a fresh geometry bag, which the spatial
            ' filter then uses as its query geometry.
            Dim bufferGeom As IGeometry =
             bufferFeature.Shape
            searchGeometryBag.AddGeometry(bufferGeom, Type.Missing, Type.Missing)

            'Get all points in buffers
            If searchGeometryBag.GeometryCount > 0 Then
                Dim spatFilt As ISpatialFilter = New SpatialFilterClass
                spatFilt.Geometry = searchGeometryBag
                spatFilt.GeometryField = m_pointLayer.ShapeFieldName
                ' Only wells whose points the buffer polygon contains are selected.
                spatFilt.SpatialRel = esriSpatialRelEnum.esriSpatialRelContains
                Dim wellCursor As IFeatureCursor = m_pointLayer.Search(spatFilt, False)
                'search equal attributes from tributary processed cells and save them

                Dim well As IFeature = wellCursor.NextFeature
                Do While Not well Is Nothing
                    ' Each well is written immediately with Store. Overlapping buffers overwrite
                    ' one another in cursor order.
                    well.Value(bufferID_fieldIndex) = bufferFeature.Value(bufferIDInBufferFieldIndex)
                    well.Store()
                    well = wellCursor.NextFeature

                Loop
                ' The well cursor is a COM object. Releasing it before the next buffer stops
                ' cursors from piling up across the loop.
                If System.Runtime.InteropServices.Marshal.IsComObject(wellCursor) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(wellCursor)
            End If
            bufferFeature = bufferCursor.NextFeature
            If Not m_Progressbar Is Nothing Then
                m_Progressbar.Increment(1)
            End If
        Loop

        ' The buffer cursor is released the same way once all buffers are done.
        If System.Runtime.InteropServices.Marshal.IsComObject(bufferCursor) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(bufferCursor)
        If Not m_Progressbar Is Nothing Then
            ' The bar is reset to zero, not left at its maximum.
            m_Progressbar.Value = 0
        End If

    End Sub
    'SPACE for Buffer based properties
    Private Sub ClearFCField(ByVal m_db As MyDBUtils, ByVal tableName As String, ByVal fieldName As String)
        ' Sets the column to NULL in every row of the table, with no WHERE clause.
        Dim sqlstatement As String = "UPDATE " & tableName & " SET " & tableName & "." & fieldName & " = NULL;"
        m_db.ExecuteQuery(sqlstatement, False)
    End Sub
    ''' <summary>
    ''' Averages, over the demands that irrigate fields in this buffer, each demand's diversion
    ''' scaled by the buffer's share of that demand's irrigated area.
    ''' </summary>
    Public Function AveDiversionPerArea(ByVal BufferID As String, ByVal m_DemandsDataModelTable As DataTable) As Single
        Dim ave_DiverPerArea As Single
        'try to get a table only for that buffer
        Dim tblRowsFieldBuff() As DataRow
        Try
            ' The buffer's rows are taken from the active field table, so the result depends on
            ' the last setActiveBufferTables call.
            tblRowsFieldBuff = BFieldsTable.Select("BufferID = '" & BufferID & "'")
            Dim rowCounter As Integer = 0
            ave_DiverPerArea = 0
            If tblRowsFieldBuff.Length > 0 Then
                For Each rowFieldBuff As DataRow In tblRowsFieldBuff
                    ' Rows with a null DemandID are skipped and not counted.
                    If Not IsDBNull(rowFieldBuff("DemandID")) Then
                        Dim DemandRow() As DataRow = m_DemandsDataModelTable.Select("HydroID = " & rowFieldBuff("DemandID"))
                        ' A demand must appear exactly once in the demands table. Zero or several
                        ' matches show a message box and skip the row.
                        If DemandRow.Length = 1 Then
                            Dim m_demand As Single = DemandRow(0)("MOD_Output")
                            ' Demands with zero or negative MOD_Output are neither added nor
                            ' counted, so they do not dilute the average.
                            If m_demand > 0 Then
                                Dim totAreaRow() As DataRow = TotalIrriAreasTable.Select("DemandID = " & rowFieldBuff("DemandID"))
                                ' Example: MOD_Output 1000 and a buffer area of 250 out of the
                                ' demand's 1000 gives 250. A second demand giving 100 makes the
                                ' average (250 + 100) / 2 = 175.
                                ave_DiverPerArea += (m_demand * rowFieldBuff("Tot_Area")) / totAreaRow(0)("Total_Area")
                                rowCounter += 1
                            End If
                        Else
                            MessageBox.Show("Unexpected number of rows retuned for HydroID: " & rowFieldBuff("DemandID"))
                        End If
                    End If
                Next
                ' With no counted demands, the function returns 0.
                If rowCounter > 0 Then
                    ave_DiverPerArea /= rowCounter
                End If
            End If


        Catch exc As Exception
            MessageBox.Show(exc.Message & " " & vbLf & vbLf & exc.ToString, "Error in ANNInputsProcessing.AveFlowPerRetArea")
        End Try
        Return ave_DiverPerArea
    End Function
    Public Function AveSeepPerRetArea(ByVal BufferID As String, ByVal m_DemandsDataModelTable As DataTable) As Single()
        ' The array has indices 0 to 2. Index 0 holds the seepage value, index 1 the average
        ' MOD_SeepRed, and index 2 is never set, so it stays 0.
        Dim ave_Seep(2) As Single
        'try to get a table only for that buffer

        Dim tblRowsFieldBuff() As DataRow

        Try
            ' The canal rows come from the working canal table, which setActiveBufferTables fills
            ' from BCanalLengthTable_All or BCanalLengthTable_ModelClipped.
            tblRowsFieldBuff = BAveSeepFromCanals.Select("BufferID = '" & BufferID & "'")
            Dim rowCounter As Integer = 0
            Dim retLength As Single
            Dim m_demand As Integer
            Dim demand_adjSeep As Single
            Dim temp_seep As Single = 0
            If tblRowsFieldBuff.Length > 0 Then
                For Each rowFieldBuff As DataRow In tblRowsFieldBuff
                    If Not IsDBNull(rowFieldBuff("DemandID")) Then
                        Dim DemandRow() As DataRow = m_DemandsDataModelTable.Select("HydroID = " & rowFieldBuff("DemandID"))
                        ' Unlike AveDiversionPerArea, a matched demand is counted even when its
                        ' MOD_Output is zero.
                        If DemandRow.Length = 1 Then

                            m_demand = DemandRow(0)("MOD_Output")
                            demand_adjSeep = DemandRow(0)("MOD_AdjSeep")
                            ave_Seep(1) += DemandRow(0)("MOD_SeepRed") 'Load reduction
                            Dim lenRow() As DataRow = TotalCanalLengthTable.Select("DemandID = " & rowFieldBuff("DemandID"))
                            ' The length share is this buffer's canal length over the demand's
                            ' total canal length from SummaryCanalLength. Example: 200 out of 800
                            ' gives 0.25.
                            retLength = rowFieldBuff("BLength") / lenRow(0)("Total_Length")
                            ' Example: MOD_Output 1000, MOD_AdjSeep 0.1 and a share of 0.25 add
                            ' 25. The sum is divided by the number of counted demands afterwards.
                            temp_seep += m_demand * demand_adjSeep * retLength

                            rowCounter += 1
                        Else
                            MessageBox.Show("Unexpected number of rows retuned for HydroID: " & rowFieldBuff("DemandID"))
                        End If
                    End If
                Next
                ' The seepage sum and the MOD_SeepRed sum are divided by the same count. With no
                ' counted rows, both stay 0.
                If rowCounter > 0 Then
                    ave_Seep(0) = temp_seep / rowCounter
                    ave_Seep(1) = ave_Seep(1) / rowCounter
                End If
            End If
        Catch exc As Exception
            MessageBox.Show(exc.Message & " " & vbLf & vbLf & exc.ToString, "Error in ANNInputsProcessing.AveFlowPerRetArea")
        End Try
        Return ave_Seep
    End Function
    Public Function AveRechPerRetArea(ByVal BufferID As String, ByVal m_DemandsDataModelTable As DataTable, ByVal leachingF As Single) As Single()
        ' Same layout as AveSeepPerRetArea: index 0 holds the recharge value, index 1 the average
        ' MOD_RechRed, and index 2 stays 0.
        Dim ave_Rech(2) As Single
        'try to get a table only for that buffer
        Dim tblRowsFieldBuff() As DataRow
        Try
            tblRowsFieldBuff = BFieldsTable.Select("BufferID = '" & BufferID & "'")
            Dim rowCounter As Integer = 0
            Dim retArea As Single
            Dim m_demand As Integer
            Dim demand_adjSeep As Single
            Dim temp_rech As Single = 0
            If tblRowsFieldBuff.Length > 0 Then
                For Each rowFieldBuff As DataRow In tblRowsFieldBuff
                    If Not IsDBNull(rowFieldBuff("DemandID")) Then
                        'Changed to 1 demand
                        Dim DemandRow() As DataRow = m_DemandsDataModelTable.Select("HydroID = " & rowFieldBuff("DemandID"))
                        ' As in the other averaging functions, a demand must appear exactly once
                        ' in the demands table, or the row is skipped with a message box.
                        If DemandRow.Length = 1 Then
                            m_demand = DemandRow(0)("MOD_Output")
                            demand_adjSeep = DemandRow(0)("MOD_AdjSeep")
                            ave_Rech(1) += DemandRow(0)("MOD_RechRed")

                            Dim TotareaRow() As DataRow = TotalIrriAreasTable.Select("DemandID = " & rowFieldBuff("DemandID"))
                            ' The factor is L(1 - S) / (1 - S·L), with L the leaching fraction and
                            ' S the MOD_SeepRed value. Example: L = 0.2 and S = 0.5 give 0.1 / 0.9
                            ' ≈ 0.111.
                            retArea = leachingF * (1 - DemandRow(0)("MOD_SeepRed")) / (1 - DemandRow(0)("MOD_SeepRed") * leachingF)
                            ' Example: a factor of 0.111, MOD_Output 1000, MOD_AdjSeep 0.1 and an
                            ' area share of 0.25 add 0.111 × 900 × 0.25 ≈ 25.
                            temp_rech += retArea * m_demand * (1 - demand_adjSeep) * (rowFieldBuff("Tot_Area")) / TotareaRow(0)("Total_Area")
                            rowCounter += 1
                        Else
                            MessageBox.Show("Unexpected number of rows retuned for HydroID: " & rowFieldBuff("DemandID"))
                        End If
                    End If
                Next
                ' The recharge sum and the MOD_RechRed sum are both divided by the number of
                ' counted demands. With none counted, both stay 0.
                If rowCounter > 0 Then
                    temp_rech /= rowCounter
                    ave_Rech(0) = temp_rech
                    ave_Rech(1) = ave_Rech(1) / rowCounter
                End If
            End If
        Catch exc As Exception
            MessageBox.Show(exc.Message & " " & vbLf & vbLf & exc.ToString, "Error in ANNInputsProcessing.AveFlowPerRetArea")
        End Try
        Return ave_Rech
    End Function
    ''' <summary>
    ''' Returns an array with indices 0 to 2: index 0 is the buffer's total pumping raised by
    ''' m_PercPumped, and index 1 is the well count. Index 2 stays 0.
    ''' </summary>
    Public Function CalcPumpingInputValues(ByVal m_BuffID As String, ByVal m_PumpingWellsTable As DataTable, ByVal m_PercPumped As Single) As Single()
        Dim m_pumping(2) As Single
        ' The wells table is expected to be already aggregated, with one row per BufferID.
        Dim PumpingWellsRows() As DataRow = m_PumpingWellsTable.Select("BufferID = '" & m_BuffID & "'")
        ' Zero or several rows leave every entry at 0 and raise a message.
        If PumpingWellsRows.Length = 1 Then
            ' m_PercPumped is a fraction. Example: Pump_Total 500 with 0.1 gives 550, and with
            ' -0.2 gives 400.
            m_pumping(0) = PumpingWellsRows(0)("Pump_Total") * (1 + m_PercPumped)
            m_pumping(1) = PumpingWellsRows(0)("Pump_No")
        Else
            RaiseEvent message("    No rows retuned for BufferID: " & m_BuffID & " pumping is assumed as 0")
        End If
        Return m_pumping
    End Function
    'Rain by retunr area.
    Private m_TSPrecip As DataTable
    ''' <summary>
    ''' Builds the table name from precBStr, the first character of timeStep, then the two-digit
    ''' month, two-digit day and four-digit year of IniDate. timeStep must have at least one
    ''' character, or ToCharArray throws. This must run before CalcBufferPrecipitation for each
    ''' period.
    ''' </summary>
    Public Sub InitializeTSRasterPrecipitation(ByVal IniDate As Date, ByVal timeStep As String)
        Dim tableName As String = precBStr
        ' Only the first character of timeStep is used.
        Dim fr As String = New String(timeStep.ToCharArray(0, 1))
        tableName = tableName & fr 'we will only use M for monthly and A for annually
        tableName = tableName & IniDate.Month.ToString("00")
        tableName = tableName & IniDate.Day.ToString("00")
        tableName = tableName & IniDate.Year.ToString("0000")

        ' Cleared first, so a missing table for this period does not leave the previous period's
        ' values in place.
        m_TSPrecip = Nothing
        ' Rows with a null MEAN are excluded, so CalcBufferPrecipitation treats those buffers as
        ' missing and returns zero for them.
        If m_DBPrec.TableExist(tableName) Then
            Dim sqlstr As String = "SELECT " & tableName & ".BUFFERID," & tableName & ".MEAN "
            sqlstr += "FROM(" & tableName & ") "
            sqlstr += "WHERE ( "
            sqlstr += "((" & tableName & ".MEAN) Is Not Null) "
            sqlstr += ");"
            m_TSPrecip = m_DBPrec.GetTableFromDB(sqlstr, "TSPrecip", False)
        Else
            RaiseEvent message("    ** Precipitation table: " & tableName & " doesn't exist. Precipitation will be ignored.")
        End If


    End Sub
    ''' <summary>
    ''' Returns the buffer's mean precipitation depth times BuffArea. The result is 0 when no period
    ''' table is loaded or the buffer's row is missing.
    ''' </summary>
    Public Function CalcBufferPrecipitation(ByVal GridIDVal As Integer, ByVal m_BuffID As String, ByVal BuffArea As Single) As Single
        Dim m_Precipitation As Single = 0

        If Not m_TSPrecip Is Nothing Then
            Dim r() As DataRow
            ' The precipitation tables key buffers as "<grid>_<buffer>". Example: GridIDVal 12 and
            ' m_BuffID "3" look up "12_3".
            r = m_TSPrecip.Select("BUFFERID = '" & GridIDVal & "_" & m_BuffID & "'")

            If r.Length = 1 Then
                m_Precipitation = r(0)("MEAN")
            Else
                RaiseEvent message("        ** Precipitation not available for " & GridIDVal & "_" & m_BuffID)
                RaiseEvent message("        ** Assuming zero.")
            End If

        End If
        ' The multiplication turns the MEAN depth into a volume over BuffArea.
        Return m_Precipitation * BuffArea 'Return in m3
    End Function
    ''' <summary>
    ''' Re-intersects the chosen field layer with pBuffFeatLayer into OutLayerName inside the
    ''' buffers database, then rebuilds BFieldsTable_All and SummaryIrrigAreas. It returns False
    ''' only when no field layer is selected.
    ''' </summary>
    Public Function RecalculateIrrigatedFields(ByVal pBuffFeatLayer As IFeatureLayer, ByVal m_app As ESRI.ArcGIS.Framework.IApplication, ByVal m_DataManagement As DataManagement, ByVal OutLayerName As String) As Boolean
        ' Buffers database 
        If m_DataManagement.ComboBoxBFields.Text = "" Then
            MessageBox.Show("Irrigated fileds layer not specified")
            Return False
        End If

        ' The layer is looked up in the running application by the name shown in the combo box.
        Dim BFieldsLayer As ESRI.ArcGIS.Carto.ILayer = GISUtilities.GetLayer(m_app, m_DataManagement.ComboBoxBFields.Text, False)
        Dim pBFieldsFeatLayer As IFeatureLayer = BFieldsLayer
        Dim m_DBWorkspace As IWorkspace = dbutilities.OpenAccessDatabase(BuffersDatabase)
        ' Any earlier output dataset of that name is deleted first, so SetCatchmentID can create
        ' it again.
        If dbutilities.DataSetExist(m_DBWorkspace, OutLayerName) Then
            dbutilities.DeleteDataSet(m_DBWorkspace, OutLayerName)
        End If
        ' SetCatchmentID writes the intersected fields, tagged with buffer IDs, into OutLayerName.
        GISUtilities.SetCatchmentID(pBuffFeatLayer, pBFieldsFeatLayer, OutLayerName, m_DBWorkspace, m_app)

        ' Only BFieldsTable_All is replaced. The working BFieldsTable still points at the old
        ' table until setActiveBufferTables(TableTypes.All) runs again.
        BFieldsTable_All = GetIrrigFieldsTable(OutLayerName)

        Dim BuffFieldsDBName As String = m_DataManagement.GetDBNameForLayer(m_DataManagement.ComboBoxBFields.Text)
        Dim m_DBBFields As MyDBUtils = New MyDBUtils(BuffFieldsDBName, False)

        Dim BFieldsDBTableName = m_DataManagement.GetDBTableNameForLayer(m_DataManagement.ComboBoxBFields.Text)
        ' The per-demand totals are rebuilt with the same SELECT ... INTO query the constructor
        ' uses. The drop on the next line must come before that query executes.
        Dim query As String = "SELECT " & BFieldsDBTableName & ".DemandID, Sum(" & BFieldsDBTableName & ".Shape_Area) AS Total_Area INTO SummaryIrrigAreas" & " FROM " & BFieldsDBTableName & " GROUP BY " & BFieldsDBTableName & ".DemandID;"
        m_DBBFields.DeleteExistingTables("SummaryIrrigAreas")

        m_DBBFields.ExecuteQuery(query, False)
        query = "SELECT * FROM SummaryIrrigAreas"
        ' The new totals replace TotalIrriAreasTable directly. That table is not part of the
        ' All/ModelClipped switch.
        TotalIrriAreasTable = m_DBBFields.GetTableFromDB(query, "SummaryIrrigAreas", False)

        Return True
    End Function
    ''' <summary>
    ''' Adds an Item/Notes row unless that exact pair already exists. With removePrevious, a single
    ''' older row for the same Item is removed first. Example: Item "A" with old Notes "x" and new
    ''' Notes "y" leaves one row, "A"/"y".
    ''' </summary>
    Public Shared Sub AddEntryGeneralInfoTable(ByRef generalInfoTable As DataTable, ByVal ItemText As String, ByVal notes As String, Optional ByVal removePrevious As Boolean = False)
        ' An exact match on both columns makes the call do nothing, so repeated calls with the
        ' same text add no duplicate rows.
        Dim t1() As DataRow = generalInfoTable.Select("Item = '" & ItemText & "' AND NOTES = '" & notes & "'")
        If t1.Length = 0 Then
            If removePrevious Then
                'now remove the previous files that are the different
                Dim t2() As DataRow = generalInfoTable.Select("Item = '" & ItemText & "'")
                ' The old row is removed only when exactly one row matches the Item. With several
                ' matches, none is removed and the new row is still added.
                If t2.Length = 1 Then
                    generalInfoTable.Rows.Remove(t2(0))

                End If
            End If
            Dim newRow As DataRow = generalInfoTable.NewRow
            newRow("Item") = ItemText
            newRow("Notes") = notes
            generalInfoTable.Rows.Add(newRow)
        End If

    End Sub
    ''' <summary>
    ''' Re-intersects the chosen canal layer with pBuffFeatLayer into OutLayerName and reloads only
    ''' BCanalLengthTable_All. The working canal table and TotalCanalLengthTable are left as they
    ''' were until setActiveBufferTables runs.
    ''' </summary>
    Public Function RecalculateBCanals(ByVal pBuffFeatLayer As IFeatureLayer, ByVal m_app As ESRI.ArcGIS.Framework.IApplication, ByVal m_DataManagement As DataManagement, ByVal OutLayerName As String)
        Dim BcanalLayer As ESRI.ArcGIS.Carto.ILayer = GISUtilities.GetLayer(m_app, m_DataManagement.ComboBoxCanals.Text, False)
        Dim pBCanalsFeatLayer As IFeatureLayer = BcanalLayer
        Dim m_DBWorkspace As IWorkspace = dbutilities.OpenAccessDatabase(BuffersDatabase)
        '****************************
        '** Intersecting Canals To Buffers - Create buffer layer
        ModsimModel.Model.FireOnMessageGlobal("Intesecting Canal layer and Area-buffers...")
        ' This is the same intersection step RecalculateIrrigatedFields uses, here applied to
        ' canals.
        GISUtilities.SetCatchmentID(pBuffFeatLayer, pBCanalsFeatLayer, OutLayerName, m_DBWorkspace, m_app)
        '*****************************
        BCanalLengthTable_All = GetCanalsTable(OutLayerName)
    End Function
    ''' <summary>
    ''' Sums Tot_Area over every demand row of the buffer in the working field table and divides by
    ''' 1,000,000. Example: 300,000 + 700,000 gives 1.0. A buffer with no fields gives 0.
    ''' </summary>
    Public Function BufferAreaCalculation(ByVal bufferID As String) As Single
        Dim rows() As DataRow
        rows = BFieldsTable.Select("BufferID = '" & bufferID & "'")
        Dim row As DataRow
        Dim totalArea As Single = 0
        For Each row In rows
            totalArea += row("Tot_Area")
        Next
        ' This is the same divisor GetBufferArea and the water-body query use.
        Return totalArea / 1000000.0
    End Function
    ''' <summary>
    ''' Reads OutTableName only to learn its columns, then writes their names as the header line of
    ''' TempANNIOTable.CSV in the database's folder, replacing any earlier file. Run it before
    ''' AddRowToCSVFile.
    ''' </summary>
    Public Shared Sub CreateOutputCVSFiles(ByVal ANNOutputDatabase As String, ByVal OutTableName As String)
        ' Opened through the Jet OLE DB provider, so the output database must be an Access file
        ' readable by that provider.
        Dim conn As New OleDbConnection()
        conn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data source=" & ANNOutputDatabase
        'We will copy the indtaBaseTable from the data source to this table using a Shell command. m_DataTable is just to extract the column information
        Dim m_DataTable As DataTable
        Try

            conn.Open()
            Dim dataSet As New DataSet("ANNTrainingData")
            Dim m_OutputDataAdapter As New OleDbDataAdapter
            Dim dataAdaptBuilder = New OleDbCommandBuilder(m_OutputDataAdapter)
            Dim selectCommand = New OleDbCommand("SELECT * FROM " & OutTableName & " ", conn)
            m_OutputDataAdapter.SelectCommand = selectCommand
            m_OutputDataAdapter.Fill(dataSet, OutTableName)
            m_DataTable = dataSet.Tables(OutTableName)
        Catch

            ' Any failure while opening or filling is replaced by this exception, which carries
            ' only the table name.
            Throw New Exception("unable to get hold of the table" & OutTableName)
        Finally
            conn.Close()
        End Try

        'we add columns names aand 
        Dim ExportDirectory As String = Path.GetDirectoryName(ANNOutputDatabase)
        ' The file name is fixed. AddRowToCSVFile and PopulateDBFromCSV rebuild the same path from
        ' the same database path.
        Dim UsedPath As String = ExportDirectory & "\TempANNIOTable.CSV"

        'create the file
        Dim fileWriter As System.IO.StreamWriter
        ''add the coluimns names to the file
        File.Delete(UsedPath)
        ' The file was just deleted, so opening in append mode starts an empty file.
        fileWriter = New System.IO.StreamWriter(UsedPath, True)
        If Not (fileWriter Is Nothing) Then
            Dim valueLine As String = ""
            Dim firstColumn As Boolean = True
            For Each col As DataColumn In m_DataTable.Columns
                If Not firstColumn Then
                    valueLine += ","
                End If
                valueLine += col.ColumnName
                firstColumn = False
            Next
            fileWriter.WriteLine(valueLine)
        End If
        fileWriter.Close()


    End Sub
    ''' <summary>
    ''' Appends one CSV line in column order, which must match the header written by
    ''' CreateOutputCVSFiles. The file is opened and closed on every call.
    ''' </summary>
    Public Shared Sub AddRowToCSVFile(ByVal ANNDataRow As DataRow, ByVal ANNOutputDatabase As String, Optional ByVal [explicit] As Boolean = False)
        Dim ExportDirectory As String = Path.GetDirectoryName(ANNOutputDatabase)
        Dim UsedPath As String = ExportDirectory & "\TempANNIOTable.CSV"

        'create the file
        Dim CSVfileinfo As New FileInfo(UsedPath)
        ' AppendText creates the file if it is missing, but then no header line is written.
        Dim FileWriter As StreamWriter = CSVfileinfo.AppendText
        Dim firstColumn As Boolean = True
        Dim valueLine As String = ""
        For i As Integer = 0 To ANNDataRow.Table.Columns.Count - 1
            If Not firstColumn Then
                valueLine += ","
            End If
            ' A null value leaves the field empty, or writes "0.0" when explicit is True. Either
            ' way the comma count stays the same.
            If Not IsDBNull(ANNDataRow(i)) Then
                'add to first row of data columns ot be rounded
                If ANNDataRow.Table.Columns(i).DataType.Name = "DateTime" Then
                    ' Dates are written as month/day/year, with no time part.
                    valueLine += String.Format("{0:MM/dd/yyyy}", ANNDataRow(i))
                Else
                    ' Every column that is not a date goes through Math.Round, so it must hold a
                    ' number. Values are rounded to four decimals and always keep at least one.
                    ' Example: 3 becomes "3.0" and 2.123456 becomes "2.1235".
                    valueLine += String.Format("{0:0.0###}", Math.Round(ANNDataRow(i), 4))
                End If

            Else
                ' Without explicit, nulls stay empty fields, which the text import below reads as
                ' missing values.
                If [explicit] Then
                    valueLine += "0.0"
                End If
            End If
            firstColumn = False
        Next
        FileWriter.WriteLine(valueLine)
        FileWriter.Close()

    End Sub

    ''' <summary>
    ''' Bulk-loads TempANNIOTable.CSV into OutTableName with a single INSERT ... SELECT through the
    ''' Jet text driver.
    ''' </summary>
    Public Shared Sub PopulateDBFromCSV(ByVal ANNOutputDatabase As String, ByVal OutTableName As String)
        ' The text driver treats this folder as its database, so the trailing separator is added
        ' here.
        Dim ExportDirectory As String = Path.GetDirectoryName(ANNOutputDatabase) & "\"

        Dim conn As New OleDbConnection()
        conn.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data source=" & ANNOutputDatabase
        conn.Open()
        Dim myCommand As New OleDbCommand()
        myCommand.Connection = conn

        'command to import the content in file. 
        Dim commandString As String
        ' Jet names a text file inside brackets with "#" in place of the dot. HDR=Yes makes the
        ' header line from CreateOutputCVSFiles give the column names.
        commandString = "INSERT INTO " & OutTableName & " SELECT * FROM [TempANNIOTable#CSV] IN ''" & _
        " 'text;database=" & ExportDirectory + ";FMT=Delimited;HDR=Yes'"
        myCommand.CommandText = commandString
        Try
            myCommand.ExecuteNonQuery()

        Catch exc As Exception
            ModsimModel.Model.FireOnErrorGlobal("FAILED TO LOAD CSV FILES" & OutTableName & "- OUTPUT NOT LOADED !!!!")
            ModsimModel.Model.FireOnErrorGlobal(exc.ToString)
        End Try
        conn.Close()

    End Sub
    ''' <summary>
    ''' Looks up the cell's row in the working main-river or tributary table and returns
    ''' Shape_Length divided by 1000. A missing row gives 0.
    ''' </summary>
    Public Function GetStreamLength(ByVal gridID As String, ByVal m_type As StreamType) As Double
        Dim length() As DataRow
        Select Case m_type
            Case StreamType.MainRiver
                length = StreamsLength_Ark.Select("GridID='" & gridID & "'")
            Case StreamType.Tributary
                length = StreamsLength_Trib.Select("GridID='" & gridID & "'")
        End Select

        ' A missing or duplicated row leaves the result at 0. Only the main river reports this, so
        ' a tributary with no row is silently 0.
        If length.Length = 1 Then
            GetStreamLength = length(0)("Shape_Length")
            ' A zero length is reported only for the main river.
            If GetStreamLength = 0 And m_type = StreamType.MainRiver Then
                RaiseEvent message("ANN Training preparation data has found a zero lenght stream - CHECK - GridID =" & gridID)
            End If
        Else
            ' Tributary cells are allowed to have no row.
            If m_type = StreamType.MainRiver Then
                RaiseEvent message("        Stream length not found gridID = " & gridID)
            End If
        End If
        ' Return meters
        Return GetStreamLength / 1000.0
    End Function
    ''' <summary>
    ''' Returns the MEAN river elevation for the cell from the working elevation table. If the cell
    ''' has no row, or several, the result stays at the default 0 and a message is raised.
    ''' </summary>
    Public Function GetStreamElevation(ByVal gridID As String) As Single
        Dim elev() As DataRow
        elev = m_riverElevation.Select("GRIDID='" & gridID & "'")
        ' Exactly one row is required.
        If elev.Length = 1 Then
            GetStreamElevation = elev(0)("MEAN")
        Else
            RaiseEvent message("        Elevation not found gridID = " & gridID)
        End If
    End Function
    ''' <summary>
    ''' Returns the buffer's Shape_Area from the working buffers table divided by 1,000,000. A
    ''' missing or duplicated row gives 0 with a message.
    ''' </summary>
    Public Function GetBufferArea(ByVal BufferID As String) As Single
        Dim Area() As DataRow
        Area = m_buffersTable.Select("BufferID='" & BufferID & "'")
        If Area.Length = 1 Then
            GetBufferArea = Area(0)("Shape_Area")
        Else
            RaiseEvent message("        Area not found gridID = " & BufferID)
        End If
        ' The division also applies to the default 0, so a miss returns 0.
        Return GetBufferArea / 1000000.0
    End Function
    ''' <summary>
    ''' Returns the length stored in column BUF_&lt;BuffCount&gt; of the canal's row. Example:
    ''' BuffCount "2" reads BUF_2. A missing row returns 0.
    ''' </summary>
    Public Function GetBCanalLength(ByVal BuffCount As String, ByVal retHydroID As String) As Single

        Dim r() As DataRow
        ' retHydroID is not quoted in the filter, so it must be numeric text.
        r = m_ANN_Canals_Distrib.Select("RetHydroID=" & retHydroID)
        If r.Length = 1 Then
            ' A BuffCount with no matching column raises an exception from the row indexer.
            GetBCanalLength = r(0)("BUF_" & BuffCount)
        Else
            RaiseEvent message("        Length not found for canal with retHydroID = " & retHydroID & " and buffer = " & BuffCount)
        End If
    End Function
    ''' <summary>
    ''' Returns the buffer's mean land elevation from the working elevation table. No row, or
    ''' several, gives 0 with a message.
    ''' </summary>
    Public Function GetBufferElevation(ByVal BufferID As String) As Single
        Dim elev() As DataRow
        elev = m_AverageElev.Select("BufferID='" & BufferID & "'")
        If elev.Length = 1 Then
            GetBufferElevation = elev(0)("MEAN")
        Else
            RaiseEvent message("        Elevation not found BufferID = " & BufferID)
        End If
    End Function
    ''' <summary>
    ''' Same lookup against the working canal-elevation table.
    ''' </summary>
    Public Function GetBufferCanalsElevation(ByVal BufferID As String) As Single
        Dim elev() As DataRow
        elev = m_BCanalsElev.Select("BUFFERID='" & BufferID & "'")
        If elev.Length = 1 Then
            GetBufferCanalsElevation = elev(0)("MEAN")
        Else
            RaiseEvent message("         Canals elevation  not found BufferID = " & BufferID)
        End If
    End Function
    ''' <summary>
    ''' Same lookup against the working water-body elevation table.
    ''' </summary>
    Public Function GetBufferWBodiesElevation(ByVal BufferID As String) As Single
        Dim elev() As DataRow
        elev = m_BWBodiesElev.Select("BUFFERID='" & BufferID & "'")
        If elev.Length = 1 Then
            GetBufferWBodiesElevation = elev(0)("MEAN")
        Else
            RaiseEvent message("        Water bodies elevation not found BufferID = " & BufferID)
        End If
    End Function
    ''' <summary>
    ''' Returns the buffer's summed water-body area from the working table. A buffer with no water
    ''' bodies has no row, so it gets 0 and raises a message.
    ''' </summary>
    Public Function GetBufferWBodiesArea(ByVal BufferID As String) As Single
        Dim areaRow() As DataRow
        areaRow = m_BWBodies.Select("BUFFERID='" & BufferID & "'")
        If areaRow.Length = 1 Then
            ' The value was already divided by 1,000,000 when the table was loaded.
            GetBufferWBodiesArea = areaRow(0)("SumOfAreas") 'as of 5-1-2013 we are reporting WBodies as m3/day and we are transforming area units not here
        Else
            RaiseEvent message("        Water bodies not found BufferID = " & BufferID)
        End If
    End Function
    ''' <summary>
    ''' Returns the river cells of one grid cell for all streams, the main river or tributaries.
    ''' These tables are not switched by setActiveBufferTables.
    ''' </summary>
    Public Function GetRiverCells(ByVal gridID As String, ByVal m_Type As StreamType) As DataRow()
        Dim RiverCells() As DataRow
        Select Case m_Type
            Case StreamType.All
                ' gridID is compared unquoted, so it must be numeric text.
                RiverCells = m_BRiverCells.Select("GridID=" & gridID)
            Case StreamType.MainRiver
                RiverCells = m_BRiverCells_Ark.Select("GridID=" & gridID)
            Case StreamType.Tributary
                RiverCells = m_BRiverCells_Trib.Select("GridID=" & gridID)
        End Select
        Return RiverCells
    End Function
    ''' <summary>
    ''' Returns every BGridCells row whose BufferID belongs to this grid cell. BGridCells is not
    ''' switched by setActiveBufferTables.
    ''' </summary>
    Public Function GetBCells(ByVal gridID As String) As DataRow()
        Dim BCells() As DataRow
        ' This is a prefix match on the grid number and the underscore that ends it in BufferID.
        BCells = m_BGridCells.Select("BufferID LIKE '" & gridID & "_*'")

        ' An unmatched gridID gives an empty array, not Nothing.
        Return BCells
    End Function
    ''' <summary>
    ''' Copies BufferID_All or BufferID_ModelClipped into the wells' BufferID column in every row.
    ''' It needs assignBuffersToPumpingWells to have filled that column for the same type first.
    ''' </summary>
    Public Sub UpdatePumpingWellsBufferID(ByVal buffer_Type As TableTypes)
        m_dbPumping = New MyDBUtils(pWellsDBName, False)
        Dim updateQuery As String
        Select Case buffer_Type
            Case TableTypes.All
                ' The [table]![field] form is Access SQL for a column reference.
                updateQuery = "UPDATE " & pWellsTableName & " SET " & pWellsTableName & ".BufferID = [" & pWellsTableName & "]![BufferID_All];"
            Case TableTypes.ModelClipped
                updateQuery = "UPDATE " & pWellsTableName & " SET " & pWellsTableName & ".BufferID = [" & pWellsTableName & "]![BufferID_ModelClipped];"
        End Select
        ' The query runs through a fresh connection to the wells database.
        m_dbPumping.ExecuteQuery(updateQuery, False)
    End Sub
    ''' <summary>
    ''' Sets MOD_AreaID for every well from the leading digits of its BufferID, and to 0 where
    ''' BufferID is null.
    ''' </summary>
    Public Sub GeneratePumpsAreaIDs()
        m_dbPumping = New MyDBUtils(pWellsDBName, False)
        ' Val reads digits until the first non-digit. Example: "12_3" gives Val("12") = 12, and
        ' "7_1" gives Val("7_") = 7.
        Dim updateQuery As String = "UPDATE " & pWellsTableName & " SET " & pWellsTableName & ".MOD_AreaID = IIf([BufferID] Is Not Null,Val(Left([BufferID],2)),0);"
        m_dbPumping.ExecuteQuery(updateQuery, False)
    End Sub

    ''' <summary>
    ''' Working tables, assigned only by setActiveBufferTables. They stay Nothing when construction
    ''' fails or dataPrep is True.
    ''' </summary>
    Private BFieldsTable As DataTable
    Private BAveSeepFromCanals As DataTable
    ''' <summary>
    ''' Working stream-length tables read by GetStreamLength.
    ''' </summary>
    Private StreamsLength_Ark As DataTable
    Private StreamsLength_Trib As DataTable

    ' River cell elevation
    Private m_riverElevation As DataTable

    'For the checking of area
    Private m_buffersTable As DataTable

    'distributed canals lengths
    Private m_ANN_Canals_Distrib As DataTable

    'BUffer elevation
    Private m_AverageElev As DataTable
    ''' <summary>
    ''' Working elevation tables read by the buffer elevation lookups.
    ''' </summary>
    Private m_BCanalsElev As DataTable
    Private m_BWBodiesElev As DataTable

    'BUffer WBodies areas
    Private m_BWBodies As DataTable

    'river cells grid cells
    Private m_BRiverCells As DataTable
    'new 8-27-2014
    Private m_BRiverCells_Ark As DataTable
    ''' <summary>
    ''' Loaded once in the constructor and read by GetRiverCells whatever the active table type is.
    ''' </summary>
    Private m_BRiverCells_Trib As DataTable

    'BufferID/GridID  -  BuffeID
    '*********Buffers becomes in the GridID field
    Private m_BGridCells As DataTable
    ''' <summary>
    ''' The buffer layer name that AssignBufferIDToLayer opens. It starts as All_Buffers_FC and is
    ''' changed by setActiveBufferTables and assignBuffersToPumpingWells.
    ''' </summary>
    Private buffersTableName As String = "All_Buffers_FC"

    ''' <summary>
    ''' The precipitation table name stem for the active buffer type. It stays Nothing until
    ''' setActiveBufferTables runs.
    ''' </summary>
    Private precBStr As String
    Private precPrefix As String
End Class
