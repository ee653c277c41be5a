' Prepares the prerequisites for ANN input processing and shows their state in two checkboxes. The
' first step assigns buffer IDs to six MODSIM node layers by intersecting them with buffer
' polygons. The second passes pumping-well buffer work to an ANNInputsProcessing helper. The
' constructor creates that helper only when the buffers database file exists, and relays its
' messages through the message event. Each completed step ticks its checkbox and raises
' preReqsChanged. CheckPreRequisites sets the same checkboxes again from the BufferID fields
' already in the layers.
Option Strict Off
Option Explicit On 

Imports System.Diagnostics
Imports FeatureClassCopy
Imports ESRI.ArcGIS
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Framework
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.ArcMapUI
Imports ESRI.ArcGIS.Geometry


Imports NetworkUtils
Imports System.Runtime.InteropServices
Imports System.IO
Imports Microsoft.VisualBasic
Imports Microsoft.VisualBasic.ControlChars
Imports System.Data.Odbc
Imports System.Data.OleDb
Imports Melvorix.Modsim.ModsimModel
Imports Melvorix.Modsim.frmDelineation

Public Class ANNProcessingPreReqs
    Inherits System.Windows.Forms.UserControl

    Dim m_scenarios As ArkScenariosManager
    Dim WithEvents m_ANNInputsProcessing As ANNInputsProcessing
    Dim m_app As IApplication
    Event preReqsChanged()
    Public Event message(ByVal msg As String)
    Dim m_datamanagement As DataManagement

    ''' <summary>
    ''' True when the buffers database file is missing; otherwise it copies the helper's own
    ''' initializeFAILED flag.
    ''' </summary>
    Public initializeFAILED As Boolean
    ''' <summary>
    ''' Path of the database that holds All_Buffers_FC, which AssignAndSyncRegionID reads for every
    ''' layer.
    ''' </summary>
    Dim BuffersDatabase As String
    ''' <summary>
    ''' The m_app and m_datamanagement parameters shadow the fields of the same names, so the
    ''' constructor body reads the parameters, and the fields are only assigned at the end.
    ''' </summary>
    Public Sub New(ByVal m_scenarios As ArkScenariosManager, ByVal m_datamanagement As DataManagement, ByVal m_app As IApplication, Optional ByVal tempBuffDB As String = "")
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()


        Me.m_scenarios = m_scenarios

        ' An empty tempBuffDB falls back to the data management's buffers database.
        If Not tempBuffDB = "" Then
            BuffersDatabase = tempBuffDB
        Else
            BuffersDatabase = m_datamanagement.BuffersDatabase
        End If
        ' When the file is absent, m_ANNInputsProcessing stays Nothing.
        ' CheckANNInputsProceInitialize then reports failure, and the pumping step does nothing.
        If System.IO.File.Exists(BuffersDatabase) Then
            Try
                RemoveHandler m_ANNInputsProcessing.message, AddressOf OnMessage
            Catch ex As Exception
            End Try
            m_ANNInputsProcessing = New ANNInputsProcessing(m_datamanagement, False, "")
            AddHandler m_ANNInputsProcessing.message, AddressOf OnMessage
            Me.initializeFAILED = m_ANNInputsProcessing.initializeFAILED
        Else
            Me.initializeFAILED = True
        End If
        Me.m_app = m_app
        Me.m_datamanagement = m_datamanagement

    End Sub

    ''' <summary>
    ''' Runs the helper's own initialization check, or reports the failure through the message event
    ''' when no helper was created.
    ''' </summary>
    Public Sub CheckANNInputsProceInitialize()
        If Not m_ANNInputsProcessing Is Nothing Then
            m_ANNInputsProcessing.InitializeCheck()
        Else
            RaiseEvent message("    FAILED TO INITIALIZE ANN INPUTS PROCESSING TOOL")
        End If
    End Sub


    Private Sub OnMessage(ByVal m_Msg As String)
        RaiseEvent message(m_Msg)
    End Sub


    ''' <summary>
    ''' Entry point for callers outside the UI; the click handler ignores sender and e.
    ''' </summary>
    Public Sub AssignBufferIDsToDataModel()
        ButtonGridID_Click(Nothing, Nothing)
    End Sub

    Private Sub ButtonGridID_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonAssignGridID.Click
        Dim mywEdit As IWorkspaceEdit = Nothing
        Try


            Dim m_GISMODSIMSyncTable As System.Data.DataTable

            Dim myMODSIMGISNodesSyncLayer As ILayer
            Dim myMODSIMGISNodesFL As IFeatureLayer
            Dim myMODSIMDB As New MyDBUtils(m_scenarios.dBName, False)
            Dim sql As String

            ' Every BufferID is cleared first, so a node that no longer lies in any buffer ends up
            ' NULL when the table is rewritten.
            sql = "UPDATE MODSIM_SYNC_Network_NODE" & " SET MODSIM_SYNC_Network_NODE.BufferID = NULL;"
            myMODSIMDB.ExecuteQuery(sql, False)


            ' This in-memory copy receives BufferID updates matched by ClassID and OID during the
            ' layer loop, and is written back over the table at the end.
            m_GISMODSIMSyncTable = myMODSIMDB.GetTableFromDB("SELECT * FROM " & "MODSIM_SYNC_Network_NODE ", "MODSIM_SYNC_Network_NODE", False)

            ' The Store calls on the layers happen inside this edit session. They are committed
            ' together by StopEditing(True), or discarded in the Catch.
            mywEdit = CType(dbutilities.OpenAccessDatabase(m_scenarios.dBName), IWorkspaceEdit)
            mywEdit.StartEditing(False)


            'Demands
            myMODSIMGISNodesSyncLayer = GISUtilities.GetLayer(m_app, "Modsim_Demands", False)
            myMODSIMGISNodesFL = CType(myMODSIMGISNodesSyncLayer, IFeatureLayer)
            AssignAndSyncRegionID(myMODSIMGISNodesFL, m_GISMODSIMSyncTable)
            'Reservoir NODES
            myMODSIMGISNodesSyncLayer = GISUtilities.GetLayer(m_app, "Modsim_ReservoirNodes", False)
            myMODSIMGISNodesFL = CType(myMODSIMGISNodesSyncLayer, IFeatureLayer)
            AssignAndSyncRegionID(myMODSIMGISNodesFL, m_GISMODSIMSyncTable)
            'Gauges
            myMODSIMGISNodesSyncLayer = GISUtilities.GetLayer(m_app, "Modsim_Gauges", False)
            myMODSIMGISNodesFL = CType(myMODSIMGISNodesSyncLayer, IFeatureLayer)
            AssignAndSyncRegionID(myMODSIMGISNodesFL, m_GISMODSIMSyncTable)
            'Sinks
            myMODSIMGISNodesSyncLayer = GISUtilities.GetLayer(m_app, "Modsim_Sinks", False)
            myMODSIMGISNodesFL = CType(myMODSIMGISNodesSyncLayer, IFeatureLayer)
            AssignAndSyncRegionID(myMODSIMGISNodesFL, m_GISMODSIMSyncTable)
            'NonStorage
            myMODSIMGISNodesSyncLayer = GISUtilities.GetLayer(m_app, "Modsim_NonStorage", False)
            myMODSIMGISNodesFL = CType(myMODSIMGISNodesSyncLayer, IFeatureLayer)
            AssignAndSyncRegionID(myMODSIMGISNodesFL, m_GISMODSIMSyncTable)
            'JUNCTIONS
            myMODSIMGISNodesSyncLayer = GISUtilities.GetLayer(m_app, "MODSIM_Network_Net_Junctions", False)
            myMODSIMGISNodesFL = CType(myMODSIMGISNodesSyncLayer, IFeatureLayer)
            AssignAndSyncRegionID(myMODSIMGISNodesFL, m_GISMODSIMSyncTable)

            mywEdit.StopEditing(True)


            ' The sync table is replaced wholesale. It is dropped, recreated from the DataTable
            ' schema and refilled with every row, including the BufferIDs set during the loop.
            myMODSIMDB.DeleteExistingTables("MODSIM_SYNC_Network_NODE")
            myMODSIMDB.CreateTableInDB(m_GISMODSIMSyncTable)
            myMODSIMDB.InsertValuesInDBTable(m_GISMODSIMSyncTable)

            CheckBoxPreR_NodesIDAssigned.Checked = True
            RaiseEvent preReqsChanged()

        Catch ex As Exception
            ' On error the edit session is discarded, the checkbox is not set and preReqsChanged is
            ' not raised.
            If Not mywEdit Is Nothing AndAlso mywEdit.IsBeingEdited Then mywEdit.StopEditing(False)
            MessageBox.Show(ex.Message & vbCrLf & ex.StackTrace)

        End Try


    End Sub

    ''' <summary>
    ''' Entry point for callers outside the UI to run the pumping-well step.
    ''' </summary>
    Public Sub AssignPumpingBufferIDs()
        ButtonAssignPumping_Click(Nothing, Nothing)
    End Sub
    Private Sub ButtonAssignPumping_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonAssignPumping.Click

        ' With no helper, nothing runs and preReqsChanged is not raised. If initialization failed,
        ' the event is still raised but the checkbox stays unticked.
        If Not m_ANNInputsProcessing Is Nothing Then
            ' Buffers are assigned to both well tables, and BufferID takes the All one (the set
            ' that initialization makes active), before the area IDs are generated. The
            ' checkbox is set only when initialization succeeded.
            If Me.m_ANNInputsProcessing.initializeFAILED = False Then
                m_ANNInputsProcessing.assignBuffersToPumpingWells(ANNInputsProcessing.TableTypes.All, ProgressBarPreR)
                m_ANNInputsProcessing.assignBuffersToPumpingWells(ANNInputsProcessing.TableTypes.ModelClipped, ProgressBarPreR)
                m_ANNInputsProcessing.UpdatePumpingWellsBufferID(ANNInputsProcessing.TableTypes.All)

                m_ANNInputsProcessing.GeneratePumpsAreaIDs()
                CheckBoxPreR_Pumping.Checked = True
            End If
            RaiseEvent preReqsChanged()
        End If
    End Sub


    ''' <summary>
    ''' Writes the BufferID of every intersecting buffer onto each node feature of the layer, and
    ''' onto its sync-table rows. A node inside several buffers keeps the ID of the last buffer the
    ''' cursor returns. For example, a node in B1 and B2 visited in that order ends with B2.
    ''' </summary>
    Private Sub AssignAndSyncRegionID(ByVal pfl As IFeatureLayer, ByRef m_GISMODSIMSyncTable As System.Data.DataTable)
        Dim m_pFClass As IFeatureClass
        m_pFClass = pfl.FeatureClass
        Dim BufferIDFieldIndex As Object
        BufferIDFieldIndex = m_pFClass.FindField("BufferID")
        ' A missing BufferID field is added as a 15-character string. An existing one is nulled
        ' through SQL, with the class alias name used as the table name, so stale IDs don't remain
        ' on nodes outside every buffer.
        If BufferIDFieldIndex = -1 Then

            dbutilities.AddField(m_pFClass, "BufferID", True, esriFieldType.esriFieldTypeString, 15, 0, 0, False)
            BufferIDFieldIndex = m_pFClass.FindField("BufferID")
        Else
            Dim sql As String
            Dim mydb As New MyDBUtils(m_scenarios.dBName, False)
            sql = "UPDATE " & m_pFClass.AliasName & " SET " & m_pFClass.AliasName & ".BufferID = NULL;"
            mydb.ExecuteQuery(sql)

            
        End If

        Dim IDfwspace As IFeatureWorkspace = dbutilities.OpenAccessDatabase(BuffersDatabase)
        Dim mybFclass As IFeatureClass
        mybFclass = IDfwspace.OpenFeatureClass("All_Buffers_FC")
        Dim IDFieldIndex As Object
        IDFieldIndex = mybFclass.FindField("BufferID")

        ' This exception reaches ButtonGridID_Click, which abandons the edit session, so no layer
        ' keeps partial IDs.
        If IDFieldIndex = -1 Then
            Throw New Exception("BufferID field not found in " & mybFclass.AliasName)
        End If

        Dim m_pCursor As IFeatureCursor = mybFclass.Search(Nothing, False)
        Dim m_pFeat As IFeature = m_pCursor.NextFeature

        Do While Not m_pFeat Is Nothing
            Dim myGB As IGeometryCollection
            ' Each buffer shape is wrapped on its own in a geometry bag, which then serves as the
            ' spatial filter geometry.
            myGB = New GeometryBag

            Dim regionGeo As IGeometry = m_pFeat.Shape
            myGB.AddGeometry(regionGeo, System.Reflection.Missing.Value, System.Reflection.Missing.Value)

            If myGB.GeometryCount > 0 Then
                Dim myspatialfilter As ISpatialFilter = New SpatialFilter
                myspatialfilter.Geometry = myGB
                myspatialfilter.GeometryField = m_pFClass.ShapeFieldName
                myspatialfilter.SpatialRel = esriSpatialRelEnum.esriSpatialRelIntersects
                ' A non-recycling cursor returns a distinct feature object each time, which suits
                ' setting a value and calling Store on every feature.
                Dim myfilteredCursor As IFeatureCursor = m_pFClass.Search(myspatialfilter, False)
                Dim myNodeFeat As IFeature
                myNodeFeat = myfilteredCursor.NextFeature

                Do While Not myNodeFeat Is Nothing
                    myNodeFeat.Value(BufferIDFieldIndex) = m_pFeat.Value(IDFieldIndex)
                    myNodeFeat.Store()
                    Dim m_myRowstoUpdate() As DataRow
                    ' The match needs both the feature class ID and the OID, because OIDs repeat
                    ' across the six layers that share this table.
                    m_myRowstoUpdate = m_GISMODSIMSyncTable.Select("ClassID = " & m_pFClass.FeatureClassID & " AND OID = " & myNodeFeat.OID)
                    Dim myRowtoUpdate As DataRow
                    For Each myRowtoUpdate In m_myRowstoUpdate
                        myRowtoUpdate("BufferID") = m_pFeat.Value(IDFieldIndex)
                    Next
                    myNodeFeat = myfilteredCursor.NextFeature

                Loop
                ' Cursors are released as soon as each is done, so COM cursors are not left open
                ' across the outer loop.
                If System.Runtime.InteropServices.Marshal.IsComObject(myfilteredCursor) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(myfilteredCursor)
            End If
            m_pFeat = m_pCursor.NextFeature
        Loop
        ' The outer cursor over All_Buffers_FC is released once every buffer has been processed.
        If System.Runtime.InteropServices.Marshal.IsComObject(m_pCursor) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(m_pCursor)
    End Sub


    ''' <summary>
    ''' Ticks the nodes checkbox only when IsPopulatedField is true for all six node layers. The
    ''' pumping checkbox depends only on the layer named in ComboBoxPumpWells. Neither box is ever
    ''' cleared here, and preReqsChanged is always raised.
    ''' </summary>
    Public Sub CheckPreRequisites()
        If GISUtilities.IsPopulatedField(m_app, "Modsim_Demands", "BufferID") Then
            If GISUtilities.IsPopulatedField(m_app, "Modsim_ReservoirNodes", "BufferID") Then
                If GISUtilities.IsPopulatedField(m_app, "Modsim_Gauges", "BufferID") Then
                    If GISUtilities.IsPopulatedField(m_app, "Modsim_Sinks", "BufferID") Then
                        If GISUtilities.IsPopulatedField(m_app, "Modsim_NonStorage", "BufferID") Then
                            If GISUtilities.IsPopulatedField(m_app, "MODSIM_Network_Net_Junctions", "BufferID") Then  'the bufferid was changed from GeoNetworkID in the Junctions table, we assumed the value was the same for all calls from different arcobject to avoid extra code
                                Me.CheckBoxPreR_NodesIDAssigned.Checked = True
                            End If
                        End If
                    End If
                End If

            End If
        End If

        ' The pumping-wells layer name is whatever text the data-management combo box currently
        ' shows.
        If GISUtilities.IsPopulatedField(m_app, m_datamanagement.ComboBoxPumpWells.Text, "BufferID") Then
            Me.CheckBoxPreR_Pumping.Checked = True
        End If
       

        RaiseEvent preReqsChanged()

    End Sub

End Class
