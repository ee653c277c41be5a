Option Strict Off
Option Explicit On

Imports System.XML
Imports System.IO
Imports System.Data
Imports System.Data.OleDb
Imports System.Math
Imports ESRI.ArcGIS
Imports ESRI.ArcGIS.Catalog
Imports ESRI.ArcGIS.CatalogUI
Imports ESRI.ArcGIS.Carto
Imports ESRI.ArcGIS.DataSourcesFile
Imports ESRI.ArcGIS.DataSourcesGDB
Imports ESRI.ArcGIS.DataSourcesRaster
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geodatabase
Imports ESRI.ArcGIS.Geometry

''' <summary>
''' An instance carries the shared error slot used by the Resolve and CanCreate methods; AddField,
''' OpenAccessDatabase, DeleteTableInDB, DataSetExist and DeleteDataSet are Shared, and they report
''' through message boxes or exceptions rather than through that slot.
''' </summary>
Public Class dbutilities
    '''
    '''The dbutilities class
    '''

    Private m_sErrorMsg As String
    ''' <summary>
    ''' Together with m_sErrorMsg above, this forms the single error slot written by SetError. Code
    ''' 1 is a failure to report, code 2 means the user declined an overwrite, and
    ''' ResolveOutputFeatureClassName shows the message only for code 1.
    ''' </summary>
    Private m_lErrorCode As Long

    Public Sub New()
    End Sub

    ''' <summary>
    ''' Reaches the geodataset behind a feature, TIN or raster layer and returns that source
    ''' dataset's own spatial reference. Only these three layer kinds are handled by the branches
    ''' below.
    ''' </summary>
    Public Function GetLayerSourceSpatialRef(ByVal pLayer As ESRI.ArcGIS.Carto.ILayer) _
        As ESRI.ArcGIS.Geometry.ISpatialReference
        Dim pGDset As ESRI.ArcGIS.Geodatabase.IGeoDataset
        If TypeOf pLayer Is IFeatureLayer Then
            Dim pFLayer As IFeatureLayer
            pFLayer = pLayer
            pGDset = pFLayer.FeatureClass
        ElseIf TypeOf pLayer Is ITinLayer Then
            Dim pTinLayer As ITinLayer
            pTinLayer = pLayer
            pGDset = pTinLayer.Dataset
        ElseIf TypeOf pLayer Is IRasterLayer Then
            Dim pRasBandColl As IRasterBandCollection
            Dim pRasBand As IRasterBand
            Dim pRasLayer As IRasterLayer
            pRasLayer = pLayer
            ' The raster is treated as a band collection through an implicit interface cast, which
            ' Option Strict Off allows; the dataset is then read from band 0, the first band.
            pRasBandColl = pRasLayer.Raster
            pRasBand = pRasBandColl.Item(0)
            pGDset = pRasBand.RasterDataset
        End If
        Return pGDset.SpatialReference
    End Function

    ''' <summary>
    ''' True when ".mdb" appears anywhere in the text, so both the database file and paths inside it
    ''' qualify, e.g. "C:\gis\a.mdb" and "C:\gis\a.mdb\ds1\roads". The handler only guards the
    ''' string test and returns False on error.
    ''' </summary>
    Public Function LocationSupportsAccess(ByVal sContainer As String) As Boolean
        On Error GoTo ErrHandler
        LocationSupportsAccess = InStr(sContainer, ".mdb") > 0
        Exit Function
ErrHandler:
        LocationSupportsAccess = False
    End Function

    ''' <summary>
    ''' Rasters, TINs and shapefiles share one rule: the location is neither a coverage, nor inside
    ''' an .mdb, nor under a "Database" catalog path. VB's And evaluates every operand, so
    ''' IsCoverage, which tries to open a workspace, runs even when a text test has already decided
    ''' the answer.
    ''' </summary>
    Public Function LocationSupportsRasters(ByVal sContainer As String) As Boolean
        On Error GoTo ErrHandler
        LocationSupportsRasters = Not IsCoverage(sContainer) And Not LocationSupportsAccess(sContainer) And Not LocationSupportsSDE(sContainer)
        Exit Function
ErrHandler:
        LocationSupportsRasters = False
    End Function

    ''' <summary>
    ''' Uses the same rule as LocationSupportsRasters, so a folder accepted for rasters is also
    ''' accepted for TINs.
    ''' </summary>
    Public Function LocationSupportsTins(ByVal sContainer As String) As Boolean
        On Error GoTo ErrHandler
        LocationSupportsTins = Not IsCoverage(sContainer) And Not LocationSupportsAccess(sContainer) And Not LocationSupportsSDE(sContainer)
        Exit Function
ErrHandler:
        LocationSupportsTins = False
    End Function

    ''' <summary>
    ''' True only when the text starts with "Database", as paths under the catalog's Database
    ''' Connections node do; InStr returns 1 for a match at the first character. For example
    ''' "Database Connections\gis.sde" gives True, while "C:\Database" gives 2 and so False.
    ''' </summary>
    Public Function LocationSupportsSDE(ByVal sContainer As String) As Boolean
        On Error GoTo ErrHandler
        LocationSupportsSDE = (InStr(sContainer, "Database") = 1)
        Exit Function
ErrHandler:
        LocationSupportsSDE = False
    End Function

    ''' <summary>
    ''' Uses the same rule as LocationSupportsRasters; GetWorkspaceCategory relies on it to label
    ''' plain folders "FOLDER".
    ''' </summary>
    Public Function LocationSupportsShapefiles(ByVal sContainer As String) As Boolean
        On Error GoTo ErrHandler
        LocationSupportsShapefiles = Not IsCoverage(sContainer) And Not LocationSupportsAccess(sContainer) And Not LocationSupportsSDE(sContainer)
        Exit Function
ErrHandler:
        LocationSupportsShapefiles = False
    End Function

    ''' <summary>
    ''' Splits the path into its parent folder and leaf name, opens the parent as an ArcInfo
    ''' workspace and asks it for a feature dataset named by the leaf; the path counts as a coverage
    ''' only if that dataset opens.
    ''' </summary>
    Public Function IsCoverage(ByVal sContainer As Object) As Boolean
        On Error GoTo ErrHandler
        Dim fso As New Scripting.FileSystemObject
        Dim sParString As String
        Dim sRootName As String

        Dim pWKSF As IWorkspaceFactory
        Dim pFWKS As IFeatureWorkspace
        Dim pFeatD As IFeatureDataset

        sParString = fso.GetParentFolderName(sContainer)
        sRootName = fso.GetFileName(sContainer)

        pWKSF = New ArcInfoWorkspaceFactory
        pFWKS = pWKSF.OpenFromFile(sParString, 0)

        pFeatD = pFWKS.OpenFeatureDataset(sRootName)

        IsCoverage = Not pFeatD Is Nothing
        Exit Function
ErrHandler:
        ' Resume Next carries on after any failing line. If the parent cannot be opened, pFWKS
        ' stays Nothing, the dataset call fails as well, pFeatD stays Nothing and the result is
        ' False.
        Resume Next
    End Function

    ''' <summary>
    ''' Tries each source in turn until one gives a workspace: the path as a shapefile folder, the
    ''' path as an Access database, the parent as an Access database, the path as a catalog database
    ''' object, then the parent as a catalog object. Because the handler resumes at the next line, a
    ''' failing probe leaves pFeatWksp2 as Nothing and control falls into the next If, so the first
    ''' success is returned and Nothing comes back when every probe fails.
    ''' </summary>
    Public Function OpenFeatureWorkspace(ByVal sConnect As String) As ESRI.ArcGIS.Geodatabase.IFeatureWorkspace
        On Error GoTo ErrHandler
        Dim pWKSF As IWorkspaceFactory
        Dim fso As Scripting.FileSystemObject
        Dim pFeatWksp As IFeatureWorkspace
        Dim pFeatWksp2 As IFeatureWorkspace
        Dim pWorkspaceGDB As IGxDatabase
        Dim pGxCatalog As IGxCatalog
        Dim CatalogError As Long

        'look for shapefile ws
        pWKSF = New ShapefileWorkspaceFactory

        pFeatWksp2 = pWKSF.OpenFromFile(sConnect, 0)

        If pFeatWksp2 Is Nothing Then
            'look for access ws
            pWKSF = New AccessWorkspaceFactoryClass
            pFeatWksp2 = pWKSF.OpenFromFile(sConnect, 0)

            If pFeatWksp2 Is Nothing Then
                fso = New Scripting.FileSystemObject

                'look for access ws in the parent folder
                pFeatWksp2 = pWKSF.OpenFromFile(fso.GetParentFolderName(sConnect), 0)

                If pFeatWksp2 Is Nothing Then

                    'look for sde connection
                    'or a location (a dir) on which we can look for a sde connection
                    'sde doesn't support workspace factory, it can however be queried with
                    'GX objects
                    pGxCatalog = New GxCatalog
                    ' If the catalog object is missing or is not a database, either this
                    ' assignment or the .Workspace read below fails. The error resumes past it,
                    ' and the next test sees Nothing.
                    pWorkspaceGDB = pGxCatalog.GetObjectFromFullName(sConnect, CatalogError)
                    pFeatWksp2 = pWorkspaceGDB.Workspace

                    If pFeatWksp2 Is Nothing Then
                        'the connection should be a db connection
                        pWorkspaceGDB = pGxCatalog.GetObjectFromFullName(fso.GetParentFolderName(sConnect), CatalogError)
                        pFeatWksp2 = pWorkspaceGDB.Workspace

                    End If
                End If
            End If
        End If

        OpenFeatureWorkspace = pFeatWksp2

        Exit Function
ErrHandler:
        Resume Next
    End Function

    ''' <summary>
    ''' Classifies the parent of sName. For "C:\gis\a.mdb\ds1\roads" the parent "C:\gis\a.mdb\ds1"
    ''' fails the shapefile test because it contains ".mdb". It passes the Access test, is split
    ''' into "C:\gis\a.mdb" and "ds1", and the result is "PERSONAL GEODATABASE FEATURE DATASET" if
    ''' ds1 opens as a feature dataset, otherwise "PERSONAL GEODATABASE".
    ''' </summary>
    Public Function GetWorkspaceCategory(ByVal sName As String) As String
        'given a folder type get the category

        Dim sConnection As String
        Dim fso As Scripting.FileSystemObject
        fso = New Scripting.FileSystemObject


        Dim sPar As String
        Dim sRoot As String

        sPar = fso.GetParentFolderName(sName)

        ' The shapefile test is the complement of the Access, SDE and coverage tests, so it is
        ' checked first. A parent that is itself a coverage fails all three tests and yields "".
        If LocationSupportsShapefiles(sPar) Then
            GetWorkspaceCategory = "FOLDER"
        ElseIf LocationSupportsAccess(sPar) Then
            ' Splitting the parent again tests whether it is a feature dataset inside its database
            ' rather than the database itself.
            sConnection = fso.GetParentFolderName(sPar)
            sRoot = fso.GetFileName(sPar)
            If IsAccessDataset(sConnection, sRoot) Then
                GetWorkspaceCategory = "PERSONAL GEODATABASE FEATURE DATASET"
            Else
                GetWorkspaceCategory = "PERSONAL GEODATABASE"
            End If
        ElseIf LocationSupportsSDE(sPar) Then
            sConnection = fso.GetParentFolderName(sPar)
            sRoot = fso.GetFileName(sPar)
            ' IsSDEDataset opens the connection through the catalog, so the container must be a
            ' full catalog path, e.g. "Database Connections\gis.sde".
            If IsSDEDataset(sConnection, sRoot) Then
                GetWorkspaceCategory = "SDE FEATURE DATASET"
            Else
                GetWorkspaceCategory = "SDE CONNECTION"
            End If
        Else
            GetWorkspaceCategory = ""
        End If
    End Function

    ''' <summary>
    ''' Starts from the last catalog browse location and walks up parent folders until the test for
    ''' sType passes. When no parent is left, it falls back to the temp location from
    ''' GetWriteableLocation. For example, with "TIN" and "C:\gis\a.mdb\ds1", both
    ''' "C:\gis\a.mdb\ds1" and "C:\gis\a.mdb" fail because of ".mdb", and "C:\gis" is returned.
    ''' </summary>
    Public Function GetDefaultOutWorkspaceName(Optional ByVal sType As String = "") As String
        'looks for the last location in Arccatalog, if data type doesn't match uses temp dir
        Dim sLastLoc As String
        Dim fso As Object
        Dim bFound As Boolean

        sLastLoc = GetLastBrowseLocation()

        fso = CreateObject("Scripting.FileSystemObject")
        ' Upper-casing lets the mixed-case types passed by the Resolve methods ("Raster", "Tin",
        ' "Shapefile") hit these cases.
        Select Case UCase(sType)
            Case "TIN"
                bFound = False
                Do While Not bFound
                    If LocationSupportsTins(sLastLoc) Then
                        bFound = True
                    Else
                        sLastLoc = fso.GetParentFolderName(sLastLoc)
                        ' GetParentFolderName returns "" once no parent is left, which ends the
                        ' climb and guarantees the loop stops.
                        If sLastLoc = "" Then
                            sLastLoc = GetWriteableLocation()
                            bFound = True
                        End If
                    End If
                Loop
            ' GRID and RASTER use the same raster test, so both resolve to the same folder.
            Case "GRID"
                bFound = False
                Do While Not bFound
                    If LocationSupportsRasters(sLastLoc) Then
                        bFound = True
                    Else
                        sLastLoc = fso.GetParentFolderName(sLastLoc)
                        If sLastLoc = "" Then
                            sLastLoc = GetWriteableLocation()
                            bFound = True
                        End If
                    End If
                Loop
            Case "RASTER"
                bFound = False
                Do While Not bFound
                    If LocationSupportsRasters(sLastLoc) Then
                        bFound = True
                    Else
                        sLastLoc = fso.GetParentFolderName(sLastLoc)
                        If sLastLoc = "" Then
                            sLastLoc = GetWriteableLocation()
                            bFound = True
                        End If
                    End If
                Loop
            ' FILE is passed by ResolveOutputFileName and shares the shapefile rule.
            Case "SHAPEFILE", "FILE"
                bFound = False
                Do While Not bFound
                    If LocationSupportsShapefiles(sLastLoc) Then
                        bFound = True
                    Else
                        sLastLoc = fso.GetParentFolderName(sLastLoc)
                        If sLastLoc = "" Then
                            sLastLoc = GetWriteableLocation()
                            bFound = True
                        End If
                    End If
                Loop
            ' Any other type, including the default "", only moves away from coverages. A personal
            ' geodatabase or SDE path is therefore kept as it is.
            Case Else
                bFound = False
                Do While Not bFound
                    If Not IsCoverage(sLastLoc) Then
                        bFound = True
                    Else
                        sLastLoc = fso.GetParentFolderName(sLastLoc)
                        If sLastLoc = "" Then
                            sLastLoc = GetWriteableLocation()
                            bFound = True
                        End If
                    End If
                Loop
        End Select


        GetDefaultOutWorkspaceName = sLastLoc
    End Function


    ''' <summary>
    ''' Reads ArcCatalog's last browse location from the current user's registry through
    ''' WScript.Shell. Any failure, such as a missing value or a missing scripting host, returns
    ''' "Catalog" instead.
    ''' </summary>
    Public Function GetLastBrowseLocation() As String
        On Error GoTo ErrHandler
        Dim sLastLoc As String
        Dim shell As Object
        shell = CreateObject("WScript.Shell")
        sLastLoc = shell.RegRead("HKEY_CURRENT_USER\Software\ESRI\ArcCatalog\Settings\LastBrowseLocation")
        GetLastBrowseLocation = sLastLoc
        Exit Function
ErrHandler:
        GetLastBrowseLocation = "Catalog"
    End Function


    ''' <summary>
    ''' Tries to delete sDir\sName first as a shapefile, then as a raster dataset, then as a TIN,
    ''' each through its dataset so all of its component files go, and finally as a plain file. The
    ''' first kind that opens is deleted and True is returned. The open helpers return Nothing
    ''' rather than raising, which keeps this chain going.
    ''' </summary>
    Public Function DeleteFile(ByVal sDir As String, ByVal sName As String) As Boolean
        On Error GoTo ErrHandler
        Dim fc As IFeatureClass
        Dim dts As IDataset
        Dim pRD As IRasterDataset
        Dim ptin As ITin
        Dim fso As Scripting.FileSystemObject

        fc = OpenShapeFile(sDir, sName)
        If Not fc Is Nothing Then
            dts = fc
            dts.Delete()
            DeleteFile = True
            Exit Function
        End If

        pRD = OpenRasterDataset2(sDir, sName)
        If Not pRD Is Nothing Then
            dts = pRD
            dts.Delete()
            DeleteFile = True
            Exit Function
        End If

        ptin = OpenTin(sDir, sName)
        If Not ptin Is Nothing Then
            dts = ptin
            dts.Delete()
            DeleteFile = True
            Exit Function
        End If

        'delete file directly
        fso = New Scripting.FileSystemObject
        ' FileExists matches files only, so a folder with this name that none of the dataset
        ' openers recognised is left in place and False is returned.
        If fso.FileExists(sDir & "\" & sName) Then
            fso.DeleteFile(sDir & "\" & sName, False)
            DeleteFile = True
            Exit Function
        End If

        DeleteFile = False
        Exit Function
ErrHandler:
        ' A failed delete is stored as code 1 with the library's error text, which callers such as
        ' ResolveOutputFeatureClassName can show.
        SetError(1, Err.Description)
        DeleteFile = False
    End Function

    ''' <summary>
    ''' Splits sInString into directory and name through the ByRef outputs, then decides whether an
    ''' output may be written there. If something with that name exists, the user is asked to
    ''' overwrite when bQueryOverwrite is set, and Yes deletes it through DeleteFile. Code 2 records
    ''' a refusal and code 1 an existing output when no prompt is allowed. When nothing exists, the
    ''' directory itself must exist.
    ''' </summary>
    Public Function CanCreateFile(ByVal sInString As String, ByVal sType As String, ByRef sOutDir As String, ByRef sOutName As String, ByVal bQueryOverwrite As Boolean) As Boolean
        Dim fso

        fso = CreateObject("Scripting.FileSystemObject")
        sOutDir = fso.GetParentFolderName(sInString)
        sOutName = fso.GetFileName(sInString)
        ' A bare name such as "roads.shp" has no directory, so the default output workspace for
        ' sType supplies one, and sOutDir is returned with that value.
        If sOutDir = "" Then sOutDir = GetDefaultOutWorkspaceName(sType)
        ' Folders are checked as well as files because some outputs are stored on disk as
        ' directories.
        If fso.FolderExists(sOutDir & "\" & sOutName) Or fso.FileExists(sOutDir & "\" & sOutName) Then
            If bQueryOverwrite Then
                If MsgBox("Specified output exists. Overwrite?", vbYesNo, "Object Exists") = vbYes Then
                    ' The result is DeleteFile's, so an existing item that none of its openers
                    ' recognises gives False with the error slot left as DeleteFile set it.
                    CanCreateFile = DeleteFile(sOutDir, sOutName)
                    Exit Function
                Else
                    SetError(2, "Specified output already exists.")
                    CanCreateFile = False
                    Exit Function
                End If
            Else
                SetError(1, "Specified output already exists.")
                CanCreateFile = False
                Exit Function
            End If
        Else
            ' The directory is never created here; it must already exist, otherwise code 1 is set.
            If fso.FolderExists(sOutDir) Then
                CanCreateFile = True
                Exit Function
            Else
                SetError(1, "Specified output directory not found.")
                CanCreateFile = False
                Exit Function
            End If
        End If
    End Function

    Public Function ResolveOutputFileName(ByVal sInString As String, ByRef sOutDir As String, ByRef sOutName As String) As Boolean
        ' Plain files use the "FILE" type, so a bare name defaults to a shapefile-capable folder,
        ' and overwrite prompting is always on.
        ResolveOutputFileName = CanCreateFile(sInString, "FILE", sOutDir, sOutName, True)
    End Function

    ''' <summary>
    ''' Validates a grid output name before the common existence check. A name containing the
    ''' temporary marker skips every check and sets bWriteTemp, and in that case sOutDir and
    ''' sOutName are left untouched.
    ''' </summary>
    Public Function ResolveOutputRasterName(ByVal sInString As String, ByRef sOutDir As String, ByRef sOutName As String, ByRef bWriteTemp As Boolean) As Boolean
        Dim fso
        Dim sTampName As String

        If IsTempRasterName(sInString) Then
            'again we have an output write to temp
            bWriteTemp = True
            ResolveOutputRasterName = True
            Exit Function
        Else
            bWriteTemp = False
        End If

        fso = CreateObject("Scripting.FileSystemObject")
        sTampName = fso.GetFileName(sInString)
        ' The limit counts only the leaf name: "C:\data\elevation_out" has a 13-character name and
        ' passes, while "elevation_out1" has 14 and is rejected with code 1.
        If Len(sTampName) > 13 Then
            SetError(1, "The output grid name (excluding path) can't exceed 13 characters")
            ResolveOutputRasterName = False
            Exit Function
        ElseIf InStr(sInString, " ") > 0 Then
            SetError(1, "The output grid name (including path) can't contain space characters")
            ResolveOutputRasterName = False
            Exit Function
        End If

        ResolveOutputRasterName = CanCreateFile(sInString, "Raster", sOutDir, sOutName, True)
    End Function

    Public Function IsTempRasterName(ByVal sName As String) As Boolean
        ' The marker is matched anywhere in the name and in any letter case, e.g. "<temporary>" or
        ' "out<Temporary1".
        IsTempRasterName = (InStr(UCase(sName), "<TEMPORARY") > 0)
    End Function

    ''' <summary>
    ''' Adds ".shp" when the path has no extension, so "C:\out\roads" is checked as
    ''' "C:\out\roads.shp" and sOutName returns "roads.shp". A path that already has any extension
    ''' is kept as given.
    ''' </summary>
    Public Function ResolveOutputShapefileName(ByVal sInString As String, ByRef sOutDir As String, ByRef sOutName As String) As Boolean
        Dim fso
        Dim sExt As String

        fso = CreateObject("Scripting.FileSystemObject")

        sExt = fso.GetExtensionName(sInString)
        If sExt = "" Then
            sInString = sInString & ".shp"
        End If

        ResolveOutputShapefileName = CanCreateFile(sInString, "Shapefile", sOutDir, sOutName, True)
    End Function

    Public Function ResolveOutputTinName(ByVal sInString As String, ByRef sOutDir As String, ByRef sOutName As String) As Boolean
        ' TINs use the "Tin" type, so a bare name climbs to a folder that accepts TINs.
        ResolveOutputTinName = CanCreateFile(sInString, "Tin", sOutDir, sOutName, True)
    End Function

    ''' <summary>
    ''' Sorts the output path into a category and fills the ByRef names that CreateOutFClass expects
    ''' for it. Each category then checks for an existing class with overwrite prompting on, and on
    ''' failure code 1 is shown in a message box.
    ''' </summary>
    Public Function ResolveOutputFeatureClassName(ByVal sInString As String, ByRef sOutCat As String, ByRef sOutWSName As String, ByRef sOutDSName As String, ByRef sOutFCName As String, ByVal bQueryOverwrite As Boolean) As Boolean
        Dim fso As Scripting.FileSystemObject
        Dim fwspc As IFeatureWorkspace

        Dim bCanCreate As Boolean
        Dim bCreate As Boolean

        bCreate = False
        ' The category comes from the path's parent, so sInString must already end with the new
        ' class name.
        sOutCat = GetWorkspaceCategory(sInString)

        Dim sPar As String

        Select Case sOutCat

            Case "FOLDER"
                ' For folders, sOutWSName receives the directory and sOutFCName the shapefile name
                ' with ".shp" added; sOutDSName is not set on this path.
                bCanCreate = ResolveOutputShapefileName(sInString, sOutWSName, sOutFCName)
            Case "PERSONAL GEODATABASE FEATURE DATASET"
                fso = New Scripting.FileSystemObject()
                ' A path inside a feature dataset has three parts: "C:\gis\a.mdb\ds1\roads" gives
                ' workspace "C:\gis\a.mdb", dataset "ds1" and class "roads".
                sPar = fso.GetParentFolderName(sInString)
                sOutWSName = fso.GetParentFolderName(sPar)
                sOutDSName = fso.GetFileName(sPar)
                sOutFCName = fso.GetFileName(sInString)

                fwspc = OpenAccessDatabase(sOutWSName)

                ' The check opens the class by name across the whole workspace, so an existing
                ' class with the same name outside ds1 also counts as existing.
                bCanCreate = CanCreateGDBFeatureClass(fwspc, sOutFCName, True)
            Case "PERSONAL GEODATABASE"
                'check for dataset
                fso = New Scripting.FileSystemObject()
                ' Directly in the database, "C:\gis\a.mdb\roads" gives workspace "C:\gis\a.mdb"
                ' and class "roads", and sOutDSName is left unset.
                sOutWSName = fso.GetParentFolderName(sInString)
                sOutFCName = fso.GetFileName(sInString)
                fwspc = OpenAccessDatabase(sOutWSName)
                bCanCreate = CanCreateGDBFeatureClass(fwspc, sOutFCName, True)
            Case "SDE FEATURE DATASET"
                fso = New Scripting.FileSystemObject
                sPar = fso.GetParentFolderName(sInString)
                sOutWSName = fso.GetParentFolderName(sPar)
                sOutDSName = fso.GetFileName(sPar)
                sOutFCName = fso.GetFileName(sInString)
                ' The workspace name stays a catalog path, e.g. "Database Connections\gis.sde",
                ' and is reopened through the catalog later by CreateOutFClass.
                fwspc = OpenSDEWorkspaceWithConnection(sOutWSName)

                bCanCreate = CanCreateGDBFeatureClass(fwspc, sOutFCName, True)
            Case "SDE CONNECTION"
                fso = New Scripting.FileSystemObject
                sOutWSName = fso.GetParentFolderName(sInString)
                sOutFCName = fso.GetFileName(sInString)
                fwspc = OpenSDEWorkspaceWithConnection(sOutWSName)

                bCanCreate = CanCreateGDBFeatureClass(fwspc, sOutFCName, True)
            Case Else
                ' This path stores code 1 but returns before the message box below, so the caller
                ' must read the message itself.
                SetError(1, "Unsupported output feature category")
                ResolveOutputFeatureClassName = False
                Exit Function
        End Select


        If bCanCreate Then
            ResolveOutputFeatureClassName = True
        Else
            ' GetErrorCode clears the code as it reads it. A refusal (code 2) is not shown,
            ' because the user has just answered the prompt.
            If GetErrorCode() = 1 Then
                MsgBox(GetErrorMessage(), MsgBoxStyle.Exclamation, "Contour")
            End If
            ResolveOutputFeatureClassName = False
        End If

    End Function

    ''' <summary>
    ''' Counts up from 1 until sPrefix &amp; n &amp; sSuffix is neither a folder nor a file in sDir.
    ''' For example, if "C:\out\ai1" exists, the default prefix gives "ai2". Only a name is
    ''' returned, and nothing is reserved on disk.
    ''' </summary>
    Public Function GetUniqueFileName(ByVal sDir As String, Optional ByVal sPrefix As String = "ai", Optional ByVal sSuffix As String = "") As String
        Dim fso As Scripting.FileSystemObject
        Dim bFound As Boolean

        fso = New Scripting.FileSystemObject
        bFound = False

        Dim lCnt As Long
        lCnt = 1

        Dim sName As String
        Dim sTDir As String = sDir
        ' Removing a trailing backslash keeps the joined path to a single separator, so "C:\out\"
        ' and "C:\out" give the same names.
        If Right(sDir, 1) = "\" Then sTDir = Left(sDir, Len(sDir) - 1)

        Do While Not bFound
            ' Format(lCnt) adds no padding, so names run "ai9", "ai10" and do not sort by number
            ' as text.
            sName = sPrefix & Format(lCnt) & sSuffix
            If Not fso.FolderExists(sTDir & "\" & sName) And Not fso.FileExists(sTDir & "\" & sName) Then
                GetUniqueFileName = sName
                Exit Function
            End If
            lCnt += 1
        Loop
    End Function

    ''' <summary>
    ''' Builds the minimum field set for a new feature class: an OID field and a geometry field
    ''' named "Shape" whose definition carries the geometry type, the M and Z flags and the spatial
    ''' reference. The create methods pass "Shape" as the shape field name, so it must match the
    ''' name used here.
    ''' </summary>
    Public Function CreateBasicFields(ByVal shapeType As ESRI.ArcGIS.Geometry.esriGeometryType, ByVal hasM As Boolean, ByVal hasZ As Boolean, ByVal pSpaRef As ESRI.ArcGIS.Geometry.ISpatialReference) As ESRI.ArcGIS.Geodatabase.IFields
        'hasM and hasZ bring to error DEM surface cannot be Z aware or M aware

        On Error GoTo ErrHandler
        Dim pFields As IFields
        Dim pField As IField
        Dim pFieldEdit As IFieldEdit
        pFields = New FieldsClass
        Dim pFieldsEdit As IFieldsEdit
        pFieldsEdit = pFields
        pField = New FieldClass
        pFieldEdit = pField

        Dim pGeomDef As IGeometryDefEdit
        ' The geometry definition is filled first and then attached to the Shape field, so the
        ' class's geometry type and spatial reference come from it.
        pGeomDef = New GeometryDef

        'Define GeometryDef properties
        With pGeomDef
            .GeometryType = shapeType
            .hasM = hasM
            .hasZ = hasZ
            .SpatialReference = pSpaRef
        End With

        Dim pFieldEdit1 As IFieldEdit
        pFieldEdit = New Field
        pFieldEdit1 = pFieldEdit
        With pFieldEdit1
            ' OID is added first and Shape second, so in the returned set they sit at indexes 0
            ' and 1.
            .Name = "OID"
            .Type = esriFieldType.esriFieldTypeOID
        End With
        pFieldsEdit.AddField(pFieldEdit)

        pFieldEdit = New Field
        Dim pFieldEdit2 As IFieldEdit
        pFieldEdit2 = pFieldEdit
        With pFieldEdit2
            .Name = "Shape"
            .IsNullable = True
            .Type = esriFieldType.esriFieldTypeGeometry
            .GeometryDef = pGeomDef
        End With

        pFieldsEdit.AddField(pFieldEdit)

        CreateBasicFields = pFieldsEdit
        Exit Function
ErrHandler:
        ' On failure the error is logged and the function returns Nothing, which the create
        ' methods then pass on to CreateFeatureClass.
        Debug.Write("CreateBasicFields_ERR: " & Err.Description)
        Debug.Assert(False)
    End Function

    ''' <summary>
    ''' Creates a simple feature class in the dataset with Z values and without M values, taking the
    ''' spatial reference from the envelope. It has no declared return type, so the class comes back
    ''' as Object, and on error it returns Nothing after logging.
    ''' </summary>
    Public Function CreateSDEFeatureClass(ByVal pFD As ESRI.ArcGIS.Geodatabase.IFeatureDataset, ByVal name As String, ByVal shapeType As ESRI.ArcGIS.Geometry.esriGeometryType, ByVal pDomain As ESRI.ArcGIS.Geometry.IEnvelope)
        On Error GoTo ErrHandler
        Dim clsid As UID
        clsid = New UID
        ' The class identifier is given as a ProgID string, which the UID resolves to the feature
        ' class behaviour.
        clsid.Value = "core.Feature"

        Dim pFClass As IFeatureClass
        Dim pFields As IFields

        pFields = CreateBasicFields(shapeType, False, True, pDomain.SpatialReference) 'http://arcscripts.esri.com/details.asp?dbid=12123

        '//create feature class in the dataset
        pFClass = pFD.CreateFeatureClass(name, pFields, clsid, Nothing, esriFeatureType.esriFTSimple, "Shape", "")

        CreateSDEFeatureClass = pFClass
        Exit Function
ErrHandler:
        Debug.Write("CreateSDEFeatureClass_ERR: " & Err.Description)
        Debug.Assert(False)
    End Function

    ''' <summary>
    ''' Adds to pOutFC each input attribute field whose name it lacks, skipping geometry and OID
    ''' fields. lOutStartFieldIndex receives the output's field count before any additions, and
    ''' pCopiedFieldIndexes receives the input indexes of the fields added, in order. For example,
    ''' input OID, Shape, NAME, POP against output OID, Shape, NAME gives a start of 3 and the
    ''' collection {3}.
    ''' </summary>
    Public Sub CopyFeatureClassFields(ByVal pInFC As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByVal pOutFC As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByRef lOutStartFieldIndex As Long, ByRef pCopiedFieldIndexes As Collection)
        On Error GoTo ErrHandler
        Dim l As Long
        Dim pInFields As IFields
        Dim pOutFields As IFields

        pInFields = pInFC.Fields
        pOutFields = pOutFC.Fields
        ' Taken before any field is added, so a caller can find where the copied fields begin in
        ' the output.
        lOutStartFieldIndex = pOutFields.FieldCount

        pCopiedFieldIndexes = New Collection
        Dim sFName As String
        Dim pClone As esriSystem.IClone
        Dim pFieldEdit As IFieldEdit
        For l = 0 To pInFields.FieldCount - 1
            sFName = pInFields.Field(l).Name
            ' FindField returns -1 for a missing name, so only fields absent from the output are
            ' copied; a field that exists under the same name keeps the output's definition.
            If pOutFields.FindField(sFName) < 0 Then
                If Not pInFields.Field(l).Type = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeGeometry And _
                    Not pInFields.Field(l).Type = ESRI.ArcGIS.Geodatabase.esriFieldType.esriFieldTypeOID Then
                    'add the field
                    pClone = pInFields.Field(l)
                    ' A clone is added rather than the input field, so the two classes do not
                    ' share one field object.
                    pFieldEdit = pClone.Clone
                    pOutFC.AddField(pFieldEdit)
                    ' The collection is new on each call, and items are added with no key or
                    ' position, so they keep input order and are read from index 1.
                    pCopiedFieldIndexes.Add(l, Nothing, Nothing, Nothing)
                End If
            End If
        Next
        Exit Sub
ErrHandler:
        Debug.Write("CopyFeatureClassFields_ERR: " & Err.Description)
        Debug.Assert(False)
    End Sub
    '/*---------------------------------------------------------------------------
    '// AddField
    '//-------------------------------------------------------------------------*/
    Public Shared Sub AddField(ByVal pFeatureCls As ESRI.ArcGIS.Geodatabase.IFeatureClass, ByVal sFieldName As String, ByVal isN As Boolean, ByVal fieldType As ESRI.ArcGIS.Geodatabase.esriFieldType, ByVal fieldLength As Integer, Optional ByVal fieldPrecision As Integer = 0, Optional ByVal fieldScale As Integer = 0, Optional ByVal silent As Boolean = False)
        ' Builds one field from the arguments and adds it to the class. Precision and scale are
        ' set only when positive, so the default 0 leaves them to the field type. A failure shows
        ' a message box unless silent is True, and is otherwise dropped.
        On Error GoTo ErrHandler

        Dim pField As IField
        Dim pFieldEdit As IFieldEdit
        pFieldEdit = New Field
        With pFieldEdit
            .Name = sFieldName
            .IsNullable = isN
            .Type = fieldType
            .Length = fieldLength
            If fieldPrecision > 0 Then .Precision = fieldPrecision
            If fieldScale > 0 Then .Scale = fieldScale
        End With
        pField = pFieldEdit

        'add a field to the feature class
        pFeatureCls.AddField(pField)

        Exit Sub
ErrHandler:
        If Not silent Then MsgBox("dbutilities.AddField: " & Err.Description)
    End Sub


    ''' <summary>
    ''' Creates a simple feature class in the dataset using the basic OID and Shape fields, with the
    ''' spatial reference taken from the envelope pDomain. Errors are not handled and reach the
    ''' caller.
    ''' </summary>
    Public Function CreateAccessFeatureClass(ByVal pFDS As ESRI.ArcGIS.Geodatabase.IFeatureDataset, ByVal sFCName As String, ByVal shapeType As ESRI.ArcGIS.Geometry.esriGeometryType, ByVal hasM As Boolean, ByVal hasZ As Boolean, ByVal pDomain As ESRI.ArcGIS.Geometry.IEnvelope) As ESRI.ArcGIS.Geodatabase.IFeatureClass

        Dim pFields As IFields
        pFields = CreateBasicFields(shapeType, hasM, hasZ, pDomain.SpatialReference)

        Dim clsid As UID
        clsid = New UID
        clsid.Value = "core.Feature"

        'create feature class in the dataset
        CreateAccessFeatureClass = pFDS.CreateFeatureClass(sFCName, pFields, clsid, Nothing, ESRI.ArcGIS.Geodatabase.esriFeatureType.esriFTSimple, "Shape", "")

    End Function

    ''' <summary>
    ''' Deletes the class by treating it as a dataset; errors reach the caller.
    ''' </summary>
    Public Sub DeleteFeatureClass(ByVal pFClass As ESRI.ArcGIS.Geodatabase.IFeatureClass)
        Dim pDset As IDataset
        pDset = pFClass
        pDset.Delete()
    End Sub

    ''' <summary>
    ''' Opens sDir as a shapefile workspace, deletes any shapefile already named sName, then creates
    ''' a new one with the basic OID and Shape fields. The result is preset to Nothing, so a
    ''' workspace that does not open leaves Nothing.
    ''' </summary>
    Public Function CreateShapefile(ByVal sDir As String, ByVal sName As String, ByVal shapeType As ESRI.ArcGIS.Geometry.esriGeometryType, ByVal hasM As Boolean, ByVal hasZ As Boolean, ByVal pSR As ESRI.ArcGIS.Geometry.ISpatialReference) As ESRI.ArcGIS.Geodatabase.IFeatureClass

        On Error GoTo ErrHandler

        Dim pWorkspaceFact As ESRI.ArcGIS.Geodatabase.IWorkspaceFactory
        Dim pPropertySet As ESRI.ArcGIS.esriSystem.IPropertySet
        CreateShapefile = Nothing
        pWorkspaceFact = New ESRI.ArcGIS.DataSourcesFile.ShapefileWorkspaceFactory
        pPropertySet = New PropertySet
        pPropertySet.SetProperty("DATABASE", sDir)

        Dim pFeatWorkspace As IFeatureWorkspace
        pFeatWorkspace = pWorkspaceFact.Open(pPropertySet, 0)

        If Not pFeatWorkspace Is Nothing Then
            Dim pFeatClass As IFeatureClass
            Dim pFields As IFields
            Dim pFeatClass1 As IFeatureClass

            pFeatClass = OpenShapeFile(sDir, sName)

            ' Existing data is removed without asking; callers that want a prompt run
            ' CanCreateFile first.
            If Not pFeatClass Is Nothing Then
                Dim pDset As IDataset
                pDset = pFeatClass
                pDset.Delete()
            End If

            pFields = CreateBasicFields(shapeType, hasM, hasZ, pSR)

            ' Shapefiles need no class identifier, so Nothing is passed where the geodatabase
            ' create methods give a UID.
            pFeatClass1 = pFeatWorkspace.CreateFeatureClass(sName, pFields, Nothing, Nothing, ESRI.ArcGIS.Geodatabase.esriFeatureType.esriFTSimple, "Shape", "")
            CreateShapefile = pFeatClass1
        End If
        Exit Function
ErrHandler:
        Debug.Write("CreateShape_ERR: " & Err.Description)
        ' Resume Next logs each error and carries on, so a failed delete still goes on to the
        ' create step.
        Resume Next
    End Function

    ''' <summary>
    ''' Finds the shape field by the class's shape field name and reads the M flag from its geometry
    ''' definition.
    ''' </summary>
    Public Function FeatureClassHasM(ByVal pFC As ESRI.ArcGIS.Geodatabase.IFeatureClass) As Boolean
        Dim pFields As IFields
        pFields = pFC.Fields
        Dim pGeoDef As IGeometryDef
        Dim pField As IField
        pField = pFields.Field(pFields.FindField(pFC.ShapeFieldName))
        pGeoDef = pField.GeometryDef
        FeatureClassHasM = pGeoDef.HasM
    End Function

    ''' <summary>
    ''' Same lookup as FeatureClassHasM, reading the Z flag instead.
    ''' </summary>
    Public Function FeatureClassHasZ(ByVal pFC As ESRI.ArcGIS.Geodatabase.IFeatureClass) As Boolean
        Dim pFields As IFields
        pFields = pFC.Fields
        Dim pGeoDef As IGeometryDef
        Dim pField As IField
        pField = pFields.Field(pFields.FindField(pFC.ShapeFieldName))
        pGeoDef = pField.GeometryDef
        FeatureClassHasZ = pGeoDef.HasZ
    End Function

    ''' <summary>
    ''' Opens a folder as a shapefile workspace; any error leaves the default Nothing.
    ''' </summary>
    Public Function OpenShapefileWorkspace(ByVal sDir As String) As ESRI.ArcGIS.Geodatabase.IWorkspace
        On Error GoTo ErrHandler
        Dim pWSF As ESRI.ArcGIS.Geodatabase.IWorkspaceFactory
        Dim sName As String
        Dim pPropSet As ESRI.ArcGIS.esriSystem.IPropertySet
        pWSF = New ShapefileWorkspaceFactory

        pPropSet = New PropertySet
        pPropSet.SetProperty("DATABASE", sDir)
        OpenShapefileWorkspace = pWSF.Open(pPropSet, 0)

        Exit Function
ErrHandler:
    End Function

    ''' <summary>
    ''' Returns Nothing when dir is not a shapefile workspace or name does not open. The IsWorkspace
    ''' test runs before the error handler is installed, so an error in that test reaches the
    ''' caller.
    ''' </summary>
    Public Function OpenShapeFile(ByVal dir As String, ByVal name As String) As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim workspaceFact As ESRI.ArcGIS.Geodatabase.IWorkspaceFactory
        Dim propertySet As ESRI.ArcGIS.esriSystem.IPropertySet
        Dim FeatureWorkspace As IFeatureWorkspace
        Dim featClass As IFeatureClass

        OpenShapeFile = Nothing
        workspaceFact = New ESRI.ArcGIS.DataSourcesFile.ShapefileWorkspaceFactory
        If workspaceFact.IsWorkspace(dir) Then
            'validate that we can open a shapefile
            On Error GoTo ErrHandler
            propertySet = New PropertySet
            propertySet.SetProperty("DATABASE", dir)
            FeatureWorkspace = workspaceFact.Open(propertySet, 0)

            featClass = FeatureWorkspace.OpenFeatureClass(name)
            OpenShapeFile = featClass
        End If
' The success path also passes through this label, and the result keeps whatever was assigned
' last.
ErrHandler:
    End Function

    ''' <summary>
    ''' Opens the coverage sName in the ArcInfo workspace sDir and returns its class named sFCType.
    ''' The result is Nothing if sDir is not such a workspace or any step fails.
    ''' </summary>
    Public Function OpenCoverage(ByVal sDir As String, ByVal sName As String, ByVal sFCType As String) As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim workspaceFact As ESRI.ArcGIS.Geodatabase.IWorkspaceFactory
        Dim propertySet As ESRI.ArcGIS.esriSystem.IPropertySet
        Dim FeatureWorkspace As IFeatureWorkspace
        Dim featClass As IFeatureClass
        Dim pFDSContainer As IFeatureClassContainer
        Dim pFeatDS As IFeatureDataset

        workspaceFact = New ArcInfoWorkspaceFactory
        If workspaceFact.IsWorkspace(sDir) Then
            On Error GoTo ErrHandler
            propertySet = New PropertySet
            propertySet.SetProperty("DATABASE", sDir)
            FeatureWorkspace = workspaceFact.Open(propertySet, 0)

            pFeatDS = FeatureWorkspace.OpenFeatureDataset(sName)

            pFDSContainer = pFeatDS
            ' A coverage is a feature dataset holding several classes, so the class is picked by
            ' name from its container.
            featClass = pFDSContainer.ClassByName(sFCType)
            OpenCoverage = featClass
        End If
ErrHandler:
    End Function

    ''' <summary>
    ''' Creates a new personal geodatabase sDir\sDBName.mdb and opens it. sDBName is given without
    ''' the extension, as the existence check adds ".mdb".
    ''' </summary>
    Public Function CreateAccessDatabase(ByVal sDir As String, ByVal sDBName As String, ByVal bOverwrite As Boolean) As ESRI.ArcGIS.Geodatabase.IWorkspace
        Dim workspaceFact As ESRI.ArcGIS.Geodatabase.IWorkspaceFactory
        Dim propertySet As ESRI.ArcGIS.esriSystem.IPropertySet
        Dim workspaceName As ESRI.ArcGIS.Geodatabase.IWorkspaceName
        Dim name As esriSystem.IName
        Dim result As IWorkspace

        If bOverwrite Then
            Dim fso
            fso = CreateObject("Scripting.FileSystemObject")
            ' With bOverwrite, the old file is removed first so the factory's Create does not meet
            ' an existing database; without it, an existing file makes Create fail and the error
            ' reaches the caller.
            If fso.FileExists(sDir & "\" & sDBName & ".mdb") Then Kill(sDir & "\" & sDBName & ".mdb")
        End If

        workspaceFact = New ESRI.ArcGIS.DataSourcesGDB.AccessWorkspaceFactory
        propertySet = New PropertySet

        ' Create returns only a workspace name, and opening it through IName gives the live
        ' workspace.
        workspaceName = workspaceFact.Create(sDir, sDBName, propertySet, 0)
        name = workspaceName
        result = name.Open()
        CreateAccessDatabase = result

    End Function

    ''' <summary>
    ''' Creates a simple feature class inside a feature dataset using the dataset's own spatial
    ''' reference, so the new class always matches its dataset.
    ''' </summary>
    Public Function CreateFeatureClassDS(ByVal pFDS As ESRI.ArcGIS.Geodatabase.IFeatureDataset, ByVal sFCName As String, ByVal shapeType As ESRI.ArcGIS.Geometry.esriGeometryType, ByVal hasM As Boolean, ByVal hasZ As Boolean) As ESRI.ArcGIS.Geodatabase.IFeatureClass

        Dim pFields As IFields
        Dim pGeoDset As IGeoDataset
        pGeoDset = pFDS
        Dim pSR As ISpatialReference
        pSR = pGeoDset.SpatialReference

        pFields = CreateBasicFields(shapeType, hasM, hasZ, pSR)

        Dim clsid As UID
        clsid = New UID
        clsid.Value = "core.Feature"

        'create feature class in the dataset
        CreateFeatureClassDS = pFDS.CreateFeatureClass(sFCName, pFields, clsid, Nothing, ESRI.ArcGIS.Geodatabase.esriFeatureType.esriFTSimple, "Shape", "")

    End Function

    ''' <summary>
    ''' Creates a feature class directly in a workspace with the given spatial reference. The class
    ''' identifier here is "esricore.Feature", whereas the dataset methods use "core.Feature".
    ''' </summary>
    Public Function CreateFeatureClassWS(ByVal pFWS As ESRI.ArcGIS.Geodatabase.IFeatureWorkspace, ByVal sFCName As String, ByVal shapeType As ESRI.ArcGIS.Geometry.esriGeometryType, ByVal hasM As Boolean, ByVal hasZ As Boolean, ByVal pSR As ESRI.ArcGIS.Geometry.ISpatialReference) As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim pFields As IFields
        pFields = CreateBasicFields(shapeType, hasM, hasZ, pSR)

        Dim clsid As UID
        clsid = New UID
        clsid.Value = "esricore.Feature"

        'create feature class in the dataset
        CreateFeatureClassWS = pFWS.CreateFeatureClass(sFCName, pFields, clsid, Nothing, ESRI.ArcGIS.Geodatabase.esriFeatureType.esriFTSimple, "Shape", "")

    End Function

    ''' <summary>
    ''' True only if the Access database opens and contains a feature dataset named sDSName; any
    ''' error, including a missing file, gives False.
    ''' </summary>
    Public Function IsAccessDataset(ByVal sDBName As String, ByVal sDSName As String) As Boolean
        On Error GoTo NO

        Dim workspaceFact As ESRI.ArcGIS.Geodatabase.IWorkspaceFactory
        Dim propertySet As ESRI.ArcGIS.esriSystem.IPropertySet

        workspaceFact = New ESRI.ArcGIS.DataSourcesGDB.AccessWorkspaceFactory
        propertySet = New PropertySet
        propertySet.SetProperty("DATABASE", sDBName)
        Dim pFeatWspc As IFeatureWorkspace
        pFeatWspc = workspaceFact.Open(propertySet, 0)

        Dim pFeatDS As IFeatureDataset
        pFeatDS = pFeatWspc.OpenFeatureDataset(sDSName)

        IsAccessDataset = Not pFeatDS Is Nothing
        Exit Function

NO:
        IsAccessDataset = False
    End Function

    ''' <summary>
    ''' Same test as IsAccessDataset for a catalog connection path. A workspace that does not open
    ''' comes back as Nothing, the dataset call then fails, and the result is False.
    ''' </summary>
    Public Function IsSDEDataset(ByVal sDBName As String, ByVal sDSName As String) As Boolean
        On Error GoTo NO

        Dim pFeatWspc As IFeatureWorkspace
        pFeatWspc = OpenSDEWorkspaceWithConnection(sDBName)

        Dim pFeatDS As IFeatureDataset
        pFeatDS = pFeatWspc.OpenFeatureDataset(sDSName)

        IsSDEDataset = Not pFeatDS Is Nothing
        Exit Function

NO:
        IsSDEDataset = False
    End Function


    ''' <summary>
    ''' Opens a personal geodatabase by file path with no error handling, so a bad path raises to
    ''' the caller.
    ''' </summary>
    Public Shared Function OpenAccessDatabase(ByVal sDBName As String) As ESRI.ArcGIS.Geodatabase.IFeatureWorkspace
        Dim workspaceFact As ESRI.ArcGIS.Geodatabase.IWorkspaceFactory
        Dim propertySet As ESRI.ArcGIS.esriSystem.IPropertySet
        Dim FeatureWorkspace As IFeatureWorkspace
        workspaceFact = New ESRI.ArcGIS.DataSourcesGDB.AccessWorkspaceFactory
        propertySet = New PropertySet
        propertySet.SetProperty("DATABASE", sDBName)
        FeatureWorkspace = workspaceFact.Open(propertySet, 0)
        OpenAccessDatabase = FeatureWorkspace
    End Function

    ''' <summary>
    ''' Opens a class by name in a personal geodatabase; errors from either step reach the caller.
    ''' </summary>
    Public Function OpenAccessFeatureClass(ByVal sDBName As String, ByVal sFCName As String) As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim pFW As IFeatureWorkspace
        pFW = OpenAccessDatabase(sDBName)

        OpenAccessFeatureClass = pFW.OpenFeatureClass(sFCName)
    End Function


    ''' <summary>
    ''' Resolves the catalog's "Database Connections" node and returns its folder path. Any failure
    ''' returns the default empty result through CleanUp.
    ''' </summary>
    Public Function GetConnectionsFolder() As String
        On Error GoTo ErrHandler
        Dim oCatalog As IGxCatalog
        Dim oDbFolder As IGxRemoteDatabaseFolder

        Dim CatalogError As Long

        oCatalog = New GxCatalog
        oDbFolder = oCatalog.GetObjectFromFullName("Database Connections", CatalogError)
        GetConnectionsFolder = oDbFolder.Path

CleanUp:
        Exit Function

ErrHandler:
        Resume CleanUp

    End Function

    ''' <summary>
    ''' The result depends only on whether the dataset's spatial reference has a Z coordinate unit.
    ''' </summary>
    Public Function HasZUnitsDefined(ByVal pInGDS As ESRI.ArcGIS.Geodatabase.IGeoDataset, ByVal pOutLU As ESRI.ArcGIS.Geometry.ILinearUnit) As Boolean
        Dim pSR As ISpatialReference
        pSR = pInGDS.SpatialReference
        pOutLU = pSR.ZCoordinateUnit
        HasZUnitsDefined = Not (pOutLU Is Nothing)
    End Function

    ''' <summary>
    ''' Opens a raster by name in a folder. Any failure, including a folder that does not open,
    ''' gives Nothing, which DeleteFile relies on to move on to the next kind.
    ''' </summary>
    Public Function OpenRasterDataset2(ByVal sDir As String, ByVal sName As String) As ESRI.ArcGIS.Geodatabase.IRasterDataset
        On Error GoTo ErrHandler
        Dim pRWKS As IRasterWorkspace
        pRWKS = OpenRasterWorkspace(sDir)
        OpenRasterDataset2 = pRWKS.OpenRasterDataset(sName)
        Exit Function
ErrHandler:
        Exit Function
    End Function

    ''' <summary>
    ''' Opens a folder as a raster workspace; any error leaves Nothing.
    ''' </summary>
    Public Function OpenRasterWorkspace(ByVal sDir As String) As ESRI.ArcGIS.DataSourcesRaster.IRasterWorkspace
        On Error GoTo ErrHandler
        Dim pWSF As IWorkspaceFactory

        pWSF = New RasterWorkspaceFactory

        OpenRasterWorkspace = pWSF.OpenFromFile(sDir, 0)
        Exit Function
ErrHandler:
    End Function
    ''' <summary>
    ''' Resolves a catalog full name such as "Database Connections\gis.sde" to a database object and
    ''' returns its workspace. Callers use the result as a feature workspace through an implicit
    ''' cast, and a missing or non-database name gives Nothing.
    ''' </summary>
    Public Function OpenSDEWorkspaceWithConnection(ByVal sConnect As String) As ESRI.ArcGIS.Geodatabase.IWorkspace
        On Error GoTo ErrHandler
        Dim pWorkspaceGDB As IGxDatabase
        Dim pGxCatalog As IGxCatalog
        Dim CatalogError As Long

        pGxCatalog = New GxCatalog
        pWorkspaceGDB = pGxCatalog.GetObjectFromFullName(sConnect, CatalogError)

        OpenSDEWorkspaceWithConnection = pWorkspaceGDB.Workspace

        Exit Function
ErrHandler:
    End Function

    ''' <summary>
    ''' Opens an SDE workspace directly from server, instance, user and password properties, with no
    ''' catalog connection file; errors reach the caller.
    ''' </summary>
    Public Function OpenSDEWorkspace(ByVal server As String, ByVal instance As String, ByVal username As String, ByVal password As String) As ESRI.ArcGIS.Geodatabase.IFeatureWorkspace
        Dim workspaceFact As IWorkspaceFactory
        Dim propertySet As IPropertySet
        Dim workspace As IWorkspace

        workspaceFact = New ESRI.ArcGIS.DataSourcesGDB.SdeWorkspaceFactory

        propertySet = New PropertySet

        With propertySet
            .SetProperty("Server", server)
            .SetProperty("Instance", instance)
            .SetProperty("User", username)
            .SetProperty("Password", password)
        End With

        workspace = workspaceFact.Open(propertySet, 0)

        OpenSDEWorkspace = workspace
    End Function

    ''' <summary>
    ''' Inserts each part of the geometry collection as its own feature. Each part gets the text
    ''' Value &amp; "_" &amp; index in FieldName, and the raw Value goes into GridID when addGridID
    ''' is set. For example, Value 42 with three parts writes "42_0", "42_1" and "42_2". Both fields
    ''' must exist, because a missing field gives index -1.
    ''' </summary>
    Public Sub AddShapeToFeatureClassAndValue(ByVal ThePolyGeometry As ESRI.ArcGIS.Geometry.IGeometryCollection, _
                                              ByVal pFC As ESRI.ArcGIS.Geodatabase.IFeatureClass, _
                                              ByVal FieldName As String, _
                                              ByVal Value As Object, Optional ByVal addGridID As Boolean = False)
        'THIS METHOD ADDS COMPONENTS TO A SHAPEFILE FEATURE ALONG WITH THEIR GRID_CODE VALUE
        Dim j As Integer
        Dim pFBuf As IFeatureBuffer
        Dim pFCur As IFeatureCursor

        ' A buffered insert cursor collects features in memory, so the Flush below is needed to
        ' write the last ones.
        pFCur = pFC.Insert(True)
        ' One buffer is reused for every part; each InsertFeature copies its current shape and
        ' values into a new feature.
        pFBuf = pFC.CreateFeatureBuffer
        Dim iValue As Integer
        iValue = pFBuf.Fields.FindField(FieldName)
        Dim iGridID As Integer
        If addGridID Then
            iGridID = pFBuf.Fields.FindField("GridID")
        End If
        For j = 0 To ThePolyGeometry.GeometryCount - 1
            pFBuf.Shape = ThePolyGeometry.Geometry(j) 'THE SHAPE OF THE BUFFER EQUALS THE POLY
            pFBuf.Value(iValue) = Value & "_" & j     'THE VALUE OF THE BUFFER EQUALS THE NUMBER OF THE ORIGINAL POINT
            If addGridID Then
                pFBuf.Value(iGridID) = Value   'THE VALUE OF THE BUFFER EQUALS THE NUMBER OF THE ORIGINAL POINT
            End If
            pFCur.InsertFeature(pFBuf)  'Add the feature
        Next
        ' Flushing before release writes any buffered features, and ReleaseComObject frees the
        ' cursor at once instead of waiting for garbage collection.
        pFCur.Flush()
        If System.Runtime.InteropServices.Marshal.IsComObject(pFCur) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(pFCur)
    End Sub

    ''' <summary>
    ''' Like AddShapeToFeatureClassAndValue, but each part gets its own value from Values. Values is
    ''' a 1-based Collection, so part j reads item j + 1, and it must hold at least as many items as
    ''' there are parts.
    ''' </summary>
    Public Sub AddMultipleShapeToFeatureClassAndValues(ByVal ThePolyGeometry As ESRI.ArcGIS.Geometry.IGeometryCollection, _
                                                           ByVal pFC As ESRI.ArcGIS.Geodatabase.IFeatureClass, _
                                                           ByVal FieldName As String, _
                                                           ByVal Values As Collection)
        'THIS METHOD ADDS COMPONENTS TO A SHAPEFILE FEATURE ALONG WITH THEIR GRID_CODE VALUE
        'This has ALL the values (added in a collection)
        Dim j As Integer
        Dim pFBuf As IFeatureBuffer
        Dim pFCur As IFeatureCursor

        pFCur = pFC.Insert(True)
        pFBuf = pFC.CreateFeatureBuffer
        Dim iValue As Integer
        iValue = pFBuf.Fields.FindField(FieldName)

        For j = 0 To ThePolyGeometry.GeometryCount - 1
            pFBuf.Shape = ThePolyGeometry.Geometry(j) 'THE SHAPE OF THE BUFFER EQUALS THE POLY
            pFBuf.Value(iValue) = Values(j + 1)     'THE VALUE OF THE BUFFER EQUALS THE NUMBER OF THE ORIGINAL POINT

            pFCur.InsertFeature(pFBuf)  'Add the feature
        Next
        pFCur.Flush()
        If System.Runtime.InteropServices.Marshal.IsComObject(pFCur) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(pFCur)
    End Sub

    ''' <summary>
    ''' Inserts each part of the collection as a feature with geometry only; attributes keep the
    ''' buffer's initial values.
    ''' </summary>
    Public Sub AddShapeToFeatureClass(ByVal ThePolyGeometry As ESRI.ArcGIS.Geometry.IGeometryCollection, _
                                              ByVal pFC As ESRI.ArcGIS.Geodatabase.IFeatureClass)
        'THIS METHOD ADDS COMPONENTS TO A SHAPEFILE FEATURE
        Dim j As Integer
        Dim pFBuf As IFeatureBuffer
        Dim pFCur As IFeatureCursor

        pFCur = pFC.Insert(True)
        pFBuf = pFC.CreateFeatureBuffer

        For j = 0 To ThePolyGeometry.GeometryCount - 1
            pFBuf.Shape = ThePolyGeometry.Geometry(j) 'THE SHAPE OF THE BUFFER EQUALS THE POLY
            pFCur.InsertFeature(pFBuf)  'Add the feature

        Next
        pFCur.Flush()
        If System.Runtime.InteropServices.Marshal.IsComObject(pFCur) Then System.Runtime.InteropServices.Marshal.ReleaseComObject(pFCur)
    End Sub

    '/*---------------------------------------------------------------------------
    '// OpenTin
    '//-------------------------------------------------------------------------*/
    Public Function OpenTin(ByVal sDir As String, ByVal sName As String) As ESRI.ArcGIS.Geodatabase.ITin
        ' Returns the named TIN only when sDir is a TIN workspace and sName is a TIN in it;
        ' otherwise the result stays Nothing. Errors from opening reach the caller.
        Dim pWSF As ESRI.ArcGIS.Geodatabase.IWorkspaceFactory
        Dim pTinWSF As ESRI.ArcGIS.Geodatabase.ITinWorkspace
        pWSF = New ESRI.ArcGIS.DataSourcesFile.TinWorkspaceFactory
        If pWSF.IsWorkspace(sDir) Then
            pTinWSF = pWSF.OpenFromFile(sDir, 0)
            If pTinWSF.IsTin(sName) Then
                OpenTin = pTinWSF.OpenTin(sName)
            End If
        End If
    End Function

    '/*---------------------------------------------------------------
    '//Function sFileName(sFilePath, bNoExtension)
    '//
    '//  First it strips out any quotes in string sFilePath
    '//
    '//  The function returns a given file's name from a string
    '//  containing the file's full path/filespec.
    '//  If bNoExtension is presented and evaluates true, then
    '//  the file's 4-character extension at the end of the name
    '//  will be lopped off, too.
    '//
    '//-------------------------------------------------------------*/

    Private Function priv_FileName(ByVal sFilePath As String, ByVal bNoExtension As Boolean) As String
        ' Returns the part after the last backslash, optionally without a four-character
        ' extension. For example, "C:\a\road.shp" scans back to the backslash at position 5,
        ' giving "road.shp", and with bNoExtension gives "road". A path with no backslash leaves
        ' nNow at 0, so the whole string is used.
        On Error GoTo ErrHandler
        Dim nRPos As Integer
        Dim nNow As Integer
        Dim sOneChar As String
        Dim sFileName As String
        Dim sTempExp As String

        ' Quotes are stripped first, so a quoted path such as "'C:\a\b.txt'" splits the same as
        ' the bare one.
        sFilePath = priv_RemoveQuotes(sFilePath)

        '{ WORK BACKWARDS FROM END OF STRING, LOOKING FOR FIRST
        '  "\" DIR-SEPARATOR.  nNow ends up pointing to it
        '  if found...

        For nNow = Len(sFilePath) To 1 Step -1
            sOneChar = Mid$(sFilePath, nNow, 1)
            If sOneChar = "\" Then Exit For
        Next

        '{ Location of left end of filename substring = 1 char
        '  right of dirsep "\" or the first char of sFilepath

        nRPos = nNow + 1

        ' When the path ends in a backslash there is no name after it, and the first character of
        ' the path is returned instead, e.g. "C:\a\" gives "C".
        If nRPos - 1 = Len(sFilePath) Then
            'Weird. A Missing file name or what ?
            sFileName = Left$(sFilePath, 1)
        Else
            sFileName = Mid$(sFilePath, nRPos)
        End If

        If bNoExtension Then
            ' If the whole filename is longer than 3 chars...
            If Len(sFileName) > 3 Then
                'if there is a dot 3 chars from the RIGHT END of the
                ' the filename, then it must be an extension....
                '.. lop it off if present
                If Mid$(sFileName, Len(sFileName) - 3, 1) = "." Then
                    ' Only a dot exactly fourth from the end is removed: "road.shp" gives "road",
                    ' "data.tiff" is kept as is, and ".shp" alone gives "".
                    If Len(sFileName) > 4 Then
                        priv_FileName = Mid$(sFileName, 1, Len(sFileName) - 4)
                    Else
                        priv_FileName = ""
                    End If
                Else
                    priv_FileName = sFileName
                End If
            Else
                'filename is 3 chars or less, so it can't have an extension
                priv_FileName = sFileName
            End If
        Else
            'keep extension, if any, and return the whole filename
            priv_FileName = sFileName
        End If
        Exit Function

ErrHandler:
        Debug.Assert(False)
        Debug.Write("priv_FileName_ERR: " & Err.Description)
        Exit Function

    End Function
    '/*-----------------------------------------------------------
    '//RemoveQuotes(sTempExp)
    '//
    '//  First it strips out any leading space characters,
    '//  If the first char of sTempExp is a single or a double
    '//  quote, then remove all but one "tail" quote type.
    '//
    '//  Return all but any leading and trailing quotes in a string
    '//------------------------------------------------------------*/
    Private Function priv_RemoveQuotes(ByVal sTempExp As Object) As String
        ' Trims spaces, then removes at most one quote character from each end, single or double,
        ' and the two ends need not match: "'C:\a b'" gives C:\a b, and '"x"' loses only its outer
        ' single quotes.
        On Error GoTo errHndl
        sTempExp = Trim(CStr(sTempExp))
        'Strip out any leading or trailing blanks
        priv_RemoveQuotes = CStr(sTempExp)
        ' A string that is just one quote character is returned unchanged, since removing its head
        ' and tail would consume the same character twice.
        If sTempExp <> """" And sTempExp <> "'" Then

            ' remove the head and tail quotes, except in special cases like:
            '      """quoted""", 'double-quoted', "'single-quoted'" or
            '    """single-quoted"""  or  '"double-quoted"'

            If Left$(Trim(sTempExp), 1) = """" Or Left$(Trim(sTempExp), 1) = "'" Or _
               Right$(Trim(sTempExp), 1) = """" Or Right$(Trim(sTempExp), 1) = "'" Then

                'Remove head quote if its tail partner is present, but do not
                ' remove it in cases with head and tail alternating quotes like:
                '   '"quoted"'   "'quoted'".

                If Left$(Trim(sTempExp), 1) = """" Or Left$(Trim(sTempExp), 1) = "'" Then
                    sTempExp = Mid$(sTempExp, 2)      'take out the head quote
                End If
                'Remove tail quote if its head partner is present, but do not
                ' remove it in cases with head and tail alternating quotes like:
                '   '"quoted"'   "'quoted'".
                If Right$(Trim(sTempExp), 1) = """" Or Right$(Trim(sTempExp), 1) = "'" Then
                    ' The tail is checked after the head was removed, so a two-character string of
                    ' quotes ends up empty.
                    sTempExp = Mid$(sTempExp, 1, Len(sTempExp) - 1)  'remove the tail quote
                End If
            End If
            priv_RemoveQuotes = sTempExp
        End If
ERREXIT:
        Exit Function
errHndl:
        Debug.Assert(False)
        Debug.Write("RemoveQuotes_ERR: " & Err.Description)
        GoTo ERREXIT
    End Function

    ''' <summary>
    ''' Uses the TEMP environment variable, then TMP, and falls back to "c:" when neither is set, so
    ''' a non-empty location is always returned for GetDefaultOutWorkspaceName to end its climb on.
    ''' </summary>
    Public Function GetWriteableLocation() As String
        Dim sDir As String

        sDir = Environ("TEMP")
        If sDir = "" Then
            sDir = Environ("TMP")
            If sDir = "" Then
                sDir = "c:"
            End If
        End If

        GetWriteableLocation = sDir
    End Function

    ''' <summary>
    ''' Reads the Z flag from the shape field's geometry definition, the same lookup as
    ''' FeatureClassHasZ.
    ''' </summary>
    Public Function Is3DFeatureClass(ByVal pFC As ESRI.ArcGIS.Geodatabase.IFeatureClass) As Boolean
        Dim pFields As IFields
        Dim pField As IField
        Dim pGeoDef As IGeometryDef

        pFields = pFC.Fields

        pField = pFields.Field(pFields.FindField(pFC.ShapeFieldName))
        pGeoDef = pField.GeometryDef
        Is3DFeatureClass = pGeoDef.HasZ
    End Function

    ''' <summary>
    ''' Decides whether sName can be created in pWS. No class found, or an error while opening it in
    ''' a valid workspace, gives True. An existing class prompts for overwrite when bQueryOverwrite
    ''' is set, and Yes deletes it first; a refusal sets code 2, and no prompt sets code 1.
    ''' </summary>
    Public Function CanCreateGDBFeatureClass(ByVal pWS As ESRI.ArcGIS.Geodatabase.IFeatureWorkspace, ByVal sName As String, ByVal bQueryOverwrite As Boolean) As Boolean
        Dim pFC As IFeatureClass
        Dim sStep As String

        'check that we can open the fc. if we can't, there's no problem; if we can, we have a featureclass
        On Error GoTo ErrHandler
        ' sStep is set before and after the open so the handler can tell an open failure, which
        ' means the name is free, from a later failure.
        sStep = "OPEN"
        pFC = pWS.OpenFeatureClass(sName)
        sStep = "NULL"
        If Not pFC Is Nothing Then
            If bQueryOverwrite Then
                'query overwrite
                If MsgBox("Specified output exists. Overwrite?", vbYesNo, "Object Exists") = vbYes Then
                    'delete feature class here
                    Dim pDS As IDataset
                    ' The class is deleted here rather than in CreateOutFClass, so after True the
                    ' name is free for the create step.
                    pDS = pFC
                    pDS.Delete()
                    CanCreateGDBFeatureClass = True
                    Exit Function
                Else
                    SetError(2, "Specified output already exists.")
                    CanCreateGDBFeatureClass = False
                    Exit Function
                End If
            Else
                'don't query overwrite
                SetError(1, "Specified output already exists.")
                CanCreateGDBFeatureClass = False
                Exit Function
            End If
        Else
            CanCreateGDBFeatureClass = True
            Exit Function
        End If
        Exit Function
ErrHandler:
        ' sStep tells the two failures apart. An error while the class is being opened in a
        ' workspace counts as "name is free" and returns True. No workspace, or any error after
        ' that step, such as the prompt or the delete, is stored as code 1 with the error text and
        ' returns False.
        If sStep = "OPEN" And Not pWS Is Nothing Then
            'open feature class error, we can create the class then
            CanCreateGDBFeatureClass = True
        Else
            'open workspace error, can't create feature class
            SetError(1, Err.Description)
            CanCreateGDBFeatureClass = False
        End If

    End Function

    ''' <summary>
    ''' Creates the output class described by the names ResolveOutputFeatureClassName filled in. The
    ''' folder branch makes a shapefile, the dataset branches open the dataset and inherit its
    ''' spatial reference, and the workspace branches use pSR. An unknown category returns Nothing.
    ''' </summary>
    Public Function CreateOutFClass(ByVal sOutCat As String, ByVal sOutWSName As String, ByVal sOutDSName As String, ByVal sOutFCName As String, ByVal eGeomType As ESRI.ArcGIS.Geometry.esriGeometryType, ByVal bHasM As Boolean, ByVal bHasZ As Boolean, ByVal pSR As ESRI.ArcGIS.Geometry.ISpatialReference) As ESRI.ArcGIS.Geodatabase.IFeatureClass
        Dim pFClass As IFeatureClass
        Dim pFDset As IFeatureDataset
        Dim pFWSpace As IFeatureWorkspace

        ' Upper-casing accepts the category in any case, although GetWorkspaceCategory already
        ' returns it in upper case.
        Select Case UCase(sOutCat)
            Case "FOLDER"
                pFClass = CreateShapefile(sOutWSName, sOutFCName, eGeomType, bHasM, bHasZ, pSR)
            Case "PERSONAL GEODATABASE FEATURE DATASET"
                pFWSpace = OpenAccessDatabase(sOutWSName)
                pFDset = pFWSpace.OpenFeatureDataset(sOutDSName)
                ' pSR is not passed on this branch; the class takes the dataset's spatial
                ' reference instead.
                pFClass = CreateFeatureClassDS(pFDset, sOutFCName, eGeomType, bHasM, bHasZ)
            Case "PERSONAL GEODATABASE"
                pFWSpace = OpenAccessDatabase(sOutWSName)
                pFClass = CreateFeatureClassWS(pFWSpace, sOutFCName, eGeomType, bHasM, bHasZ, pSR)
            Case "SDE FEATURE DATASET"
                ' The SDE workspace name is a catalog path, so it is reopened through the catalog
                ' rather than a workspace factory.
                pFWSpace = OpenSDEWorkspaceWithConnection(sOutWSName)
                pFDset = pFWSpace.OpenFeatureDataset(sOutDSName)
                pFClass = CreateFeatureClassDS(pFDset, sOutFCName, eGeomType, bHasM, bHasZ)
            Case "SDE CONNECTION"
                pFWSpace = OpenSDEWorkspaceWithConnection(sOutWSName)
                pFClass = CreateFeatureClassWS(pFWSpace, sOutFCName, eGeomType, bHasM, bHasZ, pSR)
        End Select
        CreateOutFClass = pFClass
    End Function
    ''' <summary>
    ''' Creates a one-band raster of nCol by nRow cells in folder sDir with the given origin, cell
    ''' sizes, pixel type and spatial reference. sFormat is passed through to the raster workspace,
    ''' and bPerm selects a permanent dataset.
    ''' </summary>
    Public Function CreateRasterSurf(ByVal sDir As String, ByVal sName As String, ByVal sFormat As String, ByVal pOrigin As ESRI.ArcGIS.Geometry.IPoint, ByVal nCol As Long, ByVal nRow As Long, ByVal cellsizeX As Double, ByVal cellsizeY As Double, ByVal ePixelType As ESRI.ArcGIS.Geodatabase.rstPixelType, ByVal pSR As ESRI.ArcGIS.Geometry.ISpatialReference2, ByVal bPerm As Boolean) As ESRI.ArcGIS.Geodatabase.IRasterDataset
        Dim nBand As Long
        Dim pWsFact As IWorkspaceFactory
        pWsFact = New ESRI.ArcGIS.DataSourcesRaster.RasterWorkspaceFactory
        Dim pWs As IWorkspace = pWsFact.OpenFromFile(sDir, 0)

        Dim pRspWs As IRasterWorkspace2

        pRspWs = pWs
        nBand = 1
        CreateRasterSurf = pRspWs.CreateRasterDataset(sName, sFormat, pOrigin, nCol, nRow, cellsizeX, cellsizeY, nBand, ePixelType, pSR, bPerm)
    End Function
    ''' <summary>
    ''' Fetches band number band (counted from 0) and returns it as IRawPixels for direct pixel
    ''' block reads and writes; errors reach the caller.
    ''' </summary>
    Public Function GetRawPixels(ByVal pRDS As ESRI.ArcGIS.Geodatabase.IRasterDataset, ByVal band As Long) As ESRI.ArcGIS.DataSourcesRaster.IRawPixels
        Dim pRasterBandCollection As IRasterBandCollection = pRDS
        Dim pRasterBand As IRasterBand
        pRasterBand = pRasterBandCollection.Item(band)


        GetRawPixels = pRasterBand
    End Function
    ''' <summary>
    ''' Opens a folder as a raster workspace without error handling, unlike OpenRasterWorkspace, so
    ''' a bad folder raises to the caller.
    ''' </summary>
    Public Function GetRasterWorkspace(ByVal sWKSName As String) As ESRI.ArcGIS.DataSourcesRaster.IRasterWorkspace
        Dim pWSF As ESRI.ArcGIS.Geodatabase.IWorkspaceFactory
        Dim pRWKS As ESRI.ArcGIS.DataSourcesRaster.IRasterWorkspace

        pWSF = New ESRI.ArcGIS.DataSourcesRaster.RasterWorkspaceFactory
        pRWKS = pWSF.OpenFromFile(sWKSName, 0)
        GetRasterWorkspace = pRWKS
    End Function

    ''' <summary>
    ''' Opens a raster by name and raises on failure; DeleteFile uses the error-swallowing
    ''' OpenRasterDataset2 instead.
    ''' </summary>
    Public Function GetRasterDataset(ByVal sDir As String, ByVal sName As String) As ESRI.ArcGIS.Geodatabase.IRasterDataset
        Dim pRWKS As ESRI.ArcGIS.DataSourcesRaster.IRasterWorkspace
        pRWKS = GetRasterWorkspace(sDir)
        GetRasterDataset = pRWKS.OpenRasterDataset(sName)
    End Function

    ''' <summary>
    ''' Tries prefix &amp; 1, prefix &amp; 2 and so on until the workspace no longer opens a class
    ''' of that name. An empty prefix becomes "ai". For example, if ai1 opens and ai2 raises, "ai2"
    ''' is returned.
    ''' </summary>
    Public Function GetUniqueFeatureClassName(ByVal pWS As ESRI.ArcGIS.Geodatabase.IFeatureWorkspace, Optional ByVal sPrefix As String = "") As String
        On Error GoTo ErrHandler

        Dim bFound As Boolean
        Dim pFC As IFeatureClass
        Dim lCnt As Long
        Dim sName As String
        Dim sExt As String
        Dim sNamePrefix As String
        Dim pDS As IDataset

        If sPrefix <> "" Then
            sNamePrefix = sPrefix
        Else
            sNamePrefix = "ai"
        End If

        lCnt = 1
        bFound = False

        pDS = pWS
        ' Shapefile workspaces store classes as files, so ".shp" is added and the test and the
        ' returned name both include it.
        If InStr(UCase(pDS.Category), "SHAPEFILE") > 0 Then
            sExt = ".shp"
        Else
            sExt = ""
        End If

        Do While Not bFound
            sName = sNamePrefix & Format(lCnt) & sExt
            pFC = pWS.OpenFeatureClass(sName)
            If pFC Is Nothing Then
                bFound = True
            Else
                lCnt += 1
            End If
        Loop

CleanUp:
        GetUniqueFeatureClassName = sName
        Exit Function

' Opening a missing class raises, so jumping to CleanUp returns the name that just failed to open,
' which is the free one.
ErrHandler:
        'error means file not found, so the file name is unique
        Resume CleanUp
    End Function

    ''' <summary>
    ''' Overwrites both parts of the single error slot; there is no queue, so a later call replaces
    ''' an earlier error.
    ''' </summary>
    Public Sub SetError(ByVal code As Long, ByVal sMsg As String)
        m_lErrorCode = code
        m_sErrorMsg = sMsg
    End Sub

    ''' <summary>
    ''' Reading the message does not clear it, unlike GetErrorCode.
    ''' </summary>
    Public Function GetErrorMessage() As String
        GetErrorMessage = m_sErrorMsg
    End Function

    ''' <summary>
    ''' Returns the stored code and resets it to 0, so a second call returns 0 while the message
    ''' stays.
    ''' </summary>
    Public Function GetErrorCode() As Long
        GetErrorCode = m_lErrorCode

        m_lErrorCode = 0
    End Function

    ''' <summary>
    ''' Reads a whole band into one pixel block and returns plane 0 as a safe array. The ByRef
    ''' optionals receive the width, height, pixel type and mean cell sizes. On error the result is
    ''' Nothing after logging.
    ''' </summary>
    Public Function ReadRasterPixelsSafeArray(ByVal pRaster As ESRI.ArcGIS.Geodatabase.IRaster, _
                       Optional ByVal iRasterBand As Integer = 0, _
                       Optional ByRef ppNumCols As Double = 0, _
                       Optional ByRef ppNumRows As Double = 0, _
                       Optional ByRef ppPixelType As ESRI.ArcGIS.Geodatabase.rstPixelType = 0, _
                       Optional ByRef ppCellSizeX As Double = 0, _
                       Optional ByRef ppCellSizeY As Double = 0) As Object
        On Error GoTo ErrHandler
        Dim pRasterBandCollection As IRasterBandCollection = pRaster
        Dim pRasterBand As IRasterBand
        pRasterBand = pRasterBandCollection.Item(iRasterBand)
        Dim pRawPixels As IRawPixels = pRasterBand
        Dim pRasProps As IRasterProps = pRawPixels
        Dim pLowerLeft As IPnt
        Dim pPoint As IPnt
        Dim pPixelBlock As IPixelBlock
        Dim nc As Double = pRasProps.Width
        Dim nr As Double = pRasProps.Height
        ppNumCols = nc
        ppNumRows = nr
        ppPixelType = pRasProps.PixelType
        ppCellSizeX = pRasProps.MeanCellSize.X
        ppCellSizeY = pRasProps.MeanCellSize.Y
        ' Despite the variable name, this point holds the block size: width nc by height nr, e.g.
        ' 100 by 50 for a 100-column, 50-row raster.
        pLowerLeft = New DblPnt
        pLowerLeft.X = nc
        pLowerLeft.Y = nr
        pPixelBlock = pRawPixels.CreatePixelBlock(pLowerLeft)
        ' Pixel (0, 0) is the raster's top-left cell, so together with the full-size block the
        ' read covers every pixel.
        pPoint = New DblPnt
        pPoint.X = 0
        pPoint.Y = 0
        pRawPixels.Read(pPoint, pPixelBlock)
        ' Returning here skips the handler, so the error lines run only after a failure.
        Return pPixelBlock.SafeArray(0)
ErrHandler:
        Debug.Assert(False)
        Debug.Write("ReadRasterPixels_ERR: " & Err.Description)
    End Function

    ''' <summary>
    ''' Returns the path before the last backslash, e.g. "C:\a\b.txt" gives "C:\a". If there is no
    ''' backslash, or the only one is the first character, i ends at 0 or 1 and the result stays
    ''' empty.
    ''' </summary>
    Private Function priv_FileDir(ByVal sPath As String) As String
        '/* --------------------------------------------------------------------
        '// TableDir
        '//
        '// Return the full path portion of a file specification string
        '//-------------------------------------------------------------------- */

        On Error GoTo ErrHandler

        Dim i As Integer
        For i = Len(sPath) To 1 Step -1
            Dim s As String
            s = Mid(sPath, i, 1)
            If s = "\" Then Exit For
        Next
        If i > 1 Then
            priv_FileDir = Mid(sPath, 1, i - 1)
        End If
        Exit Function

ErrHandler:
        Debug.Assert(False)
        Debug.Write("TableDir_ERR: " & Err.Description)
        Exit Function

    End Function

    ''' <summary>
    ''' Removes table tableNameToDel from the Access database DBName when the user agrees or silent
    ''' is True. failed is False after a delete or when the table is absent, and True when the user
    ''' declines. A missing database file throws before anything is opened.
    ''' </summary>
    Public Shared Sub DeleteTableInDB(ByVal DBName As String, ByVal tableNameToDel As String, Optional ByVal silent As Boolean = False, Optional ByRef failed As Boolean = False)
        Dim cat As ADOX.Catalog
        cat = New ADOX.Catalog
        Dim convCon As ADODB.Connection
        Dim fso

        fso = CreateObject("Scripting.FileSystemObject")
        If fso.FileExists(DBName) Then
            convCon = New ADODB.Connection
            ' This ADODB connection feeds the ADOX catalog that performs the delete; it must be
            ' closed on every exit path below.
            convCon.Open("Provider=Microsoft.Jet.OLEDB.4.0;Data Source=" + DBName + ";", "", "", -1)

            cat.ActiveConnection = convCon

        Else
            Throw New Exception("unable to create MODSIM table in Database. " + DBName + " does not exist")
        End If

        Dim rows() As DataRow
        Dim dt As DataTable
        Dim conAdoNet As OleDbConnection
        conAdoNet = New OleDbConnection
        conAdoNet.ConnectionString = "Provider=Microsoft.Jet.OLEDB.4.0;Data source=" & DBName
        conAdoNet.Open()
        ' The restriction array filters the schema to user tables only ("TABLE" in the type
        ' column), so system tables and views are not matched.
        dt = conAdoNet.GetOleDbSchemaTable(OleDb.OleDbSchemaGuid.Tables, _
                                            New Object() {Nothing, Nothing, Nothing, "TABLE"})
        conAdoNet.Close()
        ' Single quotes are doubled so a name like O'Brien stays one literal inside the filter
        ' expression.
        rows = dt.Select("TABLE_NAME = '" & Replace(tableNameToDel, "'", "''") & "'")

        If rows.Length > 0 Then
            Dim result As System.Windows.Forms.DialogResult
            If silent = False Then
                result = System.Windows.Forms.MessageBox.Show("table " & tableNameToDel & " found in the database.  Do you want to overwrite the table?", "MODSIM DB Table", System.Windows.Forms.MessageBoxButtons.YesNo)
            Else
                result = System.Windows.Forms.DialogResult.Yes
            End If


            If result = System.Windows.Forms.DialogResult.Yes Then
                'delete table here
                Dim table As ADOX.Table
                ' Table names are compared in upper case, so the delete finds the table whatever
                ' its stored case.
                For Each table In cat.Tables
                    If UCase(table.Name) = UCase(tableNameToDel) Then
                        cat.Tables.Delete(table.Name)
                        Exit For
                    End If
                Next
            Else
                ' The caller sees failed = True and should not write the table.
                failed = True
                convCon.Close()
                Exit Sub
            End If
        End If
        convCon.Close()
        failed = False
    End Sub

    ''' <summary>
    ''' Scans only the feature-class datasets of the workspace and compares names exactly, with case
    ''' mattering. The scan continues after a match, so its cost grows with the number of classes.
    ''' </summary>
    Public Shared Function DataSetExist(ByVal BuffWorkspace As IWorkspace, ByVal dataSetName As String) As Boolean
        Dim enumDataset As IEnumDataset
        Dim dSet As IDataset
        Dim Exist As Boolean

        Exist = False

        enumDataset = BuffWorkspace.Datasets(esriDatasetType.esriDTFeatureClass)

        dSet = enumDataset.Next

        Do Until dSet Is Nothing

            If dSet.Name = dataSetName Then
                Exist = True
            End If

            dSet = enumDataset.Next
        Loop

        DataSetExist = Exist

    End Function

    ''' <summary>
    ''' Deletes the first feature class whose name matches exactly and returns. If none matches, a
    ''' message box reports the failure and the caller gets no other signal.
    ''' </summary>
    Public Shared Sub DeleteDataSet(ByVal BuffWorkspace As IWorkspace, ByVal dataSetName As String)
        Dim enumDataset As IEnumDataset
        Dim dSet As IDataset

        enumDataset = BuffWorkspace.Datasets(esriDatasetType.esriDTFeatureClass)

        dSet = enumDataset.Next

        Do Until dSet Is Nothing

            If dSet.Name = dataSetName Then

                dSet.Delete()

                Exit Sub
            End If

            dSet = enumDataset.Next
        Loop

        System.Windows.Forms.MessageBox.Show("Delete dataset " & dataSetName & " failed")

    End Sub

End Class
