Partial Class NewScenario
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    Protected Overloads Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    Friend WithEvents GroupBoxScenarios As System.Windows.Forms.GroupBox
    Friend WithEvents ButtonNewScenario As System.Windows.Forms.Button
    Public WithEvents ComboBoxExistScenario As System.Windows.Forms.ComboBox
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TextBoxNewScenName As System.Windows.Forms.TextBox
    Public WithEvents CheckBoxCloneScen As System.Windows.Forms.CheckBox
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.GroupBoxScenarios = New System.Windows.Forms.GroupBox()
        Me.ButtonNewScenario = New System.Windows.Forms.Button()
        Me.ComboBoxExistScenario = New System.Windows.Forms.ComboBox()
        Me.CheckBoxCloneScen = New System.Windows.Forms.CheckBox()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TextBoxNewScenName = New System.Windows.Forms.TextBox()
        Me.GroupBoxScenarios.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBoxScenarios
        '
        Me.GroupBoxScenarios.Anchor = (((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right))
        Me.GroupBoxScenarios.Controls.Add(Me.TextBoxNewScenName)
        Me.GroupBoxScenarios.Controls.Add(Me.Label1)
        Me.GroupBoxScenarios.Controls.Add(Me.ButtonCancel)
        Me.GroupBoxScenarios.Controls.Add(Me.CheckBoxCloneScen)
        Me.GroupBoxScenarios.Controls.Add(Me.ButtonNewScenario)
        Me.GroupBoxScenarios.Controls.Add(Me.ComboBoxExistScenario)
        Me.GroupBoxScenarios.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBoxScenarios.Location = New System.Drawing.Point(4, 4)
        Me.GroupBoxScenarios.Name = "GroupBoxScenarios"
        Me.GroupBoxScenarios.Size = New System.Drawing.Size(326, 112)
        Me.GroupBoxScenarios.TabIndex = 5
        Me.GroupBoxScenarios.TabStop = False
        Me.GroupBoxScenarios.Text = "New Scenario Preferences"
        '
        'ButtonNewScenario
        '
        Me.ButtonNewScenario.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
        Me.ButtonNewScenario.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonNewScenario.ForeColor = System.Drawing.Color.Maroon
        Me.ButtonNewScenario.Location = New System.Drawing.Point(89, 88)
        Me.ButtonNewScenario.Name = "ButtonNewScenario"
        Me.ButtonNewScenario.Size = New System.Drawing.Size(64, 18)
        Me.ButtonNewScenario.TabIndex = 2
        Me.ButtonNewScenario.Text = "Create"
        '
        'ComboBoxExistScenario
        '
        Me.ComboBoxExistScenario.Anchor = ((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right)
        Me.ComboBoxExistScenario.Enabled = False
        Me.ComboBoxExistScenario.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboBoxExistScenario.ItemHeight = 12
        Me.ComboBoxExistScenario.Items.AddRange(New Object() {"None"})
        Me.ComboBoxExistScenario.Location = New System.Drawing.Point(102, 60)
        Me.ComboBoxExistScenario.Name = "ComboBoxExistScenario"
        Me.ComboBoxExistScenario.Size = New System.Drawing.Size(212, 20)
        Me.ComboBoxExistScenario.TabIndex = 0
        '
        'CheckBoxCloneScen
        '
        Me.CheckBoxCloneScen.Enabled = False
        Me.CheckBoxCloneScen.Location = New System.Drawing.Point(14, 60)
        Me.CheckBoxCloneScen.Name = "CheckBoxCloneScen"
        Me.CheckBoxCloneScen.Size = New System.Drawing.Size(84, 24)
        Me.CheckBoxCloneScen.TabIndex = 4
        Me.CheckBoxCloneScen.Text = "Clone Existing"
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = (System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right)
        Me.ButtonCancel.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonCancel.ForeColor = System.Drawing.Color.Maroon
        Me.ButtonCancel.Location = New System.Drawing.Point(179, 88)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(64, 18)
        Me.ButtonCancel.TabIndex = 5
        Me.ButtonCancel.Text = "Cancel"
        '
        'Label1
        '
        Me.Label1.Location = New System.Drawing.Point(14, 28)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(98, 14)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "New Scenario Name:"
        '
        'TextBoxNewScenName
        '
        Me.TextBoxNewScenName.Location = New System.Drawing.Point(116, 24)
        Me.TextBoxNewScenName.Name = "TextBoxNewScenName"
        Me.TextBoxNewScenName.Size = New System.Drawing.Size(180, 18)
        Me.TextBoxNewScenName.TabIndex = 7
        Me.TextBoxNewScenName.Text = ""
        '
        'NewScenario
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(334, 122)
        Me.Controls.Add(Me.GroupBoxScenarios)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedToolWindow
        Me.Name = "NewScenario"
        Me.Text = "NewScenario"
        Me.GroupBoxScenarios.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
