' Stand-in for the river network model that hosts this code (Melvorix.Modsim): the model, its
' nodes, links, time series and time steps, with the members that src calls.
Namespace Melvorix.Modsim.ModsimModel
    Public Enum TypeIndexes
        StartDates
        ModsimTimeStepIndex
    End Enum

    Public Class Model
        Public mInfo As New ModelInfo
        Public TimeStepManager As New TimeStepManager

        Public Function FindNode(ByVal name As String) As Node
            Throw New NotImplementedException("Melvorix.Modsim Model.FindNode stand-in")
        End Function

        Public Function FindLink(ByVal name As String) As Link
            Throw New NotImplementedException("Melvorix.Modsim Model.FindLink stand-in")
        End Function

        Public Shared Sub FireOnMessageGlobal(ByVal msg As String)
            Throw New NotImplementedException("Melvorix.Modsim Model.FireOnMessageGlobal stand-in")
        End Sub

        Public Shared Sub FireOnErrorGlobal(ByVal msg As String)
            Throw New NotImplementedException("Melvorix.Modsim Model.FireOnErrorGlobal stand-in")
        End Sub
    End Class

    Public Class ModelInfo
        Public CurrentModelTimeStepIndex As Integer
    End Class

    Public Class TimeStepManager
        Public noModelTimeSteps As Integer

        Public Function Index2Date(ByVal index As Integer, ByVal type As TypeIndexes) As Date
            Throw New NotImplementedException("Melvorix.Modsim TimeStepManager.Index2Date stand-in")
        End Function

        Public Function Index2EndDate(ByVal index As Integer, ByVal type As TypeIndexes) As Date
            Throw New NotImplementedException("Melvorix.Modsim TimeStepManager.Index2EndDate stand-in")
        End Function
    End Class

    Public Class Node
        Public name As String
        Public Tag As Object
        Public m As New NodeSeries
        Public mnInfo As New NodeInfo
    End Class

    Public Class NodeSeries
        Public adaDemandsM As TimeSeries
        Public adaInflowsM As TimeSeries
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

    Public Class TimeSeries
        Public VariesByYear As Boolean

        Public Sub New(ByVal variesByYear As Boolean)
            Me.VariesByYear = variesByYear
        End Sub

        Public Function GetTable() As DataTable
            Throw New NotImplementedException("Melvorix.Modsim TimeSeries.GetTable stand-in")
        End Function

        Public Sub SetTable(ByVal table As DataTable)
            Throw New NotImplementedException("Melvorix.Modsim TimeSeries.SetTable stand-in")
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
