' Stand-in for the Jet/ACE OLE DB provider (System.Data.OleDb), compiled into src's assembly.
Namespace Global.System.Data.OleDb
    Public Enum OleDbType
        [Date] = 7
    End Enum

    Public NotInheritable Class OleDbSchemaGuid
        Public Shared ReadOnly Tables As Guid = New Guid("c8b52229-5cf3-11ce-ade5-00aa0044773d")
    End Class

    Public Class OleDbConnection
        Public Property ConnectionString As String
        Public ReadOnly Property State As ConnectionState
            Get
                Return ConnectionState.Closed
            End Get
        End Property
        Public Sub Open()
            Throw New NotImplementedException("OleDbConnection stand-in")
        End Sub
        Public Sub Close()
        End Sub
        Public Function GetOleDbSchemaTable(ByVal schema As Guid, ByVal restrictions As Object()) As DataTable
            Throw New NotImplementedException("OleDbConnection stand-in")
        End Function
    End Class

    Public Class OleDbParameter
        Public Property Value As Object
    End Class

    Public Class OleDbParameterCollection
        Public Sub Clear()
        End Sub
        Public Function AddWithValue(ByVal name As String, ByVal value As Object) As OleDbParameter
            Throw New NotImplementedException("OleDb stand-in")
        End Function
        Public Function Add(ByVal name As String, ByVal type As OleDbType) As OleDbParameter
            Throw New NotImplementedException("OleDb stand-in")
        End Function
    End Class

    Public Class OleDbCommand
        Public Property Connection As OleDbConnection
        Public Property CommandText As String
        Public ReadOnly Property Parameters As New OleDbParameterCollection
        Public Sub New()
        End Sub
        Public Sub New(ByVal text As String, ByVal connection As OleDbConnection)
            CommandText = text
            Me.Connection = connection
        End Sub
        Public Function ExecuteNonQuery() As Integer
            Throw New NotImplementedException("OleDbCommand stand-in")
        End Function
    End Class

    Public Class OleDbDataAdapter
        Public Property SelectCommand As OleDbCommand
        Public Function Fill(ByVal dataSet As DataSet, ByVal tableName As String) As Integer
            Throw New NotImplementedException("OleDbDataAdapter stand-in")
        End Function
    End Class

    Public Class OleDbCommandBuilder
        Public Sub New(ByVal adapter As OleDbDataAdapter)
        End Sub
    End Class
End Namespace
