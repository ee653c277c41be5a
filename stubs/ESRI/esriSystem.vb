' Stand-in for the GIS host program's ESRI.ArcGIS.esriSystem and Catalog: arrays, property sets,
' UIDs, clone and name objects, and the catalog interfaces, with the members that src calls.
Imports ESRI.ArcGIS.Geodatabase

Namespace ESRI.ArcGIS.esriSystem
    Public Interface IArray
        ReadOnly Property Count As Integer
        ReadOnly Property Element(ByVal index As Integer) As Object
        Sub RemoveAll()
    End Interface

    Public Interface IPropertySet
        Sub SetProperty(ByVal name As String, ByVal value As Object)
    End Interface

    Public Interface IClone
        Function Clone() As IClone
    End Interface

    Public Interface IName
        Function Open() As Object
    End Interface

    Public Class PropertySet
        Implements IPropertySet

        Private ReadOnly m_values As New Dictionary(Of String, Object)(StringComparer.OrdinalIgnoreCase)

        Public Sub SetProperty(ByVal name As String, ByVal value As Object) Implements IPropertySet.SetProperty
            m_values(name) = value
        End Sub

        Public Function GetProperty(ByVal name As String) As Object
            Dim value As Object = Nothing
            m_values.TryGetValue(name, value)
            Return value
        End Function
    End Class

    Public Class ArrayClass
        Implements IArray

        Public ReadOnly Items As New List(Of Object)

        Public ReadOnly Property Count As Integer Implements IArray.Count
            Get
                Return Items.Count
            End Get
        End Property

        Public ReadOnly Property Element(ByVal index As Integer) As Object Implements IArray.Element
            Get
                Return Items(index)
            End Get
        End Property

        Public Sub RemoveAll() Implements IArray.RemoveAll
            Items.Clear()
        End Sub
    End Class

    Public Class UID
        Public Property Value As Object
    End Class
End Namespace

Namespace ESRI.ArcGIS.Catalog
    Public Interface IGxDatabase
        ReadOnly Property Workspace As IWorkspace
    End Interface

    Public Interface IGxCatalog
        Function GetObjectFromFullName(ByVal name As String, ByRef numFound As Integer) As Object
    End Interface

    Public Interface IGxRemoteDatabaseFolder
        ReadOnly Property Path As String
    End Interface

    ''' <summary>
    ''' The host's catalog of connections. Here no database server is connected, so no name is
    ''' found: GetObjectFromFullName answers Nothing with no object found.
    ''' </summary>
    Public Class GxCatalog
        Implements IGxCatalog

        Public Function GetObjectFromFullName(ByVal name As String, ByRef numFound As Integer) As Object Implements IGxCatalog.GetObjectFromFullName
            numFound = 0
            Return Nothing
        End Function
    End Class
End Namespace
