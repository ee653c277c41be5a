' Stand-in for the ADODB and ADOX COM libraries (Microsoft ActiveX Data Objects), with the members
' that src calls.
Namespace ADODB
    Public Class Connection
        Public Sub Open(Optional ByVal ConnectionString As String = "", Optional ByVal UserID As String = "", Optional ByVal Password As String = "", Optional ByVal Options As Integer = -1)
            Throw New NotImplementedException("ADODB.Connection.Open stand-in")
        End Sub
    End Class
End Namespace

Namespace ADOX
    Public Class Catalog
        Public Property ActiveConnection As Object

        Public Function Create(ByVal ConnectString As String) As Object
            Throw New NotImplementedException("ADOX.Catalog.Create stand-in")
        End Function

        Public ReadOnly Property Tables As Tables
            Get
                Throw New NotImplementedException("ADOX.Catalog.Tables stand-in")
            End Get
        End Property
    End Class

    Public Class Tables
        Implements IEnumerable

        Public Sub Delete(ByVal Item As Object)
            Throw New NotImplementedException("ADOX.Tables.Delete stand-in")
        End Sub

        Public Function GetEnumerator() As IEnumerator Implements IEnumerable.GetEnumerator
            Throw New NotImplementedException("ADOX.Tables stand-in")
        End Function
    End Class

    Public Class Table
        Public Property Name As String
    End Class
End Namespace
