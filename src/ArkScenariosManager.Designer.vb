Partial Public Class ArkScenariosManager
    Inherits System.Windows.Forms.UserControl

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.GroupBoxScenarios = New System.Windows.Forms.GroupBox
        Me.ButtonDelScenario = New System.Windows.Forms.Button
        Me.ButtonnewScenario = New System.Windows.Forms.Button
        Me.ButtonSaveScenario = New System.Windows.Forms.Button
        Me.ComboBoxActScenario = New System.Windows.Forms.ComboBox
        Me.GroupBox4 = New System.Windows.Forms.GroupBox
        Me.DataGridScnPrefs = New System.Windows.Forms.DataGrid
        Me.PanelAreas = New System.Windows.Forms.Panel
        Me.DataGridAreas = New System.Windows.Forms.DataGrid
        Me.CheckBoxIrrigPumping = New System.Windows.Forms.CheckBox
        Me.PanelCanals = New System.Windows.Forms.Panel
        Me.PanelCanalsGrid = New System.Windows.Forms.Panel
        Me.DataGridCanals = New System.Windows.Forms.DataGrid
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.DateTimePickerStopRech = New System.Windows.Forms.DateTimePicker
        Me.Label11 = New System.Windows.Forms.Label
        Me.DateTimePickerStartRech = New System.Windows.Forms.DateTimePicker
        Me.Label8 = New System.Windows.Forms.Label
        Me.GroupBox7 = New System.Windows.Forms.GroupBox
        Me.RadioButtonSeep_ANN = New System.Windows.Forms.RadioButton
        Me.RadioButtonSeep_Anal = New System.Windows.Forms.RadioButton
        Me.GroupBox6 = New System.Windows.Forms.GroupBox
        Me.RadioButtonRech_ANN = New System.Windows.Forms.RadioButton
        Me.RadioButtonRech_Anal = New System.Windows.Forms.RadioButton
        Me.ButtonCanalsExport = New System.Windows.Forms.Button
        Me.ButtonCanalsImport = New System.Windows.Forms.Button
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.TabControlPrefs = New System.Windows.Forms.TabControl
        Me.TabPageRechSeep = New System.Windows.Forms.TabPage
        Me.TabPageANNPrefs = New System.Windows.Forms.TabPage
        Me.TabControlANNPrefs = New System.Windows.Forms.TabControl
        Me.TabPageGW = New System.Windows.Forms.TabPage
        Me.ButtonANNSimulDataset = New System.Windows.Forms.Button
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.GroupBox5 = New System.Windows.Forms.GroupBox
        Me.TextBoxGWR_ANNBaseName = New System.Windows.Forms.TextBox
        Me.Label7 = New System.Windows.Forms.Label
        Me.TextBoxGWR_ANNBaseNameTRIB = New System.Windows.Forms.TextBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.ButtonBrowseANNs = New System.Windows.Forms.Button
        Me.CheckBoxANNPrefs = New System.Windows.Forms.CheckBox
        Me.TextBoxGWR_ANNFilesPath = New System.Windows.Forms.TextBox
        Me.Label3 = New System.Windows.Forms.Label
        Me.CheckBoxGWR_DBugOn = New System.Windows.Forms.CheckBox
        Me.TabPageResWQ = New System.Windows.Forms.TabPage
        Me.GroupBox9 = New System.Windows.Forms.GroupBox
        Me.ButtonBrowseRTransANNs = New System.Windows.Forms.Button
        Me.TextBoxRTrans_ANNBaseName = New System.Windows.Forms.TextBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.TextBoxRTran_ANNFilesPath = New System.Windows.Forms.TextBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.CheckBoxRTran_DBugOn = New System.Windows.Forms.CheckBox
        Me.TabPageRech = New System.Windows.Forms.TabPage
        Me.GroupBoxRechANN = New System.Windows.Forms.GroupBox
        Me.ButtonBrowseRechANNs = New System.Windows.Forms.Button
        Me.TextBoxRech_ExpPrefix = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.TextBoxRech_ANNPath = New System.Windows.Forms.TextBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.CheckBoxRech_ANNDebug = New System.Windows.Forms.CheckBox
        Me.TabPageChnLoss = New System.Windows.Forms.TabPage
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.ButtonBrowseChnLossANNs = New System.Windows.Forms.Button
        Me.TextBoxChnLoss_Basename = New System.Windows.Forms.TextBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.TextBoxChnLoss_ANNPath = New System.Windows.Forms.TextBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.CheckBoxChnLoss_DBugOn = New System.Windows.Forms.CheckBox
        Me.TabPageMODFLOW = New System.Windows.Forms.TabPage
        Me.ButtonMODFLOWConc = New System.Windows.Forms.Button
        Me.ButtonMODFLOWRiver = New System.Windows.Forms.Button
        Me.ButtonBrowseMODFLOWSolution = New System.Windows.Forms.Button
        Me.MODFLOWRiverFileName = New System.Windows.Forms.TextBox
        Me.Label24 = New System.Windows.Forms.Label
        Me.MODFLOWFileNameLabel = New System.Windows.Forms.TextBox
        Me.MODFLOWConcentrationFile = New System.Windows.Forms.TextBox
        Me.Label28 = New System.Windows.Forms.Label
        Me.Label16 = New System.Windows.Forms.Label
        Me.TabPageConstValues = New System.Windows.Forms.TabPage
        Me.GroupBox13 = New System.Windows.Forms.GroupBox
        Me.TextBoxSeepRedScenario = New System.Windows.Forms.TextBox
        Me.TextBoxDrainPercScenario = New System.Windows.Forms.TextBox
        Me.TextBoxRechPercentScenario = New System.Windows.Forms.TextBox
        Me.TextBoxPumpPercentScenario = New System.Windows.Forms.TextBox
        Me.ButtonApplyCnst = New System.Windows.Forms.Button
        Me.CheckBoxDrainScenario = New System.Windows.Forms.CheckBox
        Me.CheckBoxPumpScenario = New System.Windows.Forms.CheckBox
        Me.CheckBoxRechScenario = New System.Windows.Forms.CheckBox
        Me.CheckBoxSeepageScenario = New System.Windows.Forms.CheckBox
        Me.TabPageDrainPump = New System.Windows.Forms.TabPage
        Me.OpenFileDialog1 = New System.Windows.Forms.OpenFileDialog
        Me.ProgressBarScenarios = New System.Windows.Forms.ProgressBar
        Me.GroupBoxScenarios.SuspendLayout()
        Me.GroupBox4.SuspendLayout()
        CType(Me.DataGridScnPrefs, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelAreas.SuspendLayout()
        CType(Me.DataGridAreas, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.PanelCanals.SuspendLayout()
        Me.PanelCanalsGrid.SuspendLayout()
        CType(Me.DataGridCanals, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel1.SuspendLayout()
        Me.GroupBox7.SuspendLayout()
        Me.GroupBox6.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.TabControlPrefs.SuspendLayout()
        Me.TabPageRechSeep.SuspendLayout()
        Me.TabPageANNPrefs.SuspendLayout()
        Me.TabControlANNPrefs.SuspendLayout()
        Me.TabPageGW.SuspendLayout()
        Me.GroupBox3.SuspendLayout()
        Me.GroupBox5.SuspendLayout()
        Me.TabPageResWQ.SuspendLayout()
        Me.GroupBox9.SuspendLayout()
        Me.TabPageRech.SuspendLayout()
        Me.GroupBoxRechANN.SuspendLayout()
        Me.TabPageChnLoss.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.TabPageMODFLOW.SuspendLayout()
        Me.TabPageConstValues.SuspendLayout()
        Me.GroupBox13.SuspendLayout()
        Me.TabPageDrainPump.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBoxScenarios
        '
        Me.GroupBoxScenarios.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxScenarios.Controls.Add(Me.ButtonDelScenario)
        Me.GroupBoxScenarios.Controls.Add(Me.ButtonnewScenario)
        Me.GroupBoxScenarios.Controls.Add(Me.ButtonSaveScenario)
        Me.GroupBoxScenarios.Controls.Add(Me.ComboBoxActScenario)
        Me.GroupBoxScenarios.Controls.Add(Me.GroupBox4)
        Me.GroupBoxScenarios.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBoxScenarios.Location = New System.Drawing.Point(0, 0)
        Me.GroupBoxScenarios.Name = "GroupBoxScenarios"
        Me.GroupBoxScenarios.Size = New System.Drawing.Size(244, 112)
        Me.GroupBoxScenarios.TabIndex = 4
        Me.GroupBoxScenarios.TabStop = False
        Me.GroupBoxScenarios.Text = "Active Scenario"
        '
        'ButtonDelScenario
        '
        Me.ButtonDelScenario.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonDelScenario.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonDelScenario.ForeColor = System.Drawing.Color.Maroon
        Me.ButtonDelScenario.Location = New System.Drawing.Point(210, 12)
        Me.ButtonDelScenario.Name = "ButtonDelScenario"
        Me.ButtonDelScenario.Size = New System.Drawing.Size(33, 16)
        Me.ButtonDelScenario.TabIndex = 3
        Me.ButtonDelScenario.Text = "Del"
        '
        'ButtonnewScenario
        '
        Me.ButtonnewScenario.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonnewScenario.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonnewScenario.ForeColor = System.Drawing.Color.Maroon
        Me.ButtonnewScenario.Location = New System.Drawing.Point(139, 12)
        Me.ButtonnewScenario.Name = "ButtonnewScenario"
        Me.ButtonnewScenario.Size = New System.Drawing.Size(33, 16)
        Me.ButtonnewScenario.TabIndex = 2
        Me.ButtonnewScenario.Text = "New"
        '
        'ButtonSaveScenario
        '
        Me.ButtonSaveScenario.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonSaveScenario.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonSaveScenario.ForeColor = System.Drawing.Color.Maroon
        Me.ButtonSaveScenario.Location = New System.Drawing.Point(174, 12)
        Me.ButtonSaveScenario.Name = "ButtonSaveScenario"
        Me.ButtonSaveScenario.Size = New System.Drawing.Size(33, 16)
        Me.ButtonSaveScenario.TabIndex = 1
        Me.ButtonSaveScenario.Text = "Save"
        '
        'ComboBoxActScenario
        '
        Me.ComboBoxActScenario.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ComboBoxActScenario.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ComboBoxActScenario.Items.AddRange(New Object() {"None"})
        Me.ComboBoxActScenario.Location = New System.Drawing.Point(8, 12)
        Me.ComboBoxActScenario.Name = "ComboBoxActScenario"
        Me.ComboBoxActScenario.Size = New System.Drawing.Size(130, 20)
        Me.ComboBoxActScenario.TabIndex = 0
        '
        'GroupBox4
        '
        Me.GroupBox4.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox4.Controls.Add(Me.DataGridScnPrefs)
        Me.GroupBox4.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox4.ForeColor = System.Drawing.Color.Navy
        Me.GroupBox4.Location = New System.Drawing.Point(8, 36)
        Me.GroupBox4.Name = "GroupBox4"
        Me.GroupBox4.Size = New System.Drawing.Size(232, 72)
        Me.GroupBox4.TabIndex = 1
        Me.GroupBox4.TabStop = False
        Me.GroupBox4.Text = "Scenario General"
        '
        'DataGridScnPrefs
        '
        Me.DataGridScnPrefs.CaptionText = "Scenario Preferences"
        Me.DataGridScnPrefs.CaptionVisible = False
        Me.DataGridScnPrefs.DataMember = ""
        Me.DataGridScnPrefs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridScnPrefs.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.DataGridScnPrefs.Location = New System.Drawing.Point(3, 14)
        Me.DataGridScnPrefs.Name = "DataGridScnPrefs"
        Me.DataGridScnPrefs.RowHeaderWidth = 15
        Me.DataGridScnPrefs.Size = New System.Drawing.Size(226, 55)
        Me.DataGridScnPrefs.TabIndex = 0
        Me.DataGridScnPrefs.Tag = ""
        '
        'PanelAreas
        '
        Me.PanelAreas.Controls.Add(Me.DataGridAreas)
        Me.PanelAreas.Controls.Add(Me.CheckBoxIrrigPumping)
        Me.PanelAreas.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelAreas.Location = New System.Drawing.Point(0, 0)
        Me.PanelAreas.Name = "PanelAreas"
        Me.PanelAreas.Size = New System.Drawing.Size(230, 281)
        Me.PanelAreas.TabIndex = 1
        '
        'DataGridAreas
        '
        Me.DataGridAreas.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.DataGridAreas.CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DataGridAreas.CaptionText = "Scenarios Groundwater Active "
        Me.DataGridAreas.CaptionVisible = False
        Me.DataGridAreas.DataMember = ""
        Me.DataGridAreas.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DataGridAreas.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.DataGridAreas.Location = New System.Drawing.Point(0, 16)
        Me.DataGridAreas.Name = "DataGridAreas"
        Me.DataGridAreas.PreferredColumnWidth = 55
        Me.DataGridAreas.RowHeadersVisible = False
        Me.DataGridAreas.RowHeaderWidth = 15
        Me.DataGridAreas.Size = New System.Drawing.Size(232, 268)
        Me.DataGridAreas.TabIndex = 0
        '
        'CheckBoxIrrigPumping
        '
        Me.CheckBoxIrrigPumping.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.CheckBoxIrrigPumping.Location = New System.Drawing.Point(57, 2)
        Me.CheckBoxIrrigPumping.Name = "CheckBoxIrrigPumping"
        Me.CheckBoxIrrigPumping.Size = New System.Drawing.Size(117, 12)
        Me.CheckBoxIrrigPumping.TabIndex = 1
        Me.CheckBoxIrrigPumping.Text = "Pumped Water available for Irrigation"
        '
        'PanelCanals
        '
        Me.PanelCanals.Controls.Add(Me.PanelCanalsGrid)
        Me.PanelCanals.Controls.Add(Me.Panel1)
        Me.PanelCanals.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelCanals.Location = New System.Drawing.Point(0, 0)
        Me.PanelCanals.Name = "PanelCanals"
        Me.PanelCanals.Size = New System.Drawing.Size(230, 281)
        Me.PanelCanals.TabIndex = 0
        '
        'PanelCanalsGrid
        '
        Me.PanelCanalsGrid.Controls.Add(Me.DataGridCanals)
        Me.PanelCanalsGrid.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelCanalsGrid.Location = New System.Drawing.Point(0, 52)
        Me.PanelCanalsGrid.Name = "PanelCanalsGrid"
        Me.PanelCanalsGrid.Size = New System.Drawing.Size(230, 229)
        Me.PanelCanalsGrid.TabIndex = 2
        '
        'DataGridCanals
        '
        Me.DataGridCanals.CaptionFont = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DataGridCanals.CaptionText = "Recharge/Seepage"
        Me.DataGridCanals.CaptionVisible = False
        Me.DataGridCanals.DataMember = ""
        Me.DataGridCanals.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DataGridCanals.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.DataGridCanals.HeaderForeColor = System.Drawing.SystemColors.ControlText
        Me.DataGridCanals.Location = New System.Drawing.Point(0, 0)
        Me.DataGridCanals.Name = "DataGridCanals"
        Me.DataGridCanals.RowHeadersVisible = False
        Me.DataGridCanals.RowHeaderWidth = 15
        Me.DataGridCanals.Size = New System.Drawing.Size(230, 229)
        Me.DataGridCanals.TabIndex = 0
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.DateTimePickerStopRech)
        Me.Panel1.Controls.Add(Me.Label11)
        Me.Panel1.Controls.Add(Me.DateTimePickerStartRech)
        Me.Panel1.Controls.Add(Me.Label8)
        Me.Panel1.Controls.Add(Me.GroupBox7)
        Me.Panel1.Controls.Add(Me.GroupBox6)
        Me.Panel1.Controls.Add(Me.ButtonCanalsExport)
        Me.Panel1.Controls.Add(Me.ButtonCanalsImport)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(230, 52)
        Me.Panel1.TabIndex = 1
        '
        'DateTimePickerStopRech
        '
        Me.DateTimePickerStopRech.CustomFormat = "MM/dd"
        Me.DateTimePickerStopRech.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.DateTimePickerStopRech.Location = New System.Drawing.Point(196, 32)
        Me.DateTimePickerStopRech.Name = "DateTimePickerStopRech"
        Me.DateTimePickerStopRech.Size = New System.Drawing.Size(50, 17)
        Me.DateTimePickerStopRech.TabIndex = 7
        Me.DateTimePickerStopRech.Value = New Date(2007, 10, 31, 0, 0, 0, 0)
        '
        'Label11
        '
        Me.Label11.Location = New System.Drawing.Point(180, 36)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(13, 9)
        Me.Label11.TabIndex = 6
        Me.Label11.Text = "To:"
        '
        'DateTimePickerStartRech
        '
        Me.DateTimePickerStartRech.CustomFormat = "MM/dd"
        Me.DateTimePickerStartRech.Format = System.Windows.Forms.DateTimePickerFormat.Custom
        Me.DateTimePickerStartRech.Location = New System.Drawing.Point(128, 32)
        Me.DateTimePickerStartRech.Name = "DateTimePickerStartRech"
        Me.DateTimePickerStartRech.Size = New System.Drawing.Size(50, 17)
        Me.DateTimePickerStartRech.TabIndex = 5
        Me.DateTimePickerStartRech.Value = New Date(2007, 3, 1, 0, 0, 0, 0)
        '
        'Label8
        '
        Me.Label8.Location = New System.Drawing.Point(88, 32)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(40, 23)
        Me.Label8.TabIndex = 4
        Me.Label8.Text = "Recharge From:"
        '
        'GroupBox7
        '
        Me.GroupBox7.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox7.Controls.Add(Me.RadioButtonSeep_ANN)
        Me.GroupBox7.Controls.Add(Me.RadioButtonSeep_Anal)
        Me.GroupBox7.ForeColor = System.Drawing.Color.Maroon
        Me.GroupBox7.Location = New System.Drawing.Point(96, 0)
        Me.GroupBox7.Name = "GroupBox7"
        Me.GroupBox7.Size = New System.Drawing.Size(132, 32)
        Me.GroupBox7.TabIndex = 3
        Me.GroupBox7.TabStop = False
        Me.GroupBox7.Text = "Canal Seepage"
        '
        'RadioButtonSeep_ANN
        '
        Me.RadioButtonSeep_ANN.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RadioButtonSeep_ANN.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RadioButtonSeep_ANN.ForeColor = System.Drawing.Color.Navy
        Me.RadioButtonSeep_ANN.Location = New System.Drawing.Point(69, 10)
        Me.RadioButtonSeep_ANN.Name = "RadioButtonSeep_ANN"
        Me.RadioButtonSeep_ANN.Size = New System.Drawing.Size(59, 20)
        Me.RadioButtonSeep_ANN.TabIndex = 7
        Me.RadioButtonSeep_ANN.Text = "ANN Prediction"
        '
        'RadioButtonSeep_Anal
        '
        Me.RadioButtonSeep_Anal.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.RadioButtonSeep_Anal.Checked = True
        Me.RadioButtonSeep_Anal.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.RadioButtonSeep_Anal.ForeColor = System.Drawing.Color.Navy
        Me.RadioButtonSeep_Anal.Location = New System.Drawing.Point(7, 10)
        Me.RadioButtonSeep_Anal.Name = "RadioButtonSeep_Anal"
        Me.RadioButtonSeep_Anal.Size = New System.Drawing.Size(64, 20)
        Me.RadioButtonSeep_Anal.TabIndex = 6
        Me.RadioButtonSeep_Anal.TabStop = True
        Me.RadioButtonSeep_Anal.Text = "Analytical Calculation"
        '
        'GroupBox6
        '
        Me.GroupBox6.Controls.Add(Me.RadioButtonRech_ANN)
        Me.GroupBox6.Controls.Add(Me.RadioButtonRech_Anal)
        Me.GroupBox6.ForeColor = System.Drawing.Color.Maroon
        Me.GroupBox6.Location = New System.Drawing.Point(4, 0)
        Me.GroupBox6.Name = "GroupBox6"
        Me.GroupBox6.Size = New System.Drawing.Size(128, 32)
        Me.GroupBox6.TabIndex = 2
        Me.GroupBox6.TabStop = False
        Me.GroupBox6.Text = "Aquifer Recharge"
        '
        'RadioButtonRech_ANN
        '
        Me.RadioButtonRech_ANN.ForeColor = System.Drawing.Color.Navy
        Me.RadioButtonRech_ANN.Location = New System.Drawing.Point(64, 8)
        Me.RadioButtonRech_ANN.Name = "RadioButtonRech_ANN"
        Me.RadioButtonRech_ANN.Size = New System.Drawing.Size(60, 20)
        Me.RadioButtonRech_ANN.TabIndex = 7
        Me.RadioButtonRech_ANN.Text = "ANN Prediction"
        '
        'RadioButtonRech_Anal
        '
        Me.RadioButtonRech_Anal.Checked = True
        Me.RadioButtonRech_Anal.ForeColor = System.Drawing.Color.Navy
        Me.RadioButtonRech_Anal.Location = New System.Drawing.Point(4, 8)
        Me.RadioButtonRech_Anal.Name = "RadioButtonRech_Anal"
        Me.RadioButtonRech_Anal.Size = New System.Drawing.Size(64, 20)
        Me.RadioButtonRech_Anal.TabIndex = 6
        Me.RadioButtonRech_Anal.TabStop = True
        Me.RadioButtonRech_Anal.Text = "Analytical Calculation"
        '
        'ButtonCanalsExport
        '
        Me.ButtonCanalsExport.Font = New System.Drawing.Font("Arial", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonCanalsExport.ForeColor = System.Drawing.Color.Maroon
        Me.ButtonCanalsExport.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ButtonCanalsExport.Location = New System.Drawing.Point(48, 36)
        Me.ButtonCanalsExport.Name = "ButtonCanalsExport"
        Me.ButtonCanalsExport.Size = New System.Drawing.Size(36, 14)
        Me.ButtonCanalsExport.TabIndex = 1
        Me.ButtonCanalsExport.Text = "Export"
        '
        'ButtonCanalsImport
        '
        Me.ButtonCanalsImport.Font = New System.Drawing.Font("Arial", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.ButtonCanalsImport.ForeColor = System.Drawing.Color.Maroon
        Me.ButtonCanalsImport.ImageAlign = System.Drawing.ContentAlignment.BottomCenter
        Me.ButtonCanalsImport.Location = New System.Drawing.Point(8, 36)
        Me.ButtonCanalsImport.Name = "ButtonCanalsImport"
        Me.ButtonCanalsImport.Size = New System.Drawing.Size(36, 14)
        Me.ButtonCanalsImport.TabIndex = 0
        Me.ButtonCanalsImport.Text = "Import"
        '
        'GroupBox2
        '
        Me.GroupBox2.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox2.Controls.Add(Me.TabControlPrefs)
        Me.GroupBox2.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox2.ForeColor = System.Drawing.Color.Navy
        Me.GroupBox2.Location = New System.Drawing.Point(0, 108)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(244, 320)
        Me.GroupBox2.TabIndex = 6
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Scenario Preferences"
        '
        'TabControlPrefs
        '
        Me.TabControlPrefs.Controls.Add(Me.TabPageRechSeep)
        Me.TabControlPrefs.Controls.Add(Me.TabPageANNPrefs)
        Me.TabControlPrefs.Controls.Add(Me.TabPageMODFLOW)
        Me.TabControlPrefs.Controls.Add(Me.TabPageConstValues)
        Me.TabControlPrefs.Controls.Add(Me.TabPageDrainPump)
        Me.TabControlPrefs.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControlPrefs.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.0!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabControlPrefs.Location = New System.Drawing.Point(3, 14)
        Me.TabControlPrefs.Name = "TabControlPrefs"
        Me.TabControlPrefs.SelectedIndex = 0
        Me.TabControlPrefs.Size = New System.Drawing.Size(238, 303)
        Me.TabControlPrefs.TabIndex = 0
        '
        'TabPageRechSeep
        '
        Me.TabPageRechSeep.Controls.Add(Me.PanelCanals)
        Me.TabPageRechSeep.Location = New System.Drawing.Point(4, 18)
        Me.TabPageRechSeep.Name = "TabPageRechSeep"
        Me.TabPageRechSeep.Size = New System.Drawing.Size(230, 281)
        Me.TabPageRechSeep.TabIndex = 0
        Me.TabPageRechSeep.Text = "Rechage / Seepage [%]"
        '
        'TabPageANNPrefs
        '
        Me.TabPageANNPrefs.Controls.Add(Me.TabControlANNPrefs)
        Me.TabPageANNPrefs.Location = New System.Drawing.Point(4, 18)
        Me.TabPageANNPrefs.Name = "TabPageANNPrefs"
        Me.TabPageANNPrefs.Size = New System.Drawing.Size(230, 281)
        Me.TabPageANNPrefs.TabIndex = 4
        Me.TabPageANNPrefs.Text = "ANN Modeling"
        '
        'TabControlANNPrefs
        '
        Me.TabControlANNPrefs.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
                    Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TabControlANNPrefs.Controls.Add(Me.TabPageGW)
        Me.TabControlANNPrefs.Controls.Add(Me.TabPageResWQ)
        Me.TabControlANNPrefs.Controls.Add(Me.TabPageRech)
        Me.TabControlANNPrefs.Controls.Add(Me.TabPageChnLoss)
        Me.TabControlANNPrefs.Location = New System.Drawing.Point(2, 4)
        Me.TabControlANNPrefs.Name = "TabControlANNPrefs"
        Me.TabControlANNPrefs.SelectedIndex = 0
        Me.TabControlANNPrefs.Size = New System.Drawing.Size(229, 276)
        Me.TabControlANNPrefs.TabIndex = 21
        '
        'TabPageGW
        '
        Me.TabPageGW.Controls.Add(Me.ButtonANNSimulDataset)
        Me.TabPageGW.Controls.Add(Me.GroupBox3)
        Me.TabPageGW.Location = New System.Drawing.Point(4, 18)
        Me.TabPageGW.Name = "TabPageGW"
        Me.TabPageGW.Size = New System.Drawing.Size(221, 254)
        Me.TabPageGW.TabIndex = 0
        Me.TabPageGW.Text = "Stream-Aquifer"
        '
        'ButtonANNSimulDataset
        '
        Me.ButtonANNSimulDataset.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonANNSimulDataset.Location = New System.Drawing.Point(40, 184)
        Me.ButtonANNSimulDataset.Name = "ButtonANNSimulDataset"
        Me.ButtonANNSimulDataset.Size = New System.Drawing.Size(140, 16)
        Me.ButtonANNSimulDataset.TabIndex = 21
        Me.ButtonANNSimulDataset.Text = "Generate ANN Simulation Dataset"
        '
        'GroupBox3
        '
        Me.GroupBox3.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox3.Controls.Add(Me.GroupBox5)
        Me.GroupBox3.Controls.Add(Me.ButtonBrowseANNs)
        Me.GroupBox3.Controls.Add(Me.CheckBoxANNPrefs)
        Me.GroupBox3.Controls.Add(Me.TextBoxGWR_ANNFilesPath)
        Me.GroupBox3.Controls.Add(Me.Label3)
        Me.GroupBox3.Controls.Add(Me.CheckBoxGWR_DBugOn)
        Me.GroupBox3.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox3.ForeColor = System.Drawing.Color.Maroon
        Me.GroupBox3.Location = New System.Drawing.Point(2, 4)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(219, 176)
        Me.GroupBox3.TabIndex = 20
        Me.GroupBox3.TabStop = False
        Me.GroupBox3.Text = "ANN Trained in MATLAB"
        '
        'GroupBox5
        '
        Me.GroupBox5.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox5.Controls.Add(Me.TextBoxGWR_ANNBaseName)
        Me.GroupBox5.Controls.Add(Me.Label7)
        Me.GroupBox5.Controls.Add(Me.TextBoxGWR_ANNBaseNameTRIB)
        Me.GroupBox5.Controls.Add(Me.Label2)
        Me.GroupBox5.Location = New System.Drawing.Point(8, 66)
        Me.GroupBox5.Name = "GroupBox5"
        Me.GroupBox5.Size = New System.Drawing.Size(204, 60)
        Me.GroupBox5.TabIndex = 27
        Me.GroupBox5.TabStop = False
        Me.GroupBox5.Text = "Base-name"
        '
        'TextBoxGWR_ANNBaseName
        '
        Me.TextBoxGWR_ANNBaseName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxGWR_ANNBaseName.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBoxGWR_ANNBaseName.ForeColor = System.Drawing.Color.DarkBlue
        Me.TextBoxGWR_ANNBaseName.Location = New System.Drawing.Point(56, 4)
        Me.TextBoxGWR_ANNBaseName.Name = "TextBoxGWR_ANNBaseName"
        Me.TextBoxGWR_ANNBaseName.Size = New System.Drawing.Size(144, 18)
        Me.TextBoxGWR_ANNBaseName.TabIndex = 14
        Me.TextBoxGWR_ANNBaseName.Text = "All_Scen_GWR_v6Ark"
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label7.Location = New System.Drawing.Point(4, 38)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(47, 14)
        Me.Label7.TabIndex = 26
        Me.Label7.Text = "Tributaries"
        '
        'TextBoxGWR_ANNBaseNameTRIB
        '
        Me.TextBoxGWR_ANNBaseNameTRIB.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxGWR_ANNBaseNameTRIB.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBoxGWR_ANNBaseNameTRIB.ForeColor = System.Drawing.Color.DarkBlue
        Me.TextBoxGWR_ANNBaseNameTRIB.Location = New System.Drawing.Point(54, 26)
        Me.TextBoxGWR_ANNBaseNameTRIB.Name = "TextBoxGWR_ANNBaseNameTRIB"
        Me.TextBoxGWR_ANNBaseNameTRIB.Size = New System.Drawing.Size(146, 18)
        Me.TextBoxGWR_ANNBaseNameTRIB.TabIndex = 25
        Me.TextBoxGWR_ANNBaseNameTRIB.Text = "All_Scen_GWR_v6Trib"
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label2.Location = New System.Drawing.Point(4, 18)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(50, 14)
        Me.Label2.TabIndex = 15
        Me.Label2.Text = "Main River "
        '
        'ButtonBrowseANNs
        '
        Me.ButtonBrowseANNs.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonBrowseANNs.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.ButtonBrowseANNs.Location = New System.Drawing.Point(160, 22)
        Me.ButtonBrowseANNs.Name = "ButtonBrowseANNs"
        Me.ButtonBrowseANNs.Size = New System.Drawing.Size(52, 16)
        Me.ButtonBrowseANNs.TabIndex = 24
        Me.ButtonBrowseANNs.Text = "Browse..."
        '
        'CheckBoxANNPrefs
        '
        Me.CheckBoxANNPrefs.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBoxANNPrefs.ForeColor = System.Drawing.Color.Navy
        Me.CheckBoxANNPrefs.Location = New System.Drawing.Point(8, 148)
        Me.CheckBoxANNPrefs.Name = "CheckBoxANNPrefs"
        Me.CheckBoxANNPrefs.Size = New System.Drawing.Size(110, 16)
        Me.CheckBoxANNPrefs.TabIndex = 23
        Me.CheckBoxANNPrefs.Text = "Display Prefs Dialog"
        '
        'TextBoxGWR_ANNFilesPath
        '
        Me.TextBoxGWR_ANNFilesPath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxGWR_ANNFilesPath.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBoxGWR_ANNFilesPath.ForeColor = System.Drawing.Color.DarkBlue
        Me.TextBoxGWR_ANNFilesPath.Location = New System.Drawing.Point(8, 42)
        Me.TextBoxGWR_ANNFilesPath.Multiline = True
        Me.TextBoxGWR_ANNFilesPath.Name = "TextBoxGWR_ANNFilesPath"
        Me.TextBoxGWR_ANNFilesPath.Size = New System.Drawing.Size(207, 18)
        Me.TextBoxGWR_ANNFilesPath.TabIndex = 12
        Me.TextBoxGWR_ANNFilesPath.Text = "M:\Modeler\Project Arkansas\ANN\Basin_Study buffer Unit\"
        '
        'Label3
        '
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label3.Location = New System.Drawing.Point(8, 16)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(132, 24)
        Me.Label3.TabIndex = 13
        Me.Label3.Text = "Trained ANN Weights and Inputs files Directory"
        '
        'CheckBoxGWR_DBugOn
        '
        Me.CheckBoxGWR_DBugOn.Checked = True
        Me.CheckBoxGWR_DBugOn.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxGWR_DBugOn.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBoxGWR_DBugOn.ForeColor = System.Drawing.Color.Navy
        Me.CheckBoxGWR_DBugOn.Location = New System.Drawing.Point(8, 132)
        Me.CheckBoxGWR_DBugOn.Name = "CheckBoxGWR_DBugOn"
        Me.CheckBoxGWR_DBugOn.Size = New System.Drawing.Size(147, 16)
        Me.CheckBoxGWR_DBugOn.TabIndex = 22
        Me.CheckBoxGWR_DBugOn.Text = "Enable Debug File Generation"
        '
        'TabPageResWQ
        '
        Me.TabPageResWQ.Controls.Add(Me.GroupBox9)
        Me.TabPageResWQ.Location = New System.Drawing.Point(4, 18)
        Me.TabPageResWQ.Name = "TabPageResWQ"
        Me.TabPageResWQ.Size = New System.Drawing.Size(221, 254)
        Me.TabPageResWQ.TabIndex = 1
        Me.TabPageResWQ.Text = "John M reservoir WQ Transport"
        '
        'GroupBox9
        '
        Me.GroupBox9.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox9.Controls.Add(Me.ButtonBrowseRTransANNs)
        Me.GroupBox9.Controls.Add(Me.TextBoxRTrans_ANNBaseName)
        Me.GroupBox9.Controls.Add(Me.Label9)
        Me.GroupBox9.Controls.Add(Me.TextBoxRTran_ANNFilesPath)
        Me.GroupBox9.Controls.Add(Me.Label10)
        Me.GroupBox9.Controls.Add(Me.CheckBoxRTran_DBugOn)
        Me.GroupBox9.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox9.ForeColor = System.Drawing.Color.Maroon
        Me.GroupBox9.Location = New System.Drawing.Point(2, 4)
        Me.GroupBox9.Name = "GroupBox9"
        Me.GroupBox9.Size = New System.Drawing.Size(219, 108)
        Me.GroupBox9.TabIndex = 21
        Me.GroupBox9.TabStop = False
        Me.GroupBox9.Text = "Reservoir WQ Transport - ANN Trained in MATLAB"
        '
        'ButtonBrowseRTransANNs
        '
        Me.ButtonBrowseRTransANNs.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonBrowseRTransANNs.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.ButtonBrowseRTransANNs.Location = New System.Drawing.Point(160, 30)
        Me.ButtonBrowseRTransANNs.Name = "ButtonBrowseRTransANNs"
        Me.ButtonBrowseRTransANNs.Size = New System.Drawing.Size(52, 16)
        Me.ButtonBrowseRTransANNs.TabIndex = 24
        Me.ButtonBrowseRTransANNs.Text = "Browse..."
        '
        'TextBoxRTrans_ANNBaseName
        '
        Me.TextBoxRTrans_ANNBaseName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxRTrans_ANNBaseName.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBoxRTrans_ANNBaseName.ForeColor = System.Drawing.Color.DarkBlue
        Me.TextBoxRTrans_ANNBaseName.Location = New System.Drawing.Point(112, 68)
        Me.TextBoxRTrans_ANNBaseName.Name = "TextBoxRTrans_ANNBaseName"
        Me.TextBoxRTrans_ANNBaseName.Size = New System.Drawing.Size(103, 18)
        Me.TextBoxRTrans_ANNBaseName.TabIndex = 14
        Me.TextBoxRTrans_ANNBaseName.Text = "All_Scen_GWR_v2"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label9.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label9.Location = New System.Drawing.Point(10, 72)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(102, 14)
        Me.Label9.TabIndex = 15
        Me.Label9.Text = "Export Files Base-name"
        '
        'TextBoxRTran_ANNFilesPath
        '
        Me.TextBoxRTran_ANNFilesPath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxRTran_ANNFilesPath.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBoxRTran_ANNFilesPath.ForeColor = System.Drawing.Color.DarkBlue
        Me.TextBoxRTran_ANNFilesPath.Location = New System.Drawing.Point(8, 50)
        Me.TextBoxRTran_ANNFilesPath.Multiline = True
        Me.TextBoxRTran_ANNFilesPath.Name = "TextBoxRTran_ANNFilesPath"
        Me.TextBoxRTran_ANNFilesPath.Size = New System.Drawing.Size(207, 18)
        Me.TextBoxRTran_ANNFilesPath.TabIndex = 12
        Me.TextBoxRTran_ANNFilesPath.Text = "M:\Modeler\Project Arkansas\ANN\Basin_Study buffer Unit\"
        '
        'Label10
        '
        Me.Label10.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label10.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label10.Location = New System.Drawing.Point(8, 24)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(132, 24)
        Me.Label10.TabIndex = 13
        Me.Label10.Text = "Trained ANN Weights and Inputs files Directory"
        '
        'CheckBoxRTran_DBugOn
        '
        Me.CheckBoxRTran_DBugOn.Checked = True
        Me.CheckBoxRTran_DBugOn.CheckState = System.Windows.Forms.CheckState.Checked
        Me.CheckBoxRTran_DBugOn.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBoxRTran_DBugOn.ForeColor = System.Drawing.Color.Navy
        Me.CheckBoxRTran_DBugOn.Location = New System.Drawing.Point(8, 88)
        Me.CheckBoxRTran_DBugOn.Name = "CheckBoxRTran_DBugOn"
        Me.CheckBoxRTran_DBugOn.Size = New System.Drawing.Size(147, 16)
        Me.CheckBoxRTran_DBugOn.TabIndex = 22
        Me.CheckBoxRTran_DBugOn.Text = "Enable Debug File Generation"
        '
        'TabPageRech
        '
        Me.TabPageRech.Controls.Add(Me.GroupBoxRechANN)
        Me.TabPageRech.Location = New System.Drawing.Point(4, 18)
        Me.TabPageRech.Name = "TabPageRech"
        Me.TabPageRech.Size = New System.Drawing.Size(221, 254)
        Me.TabPageRech.TabIndex = 2
        Me.TabPageRech.Text = "Aquifer Recharge"
        '
        'GroupBoxRechANN
        '
        Me.GroupBoxRechANN.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBoxRechANN.Controls.Add(Me.ButtonBrowseRechANNs)
        Me.GroupBoxRechANN.Controls.Add(Me.TextBoxRech_ExpPrefix)
        Me.GroupBoxRechANN.Controls.Add(Me.Label1)
        Me.GroupBoxRechANN.Controls.Add(Me.TextBoxRech_ANNPath)
        Me.GroupBoxRechANN.Controls.Add(Me.Label4)
        Me.GroupBoxRechANN.Controls.Add(Me.CheckBoxRech_ANNDebug)
        Me.GroupBoxRechANN.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBoxRechANN.ForeColor = System.Drawing.Color.Maroon
        Me.GroupBoxRechANN.Location = New System.Drawing.Point(1, 6)
        Me.GroupBoxRechANN.Name = "GroupBoxRechANN"
        Me.GroupBoxRechANN.Size = New System.Drawing.Size(219, 98)
        Me.GroupBoxRechANN.TabIndex = 22
        Me.GroupBoxRechANN.TabStop = False
        Me.GroupBoxRechANN.Text = "Aquifer Recharge - ANN Trained in MATLAB"
        '
        'ButtonBrowseRechANNs
        '
        Me.ButtonBrowseRechANNs.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonBrowseRechANNs.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.ButtonBrowseRechANNs.Location = New System.Drawing.Point(160, 20)
        Me.ButtonBrowseRechANNs.Name = "ButtonBrowseRechANNs"
        Me.ButtonBrowseRechANNs.Size = New System.Drawing.Size(52, 16)
        Me.ButtonBrowseRechANNs.TabIndex = 24
        Me.ButtonBrowseRechANNs.Text = "Browse..."
        '
        'TextBoxRech_ExpPrefix
        '
        Me.TextBoxRech_ExpPrefix.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxRech_ExpPrefix.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBoxRech_ExpPrefix.ForeColor = System.Drawing.Color.DarkBlue
        Me.TextBoxRech_ExpPrefix.Location = New System.Drawing.Point(112, 58)
        Me.TextBoxRech_ExpPrefix.Name = "TextBoxRech_ExpPrefix"
        Me.TextBoxRech_ExpPrefix.Size = New System.Drawing.Size(103, 18)
        Me.TextBoxRech_ExpPrefix.TabIndex = 14
        Me.TextBoxRech_ExpPrefix.Text = "All_Scen_GWR_v2"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label1.Location = New System.Drawing.Point(10, 62)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(102, 14)
        Me.Label1.TabIndex = 15
        Me.Label1.Text = "Export Files Base-name"
        '
        'TextBoxRech_ANNPath
        '
        Me.TextBoxRech_ANNPath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxRech_ANNPath.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBoxRech_ANNPath.ForeColor = System.Drawing.Color.DarkBlue
        Me.TextBoxRech_ANNPath.Location = New System.Drawing.Point(8, 40)
        Me.TextBoxRech_ANNPath.Multiline = True
        Me.TextBoxRech_ANNPath.Name = "TextBoxRech_ANNPath"
        Me.TextBoxRech_ANNPath.Size = New System.Drawing.Size(207, 18)
        Me.TextBoxRech_ANNPath.TabIndex = 12
        Me.TextBoxRech_ANNPath.Text = "M:\Modeler\Project Arkansas\ANN\Basin_Study buffer Unit\"
        '
        'Label4
        '
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label4.Location = New System.Drawing.Point(8, 14)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(132, 24)
        Me.Label4.TabIndex = 13
        Me.Label4.Text = "Trained ANN Weights and Inputs files Directory"
        '
        'CheckBoxRech_ANNDebug
        '
        Me.CheckBoxRech_ANNDebug.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBoxRech_ANNDebug.ForeColor = System.Drawing.Color.Navy
        Me.CheckBoxRech_ANNDebug.Location = New System.Drawing.Point(8, 78)
        Me.CheckBoxRech_ANNDebug.Name = "CheckBoxRech_ANNDebug"
        Me.CheckBoxRech_ANNDebug.Size = New System.Drawing.Size(147, 16)
        Me.CheckBoxRech_ANNDebug.TabIndex = 22
        Me.CheckBoxRech_ANNDebug.Text = "Enable Debug File Generation"
        '
        'TabPageChnLoss
        '
        Me.TabPageChnLoss.Controls.Add(Me.GroupBox1)
        Me.TabPageChnLoss.Location = New System.Drawing.Point(4, 18)
        Me.TabPageChnLoss.Name = "TabPageChnLoss"
        Me.TabPageChnLoss.Size = New System.Drawing.Size(221, 254)
        Me.TabPageChnLoss.TabIndex = 3
        Me.TabPageChnLoss.Text = "Channel Loss"
        '
        'GroupBox1
        '
        Me.GroupBox1.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.GroupBox1.Controls.Add(Me.ButtonBrowseChnLossANNs)
        Me.GroupBox1.Controls.Add(Me.TextBoxChnLoss_Basename)
        Me.GroupBox1.Controls.Add(Me.Label5)
        Me.GroupBox1.Controls.Add(Me.TextBoxChnLoss_ANNPath)
        Me.GroupBox1.Controls.Add(Me.Label6)
        Me.GroupBox1.Controls.Add(Me.CheckBoxChnLoss_DBugOn)
        Me.GroupBox1.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox1.ForeColor = System.Drawing.Color.Maroon
        Me.GroupBox1.Location = New System.Drawing.Point(1, 4)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(219, 108)
        Me.GroupBox1.TabIndex = 22
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "Channel Loss - ANN Trained in MATLAB"
        '
        'ButtonBrowseChnLossANNs
        '
        Me.ButtonBrowseChnLossANNs.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonBrowseChnLossANNs.ForeColor = System.Drawing.SystemColors.ActiveCaptionText
        Me.ButtonBrowseChnLossANNs.Location = New System.Drawing.Point(160, 30)
        Me.ButtonBrowseChnLossANNs.Name = "ButtonBrowseChnLossANNs"
        Me.ButtonBrowseChnLossANNs.Size = New System.Drawing.Size(52, 16)
        Me.ButtonBrowseChnLossANNs.TabIndex = 24
        Me.ButtonBrowseChnLossANNs.Text = "Browse..."
        '
        'TextBoxChnLoss_Basename
        '
        Me.TextBoxChnLoss_Basename.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxChnLoss_Basename.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBoxChnLoss_Basename.ForeColor = System.Drawing.Color.DarkBlue
        Me.TextBoxChnLoss_Basename.Location = New System.Drawing.Point(112, 68)
        Me.TextBoxChnLoss_Basename.Name = "TextBoxChnLoss_Basename"
        Me.TextBoxChnLoss_Basename.Size = New System.Drawing.Size(103, 18)
        Me.TextBoxChnLoss_Basename.TabIndex = 14
        Me.TextBoxChnLoss_Basename.Text = "All_Scen_GWR_v2"
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label5.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label5.Location = New System.Drawing.Point(10, 72)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(102, 14)
        Me.Label5.TabIndex = 15
        Me.Label5.Text = "Export Files Base-name"
        '
        'TextBoxChnLoss_ANNPath
        '
        Me.TextBoxChnLoss_ANNPath.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.TextBoxChnLoss_ANNPath.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TextBoxChnLoss_ANNPath.ForeColor = System.Drawing.Color.DarkBlue
        Me.TextBoxChnLoss_ANNPath.Location = New System.Drawing.Point(8, 50)
        Me.TextBoxChnLoss_ANNPath.Multiline = True
        Me.TextBoxChnLoss_ANNPath.Name = "TextBoxChnLoss_ANNPath"
        Me.TextBoxChnLoss_ANNPath.Size = New System.Drawing.Size(207, 18)
        Me.TextBoxChnLoss_ANNPath.TabIndex = 12
        Me.TextBoxChnLoss_ANNPath.Text = "M:\Modeler\Project Arkansas\ANN\Basin_Study buffer Unit\"
        '
        'Label6
        '
        Me.Label6.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label6.ForeColor = System.Drawing.SystemColors.ControlText
        Me.Label6.Location = New System.Drawing.Point(8, 24)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(132, 24)
        Me.Label6.TabIndex = 13
        Me.Label6.Text = "Trained ANN Weights and Inputs files Directory"
        '
        'CheckBoxChnLoss_DBugOn
        '
        Me.CheckBoxChnLoss_DBugOn.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.CheckBoxChnLoss_DBugOn.ForeColor = System.Drawing.Color.Navy
        Me.CheckBoxChnLoss_DBugOn.Location = New System.Drawing.Point(8, 88)
        Me.CheckBoxChnLoss_DBugOn.Name = "CheckBoxChnLoss_DBugOn"
        Me.CheckBoxChnLoss_DBugOn.Size = New System.Drawing.Size(147, 16)
        Me.CheckBoxChnLoss_DBugOn.TabIndex = 22
        Me.CheckBoxChnLoss_DBugOn.Text = "Enable Debug File Generation"
        '
        'TabPageMODFLOW
        '
        Me.TabPageMODFLOW.Controls.Add(Me.ButtonMODFLOWConc)
        Me.TabPageMODFLOW.Controls.Add(Me.ButtonMODFLOWRiver)
        Me.TabPageMODFLOW.Controls.Add(Me.ButtonBrowseMODFLOWSolution)
        Me.TabPageMODFLOW.Controls.Add(Me.MODFLOWRiverFileName)
        Me.TabPageMODFLOW.Controls.Add(Me.Label24)
        Me.TabPageMODFLOW.Controls.Add(Me.MODFLOWFileNameLabel)
        Me.TabPageMODFLOW.Controls.Add(Me.MODFLOWConcentrationFile)
        Me.TabPageMODFLOW.Controls.Add(Me.Label28)
        Me.TabPageMODFLOW.Controls.Add(Me.Label16)
        Me.TabPageMODFLOW.Location = New System.Drawing.Point(4, 18)
        Me.TabPageMODFLOW.Name = "TabPageMODFLOW"
        Me.TabPageMODFLOW.Size = New System.Drawing.Size(230, 281)
        Me.TabPageMODFLOW.TabIndex = 3
        Me.TabPageMODFLOW.Text = "MODFLOW Prefs"
        '
        'ButtonMODFLOWConc
        '
        Me.ButtonMODFLOWConc.ForeColor = System.Drawing.Color.Maroon
        Me.ButtonMODFLOWConc.Location = New System.Drawing.Point(140, 88)
        Me.ButtonMODFLOWConc.Name = "ButtonMODFLOWConc"
        Me.ButtonMODFLOWConc.Size = New System.Drawing.Size(44, 15)
        Me.ButtonMODFLOWConc.TabIndex = 58
        Me.ButtonMODFLOWConc.Text = "Browse..."
        '
        'ButtonMODFLOWRiver
        '
        Me.ButtonMODFLOWRiver.ForeColor = System.Drawing.Color.Maroon
        Me.ButtonMODFLOWRiver.Location = New System.Drawing.Point(84, 48)
        Me.ButtonMODFLOWRiver.Name = "ButtonMODFLOWRiver"
        Me.ButtonMODFLOWRiver.Size = New System.Drawing.Size(44, 15)
        Me.ButtonMODFLOWRiver.TabIndex = 57
        Me.ButtonMODFLOWRiver.Text = "Browse..."
        '
        'ButtonBrowseMODFLOWSolution
        '
        Me.ButtonBrowseMODFLOWSolution.ForeColor = System.Drawing.Color.Maroon
        Me.ButtonBrowseMODFLOWSolution.Location = New System.Drawing.Point(84, 4)
        Me.ButtonBrowseMODFLOWSolution.Name = "ButtonBrowseMODFLOWSolution"
        Me.ButtonBrowseMODFLOWSolution.Size = New System.Drawing.Size(44, 15)
        Me.ButtonBrowseMODFLOWSolution.TabIndex = 56
        Me.ButtonBrowseMODFLOWSolution.Text = "Browse..."
        '
        'MODFLOWRiverFileName
        '
        Me.MODFLOWRiverFileName.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MODFLOWRiverFileName.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.MODFLOWRiverFileName.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MODFLOWRiverFileName.Location = New System.Drawing.Point(8, 64)
        Me.MODFLOWRiverFileName.Name = "MODFLOWRiverFileName"
        Me.MODFLOWRiverFileName.Size = New System.Drawing.Size(220, 18)
        Me.MODFLOWRiverFileName.TabIndex = 54
        Me.MODFLOWRiverFileName.Text = "Y:\Baseline\MODFLOW\Transient5.riv"
        '
        'Label24
        '
        Me.Label24.AutoSize = True
        Me.Label24.ForeColor = System.Drawing.Color.MediumBlue
        Me.Label24.Location = New System.Drawing.Point(8, 48)
        Me.Label24.Name = "Label24"
        Me.Label24.Size = New System.Drawing.Size(71, 13)
        Me.Label24.TabIndex = 55
        Me.Label24.Text = "Modflow River File"
        '
        'MODFLOWFileNameLabel
        '
        Me.MODFLOWFileNameLabel.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MODFLOWFileNameLabel.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.MODFLOWFileNameLabel.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MODFLOWFileNameLabel.Location = New System.Drawing.Point(8, 24)
        Me.MODFLOWFileNameLabel.Name = "MODFLOWFileNameLabel"
        Me.MODFLOWFileNameLabel.Size = New System.Drawing.Size(220, 18)
        Me.MODFLOWFileNameLabel.TabIndex = 50
        Me.MODFLOWFileNameLabel.Text = "Y:\Baseline\MODFLOW\Transient5.mfs"
        '
        'MODFLOWConcentrationFile
        '
        Me.MODFLOWConcentrationFile.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
                    Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.MODFLOWConcentrationFile.BackColor = System.Drawing.SystemColors.InactiveBorder
        Me.MODFLOWConcentrationFile.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.MODFLOWConcentrationFile.Location = New System.Drawing.Point(8, 104)
        Me.MODFLOWConcentrationFile.Name = "MODFLOWConcentrationFile"
        Me.MODFLOWConcentrationFile.Size = New System.Drawing.Size(220, 18)
        Me.MODFLOWConcentrationFile.TabIndex = 52
        Me.MODFLOWConcentrationFile.Text = "Y:\Baseline\MT3DMS_unsat\Baseline001.CON"
        '
        'Label28
        '
        Me.Label28.AutoSize = True
        Me.Label28.ForeColor = System.Drawing.Color.MediumBlue
        Me.Label28.Location = New System.Drawing.Point(8, 88)
        Me.Label28.Name = "Label28"
        Me.Label28.Size = New System.Drawing.Size(128, 13)
        Me.Label28.TabIndex = 53
        Me.Label28.Text = "MT3DMS Output File (For Quality)"
        '
        'Label16
        '
        Me.Label16.AutoSize = True
        Me.Label16.ForeColor = System.Drawing.Color.MediumBlue
        Me.Label16.Location = New System.Drawing.Point(8, 8)
        Me.Label16.Name = "Label16"
        Me.Label16.Size = New System.Drawing.Size(76, 13)
        Me.Label16.TabIndex = 51
        Me.Label16.Text = "Modflow Output File"
        '
        'TabPageConstValues
        '
        Me.TabPageConstValues.Controls.Add(Me.GroupBox13)
        Me.TabPageConstValues.Location = New System.Drawing.Point(4, 18)
        Me.TabPageConstValues.Name = "TabPageConstValues"
        Me.TabPageConstValues.Size = New System.Drawing.Size(230, 281)
        Me.TabPageConstValues.TabIndex = 2
        Me.TabPageConstValues.Text = "Tool Constant Values"
        '
        'GroupBox13
        '
        Me.GroupBox13.Controls.Add(Me.TextBoxSeepRedScenario)
        Me.GroupBox13.Controls.Add(Me.TextBoxDrainPercScenario)
        Me.GroupBox13.Controls.Add(Me.TextBoxRechPercentScenario)
        Me.GroupBox13.Controls.Add(Me.TextBoxPumpPercentScenario)
        Me.GroupBox13.Controls.Add(Me.ButtonApplyCnst)
        Me.GroupBox13.Controls.Add(Me.CheckBoxDrainScenario)
        Me.GroupBox13.Controls.Add(Me.CheckBoxPumpScenario)
        Me.GroupBox13.Controls.Add(Me.CheckBoxRechScenario)
        Me.GroupBox13.Controls.Add(Me.CheckBoxSeepageScenario)
        Me.GroupBox13.ForeColor = System.Drawing.Color.Orange
        Me.GroupBox13.Location = New System.Drawing.Point(4, 0)
        Me.GroupBox13.Name = "GroupBox13"
        Me.GroupBox13.Size = New System.Drawing.Size(232, 136)
        Me.GroupBox13.TabIndex = 25
        Me.GroupBox13.TabStop = False
        Me.GroupBox13.Text = "Constant Scenarios Data Preparation"
        '
        'TextBoxSeepRedScenario
        '
        Me.TextBoxSeepRedScenario.Location = New System.Drawing.Point(184, 66)
        Me.TextBoxSeepRedScenario.Name = "TextBoxSeepRedScenario"
        Me.TextBoxSeepRedScenario.Size = New System.Drawing.Size(40, 17)
        Me.TextBoxSeepRedScenario.TabIndex = 6
        Me.TextBoxSeepRedScenario.Text = "0"
        '
        'TextBoxDrainPercScenario
        '
        Me.TextBoxDrainPercScenario.Location = New System.Drawing.Point(184, 48)
        Me.TextBoxDrainPercScenario.Name = "TextBoxDrainPercScenario"
        Me.TextBoxDrainPercScenario.Size = New System.Drawing.Size(40, 17)
        Me.TextBoxDrainPercScenario.TabIndex = 7
        Me.TextBoxDrainPercScenario.Text = "0"
        '
        'TextBoxRechPercentScenario
        '
        Me.TextBoxRechPercentScenario.Location = New System.Drawing.Point(184, 32)
        Me.TextBoxRechPercentScenario.Name = "TextBoxRechPercentScenario"
        Me.TextBoxRechPercentScenario.Size = New System.Drawing.Size(40, 17)
        Me.TextBoxRechPercentScenario.TabIndex = 3
        Me.TextBoxRechPercentScenario.Text = "0"
        '
        'TextBoxPumpPercentScenario
        '
        Me.TextBoxPumpPercentScenario.Location = New System.Drawing.Point(184, 16)
        Me.TextBoxPumpPercentScenario.Name = "TextBoxPumpPercentScenario"
        Me.TextBoxPumpPercentScenario.Size = New System.Drawing.Size(40, 17)
        Me.TextBoxPumpPercentScenario.TabIndex = 1
        Me.TextBoxPumpPercentScenario.Text = "0"
        '
        'ButtonApplyCnst
        '
        Me.ButtonApplyCnst.ForeColor = System.Drawing.Color.Maroon
        Me.ButtonApplyCnst.Location = New System.Drawing.Point(79, 100)
        Me.ButtonApplyCnst.Name = "ButtonApplyCnst"
        Me.ButtonApplyCnst.Size = New System.Drawing.Size(75, 16)
        Me.ButtonApplyCnst.TabIndex = 12
        Me.ButtonApplyCnst.Text = "Apply"
        '
        'CheckBoxDrainScenario
        '
        Me.CheckBoxDrainScenario.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckBoxDrainScenario.Location = New System.Drawing.Point(16, 48)
        Me.CheckBoxDrainScenario.Name = "CheckBoxDrainScenario"
        Me.CheckBoxDrainScenario.Size = New System.Drawing.Size(152, 24)
        Me.CheckBoxDrainScenario.TabIndex = 4
        Me.CheckBoxDrainScenario.Text = "Drainage Intensity"
        '
        'CheckBoxPumpScenario
        '
        Me.CheckBoxPumpScenario.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckBoxPumpScenario.Location = New System.Drawing.Point(16, 16)
        Me.CheckBoxPumpScenario.Name = "CheckBoxPumpScenario"
        Me.CheckBoxPumpScenario.Size = New System.Drawing.Size(184, 22)
        Me.CheckBoxPumpScenario.TabIndex = 0
        Me.CheckBoxPumpScenario.Text = " % of Pumping increase from baseline"
        '
        'CheckBoxRechScenario
        '
        Me.CheckBoxRechScenario.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckBoxRechScenario.Location = New System.Drawing.Point(16, 32)
        Me.CheckBoxRechScenario.Name = "CheckBoxRechScenario"
        Me.CheckBoxRechScenario.Size = New System.Drawing.Size(192, 24)
        Me.CheckBoxRechScenario.TabIndex = 2
        Me.CheckBoxRechScenario.Text = " % of Recharge decreased from baseline"
        '
        'CheckBoxSeepageScenario
        '
        Me.CheckBoxSeepageScenario.ForeColor = System.Drawing.SystemColors.ControlText
        Me.CheckBoxSeepageScenario.Location = New System.Drawing.Point(16, 64)
        Me.CheckBoxSeepageScenario.Name = "CheckBoxSeepageScenario"
        Me.CheckBoxSeepageScenario.Size = New System.Drawing.Size(176, 24)
        Me.CheckBoxSeepageScenario.TabIndex = 5
        Me.CheckBoxSeepageScenario.Text = "% Seepage reduction from baseline"
        '
        'TabPageDrainPump
        '
        Me.TabPageDrainPump.Controls.Add(Me.PanelAreas)
        Me.TabPageDrainPump.Location = New System.Drawing.Point(4, 18)
        Me.TabPageDrainPump.Name = "TabPageDrainPump"
        Me.TabPageDrainPump.Size = New System.Drawing.Size(230, 281)
        Me.TabPageDrainPump.TabIndex = 1
        Me.TabPageDrainPump.Text = "Drainage / Pumping [%]"
        '
        'ProgressBarScenarios
        '
        Me.ProgressBarScenarios.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ProgressBarScenarios.Location = New System.Drawing.Point(0, 428)
        Me.ProgressBarScenarios.Name = "ProgressBarScenarios"
        Me.ProgressBarScenarios.Size = New System.Drawing.Size(248, 8)
        Me.ProgressBarScenarios.TabIndex = 7
        '
        'ArkScenariosManager
        '
        Me.Controls.Add(Me.ProgressBarScenarios)
        Me.Controls.Add(Me.GroupBox2)
        Me.Controls.Add(Me.GroupBoxScenarios)
        Me.Name = "ArkScenariosManager"
        Me.Size = New System.Drawing.Size(248, 436)
        Me.GroupBoxScenarios.ResumeLayout(False)
        Me.GroupBox4.ResumeLayout(False)
        CType(Me.DataGridScnPrefs, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelAreas.ResumeLayout(False)
        CType(Me.DataGridAreas, System.ComponentModel.ISupportInitialize).EndInit()
        Me.PanelCanals.ResumeLayout(False)
        Me.PanelCanalsGrid.ResumeLayout(False)
        CType(Me.DataGridCanals, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel1.ResumeLayout(False)
        Me.GroupBox7.ResumeLayout(False)
        Me.GroupBox6.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.TabControlPrefs.ResumeLayout(False)
        Me.TabPageRechSeep.ResumeLayout(False)
        Me.TabPageANNPrefs.ResumeLayout(False)
        Me.TabControlANNPrefs.ResumeLayout(False)
        Me.TabPageGW.ResumeLayout(False)
        Me.GroupBox3.ResumeLayout(False)
        Me.GroupBox5.ResumeLayout(False)
        Me.TabPageResWQ.ResumeLayout(False)
        Me.GroupBox9.ResumeLayout(False)
        Me.TabPageRech.ResumeLayout(False)
        Me.GroupBoxRechANN.ResumeLayout(False)
        Me.TabPageChnLoss.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.TabPageMODFLOW.ResumeLayout(False)
        Me.TabPageConstValues.ResumeLayout(False)
        Me.GroupBox13.ResumeLayout(False)
        Me.TabPageDrainPump.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub

End Class
