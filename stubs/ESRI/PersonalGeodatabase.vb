' Stand-in for the GIS host program's personal geodatabase (ESRI.ArcGIS.Geodatabase and
' DataSourcesGDB): the same SQLite file that the OleDb stand-in opens, so SQL and GIS calls see the
' same tables. A feature class is a table with an OBJECTID, its fields, its shape as WKT text in
' SHAPE, and Shape_Length and Shape_Area kept current; GDB_ObjectClasses keeps each class's ID and
' shape type.
Imports System.Globalization
Imports System.Runtime.InteropServices
Imports ESRI.ArcGIS.esriSystem
Imports ESRI.ArcGIS.Geometry
Imports Mono.Data.Sqlite

Namespace ESRI.ArcGIS.Geodatabase
    ''' <summary>The SQLite side of a personal geodatabase file.</summary>
    Friend NotInheritable Class Gdb
        Private Shared ReadOnly Inv As CultureInfo = CultureInfo.InvariantCulture

        Public Shared Function Path(ByVal file As String) As String
            Return If(file, "").Replace("\"c, IO.Path.DirectorySeparatorChar)
        End Function

        Public Shared Function Run(ByVal file As String, ByVal sql As String, ByVal ParamArray values() As Object) As Integer
            Using c As New SqliteConnection("Data Source=" & Path(file) & ";Version=3;")
                c.Open()
                Using cmd As New SqliteCommand(sql, c)
                    For Each v As Object In values
                        cmd.Parameters.Add(New SqliteParameter() With {.Value = ToSqlite(v)})
                    Next
                    Return cmd.ExecuteNonQuery()
                End Using
            End Using
        End Function

        ''' <summary>The rows of a query, each value as SQLite holds it.</summary>
        Public Shared Function Rows(ByVal file As String, ByVal sql As String, ByVal ParamArray values() As Object) As List(Of Object())
            Dim result As New List(Of Object())
            Using c As New SqliteConnection("Data Source=" & Path(file) & ";Version=3;")
                c.Open()
                Using cmd As New SqliteCommand(sql, c)
                    For Each v As Object In values
                        cmd.Parameters.Add(New SqliteParameter() With {.Value = ToSqlite(v)})
                    Next
                    Using r As SqliteDataReader = cmd.ExecuteReader()
                        While r.Read()
                            Dim row(r.FieldCount - 1) As Object
                            r.GetValues(row)
                            result.Add(row)
                        End While
                    End Using
                End Using
            End Using
            Return result
        End Function

        Public Shared Function ToSqlite(ByVal value As Object) As Object
            If value Is Nothing Then Return DBNull.Value
            If TypeOf value Is Boolean Then Return If(CBool(value), 1L, 0L)
            If TypeOf value Is Date Then Return CDate(value).ToString("yyyy-MM-dd HH:mm:ss", Inv)
            If TypeOf value Is Single Then Return Double.Parse(CSng(value).ToString("R", Inv), Inv)
            If TypeOf value Is IGeometry Then Return Shapes.ToWkt(CType(value, IGeometry))
            Return value
        End Function

        Public Shared Function TableExists(ByVal file As String, ByVal table As String) As Boolean
            Return Rows(file, "SELECT name FROM sqlite_master WHERE type = 'table' AND name = ? COLLATE NOCASE", table).Count > 0
        End Function

        ''' <summary>
        ''' The class's ID, shape type and whether its shapes have M and Z values, registered when
        ''' the class is first opened.
        ''' </summary>
        Public Shared Function ClassInfo(ByVal file As String, ByVal table As String) As Object()
            Run(file, "CREATE TABLE IF NOT EXISTS GDB_ObjectClasses (ID INTEGER PRIMARY KEY, Name TEXT COLLATE NOCASE UNIQUE, ShapeType INTEGER)")
            For Each column As String In {"HasM", "HasZ"}
                If Rows(file, "SELECT 1 FROM pragma_table_info('GDB_ObjectClasses') WHERE name = ?", column).Count = 0 Then Run(file, "ALTER TABLE GDB_ObjectClasses ADD " & column & " BOOLEAN")
            Next
            Dim found As List(Of Object()) = Rows(file, "SELECT ID, ShapeType, IFNULL(HasM, 0), IFNULL(HasZ, 0) FROM GDB_ObjectClasses WHERE Name = ?", table)
            If found.Count = 0 Then
                Dim first As List(Of Object()) = Rows(file, "SELECT SHAPE FROM [" & table & "] WHERE SHAPE IS NOT NULL LIMIT 1")
                Dim type As esriGeometryType = If(first.Count = 0, esriGeometryType.esriGeometryNull, Shapes.FromWkt(CStr(first(0)(0))).GeometryType)
                Run(file, "INSERT INTO GDB_ObjectClasses (ID, Name, ShapeType) VALUES ((SELECT IFNULL(max(ID), 0) + 1 FROM GDB_ObjectClasses), ?, ?)", table, CInt(type))
                found = Rows(file, "SELECT ID, ShapeType, IFNULL(HasM, 0), IFNULL(HasZ, 0) FROM GDB_ObjectClasses WHERE Name = ?", table)
            End If
            Return found(0)
        End Function
    End Class

    ''' <summary>A personal geodatabase: the database file behind it.</summary>
    Public Class Workspace
        Implements IWorkspace, IFeatureWorkspace, IWorkspaceEdit, IDataset

        Friend ReadOnly File As String

        Friend Sub New(ByVal file As String)
            If Not IO.File.Exists(Gdb.Path(file)) Then Throw New COMException("Workspace or data source not found: " & file)
            Me.File = file
        End Sub

        Public ReadOnly Property PathName As String Implements IWorkspace.PathName
            Get
                Return File
            End Get
        End Property

        Private ReadOnly Property DatasetWorkspace As IWorkspace Implements IDataset.Workspace
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property ConnectionProperties As IPropertySet Implements IWorkspace.ConnectionProperties
            Get
                Dim p As New PropertySet
                p.SetProperty("DATABASE", File)
                Return p
            End Get
        End Property

        Public ReadOnly Property Datasets(ByVal datasetType As esriDatasetType) As IEnumDataset Implements IWorkspace.Datasets
            Get
                Dim classes As New List(Of IDataset)
                ' The dataset type is ignored: every table with a SHAPE column is listed as a
                ' feature class and no other table is, whereas ArcObjects lists the datasets of
                ' the requested type.
                For Each row As Object() In Gdb.Rows(File, "SELECT name FROM sqlite_master WHERE type = 'table' ORDER BY name")
                    If Gdb.Rows(File, "SELECT 1 FROM pragma_table_info(?) WHERE name = 'SHAPE' COLLATE NOCASE", row(0)).Count > 0 Then classes.Add(New FeatureClass(Me, CStr(row(0))))
                Next
                Return New EnumDataset(classes)
            End Get
        End Property

        Public Function OpenFeatureClass(ByVal name As String) As IFeatureClass Implements IFeatureWorkspace.OpenFeatureClass
            If Not Gdb.TableExists(File, name) Then Throw New COMException("The feature class " & name & " was not found.")
            Return New FeatureClass(Me, name)
        End Function

        ''' <summary>Makes the table of a new feature class from its fields.</summary>
        Public Function CreateFeatureClass(ByVal name As String, ByVal fields As IFields, ByVal clsid As UID, ByVal extclsid As UID, ByVal featureType As esriFeatureType, ByVal shapeFieldName As String, ByVal configKeyword As String) As IFeatureClass Implements IFeatureWorkspace.CreateFeatureClass
            ' clsid, extclsid, featureType, shapeFieldName and configKeyword are not used, the
            ' shape column is always SHAPE, and each field keeps only its name and type, so alias,
            ' length, precision and nullability are lost; ArcObjects stores all of these.
            Dim columns As New List(Of String) From {"OBJECTID INTEGER PRIMARY KEY"}
            Dim shape As New GeometryDef
            For i As Integer = 0 To fields.FieldCount - 1
                Dim f As IField = fields.Field(i)
                If f.Type = esriFieldType.esriFieldTypeGeometry Then
                    shape = CType(f.GeometryDef, GeometryDef)
                ElseIf f.Type <> esriFieldType.esriFieldTypeOID AndAlso Not {"Shape_Length", "Shape_Area"}.Contains(f.Name, StringComparer.OrdinalIgnoreCase) Then
                    columns.Add("[" & f.Name & "] " & Field.SqlType(f.Type))
                End If
            Next
            columns.AddRange({"SHAPE TEXT", "Shape_Length DOUBLE", "Shape_Area DOUBLE"})
            Gdb.Run(File, "CREATE TABLE [" & name & "] (" & String.Join(", ", columns) & ")")
            Gdb.ClassInfo(File, name)
            Gdb.Run(File, "UPDATE GDB_ObjectClasses SET ShapeType = ?, HasM = ?, HasZ = ? WHERE Name = ?", CInt(shape.GeometryType), shape.HasM, shape.HasZ, name)
            Return New FeatureClass(Me, name)
        End Function

        Public Function OpenFeatureDataset(ByVal name As String) As IFeatureDataset Implements IFeatureWorkspace.OpenFeatureDataset
            ' Always throws, as this stub holds no feature datasets; ArcObjects opens the named
            ' dataset when it exists.
            Throw New COMException("The feature dataset " & name & " was not found.")
        End Function

        Private editing As Boolean

        ''' <summary>Edits are written as they are made, so a session holds no lock on the file.</summary>
        Public Sub StartEditing(ByVal withUndoRedo As Boolean) Implements IWorkspaceEdit.StartEditing
            editing = True
        End Sub

        Public Sub StopEditing(ByVal saveEdits As Boolean) Implements IWorkspaceEdit.StopEditing
            ' With saveEdits False nothing is rolled back, since each Store or InsertFeature has
            ' already reached the file; ArcObjects discards the session's edits.
            editing = False
        End Sub

        Public Function IsBeingEdited() As Boolean Implements IWorkspaceEdit.IsBeingEdited
            Return editing
        End Function

        Public ReadOnly Property Category As String Implements IDataset.Category
            Get
                Return "Personal Geodatabase"
            End Get
        End Property

        Public ReadOnly Property Name As String Implements IDataset.Name
            Get
                Return IO.Path.GetFileName(Gdb.Path(File))
            End Get
        End Property

        Public Sub Delete() Implements IDataset.Delete
            IO.File.Delete(Gdb.Path(File))
        End Sub
    End Class

    Public Class EnumDataset
        Implements IEnumDataset

        Private ReadOnly m_items As List(Of IDataset)
        Private m_next As Integer

        Friend Sub New(ByVal items As List(Of IDataset))
            m_items = items
        End Sub

        Public Function [Next]() As IDataset Implements IEnumDataset.Next
            If m_next >= m_items.Count Then Return Nothing
            m_next += 1
            Return m_items(m_next - 1)
        End Function
    End Class

    ''' <summary>A feature class: its table in the workspace's file.</summary>
    Public Class FeatureClass
        Implements IFeatureClass, IDataset, IGeoDataset, IObjectClass, ITable

        Friend ReadOnly Workspace As Workspace
        Friend ReadOnly Table As String

        Private ReadOnly Property DatasetWorkspace As IWorkspace Implements IDataset.Workspace
            Get
                Return Workspace
            End Get
        End Property

        Friend Sub New(ByVal workspace As Workspace, ByVal table As String)
            Me.Workspace = workspace
            Me.Table = table
        End Sub

        Public ReadOnly Property Fields As IFields Implements IFeatureClass.Fields
            Get
                Dim result As New FieldsClass
                Dim info As Object() = Gdb.ClassInfo(Workspace.File, Table)
                For Each row As Object() In Gdb.Rows(Workspace.File, "SELECT name, type FROM pragma_table_info(?) ORDER BY cid", Table)
                    Dim f As Field = Field.FromColumn(CStr(row(0)), CStr(row(1)))
                    If f.Type = esriFieldType.esriFieldTypeGeometry Then f.GeometryDef = New GeometryDef With {.GeometryType = CType(CInt(info(1)), esriGeometryType), .HasM = CLng(info(2)) <> 0, .HasZ = CLng(info(3)) <> 0}
                    result.AddField(f)
                Next
                Return result
            End Get
        End Property

        Public Function FindField(ByVal name As String) As Integer Implements IFeatureClass.FindField
            Return Fields.FindField(name)
        End Function

        Public Sub AddField(ByVal field As IField) Implements IFeatureClass.AddField
            If FindField(field.Name) >= 0 Then Throw New COMException("The field " & field.Name & " already exists.")
            Gdb.Run(Workspace.File, "ALTER TABLE [" & Table & "] ADD [" & field.Name & "] " & ESRI.ArcGIS.Geodatabase.Field.SqlType(field.Type))
        End Sub

        Public ReadOnly Property AliasName As String Implements IFeatureClass.AliasName, IObjectClass.AliasName
            Get
                Return Table
            End Get
        End Property

        Public ReadOnly Property FeatureClassID As Integer Implements IFeatureClass.FeatureClassID, IObjectClass.ObjectClassID
            Get
                Return CInt(Gdb.ClassInfo(Workspace.File, Table)(0))
            End Get
        End Property

        Public ReadOnly Property ShapeFieldName As String Implements IFeatureClass.ShapeFieldName
            Get
                Return "SHAPE"
            End Get
        End Property

        Public ReadOnly Property ShapeType As esriGeometryType Implements IFeatureClass.ShapeType
            Get
                Return CType(CInt(Gdb.ClassInfo(Workspace.File, Table)(1)), esriGeometryType)
            End Get
        End Property

        ''' <summary>The features that meet the filter's where clause and its spatial relation.</summary>
        Public Function Search(ByVal filter As ISpatialFilter, ByVal recycling As Boolean) As IFeatureCursor Implements IFeatureClass.Search
            ' recycling is ignored and GeometryField is not read: all matching rows are read at
            ' once and each becomes its own Feature, whereas an ArcObjects cursor fetches rows as
            ' it moves and, when recycling, reuses one feature object.
            Dim where As String = If(filter Is Nothing OrElse String.IsNullOrEmpty(filter.WhereClause), "", " WHERE " & filter.WhereClause)
            Dim fieldList As IFields = Fields
            Dim features As New List(Of IFeature)
            For Each row As Object() In Gdb.Rows(Workspace.File, "SELECT * FROM [" & Table & "]" & where & " ORDER BY OBJECTID")
                Dim f As New Feature(Me, fieldList, row)
                If filter Is Nothing OrElse filter.Geometry Is Nothing OrElse CType(filter, SpatialFilter).Matches(f.Shape) Then features.Add(f)
            Next
            Return New FeatureCursor(Me, features)
        End Function

        Public Function FeatureCount(ByVal filter As ISpatialFilter) As Integer Implements IFeatureClass.FeatureCount
            Return CType(Search(filter, False), FeatureCursor).Count
        End Function

        Public Function CreateFeatureBuffer() As IFeatureBuffer Implements IFeatureClass.CreateFeatureBuffer
            Dim fieldList As IFields = Fields
            Dim values(fieldList.FieldCount - 1) As Object
            Return New Feature(Me, fieldList, values)
        End Function

        Public Function Insert(ByVal useBuffering As Boolean) As IFeatureCursor Implements IFeatureClass.Insert
            ' useBuffering is ignored: the cursor starts empty and each InsertFeature writes its
            ' row at once, where an ArcObjects buffered insert cursor may hold rows until Flush.
            Return New FeatureCursor(Me, New List(Of IFeature))
        End Function

        Public ReadOnly Property Category As String Implements IDataset.Category
            Get
                Return "Personal Geodatabase Feature Class"
            End Get
        End Property

        Public ReadOnly Property Name As String Implements IDataset.Name
            Get
                Return Table
            End Get
        End Property

        ''' <summary>Drops the class; a shapefile's file goes with it.</summary>
        Public Sub Delete() Implements IDataset.Delete
            If Gdb.Path(Workspace.File).EndsWith(".shp", StringComparison.OrdinalIgnoreCase) Then
                IO.File.Delete(Gdb.Path(Workspace.File))
                Return
            End If
            Gdb.Run(Workspace.File, "DROP TABLE [" & Table & "]")
            Gdb.Run(Workspace.File, "DELETE FROM GDB_ObjectClasses WHERE Name = ?", Table)
        End Sub

        Public ReadOnly Property SpatialReference As ISpatialReference Implements IGeoDataset.SpatialReference
            Get
                ' Always Nothing, whereas ArcObjects returns the class's spatial reference; this
                ' stub stores none.
                Return Nothing
            End Get
        End Property
    End Class

    ''' <summary>A row of a feature class; also the buffer a new row is made in.</summary>
    Public Class Feature
        Implements IFeature, IFeatureBuffer

        Private ReadOnly m_class As FeatureClass
        Private ReadOnly m_fields As IFields
        Private ReadOnly m_values As Object()

        Friend Sub New(ByVal featureClass As FeatureClass, ByVal fields As IFields, ByVal values As Object())
            m_class = featureClass
            m_fields = fields
            m_values = values
        End Sub

        Public ReadOnly Property [Class] As IObjectClass Implements IFeature.Class
            Get
                Return m_class
            End Get
        End Property

        Public ReadOnly Property Fields As IFields Implements IFeature.Fields, IFeatureBuffer.Fields
            Get
                Return m_fields
            End Get
        End Property

        Public ReadOnly Property HasOID As Boolean Implements IFeature.HasOID
            Get
                Return True
            End Get
        End Property

        Public ReadOnly Property OID As Integer Implements IFeature.OID
            Get
                Return CInt(m_values(m_fields.FindField("OBJECTID")))
            End Get
        End Property

        Public Property Value(ByVal index As Integer) As Object Implements IFeature.Value, IFeatureBuffer.Value
            Get
                If index = m_fields.FindField("SHAPE") Then Return Shape
                Dim v As Object = m_values(index)
                If v Is Nothing Then Return DBNull.Value
                If TypeOf v Is Long AndAlso CLng(v) >= Integer.MinValue AndAlso CLng(v) <= Integer.MaxValue Then Return CInt(v)
                Return v
            End Get
            Set(ByVal value As Object)
                m_values(index) = Gdb.ToSqlite(value)
            End Set
        End Property

        Public Property Shape As IGeometry Implements IFeature.Shape, IFeatureBuffer.Shape
            Get
                Dim wkt As Object = m_values(m_fields.FindField("SHAPE"))
                Return If(wkt Is Nothing OrElse IsDBNull(wkt), Nothing, Shapes.FromWkt(CStr(wkt)))
            End Get
            Set(ByVal value As IGeometry)
                m_values(m_fields.FindField("SHAPE")) = Shapes.ToWkt(value)
            End Set
        End Property

        ''' <summary>The columns and values that a store writes, with the shape's length and area.</summary>
        Private Function Columns(ByRef values As List(Of Object)) As List(Of String)
            Dim names As New List(Of String)
            values = New List(Of Object)
            For i As Integer = 0 To m_fields.FieldCount - 1
                Dim name As String = m_fields.Field(i).Name
                If {"OBJECTID", "Shape_Length", "Shape_Area"}.Contains(name, StringComparer.OrdinalIgnoreCase) Then Continue For
                names.Add("[" & name & "]")
                values.Add(If(m_values(i), DBNull.Value))
            Next
            names.AddRange({"Shape_Length", "Shape_Area"})
            values.AddRange({Shapes.Length(Shape), Shapes.Area(Shape)})
            Return names
        End Function

        Public Sub Store() Implements IFeature.Store
            Dim values As List(Of Object) = Nothing
            Dim names As List(Of String) = Columns(values)
            values.Add(OID)
            Gdb.Run(m_class.Workspace.File, "UPDATE [" & m_class.Table & "] SET " & String.Join(", ", names.Select(Function(n) n & " = ?")) & " WHERE OBJECTID = ?", values.ToArray())
        End Sub

        Friend Function Insert() As Integer
            Dim values As List(Of Object) = Nothing
            Dim names As List(Of String) = Columns(values)
            Dim oid As Integer = CInt(Gdb.Rows(m_class.Workspace.File, "SELECT IFNULL(max(OBJECTID), 0) + 1 FROM [" & m_class.Table & "]")(0)(0))
            values.Insert(0, oid)
            Gdb.Run(m_class.Workspace.File, "INSERT INTO [" & m_class.Table & "] (OBJECTID, " & String.Join(", ", names) & ") VALUES (" & String.Join(", ", values.Select(Function(n) "?")) & ")", values.ToArray())
            Return oid
        End Function
    End Class

    Public Class FeatureCursor
        Implements IFeatureCursor

        Private ReadOnly m_class As FeatureClass
        Private ReadOnly m_features As List(Of IFeature)
        Private m_next As Integer

        Friend Sub New(ByVal featureClass As FeatureClass, ByVal features As List(Of IFeature))
            m_class = featureClass
            m_features = features
        End Sub

        Friend ReadOnly Property Count As Integer
            Get
                Return m_features.Count
            End Get
        End Property

        Public Function NextFeature() As IFeature Implements IFeatureCursor.NextFeature
            If m_next >= m_features.Count Then Return Nothing
            m_next += 1
            Return m_features(m_next - 1)
        End Function

        Public Function InsertFeature(ByVal buffer As IFeatureBuffer) As Object Implements IFeatureCursor.InsertFeature
            Return CType(buffer, Feature).Insert()
        End Function

        ''' <summary>Rows are written when stored or inserted, so there is nothing left to write.</summary>
        Public Sub Flush() Implements IFeatureCursor.Flush
        End Sub
    End Class

    Public Class SpatialFilter
        Implements ISpatialFilter

        Public Property Geometry As IGeometry Implements ISpatialFilter.Geometry
        Public Property GeometryField As String Implements ISpatialFilter.GeometryField
        Public Property SpatialRel As esriSpatialRelEnum Implements ISpatialFilter.SpatialRel
        Public Property WhereClause As String Implements ISpatialFilter.WhereClause

        ''' <summary>Whether the filter's geometry stands in its relation to the feature's shape.</summary>
        Friend Function Matches(ByVal shape As IGeometry) As Boolean
            If shape Is Nothing Then Return False
            Dim q = Shapes.ToNts(Geometry), f = Shapes.ToNts(shape)
            Select Case SpatialRel
                Case esriSpatialRelEnum.esriSpatialRelContains : Return q.Contains(f)
                Case esriSpatialRelEnum.esriSpatialRelWithin : Return q.Within(f)
                Case esriSpatialRelEnum.esriSpatialRelTouches : Return q.Touches(f)
                Case esriSpatialRelEnum.esriSpatialRelOverlaps : Return q.Overlaps(f)
                Case esriSpatialRelEnum.esriSpatialRelCrosses : Return q.Crosses(f)
                ' Every other relation is tested as exact intersection; ArcObjects compares only
                ' envelopes for esriSpatialRelEnvelopeIntersects and reads a relation description
                ' for esriSpatialRelRelation, which this filter does not have.
                Case Else : Return q.Intersects(f)
            End Select
        End Function
    End Class

    Public Class SpatialFilterClass
        Inherits SpatialFilter
    End Class

    Public Class FieldsClass
        Implements IFields, IFieldsEdit

        Private ReadOnly m_fields As New List(Of IField)

        Public Sub AddField(ByVal field As IField) Implements IFieldsEdit.AddField
            m_fields.Add(field)
        End Sub

        Public ReadOnly Property Field(ByVal index As Integer) As IField Implements IFields.Field
            Get
                Return m_fields(index)
            End Get
        End Property

        Public ReadOnly Property FieldCount As Integer Implements IFields.FieldCount
            Get
                Return m_fields.Count
            End Get
        End Property

        Public Function FindField(ByVal name As String) As Integer Implements IFields.FindField
            Return m_fields.FindIndex(Function(f) String.Equals(f.Name, name, StringComparison.OrdinalIgnoreCase))
        End Function
    End Class

    Public Class Field
        Implements IField, IFieldEdit, IClone

        Public Property Name As String Implements IFieldEdit.Name, IField.Name
        Public Property AliasName As String Implements IFieldEdit.AliasName
        Public Property Type As esriFieldType Implements IFieldEdit.Type, IField.Type
        Public Property GeometryDef As IGeometryDef Implements IFieldEdit.GeometryDef, IField.GeometryDef
        Public Property Editable As Boolean = True Implements IFieldEdit.Editable
        Public Property IsNullable As Boolean = True Implements IFieldEdit.IsNullable
        Public Property Length As Integer Implements IFieldEdit.Length
        Public Property Precision As Integer Implements IFieldEdit.Precision
        Public Property Scale As Integer Implements IFieldEdit.Scale

        Private ReadOnly Property ReadAliasName As String Implements IField.AliasName
            Get
                Return If(AliasName, Name)
            End Get
        End Property

        Public Function Clone() As IClone Implements IClone.Clone
            Return CType(MemberwiseClone(), Field)
        End Function

        ''' <summary>The column type that stores a field of this type, in the OleDb stand-in's names.</summary>
        Friend Shared Function SqlType(ByVal type As esriFieldType) As String
            Select Case type
                Case esriFieldType.esriFieldTypeInteger, esriFieldType.esriFieldTypeOID : Return "INTEGER"
                Case esriFieldType.esriFieldTypeDouble : Return "DOUBLE"
                Case esriFieldType.esriFieldTypeDate : Return "DATETIME"
                Case esriFieldType.esriFieldTypeGeometry : Return "TEXT"
                Case Else : Return "TEXT COLLATE NOCASE"
            End Select
        End Function

        Friend Shared Function FromColumn(ByVal name As String, ByVal sqlType As String) As Field
            Dim t As esriFieldType = esriFieldType.esriFieldTypeString
            Select Case sqlType.Split(" "c, "("c)(0).ToUpperInvariant()
                Case "INTEGER", "INT", "SMALLINT", "TINYINT", "LONG" : t = esriFieldType.esriFieldTypeInteger
                Case "DOUBLE", "SINGLE", "REAL", "FLOAT", "NUMERIC", "DECIMAL" : t = esriFieldType.esriFieldTypeDouble
                Case "DATETIME", "DATE" : t = esriFieldType.esriFieldTypeDate
            End Select
            If String.Equals(name, "OBJECTID", StringComparison.OrdinalIgnoreCase) Then t = esriFieldType.esriFieldTypeOID
            If String.Equals(name, "SHAPE", StringComparison.OrdinalIgnoreCase) Then t = esriFieldType.esriFieldTypeGeometry
            Return New Field With {.Name = name, .Type = t}
        End Function
    End Class

    Public Class FieldClass
        Inherits Field
    End Class

    Public Class GeometryDef
        Implements IGeometryDef, IGeometryDefEdit

        Public Property GeometryType As esriGeometryType Implements IGeometryDefEdit.GeometryType
        Public Property HasM As Boolean Implements IGeometryDefEdit.HasM, IGeometryDef.HasM
        Public Property HasZ As Boolean Implements IGeometryDefEdit.HasZ, IGeometryDef.HasZ
        Public Property SpatialReference As ISpatialReference Implements IGeometryDefEdit.SpatialReference
    End Class
End Namespace

Namespace ESRI.ArcGIS.DataSourcesGDB
    ''' <summary>Opens personal geodatabases: the DATABASE property or the file names the file.</summary>
    Public Class AccessWorkspaceFactory
        Implements Geodatabase.IWorkspaceFactory

        Public Function Open(ByVal connectionProperties As IPropertySet, ByVal hWnd As Integer) As Geodatabase.IWorkspace Implements Geodatabase.IWorkspaceFactory.Open
            Return New Geodatabase.Workspace(CStr(CType(connectionProperties, PropertySet).GetProperty("DATABASE")))
        End Function

        Public Function OpenFromFile(ByVal fileName As String, ByVal hWnd As Integer) As Geodatabase.IWorkspace Implements Geodatabase.IWorkspaceFactory.OpenFromFile
            Return New Geodatabase.Workspace(fileName)
        End Function

        Public Function IsWorkspace(ByVal fileName As String) As Boolean Implements Geodatabase.IWorkspaceFactory.IsWorkspace
            Return IO.File.Exists(Geodatabase.Gdb.Path(fileName))
        End Function

        ''' <summary>Makes the empty geodatabase name.mdb in the folder.</summary>
        Public Function Create(ByVal parentDirectory As String, ByVal name As String, ByVal connectionProperties As IPropertySet, ByVal hWnd As Integer) As Geodatabase.IWorkspaceName Implements Geodatabase.IWorkspaceFactory.Create
            Dim file As String = IO.Path.Combine(Geodatabase.Gdb.Path(parentDirectory), name & If(name.EndsWith(".mdb", StringComparison.OrdinalIgnoreCase), "", ".mdb"))
            If IO.File.Exists(file) Then Throw New COMException("The geodatabase " & file & " already exists.")
            ' connectionProperties is ignored and the new file is empty, which SQLite opens as an
            ' empty database; ArcObjects makes an Access database holding the geodatabase system
            ' tables, while here GDB_ObjectClasses appears only when ClassInfo first runs.
            IO.File.WriteAllBytes(file, New Byte() {})
            Dim properties As New PropertySet
            properties.SetProperty("DATABASE", file)
            Return New Geodatabase.WorkspaceName With {.ConnectionProperties = properties, .WorkspaceFactoryProgID = "esriDataSourcesGDB.AccessWorkspaceFactory.1"}
        End Function
    End Class

    Public Class AccessWorkspaceFactoryClass
        Inherits AccessWorkspaceFactory
    End Class

    ''' <summary>No SDE server is to be had: every connection answers that it does not exist.</summary>
    Public Class SdeWorkspaceFactory
        Implements Geodatabase.IWorkspaceFactory

        Public Function Open(ByVal connectionProperties As IPropertySet, ByVal hWnd As Integer) As Geodatabase.IWorkspace Implements Geodatabase.IWorkspaceFactory.Open
            Throw New COMException("The SDE server was not found.")
        End Function

        Public Function OpenFromFile(ByVal fileName As String, ByVal hWnd As Integer) As Geodatabase.IWorkspace Implements Geodatabase.IWorkspaceFactory.OpenFromFile
            Throw New COMException("The SDE connection " & fileName & " was not found.")
        End Function

        Public Function IsWorkspace(ByVal fileName As String) As Boolean Implements Geodatabase.IWorkspaceFactory.IsWorkspace
            Return False
        End Function

        Public Function Create(ByVal parentDirectory As String, ByVal name As String, ByVal connectionProperties As IPropertySet, ByVal hWnd As Integer) As Geodatabase.IWorkspaceName Implements Geodatabase.IWorkspaceFactory.Create
            Throw New COMException("The SDE server was not found.")
        End Function
    End Class
End Namespace
