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

    Private m_app As ESRI.ArcGIS.Framework.IApplication

    ''' <summary>
    ''' The form of the host's application, whose map holds the layers the settings name.
    ''' </summary>
    Public Sub New(ByVal m_app As ESRI.ArcGIS.Framework.IApplication)
        Me.New()
        Me.m_app = m_app
    End Sub

    ''' <summary>
    ''' The ANN input buffers database: the working directory joined to its file name.
    ''' </summary>
    Public ReadOnly Property BuffersDatabase() As String
        Get
            Return OutPath.Text & TextBoxBuffersDatabase.Text
        End Get
    End Property

    ''' <summary>
    ''' The database file behind the named layer of the map, or "" when the map has no such layer.
    ''' </summary>
    Public Function GetDBNameForLayer(ByVal layerName As String) As String
        Dim layer As ESRI.ArcGIS.Carto.IFeatureLayer = GISUtilities.GetLayer(m_app, layerName, True)
        If layer Is Nothing Then Return ""
        Return CType(layer.FeatureClass, ESRI.ArcGIS.Geodatabase.IDataset).Workspace.PathName
    End Function

    ''' <summary>
    ''' The table behind the named layer of the map, or "" when the map has no such layer.
    ''' </summary>
    Public Function GetDBTableNameForLayer(ByVal layerName As String) As String
        Dim layer As ESRI.ArcGIS.Carto.IFeatureLayer = GISUtilities.GetLayer(m_app, layerName, True)
        If layer Is Nothing Then Return ""
        Return CType(layer.FeatureClass, ESRI.ArcGIS.Geodatabase.IDataset).Name
    End Function

    Private Sub ButtonBrowseWorkingDir_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonBrowseWorkingDir.Click
        Dim folderDialog As New System.Windows.Forms.FolderBrowserDialog
        If folderDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            ' The buffers database name is joined to this folder, so it ends with a separator.
            OutPath.Text = folderDialog.SelectedPath & IO.Path.DirectorySeparatorChar
        End If
    End Sub

    Private Sub ButtonBrowseBuffersDatabase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonBrowseBuffersDatabase.Click
        Dim fileDialog As New System.Windows.Forms.OpenFileDialog With {.Filter = "Personal Geodatabase (*.mdb)|*.mdb"}
        If fileDialog.ShowDialog() = System.Windows.Forms.DialogResult.OK Then
            TextBoxBuffersDatabase.Text = IO.Path.GetFileName(fileDialog.FileName)
        End If
    End Sub

    Private Sub ButtonDone_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonDone.Click
        Me.Close()
    End Sub

End Class
