Public Class NewScenario

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Public m_Name As String
    ''' <summary>
    ''' Closing via the title bar leaves this False and m_Name Nothing.
    ''' </summary>
    Public canceled As Boolean = False

    ''' <summary>
    ''' An empty text box still closes the form, returning an empty name.
    ''' </summary>
    Private Sub ButtonNewScenario_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonNewScenario.Click
        'Return text and close form
        m_Name = TextBoxNewScenName.Text
        Me.Close()
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        'Set Cancel flag and close form
        canceled = True
        Me.Close()
    End Sub
End Class
