Partial Class ANNProcessingPreReqs
    Inherits System.Windows.Forms.UserControl

    'UserControl1 overrides dispose to clean up the component list.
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

    Friend WithEvents ButtonAssignGridID As System.Windows.Forms.Button
    Friend WithEvents ButtonAssignPumping As System.Windows.Forms.Button
    Public WithEvents CheckBoxPreR_Pumping As System.Windows.Forms.CheckBox
    Public WithEvents CheckBoxPreR_NodesIDAssigned As System.Windows.Forms.CheckBox
    Friend WithEvents ProgressBarPreR As System.Windows.Forms.ProgressBar


    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.ButtonAssignGridID = New System.Windows.Forms.Button
        Me.ButtonAssignPumping = New System.Windows.Forms.Button
        Me.CheckBoxPreR_Pumping = New System.Windows.Forms.CheckBox
        Me.CheckBoxPreR_NodesIDAssigned = New System.Windows.Forms.CheckBox
        Me.ProgressBarPreR = New System.Windows.Forms.ProgressBar()
        Me.SuspendLayout()
        '
        'ButtonAssignGridID
        '
        Me.ButtonAssignGridID.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonAssignGridID.ForeColor = System.Drawing.Color.Maroon
        Me.ButtonAssignGridID.Location = New System.Drawing.Point(244, 4)
        Me.ButtonAssignGridID.Name = "ButtonAssignGridID"
        Me.ButtonAssignGridID.Size = New System.Drawing.Size(64, 17)
        Me.ButtonAssignGridID.TabIndex = 29
        Me.ButtonAssignGridID.Text = "Assign-Sync"
        Me.ButtonAssignGridID.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'ButtonAssignPumping
        '
        Me.ButtonAssignPumping.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonAssignPumping.ForeColor = System.Drawing.Color.Maroon
        Me.ButtonAssignPumping.Location = New System.Drawing.Point(252, 20)
        Me.ButtonAssignPumping.Name = "ButtonAssignPumping"
        Me.ButtonAssignPumping.Size = New System.Drawing.Size(40, 17)
        Me.ButtonAssignPumping.TabIndex = 27
        Me.ButtonAssignPumping.Text = "Assign"
        Me.ButtonAssignPumping.TextAlign = System.Drawing.ContentAlignment.BottomCenter
        '
        'CheckBoxPreR_Pumping
        '
        Me.CheckBoxPreR_Pumping.AutoCheck = False
        Me.CheckBoxPreR_Pumping.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBoxPreR_Pumping.ForeColor = System.Drawing.SystemColors.ControlDark
        Me.CheckBoxPreR_Pumping.Location = New System.Drawing.Point(4, 20)
        Me.CheckBoxPreR_Pumping.Name = "CheckBoxPreR_Pumping"
        Me.CheckBoxPreR_Pumping.Size = New System.Drawing.Size(256, 18)
        Me.CheckBoxPreR_Pumping.TabIndex = 26
        Me.CheckBoxPreR_Pumping.Text = "GW return area-buffer IDs available in Pumping wells "
        '
        'CheckBoxPreR_NodesIDAssigned
        '
        Me.CheckBoxPreR_NodesIDAssigned.AutoCheck = False
        Me.CheckBoxPreR_NodesIDAssigned.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBoxPreR_NodesIDAssigned.ForeColor = System.Drawing.SystemColors.ControlDark
        Me.CheckBoxPreR_NodesIDAssigned.Location = New System.Drawing.Point(4, 4)
        Me.CheckBoxPreR_NodesIDAssigned.Name = "CheckBoxPreR_NodesIDAssigned"
        Me.CheckBoxPreR_NodesIDAssigned.Size = New System.Drawing.Size(240, 18)
        Me.CheckBoxPreR_NodesIDAssigned.TabIndex = 25
        Me.CheckBoxPreR_NodesIDAssigned.Text = "GW Return Area ID available in MODSIM Nodes"
        '
        'ProgressBarPreR
        '
        Me.ProgressBarPreR.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ProgressBarPreR.Location = New System.Drawing.Point(0, 40)
        Me.ProgressBarPreR.Name = "ProgressBarPreR"
        Me.ProgressBarPreR.Size = New System.Drawing.Size(312, 8)
        Me.ProgressBarPreR.TabIndex = 30
        '
        'ANNProcessingPreReqs
        '
        Me.Controls.Add(Me.ProgressBarPreR)
        Me.Controls.Add(Me.ButtonAssignGridID)
        Me.Controls.Add(Me.ButtonAssignPumping)
        Me.Controls.Add(Me.CheckBoxPreR_Pumping)
        Me.Controls.Add(Me.CheckBoxPreR_NodesIDAssigned)
        Me.Name = "ANNProcessingPreReqs"
        Me.Size = New System.Drawing.Size(312, 48)
        Me.ResumeLayout(False)

    End Sub

End Class
