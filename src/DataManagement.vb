Public Class DataManagement
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Controls are null until InitializeComponent runs; use them only after.
    ''' </summary>
    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Friend WithEvents TextBoxRasterPrestring As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxPrecipitationDatabase As System.Windows.Forms.TextBox

    ''' <summary>
    ''' The ANN input buffers database: the working directory joined to its file name.
    ''' </summary>
    Public ReadOnly Property BuffersDatabase() As String
        Get
            Return OutPath.Text & TextBoxBuffersDatabase.Text
        End Get
    End Property

    Public Function GetDBNameForLayer(ByVal layerName As String) As String
        Throw New NotImplementedException("DataManagement.GetDBNameForLayer needs the GIS host")
    End Function

    Public Function GetDBTableNameForLayer(ByVal layerName As String) As String
        Throw New NotImplementedException("DataManagement.GetDBTableNameForLayer needs the GIS host")
    End Function

End Class
