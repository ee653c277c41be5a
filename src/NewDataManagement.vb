Public Class NewDataManagement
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

End Class
