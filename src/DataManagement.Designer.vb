<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class DataManagement
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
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
    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.GroupBox3 = New System.Windows.Forms.GroupBox
        Me.ButtonBrowseWorkingDir = New System.Windows.Forms.Button
        Me.OutPath = New System.Windows.Forms.TextBox
        Me.Label9 = New System.Windows.Forms.Label
        Me.TextBoxBuffersDatabase = New System.Windows.Forms.TextBox
        Me.ButtonBrowseBuffersDatabase = New System.Windows.Forms.Button
        Me.Label33 = New System.Windows.Forms.Label
        Me.TabControl1 = New System.Windows.Forms.TabControl
        Me.TabPageANNInputs = New System.Windows.Forms.TabPage
        Me.ComboBoxWatershed = New System.Windows.Forms.ComboBox
        Me.GroupBox1 = New System.Windows.Forms.GroupBox
        Me.Label8 = New System.Windows.Forms.Label
        Me.TextBox2 = New System.Windows.Forms.TextBox
        Me.TextBox1 = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.Label31 = New System.Windows.Forms.Label
        Me.ComboBoxWBodies = New System.Windows.Forms.ComboBox
        Me.Label32 = New System.Windows.Forms.Label
        Me.ComboBoxGaugeDrainArea = New System.Windows.Forms.ComboBox
        Me.Label22 = New System.Windows.Forms.Label
        Me.ComboBoxDEMRaster = New System.Windows.Forms.ComboBox
        Me.Label13 = New System.Windows.Forms.Label
        Me.ComboBoxDiversions = New System.Windows.Forms.ComboBox
        Me.Label6 = New System.Windows.Forms.Label
        Me.ComboBoxPumpWells = New System.Windows.Forms.ComboBox
        Me.Label5 = New System.Windows.Forms.Label
        Me.ComboBoxBFields = New System.Windows.Forms.ComboBox
        Me.Label4 = New System.Windows.Forms.Label
        Me.Label3 = New System.Windows.Forms.Label
        Me.ComboBoxCanals = New System.Windows.Forms.ComboBox
        Me.Label2 = New System.Windows.Forms.Label
        Me.ComboBoxStream = New System.Windows.Forms.ComboBox
        Me.TabPageNEXRAD = New System.Windows.Forms.TabPage
        Me.Label7 = New System.Windows.Forms.Label
        Me.Label25 = New System.Windows.Forms.Label
        Me.ComboBoxHydroJunction = New System.Windows.Forms.ComboBox
        Me.ComboBoxZoneFields = New System.Windows.Forms.ComboBox
        Me.Label26 = New System.Windows.Forms.Label
        Me.Label21 = New System.Windows.Forms.Label
        Me.ComboBoxZonalDataset = New System.Windows.Forms.ComboBox
        Me.ComboBoxRunoffCoef = New System.Windows.Forms.ComboBox
        Me.Label10 = New System.Windows.Forms.Label
        Me.Label11 = New System.Windows.Forms.Label
        Me.TextBoxRasterPrestring = New System.Windows.Forms.TextBox
        Me.TextBoxPrecipitationDatabase = New System.Windows.Forms.TextBox
        Me.TabPage1 = New System.Windows.Forms.TabPage
        Me.GroupBox15 = New System.Windows.Forms.GroupBox
        Me.ButtonCalcUpstreamLength = New System.Windows.Forms.Button
        Me.ComboBoxHydroJunction2 = New System.Windows.Forms.ComboBox
        Me.Label29 = New System.Windows.Forms.Label
        Me.GroupBox2 = New System.Windows.Forms.GroupBox
        Me.Button9 = New System.Windows.Forms.Button
        Me.ComboBoxTotArea = New System.Windows.Forms.ComboBox
        Me.Label12 = New System.Windows.Forms.Label
        Me.CalcTotIrrigArea = New System.Windows.Forms.Button
        Me.IfIrrigatedfields = New System.Windows.Forms.Label
        Me.LabelIfCanalsMap = New System.Windows.Forms.Label
        Me.ButtonDone = New System.Windows.Forms.Button
        Me.GroupBox3.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPageANNInputs.SuspendLayout()
        Me.GroupBox1.SuspendLayout()
        Me.TabPageNEXRAD.SuspendLayout()
        Me.TabPage1.SuspendLayout()
        Me.GroupBox15.SuspendLayout()
        Me.GroupBox2.SuspendLayout()
        Me.SuspendLayout()
        '
        'GroupBox3
        '
        Me.GroupBox3.Controls.Add(Me.ButtonBrowseWorkingDir)
        Me.GroupBox3.Controls.Add(Me.OutPath)
        Me.GroupBox3.Controls.Add(Me.Label9)
        Me.GroupBox3.Controls.Add(Me.TextBoxBuffersDatabase)
        Me.GroupBox3.Controls.Add(Me.ButtonBrowseBuffersDatabase)
        Me.GroupBox3.Controls.Add(Me.Label33)
        Me.GroupBox3.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.GroupBox3.Location = New System.Drawing.Point(8, 16)
        Me.GroupBox3.Name = "GroupBox3"
        Me.GroupBox3.Size = New System.Drawing.Size(304, 104)
        Me.GroupBox3.TabIndex = 68
        Me.GroupBox3.TabStop = False
        '
        'ButtonBrowseWorkingDir
        '
        Me.ButtonBrowseWorkingDir.Location = New System.Drawing.Point(120, 16)
        Me.ButtonBrowseWorkingDir.Name = "ButtonBrowseWorkingDir"
        Me.ButtonBrowseWorkingDir.Size = New System.Drawing.Size(75, 16)
        Me.ButtonBrowseWorkingDir.TabIndex = 10
        Me.ButtonBrowseWorkingDir.Text = "Browse..."
        '
        'OutPath
        '
        Me.OutPath.Location = New System.Drawing.Point(8, 32)
        Me.OutPath.Name = "OutPath"
        Me.OutPath.Size = New System.Drawing.Size(288, 18)
        Me.OutPath.TabIndex = 7
        Me.OutPath.Text = "C:\GISData\GISArkansasValley\BasinScale\ANNTraining\"
        '
        'Label9
        '
        Me.Label9.AutoSize = True
        Me.Label9.Location = New System.Drawing.Point(8, 56)
        Me.Label9.Name = "Label9"
        Me.Label9.Size = New System.Drawing.Size(77, 14)
        Me.Label9.TabIndex = 6
        Me.Label9.Text = "Working Directory"
        '
        'TextBoxBuffersDatabase
        '
        Me.TextBoxBuffersDatabase.Location = New System.Drawing.Point(8, 72)
        Me.TextBoxBuffersDatabase.Name = "TextBoxBuffersDatabase"
        Me.TextBoxBuffersDatabase.Size = New System.Drawing.Size(288, 18)
        Me.TextBoxBuffersDatabase.TabIndex = 15
        Me.TextBoxBuffersDatabase.Text = "buffers.mdb"
        '
        'ButtonBrowseBuffersDatabase
        '
        Me.ButtonBrowseBuffersDatabase.Location = New System.Drawing.Point(104, 56)
        Me.ButtonBrowseBuffersDatabase.Name = "ButtonBrowseBuffersDatabase"
        Me.ButtonBrowseBuffersDatabase.Size = New System.Drawing.Size(75, 16)
        Me.ButtonBrowseBuffersDatabase.TabIndex = 9
        Me.ButtonBrowseBuffersDatabase.Text = "Browse..."
        '
        'Label33
        '
        Me.Label33.Location = New System.Drawing.Point(8, 8)
        Me.Label33.Name = "Label33"
        Me.Label33.TabIndex = 16
        Me.Label33.Text = "ANN Input Buffers Database"
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPageANNInputs)
        Me.TabControl1.Controls.Add(Me.TabPageNEXRAD)
        Me.TabControl1.Controls.Add(Me.TabPage1)
        Me.TabControl1.Font = New System.Drawing.Font("Microsoft Sans Serif", 6.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.TabControl1.Location = New System.Drawing.Point(8, 128)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(312, 328)
        Me.TabControl1.TabIndex = 69
        '
        'TabPageANNInputs
        '
        Me.TabPageANNInputs.Controls.Add(Me.ComboBoxWatershed)
        Me.TabPageANNInputs.Controls.Add(Me.GroupBox1)
        Me.TabPageANNInputs.Controls.Add(Me.Label31)
        Me.TabPageANNInputs.Controls.Add(Me.ComboBoxWBodies)
        Me.TabPageANNInputs.Controls.Add(Me.Label32)
        Me.TabPageANNInputs.Controls.Add(Me.ComboBoxGaugeDrainArea)
        Me.TabPageANNInputs.Controls.Add(Me.Label22)
        Me.TabPageANNInputs.Controls.Add(Me.ComboBoxDEMRaster)
        Me.TabPageANNInputs.Controls.Add(Me.Label13)
        Me.TabPageANNInputs.Controls.Add(Me.ComboBoxDiversions)
        Me.TabPageANNInputs.Controls.Add(Me.Label6)
        Me.TabPageANNInputs.Controls.Add(Me.ComboBoxPumpWells)
        Me.TabPageANNInputs.Controls.Add(Me.Label5)
        Me.TabPageANNInputs.Controls.Add(Me.ComboBoxBFields)
        Me.TabPageANNInputs.Controls.Add(Me.Label4)
        Me.TabPageANNInputs.Controls.Add(Me.Label3)
        Me.TabPageANNInputs.Controls.Add(Me.ComboBoxCanals)
        Me.TabPageANNInputs.Controls.Add(Me.Label2)
        Me.TabPageANNInputs.Controls.Add(Me.ComboBoxStream)
        Me.TabPageANNInputs.Location = New System.Drawing.Point(4, 21)
        Me.TabPageANNInputs.Name = "TabPageANNInputs"
        Me.TabPageANNInputs.Size = New System.Drawing.Size(304, 303)
        Me.TabPageANNInputs.TabIndex = 0
        Me.TabPageANNInputs.Text = "ANN Inputs Generation"
        '
        'ComboBoxWatershed
        '
        Me.ComboBoxWatershed.Location = New System.Drawing.Point(152, 152)
        Me.ComboBoxWatershed.Name = "ComboBoxWatershed"
        Me.ComboBoxWatershed.Size = New System.Drawing.Size(144, 20)
        Me.ComboBoxWatershed.TabIndex = 45
        '
        'GroupBox1
        '
        Me.GroupBox1.Controls.Add(Me.Label8)
        Me.GroupBox1.Controls.Add(Me.TextBox2)
        Me.GroupBox1.Controls.Add(Me.TextBox1)
        Me.GroupBox1.Controls.Add(Me.Label1)
        Me.GroupBox1.Location = New System.Drawing.Point(8, 224)
        Me.GroupBox1.Name = "GroupBox1"
        Me.GroupBox1.Size = New System.Drawing.Size(288, 72)
        Me.GroupBox1.TabIndex = 65
        Me.GroupBox1.TabStop = False
        Me.GroupBox1.Text = "MODSIM Flow"
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Location = New System.Drawing.Point(8, 16)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(120, 14)
        Me.Label8.TabIndex = 63
        Me.Label8.Text = "MODISM Output File(*.mdb)"
        '
        'TextBox2
        '
        Me.TextBox2.Location = New System.Drawing.Point(136, 16)
        Me.TextBox2.Name = "TextBox2"
        Me.TextBox2.Size = New System.Drawing.Size(144, 18)
        Me.TextBox2.TabIndex = 64
        Me.TextBox2.Text = ""
        '
        'TextBox1
        '
        Me.TextBox1.Location = New System.Drawing.Point(176, 40)
        Me.TextBox1.Name = "TextBox1"
        Me.TextBox1.TabIndex = 61
        Me.TextBox1.Text = ""
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 40)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(168, 14)
        Me.Label1.TabIndex = 60
        Me.Label1.Text = "ANN Grouped MODSIM Network (*.xml)"
        '
        'Label31
        '
        Me.Label31.AutoSize = True
        Me.Label31.Location = New System.Drawing.Point(5, 12)
        Me.Label31.Name = "Label31"
        Me.Label31.Size = New System.Drawing.Size(80, 14)
        Me.Label31.TabIndex = 58
        Me.Label31.Text = "Water Bodies Map"
        '
        'ComboBoxWBodies
        '
        Me.ComboBoxWBodies.Location = New System.Drawing.Point(152, 8)
        Me.ComboBoxWBodies.Name = "ComboBoxWBodies"
        Me.ComboBoxWBodies.Size = New System.Drawing.Size(144, 20)
        Me.ComboBoxWBodies.TabIndex = 57
        '
        'Label32
        '
        Me.Label32.AutoSize = True
        Me.Label32.Location = New System.Drawing.Point(5, 36)
        Me.Label32.Name = "Label32"
        Me.Label32.Size = New System.Drawing.Size(138, 14)
        Me.Label32.TabIndex = 56
        Me.Label32.Text = "Gauges Surface Drain Area Map"
        '
        'ComboBoxGaugeDrainArea
        '
        Me.ComboBoxGaugeDrainArea.Location = New System.Drawing.Point(152, 32)
        Me.ComboBoxGaugeDrainArea.Name = "ComboBoxGaugeDrainArea"
        Me.ComboBoxGaugeDrainArea.Size = New System.Drawing.Size(144, 20)
        Me.ComboBoxGaugeDrainArea.TabIndex = 55
        '
        'Label22
        '
        Me.Label22.AutoSize = True
        Me.Label22.Location = New System.Drawing.Point(5, 60)
        Me.Label22.Name = "Label22"
        Me.Label22.Size = New System.Drawing.Size(80, 14)
        Me.Label22.TabIndex = 54
        Me.Label22.Text = "Study Area D.E.M."
        '
        'ComboBoxDEMRaster
        '
        Me.ComboBoxDEMRaster.Location = New System.Drawing.Point(152, 56)
        Me.ComboBoxDEMRaster.Name = "ComboBoxDEMRaster"
        Me.ComboBoxDEMRaster.Size = New System.Drawing.Size(144, 20)
        Me.ComboBoxDEMRaster.TabIndex = 53
        '
        'Label13
        '
        Me.Label13.AutoSize = True
        Me.Label13.Location = New System.Drawing.Point(5, 84)
        Me.Label13.Name = "Label13"
        Me.Label13.Size = New System.Drawing.Size(86, 14)
        Me.Label13.TabIndex = 52
        Me.Label13.Text = "Diversion Point Map"
        '
        'ComboBoxDiversions
        '
        Me.ComboBoxDiversions.Location = New System.Drawing.Point(152, 80)
        Me.ComboBoxDiversions.Name = "ComboBoxDiversions"
        Me.ComboBoxDiversions.Size = New System.Drawing.Size(144, 20)
        Me.ComboBoxDiversions.TabIndex = 51
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(5, 108)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(79, 14)
        Me.Label6.TabIndex = 50
        Me.Label6.Text = "PumpingWell Map"
        '
        'ComboBoxPumpWells
        '
        Me.ComboBoxPumpWells.Location = New System.Drawing.Point(152, 104)
        Me.ComboBoxPumpWells.Name = "ComboBoxPumpWells"
        Me.ComboBoxPumpWells.Size = New System.Drawing.Size(144, 20)
        Me.ComboBoxPumpWells.TabIndex = 49
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(5, 134)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(85, 14)
        Me.Label5.TabIndex = 48
        Me.Label5.Text = "Irrigated Fields Map"
        '
        'ComboBoxBFields
        '
        Me.ComboBoxBFields.Location = New System.Drawing.Point(152, 128)
        Me.ComboBoxBFields.Name = "ComboBoxBFields"
        Me.ComboBoxBFields.Size = New System.Drawing.Size(144, 20)
        Me.ComboBoxBFields.TabIndex = 47
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Location = New System.Drawing.Point(5, 156)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(149, 14)
        Me.Label4.TabIndex = 46
        Me.Label4.Text = "GW Return Regions Map (""GridID"")"
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(5, 178)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(53, 14)
        Me.Label3.TabIndex = 44
        Me.Label3.Text = "Canals Map"
        '
        'ComboBoxCanals
        '
        Me.ComboBoxCanals.Location = New System.Drawing.Point(152, 176)
        Me.ComboBoxCanals.Name = "ComboBoxCanals"
        Me.ComboBoxCanals.Size = New System.Drawing.Size(144, 20)
        Me.ComboBoxCanals.TabIndex = 43
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(5, 204)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(59, 14)
        Me.Label2.TabIndex = 42
        Me.Label2.Text = "Streams Map"
        '
        'ComboBoxStream
        '
        Me.ComboBoxStream.Location = New System.Drawing.Point(152, 200)
        Me.ComboBoxStream.Name = "ComboBoxStream"
        Me.ComboBoxStream.Size = New System.Drawing.Size(144, 20)
        Me.ComboBoxStream.TabIndex = 41
        '
        'TabPageNEXRAD
        '
        Me.TabPageNEXRAD.Controls.Add(Me.Label7)
        Me.TabPageNEXRAD.Controls.Add(Me.Label25)
        Me.TabPageNEXRAD.Controls.Add(Me.ComboBoxHydroJunction)
        Me.TabPageNEXRAD.Controls.Add(Me.ComboBoxZoneFields)
        Me.TabPageNEXRAD.Controls.Add(Me.Label26)
        Me.TabPageNEXRAD.Controls.Add(Me.Label21)
        Me.TabPageNEXRAD.Controls.Add(Me.ComboBoxZonalDataset)
        Me.TabPageNEXRAD.Controls.Add(Me.ComboBoxRunoffCoef)
        Me.TabPageNEXRAD.Controls.Add(Me.Label10)
        Me.TabPageNEXRAD.Controls.Add(Me.Label11)
        Me.TabPageNEXRAD.Controls.Add(Me.TextBoxRasterPrestring)
        Me.TabPageNEXRAD.Controls.Add(Me.TextBoxPrecipitationDatabase)
        Me.TabPageNEXRAD.Location = New System.Drawing.Point(4, 21)
        Me.TabPageNEXRAD.Name = "TabPageNEXRAD"
        Me.TabPageNEXRAD.Size = New System.Drawing.Size(304, 303)
        Me.TabPageNEXRAD.TabIndex = 1
        Me.TabPageNEXRAD.Text = "Precipiation Layers"
        Me.TabPageNEXRAD.Visible = False
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(8, 8)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(61, 14)
        Me.Label7.TabIndex = 55
        Me.Label7.Text = "Zonal Dataset"
        '
        'Label25
        '
        Me.Label25.AutoSize = True
        Me.Label25.Location = New System.Drawing.Point(8, 32)
        Me.Label25.Name = "Label25"
        Me.Label25.Size = New System.Drawing.Size(90, 14)
        Me.Label25.TabIndex = 53
        Me.Label25.Text = "Hydro Junctions Map"
        '
        'ComboBoxHydroJunction
        '
        Me.ComboBoxHydroJunction.Location = New System.Drawing.Point(144, 8)
        Me.ComboBoxHydroJunction.Name = "ComboBoxHydroJunction"
        Me.ComboBoxHydroJunction.Size = New System.Drawing.Size(152, 20)
        Me.ComboBoxHydroJunction.TabIndex = 52
        '
        'ComboBoxZoneFields
        '
        Me.ComboBoxZoneFields.Location = New System.Drawing.Point(144, 32)
        Me.ComboBoxZoneFields.Name = "ComboBoxZoneFields"
        Me.ComboBoxZoneFields.Size = New System.Drawing.Size(152, 20)
        Me.ComboBoxZoneFields.TabIndex = 50
        '
        'Label26
        '
        Me.Label26.AutoSize = True
        Me.Label26.Location = New System.Drawing.Point(8, 56)
        Me.Label26.Name = "Label26"
        Me.Label26.Size = New System.Drawing.Size(98, 14)
        Me.Label26.TabIndex = 54
        Me.Label26.Text = "Runoff Coefficient Map"
        '
        'Label21
        '
        Me.Label21.AutoSize = True
        Me.Label21.Location = New System.Drawing.Point(8, 80)
        Me.Label21.Name = "Label21"
        Me.Label21.Size = New System.Drawing.Size(47, 14)
        Me.Label21.TabIndex = 49
        Me.Label21.Text = "Zone Field"
        '
        'ComboBoxZonalDataset
        '
        Me.ComboBoxZonalDataset.Location = New System.Drawing.Point(144, 56)
        Me.ComboBoxZonalDataset.Name = "ComboBoxZonalDataset"
        Me.ComboBoxZonalDataset.Size = New System.Drawing.Size(152, 20)
        Me.ComboBoxZonalDataset.TabIndex = 48
        '
        'ComboBoxRunoffCoef
        '
        Me.ComboBoxRunoffCoef.Location = New System.Drawing.Point(144, 80)
        Me.ComboBoxRunoffCoef.Name = "ComboBoxRunoffCoef"
        Me.ComboBoxRunoffCoef.Size = New System.Drawing.Size(152, 20)
        Me.ComboBoxRunoffCoef.TabIndex = 51
        '
        'Label10
        '
        Me.Label10.AutoSize = True
        Me.Label10.Location = New System.Drawing.Point(8, 122)
        Me.Label10.Name = "Label10"
        Me.Label10.Size = New System.Drawing.Size(84, 14)
        Me.Label10.TabIndex = 56
        Me.Label10.Text = "Raster Table Prefix"
        '
        'Label11
        '
        Me.Label11.AutoSize = True
        Me.Label11.Location = New System.Drawing.Point(8, 146)
        Me.Label11.Name = "Label11"
        Me.Label11.Size = New System.Drawing.Size(101, 14)
        Me.Label11.TabIndex = 57
        Me.Label11.Text = "Precipitation Database"
        '
        'TextBoxRasterPrestring
        '
        Me.TextBoxRasterPrestring.Location = New System.Drawing.Point(152, 120)
        Me.TextBoxRasterPrestring.Name = "TextBoxRasterPrestring"
        Me.TextBoxRasterPrestring.Size = New System.Drawing.Size(144, 20)
        Me.TextBoxRasterPrestring.TabIndex = 58
        '
        'TextBoxPrecipitationDatabase
        '
        Me.TextBoxPrecipitationDatabase.Location = New System.Drawing.Point(152, 144)
        Me.TextBoxPrecipitationDatabase.Name = "TextBoxPrecipitationDatabase"
        Me.TextBoxPrecipitationDatabase.Size = New System.Drawing.Size(144, 20)
        Me.TextBoxPrecipitationDatabase.TabIndex = 59
        '
        'TabPage1
        '
        Me.TabPage1.Controls.Add(Me.GroupBox15)
        Me.TabPage1.Controls.Add(Me.GroupBox2)
        Me.TabPage1.Location = New System.Drawing.Point(4, 21)
        Me.TabPage1.Name = "TabPage1"
        Me.TabPage1.Size = New System.Drawing.Size(304, 303)
        Me.TabPage1.TabIndex = 2
        Me.TabPage1.Text = "Preprocessing"
        Me.TabPage1.Visible = False
        '
        'GroupBox15
        '
        Me.GroupBox15.Controls.Add(Me.ButtonCalcUpstreamLength)
        Me.GroupBox15.Controls.Add(Me.ComboBoxHydroJunction2)
        Me.GroupBox15.Controls.Add(Me.Label29)
        Me.GroupBox15.Location = New System.Drawing.Point(8, 104)
        Me.GroupBox15.Name = "GroupBox15"
        Me.GroupBox15.Size = New System.Drawing.Size(280, 80)
        Me.GroupBox15.TabIndex = 10
        Me.GroupBox15.TabStop = False
        Me.GroupBox15.Text = "Calculate Length Upstream Nodes"
        '
        'ButtonCalcUpstreamLength
        '
        Me.ButtonCalcUpstreamLength.Location = New System.Drawing.Point(112, 56)
        Me.ButtonCalcUpstreamLength.Name = "ButtonCalcUpstreamLength"
        Me.ButtonCalcUpstreamLength.Size = New System.Drawing.Size(75, 16)
        Me.ButtonCalcUpstreamLength.TabIndex = 6
        Me.ButtonCalcUpstreamLength.Text = "Calculate"
        '
        'ComboBoxHydroJunction2
        '
        Me.ComboBoxHydroJunction2.Location = New System.Drawing.Point(112, 24)
        Me.ComboBoxHydroJunction2.Name = "ComboBoxHydroJunction2"
        Me.ComboBoxHydroJunction2.Size = New System.Drawing.Size(160, 20)
        Me.ComboBoxHydroJunction2.TabIndex = 5
        '
        'Label29
        '
        Me.Label29.AutoSize = True
        Me.Label29.Location = New System.Drawing.Point(24, 24)
        Me.Label29.Name = "Label29"
        Me.Label29.Size = New System.Drawing.Size(81, 14)
        Me.Label29.TabIndex = 4
        Me.Label29.Text = "Hydrojunction Map"
        '
        'GroupBox2
        '
        Me.GroupBox2.Controls.Add(Me.Button9)
        Me.GroupBox2.Controls.Add(Me.ComboBoxTotArea)
        Me.GroupBox2.Controls.Add(Me.Label12)
        Me.GroupBox2.Controls.Add(Me.CalcTotIrrigArea)
        Me.GroupBox2.Controls.Add(Me.IfIrrigatedfields)
        Me.GroupBox2.Controls.Add(Me.LabelIfCanalsMap)
        Me.GroupBox2.Location = New System.Drawing.Point(8, 8)
        Me.GroupBox2.Name = "GroupBox2"
        Me.GroupBox2.Size = New System.Drawing.Size(280, 88)
        Me.GroupBox2.TabIndex = 9
        Me.GroupBox2.TabStop = False
        Me.GroupBox2.Text = "Total Irrigated Area Calculation"
        '
        'Button9
        '
        Me.Button9.Location = New System.Drawing.Point(176, 32)
        Me.Button9.Name = "Button9"
        Me.Button9.Size = New System.Drawing.Size(75, 16)
        Me.Button9.TabIndex = 5
        Me.Button9.Text = "Calculate"
        '
        'ComboBoxTotArea
        '
        Me.ComboBoxTotArea.Location = New System.Drawing.Point(120, 56)
        Me.ComboBoxTotArea.Name = "ComboBoxTotArea"
        Me.ComboBoxTotArea.Size = New System.Drawing.Size(121, 20)
        Me.ComboBoxTotArea.TabIndex = 3
        '
        'Label12
        '
        Me.Label12.AutoSize = True
        Me.Label12.Location = New System.Drawing.Point(32, 64)
        Me.Label12.Name = "Label12"
        Me.Label12.Size = New System.Drawing.Size(80, 14)
        Me.Label12.TabIndex = 2
        Me.Label12.Text = "Output Layer table"
        '
        'CalcTotIrrigArea
        '
        Me.CalcTotIrrigArea.Location = New System.Drawing.Point(176, 16)
        Me.CalcTotIrrigArea.Name = "CalcTotIrrigArea"
        Me.CalcTotIrrigArea.Size = New System.Drawing.Size(75, 16)
        Me.CalcTotIrrigArea.TabIndex = 1
        Me.CalcTotIrrigArea.Text = "Calculate"
        '
        'IfIrrigatedfields
        '
        Me.IfIrrigatedfields.AutoSize = True
        Me.IfIrrigatedfields.Location = New System.Drawing.Point(8, 16)
        Me.IfIrrigatedfields.Name = "IfIrrigatedfields"
        Me.IfIrrigatedfields.Size = New System.Drawing.Size(163, 14)
        Me.IfIrrigatedfields.TabIndex = 0
        Me.IfIrrigatedfields.Text = "Select irrigated fields map to process..."
        '
        'LabelIfCanalsMap
        '
        Me.LabelIfCanalsMap.AutoSize = True
        Me.LabelIfCanalsMap.Location = New System.Drawing.Point(8, 32)
        Me.LabelIfCanalsMap.Name = "LabelIfCanalsMap"
        Me.LabelIfCanalsMap.Size = New System.Drawing.Size(163, 14)
        Me.LabelIfCanalsMap.TabIndex = 4
        Me.LabelIfCanalsMap.Text = "Select irrigated fields map to process..."
        '
        'ButtonDone
        '
        Me.ButtonDone.Location = New System.Drawing.Point(240, 464)
        Me.ButtonDone.Name = "ButtonDone"
        Me.ButtonDone.TabIndex = 70
        Me.ButtonDone.Text = "Done"
        '
        'DataManagement
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(368, 630)
        Me.Controls.Add(Me.ButtonDone)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.GroupBox3)
        Me.Name = "DataManagement"
        Me.Text = "NewDataManagement"
        Me.GroupBox3.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPageANNInputs.ResumeLayout(False)
        Me.GroupBox1.ResumeLayout(False)
        Me.TabPageNEXRAD.ResumeLayout(False)
        Me.TabPage1.ResumeLayout(False)
        Me.GroupBox15.ResumeLayout(False)
        Me.GroupBox2.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
    Friend WithEvents ButtonBrowseWorkingDir As System.Windows.Forms.Button
    Friend WithEvents OutPath As System.Windows.Forms.TextBox
    Friend WithEvents Label9 As System.Windows.Forms.Label
    Friend WithEvents TextBoxBuffersDatabase As System.Windows.Forms.TextBox
    Friend WithEvents ButtonBrowseBuffersDatabase As System.Windows.Forms.Button
    Friend WithEvents Label33 As System.Windows.Forms.Label
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPageANNInputs As System.Windows.Forms.TabPage
    Friend WithEvents ComboBoxWatershed As System.Windows.Forms.ComboBox
    Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents TextBox2 As System.Windows.Forms.TextBox
    Friend WithEvents TextBox1 As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents Label31 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxWBodies As System.Windows.Forms.ComboBox
    Friend WithEvents Label32 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxGaugeDrainArea As System.Windows.Forms.ComboBox
    Friend WithEvents Label22 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxDEMRaster As System.Windows.Forms.ComboBox
    Friend WithEvents Label13 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxDiversions As System.Windows.Forms.ComboBox
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxPumpWells As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxBFields As System.Windows.Forms.ComboBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxCanals As System.Windows.Forms.ComboBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxStream As System.Windows.Forms.ComboBox
    Friend WithEvents TabPageNEXRAD As System.Windows.Forms.TabPage
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents Label25 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxHydroJunction As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBoxZoneFields As System.Windows.Forms.ComboBox
    Friend WithEvents Label26 As System.Windows.Forms.Label
    Friend WithEvents Label21 As System.Windows.Forms.Label
    Friend WithEvents ComboBoxZonalDataset As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBoxRunoffCoef As System.Windows.Forms.ComboBox
    Friend WithEvents Label10 As System.Windows.Forms.Label
    Friend WithEvents Label11 As System.Windows.Forms.Label
    Friend WithEvents TextBoxRasterPrestring As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxPrecipitationDatabase As System.Windows.Forms.TextBox
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage
    Friend WithEvents GroupBox15 As System.Windows.Forms.GroupBox
    Friend WithEvents ButtonCalcUpstreamLength As System.Windows.Forms.Button
    Friend WithEvents ComboBoxHydroJunction2 As System.Windows.Forms.ComboBox
    Friend WithEvents Label29 As System.Windows.Forms.Label
    Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
    Friend WithEvents Button9 As System.Windows.Forms.Button
    Friend WithEvents ComboBoxTotArea As System.Windows.Forms.ComboBox
    Friend WithEvents Label12 As System.Windows.Forms.Label
    Friend WithEvents CalcTotIrrigArea As System.Windows.Forms.Button
    Friend WithEvents IfIrrigatedfields As System.Windows.Forms.Label
    Friend WithEvents LabelIfCanalsMap As System.Windows.Forms.Label
    Friend WithEvents ButtonDone As System.Windows.Forms.Button
End Class
