' Stand-in for the river network model that hosts this code (Melvorix.Modsim): an in-memory model
' that the host builds, with its nodes and links by name, link flows, the nodes' demand and inflow
' time series, the time steps, and the shared message and error events; members that src calls,
' and those the host needs to build it.
Namespace Melvorix.Modsim.ModsimModel
    Public Enum TypeIndexes
        StartDates
        ModsimTimeStepIndex
    End Enum

    Public Delegate Sub GlobalMessageHandler(ByVal msg As String)

    Public Class Model
        Public mInfo As New ModelInfo
        Public TimeStepManager As New TimeStepManager
        Private ReadOnly nodes As New Dictionary(Of String, Node)(StringComparer.OrdinalIgnoreCase)
        Private ReadOnly links As New Dictionary(Of String, Link)(StringComparer.OrdinalIgnoreCase)

        Public Shared Event OnMessageGlobal As GlobalMessageHandler
        Public Shared Event OnErrorGlobal As GlobalMessageHandler

        Public Function AddNode(ByVal name As String) As Node
            Dim n As New Node With {.name = name}
            nodes(name) = n
            Return n
        End Function

        Public Function AddLink(ByVal name As String) As Link
            Dim l As New Link
            links(name) = l
            Return l
        End Function

        ''' <summary>The node of that name, or Nothing.</summary>
        Public Function FindNode(ByVal name As String) As Node
            Dim n As Node = Nothing
            nodes.TryGetValue(name, n)
            Return n
        End Function

        Public Function FindLink(ByVal name As String) As Link
            Dim l As Link = Nothing
            links.TryGetValue(name, l)
            Return l
        End Function

        Public Shared Sub FireOnMessageGlobal(ByVal msg As String)
            RaiseEvent OnMessageGlobal(msg)
        End Sub

        Public Shared Sub FireOnErrorGlobal(ByVal msg As String)
            RaiseEvent OnErrorGlobal(msg)
        End Sub
    End Class

    Public Class ModelInfo
        Public CurrentModelTimeStepIndex As Integer
    End Class

    ''' <summary>The model's time steps, each from its start date up to its end date.</summary>
    Public Class TimeStepManager
        Private ReadOnly starts As New List(Of Date)
        Private ReadOnly ends As New List(Of Date)

        Public Sub AddTimeStep(ByVal startDate As Date, ByVal endDate As Date)
            starts.Add(startDate)
            ends.Add(endDate)
        End Sub

        Public ReadOnly Property noModelTimeSteps As Integer
            Get
                Return starts.Count
            End Get
        End Property

        Public Function Index2Date(ByVal index As Integer, ByVal type As TypeIndexes) As Date
            Return starts(index)
        End Function

        Public Function Index2EndDate(ByVal index As Integer, ByVal type As TypeIndexes) As Date
            Return ends(index)
        End Function
    End Class

    Public Class Node
        Public name As String
        Public Tag As Object = New NodeQuality
        Public m As New NodeSeries
        Public mnInfo As New NodeInfo
    End Class

    ''' <summary>What the host keeps in a node's Tag: its water-quality inputs.</summary>
    Public Class NodeQuality
        Public InflowConcentration As TimeSeries
    End Class

    Public Class NodeSeries
        Public adaDemandsM As New TimeSeries(False)
        Public adaInflowsM As New TimeSeries(False)
    End Class

    Public Class NodeInfo
        Public demLink As Link
        Public gwoutLink As Link
    End Class

    Public Class Link
        Public mlInfo As New LinkInfo
    End Class

    Public Class LinkInfo
        Public flow As Long
    End Class

    ''' <summary>A series of (Date, Value) rows.</summary>
    Public Class TimeSeries
        Public VariesByYear As Boolean
        Private m_table As DataTable

        Public Sub New(ByVal variesByYear As Boolean)
            Me.VariesByYear = variesByYear
            m_table = New DataTable("TimeSeries")
            m_table.Columns.Add("Date", GetType(Date))
            m_table.Columns.Add("Value", GetType(Double))
        End Sub

        ''' <summary>A copy of the series' rows.</summary>
        Public Function GetTable() As DataTable
            Return m_table.Copy()
        End Function

        Public Sub SetTable(ByVal table As DataTable)
            m_table = table.Copy()
        End Sub
    End Class
End Namespace

Namespace Melvorix.Modsim.NetworkUtils
    Public Class ModelOutputSupport
        ''' <summary>The path without its extension.</summary>
        Public Shared Function BaseNameString(ByVal fileName As String) As String
            Dim dot As Integer = fileName.LastIndexOf("."c)
            If dot > fileName.LastIndexOfAny({"\"c, "/"c}) Then Return fileName.Substring(0, dot)
            Return fileName
        End Function
    End Class
End Namespace
