<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class Form1
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(Form1))
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.cbAutoComm = New System.Windows.Forms.CheckBox()
        Me.lblAtoD = New System.Windows.Forms.Label()
        Me.btnRelease = New System.Windows.Forms.Button()
        Me.PictureBox1 = New System.Windows.Forms.PictureBox()
        Me.btnConnect = New System.Windows.Forms.Button()
        Me.lblDevice = New System.Windows.Forms.Label()
        Me.cbCommPort = New System.Windows.Forms.ComboBox()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabDetails = New System.Windows.Forms.TabPage()
        Me.lblPIN = New System.Windows.Forms.Label()
        Me.tbPIN = New System.Windows.Forms.TextBox()
        Me.cbUsePIN = New System.Windows.Forms.CheckBox()
        Me.dtLastService = New System.Windows.Forms.DateTimePicker()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.cbOverloadEnable = New System.Windows.Forms.CheckBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.lblOverload = New System.Windows.Forms.Label()
        Me.dgWeights = New System.Windows.Forms.DataGridView()
        Me.dtService = New System.Windows.Forms.DateTimePicker()
        Me.dtWarning = New System.Windows.Forms.DateTimePicker()
        Me.btnSwlSet = New System.Windows.Forms.Button()
        Me.lblSwlUnits = New System.Windows.Forms.Label()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cbSWL = New System.Windows.Forms.ComboBox()
        Me.lblServiceDate = New System.Windows.Forms.Label()
        Me.lblWarnDate = New System.Windows.Forms.Label()
        Me.lblKgMultiplier = New System.Windows.Forms.Label()
        Me.lblZeroOffset = New System.Windows.Forms.Label()
        Me.TabCalibration = New System.Windows.Forms.TabPage()
        Me.btnCalCancel = New System.Windows.Forms.Button()
        Me.lblCalSWL = New System.Windows.Forms.Label()
        Me.lblCalUnits = New System.Windows.Forms.Label()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.cbWeight = New System.Windows.Forms.ComboBox()
        Me.tbCalibrate = New System.Windows.Forms.TextBox()
        Me.btnCalibrate = New System.Windows.Forms.Button()
        Me.TabEvents = New System.Windows.Forms.TabPage()
        Me.dgEvents = New System.Windows.Forms.DataGridView()
        Me.Panel4 = New System.Windows.Forms.Panel()
        Me.btnEvImport = New System.Windows.Forms.Button()
        Me.btnEvExport = New System.Windows.Forms.Button()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.cbEventType = New System.Windows.Forms.ComboBox()
        Me.btnEvUpdate = New System.Windows.Forms.Button()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.FileToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuUpdate = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuUpdateControl = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuUpdateDrive = New System.Windows.Forms.ToolStripMenuItem()
        Me.ToolStripSeparator1 = New System.Windows.Forms.ToolStripSeparator()
        Me.ExitToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.HelpToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.AboutToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.OptionsToolStripMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.StatusStrip1 = New System.Windows.Forms.StatusStrip()
        Me.ToolStripStatusLabel1 = New System.Windows.Forms.ToolStripStatusLabel()
        Me.Timer1 = New System.Windows.Forms.Timer(Me.components)
        Me.Panel1.SuspendLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel3.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabDetails.SuspendLayout()
        CType(Me.dgWeights, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabCalibration.SuspendLayout()
        Me.TabEvents.SuspendLayout()
        CType(Me.dgEvents, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.Panel4.SuspendLayout()
        Me.MenuStrip1.SuspendLayout()
        Me.StatusStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.cbAutoComm)
        Me.Panel1.Controls.Add(Me.lblAtoD)
        Me.Panel1.Controls.Add(Me.btnRelease)
        Me.Panel1.Controls.Add(Me.PictureBox1)
        Me.Panel1.Controls.Add(Me.btnConnect)
        Me.Panel1.Controls.Add(Me.lblDevice)
        Me.Panel1.Controls.Add(Me.cbCommPort)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel1.Location = New System.Drawing.Point(0, 24)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(459, 85)
        Me.Panel1.TabIndex = 0
        '
        'cbAutoComm
        '
        Me.cbAutoComm.AutoSize = True
        Me.cbAutoComm.Location = New System.Drawing.Point(284, 17)
        Me.cbAutoComm.Name = "cbAutoComm"
        Me.cbAutoComm.Size = New System.Drawing.Size(48, 17)
        Me.cbAutoComm.TabIndex = 6
        Me.cbAutoComm.Text = "Auto"
        Me.cbAutoComm.UseVisualStyleBackColor = True
        '
        'lblAtoD
        '
        Me.lblAtoD.AutoSize = True
        Me.lblAtoD.Location = New System.Drawing.Point(195, 47)
        Me.lblAtoD.Name = "lblAtoD"
        Me.lblAtoD.Size = New System.Drawing.Size(39, 13)
        Me.lblAtoD.TabIndex = 5
        Me.lblAtoD.Text = "A/D = "
        '
        'btnRelease
        '
        Me.btnRelease.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnRelease.Location = New System.Drawing.Point(371, 42)
        Me.btnRelease.Name = "btnRelease"
        Me.btnRelease.Size = New System.Drawing.Size(75, 23)
        Me.btnRelease.TabIndex = 4
        Me.btnRelease.Text = "Release"
        Me.btnRelease.UseVisualStyleBackColor = True
        '
        'PictureBox1
        '
        Me.PictureBox1.Image = CType(resources.GetObject("PictureBox1.Image"), System.Drawing.Image)
        Me.PictureBox1.InitialImage = Nothing
        Me.PictureBox1.Location = New System.Drawing.Point(12, 5)
        Me.PictureBox1.Name = "PictureBox1"
        Me.PictureBox1.Size = New System.Drawing.Size(119, 39)
        Me.PictureBox1.TabIndex = 3
        Me.PictureBox1.TabStop = False
        '
        'btnConnect
        '
        Me.btnConnect.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnConnect.Location = New System.Drawing.Point(371, 13)
        Me.btnConnect.Name = "btnConnect"
        Me.btnConnect.Size = New System.Drawing.Size(75, 23)
        Me.btnConnect.TabIndex = 2
        Me.btnConnect.Text = "Connect"
        Me.btnConnect.UseVisualStyleBackColor = True
        '
        'lblDevice
        '
        Me.lblDevice.AutoSize = True
        Me.lblDevice.Location = New System.Drawing.Point(137, 18)
        Me.lblDevice.Name = "lblDevice"
        Me.lblDevice.Size = New System.Drawing.Size(55, 13)
        Me.lblDevice.TabIndex = 1
        Me.lblDevice.Text = "Serial Port"
        '
        'cbCommPort
        '
        Me.cbCommPort.FormattingEnabled = True
        Me.cbCommPort.Location = New System.Drawing.Point(198, 15)
        Me.cbCommPort.Name = "cbCommPort"
        Me.cbCommPort.Size = New System.Drawing.Size(80, 21)
        Me.cbCommPort.TabIndex = 0
        '
        'Panel2
        '
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Location = New System.Drawing.Point(0, 369)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(459, 62)
        Me.Panel2.TabIndex = 1
        '
        'Panel3
        '
        Me.Panel3.Controls.Add(Me.TabControl1)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Fill
        Me.Panel3.Location = New System.Drawing.Point(0, 109)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(459, 260)
        Me.Panel3.TabIndex = 2
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabDetails)
        Me.TabControl1.Controls.Add(Me.TabCalibration)
        Me.TabControl1.Controls.Add(Me.TabEvents)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(459, 260)
        Me.TabControl1.TabIndex = 0
        '
        'TabDetails
        '
        Me.TabDetails.Controls.Add(Me.lblPIN)
        Me.TabDetails.Controls.Add(Me.tbPIN)
        Me.TabDetails.Controls.Add(Me.cbUsePIN)
        Me.TabDetails.Controls.Add(Me.dtLastService)
        Me.TabDetails.Controls.Add(Me.Label2)
        Me.TabDetails.Controls.Add(Me.cbOverloadEnable)
        Me.TabDetails.Controls.Add(Me.Label7)
        Me.TabDetails.Controls.Add(Me.lblOverload)
        Me.TabDetails.Controls.Add(Me.dgWeights)
        Me.TabDetails.Controls.Add(Me.dtService)
        Me.TabDetails.Controls.Add(Me.dtWarning)
        Me.TabDetails.Controls.Add(Me.btnSwlSet)
        Me.TabDetails.Controls.Add(Me.lblSwlUnits)
        Me.TabDetails.Controls.Add(Me.Label6)
        Me.TabDetails.Controls.Add(Me.cbSWL)
        Me.TabDetails.Controls.Add(Me.lblServiceDate)
        Me.TabDetails.Controls.Add(Me.lblWarnDate)
        Me.TabDetails.Controls.Add(Me.lblKgMultiplier)
        Me.TabDetails.Controls.Add(Me.lblZeroOffset)
        Me.TabDetails.Location = New System.Drawing.Point(4, 22)
        Me.TabDetails.Name = "TabDetails"
        Me.TabDetails.Padding = New System.Windows.Forms.Padding(3)
        Me.TabDetails.Size = New System.Drawing.Size(451, 234)
        Me.TabDetails.TabIndex = 0
        Me.TabDetails.Text = "Details"
        Me.TabDetails.UseVisualStyleBackColor = True
        '
        'lblPIN
        '
        Me.lblPIN.AutoSize = True
        Me.lblPIN.Location = New System.Drawing.Point(56, 79)
        Me.lblPIN.Name = "lblPIN"
        Me.lblPIN.Size = New System.Drawing.Size(37, 13)
        Me.lblPIN.TabIndex = 24
        Me.lblPIN.Text = "PIN = "
        '
        'tbPIN
        '
        Me.tbPIN.Location = New System.Drawing.Point(99, 76)
        Me.tbPIN.Name = "tbPIN"
        Me.tbPIN.Size = New System.Drawing.Size(86, 20)
        Me.tbPIN.TabIndex = 23
        '
        'cbUsePIN
        '
        Me.cbUsePIN.AutoSize = True
        Me.cbUsePIN.Location = New System.Drawing.Point(191, 78)
        Me.cbUsePIN.Name = "cbUsePIN"
        Me.cbUsePIN.Size = New System.Drawing.Size(65, 17)
        Me.cbUsePIN.TabIndex = 22
        Me.cbUsePIN.Text = "Enabled"
        Me.cbUsePIN.UseVisualStyleBackColor = True
        '
        'dtLastService
        '
        Me.dtLastService.Enabled = False
        Me.dtLastService.Location = New System.Drawing.Point(99, 49)
        Me.dtLastService.Name = "dtLastService"
        Me.dtLastService.Size = New System.Drawing.Size(131, 20)
        Me.dtLastService.TabIndex = 21
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Location = New System.Drawing.Point(9, 52)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(81, 13)
        Me.Label2.TabIndex = 20
        Me.Label2.Text = "Last Service  = "
        '
        'cbOverloadEnable
        '
        Me.cbOverloadEnable.AutoSize = True
        Me.cbOverloadEnable.Location = New System.Drawing.Point(189, 154)
        Me.cbOverloadEnable.Name = "cbOverloadEnable"
        Me.cbOverloadEnable.Size = New System.Drawing.Size(65, 17)
        Me.cbOverloadEnable.TabIndex = 19
        Me.cbOverloadEnable.Text = "Enabled"
        Me.cbOverloadEnable.UseVisualStyleBackColor = True
        '
        'Label7
        '
        Me.Label7.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.Label7.AutoSize = True
        Me.Label7.Location = New System.Drawing.Point(259, 7)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(86, 13)
        Me.Label7.TabIndex = 18
        Me.Label7.Text = "Calibration Table"
        '
        'lblOverload
        '
        Me.lblOverload.AutoSize = True
        Me.lblOverload.Location = New System.Drawing.Point(95, 155)
        Me.lblOverload.Name = "lblOverload"
        Me.lblOverload.Size = New System.Drawing.Size(59, 13)
        Me.lblOverload.TabIndex = 17
        Me.lblOverload.Text = "Overload ="
        '
        'dgWeights
        '
        Me.dgWeights.AllowUserToAddRows = False
        Me.dgWeights.AllowUserToDeleteRows = False
        Me.dgWeights.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgWeights.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.Fill
        Me.dgWeights.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgWeights.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.dgWeights.Location = New System.Drawing.Point(262, 25)
        Me.dgWeights.Name = "dgWeights"
        Me.dgWeights.RowHeadersVisible = False
        Me.dgWeights.Size = New System.Drawing.Size(183, 203)
        Me.dgWeights.TabIndex = 16
        '
        'dtService
        '
        Me.dtService.Location = New System.Drawing.Point(99, 128)
        Me.dtService.Name = "dtService"
        Me.dtService.Size = New System.Drawing.Size(131, 20)
        Me.dtService.TabIndex = 13
        '
        'dtWarning
        '
        Me.dtWarning.Location = New System.Drawing.Point(99, 102)
        Me.dtWarning.Name = "dtWarning"
        Me.dtWarning.Size = New System.Drawing.Size(131, 20)
        Me.dtWarning.TabIndex = 12
        '
        'btnSwlSet
        '
        Me.btnSwlSet.Enabled = False
        Me.btnSwlSet.Location = New System.Drawing.Point(12, 187)
        Me.btnSwlSet.Name = "btnSwlSet"
        Me.btnSwlSet.Size = New System.Drawing.Size(63, 23)
        Me.btnSwlSet.TabIndex = 11
        Me.btnSwlSet.Text = "Set All"
        Me.btnSwlSet.UseVisualStyleBackColor = True
        '
        'lblSwlUnits
        '
        Me.lblSwlUnits.AutoSize = True
        Me.lblSwlUnits.Location = New System.Drawing.Point(235, 22)
        Me.lblSwlUnits.Name = "lblSwlUnits"
        Me.lblSwlUnits.Size = New System.Drawing.Size(19, 13)
        Me.lblSwlUnits.TabIndex = 10
        Me.lblSwlUnits.Text = "kg"
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(130, 22)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(31, 13)
        Me.Label6.TabIndex = 9
        Me.Label6.Text = "SWL"
        '
        'cbSWL
        '
        Me.cbSWL.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbSWL.Enabled = False
        Me.cbSWL.FormattingEnabled = True
        Me.cbSWL.Location = New System.Drawing.Point(167, 19)
        Me.cbSWL.Name = "cbSWL"
        Me.cbSWL.Size = New System.Drawing.Size(62, 21)
        Me.cbSWL.TabIndex = 8
        '
        'lblServiceDate
        '
        Me.lblServiceDate.AutoSize = True
        Me.lblServiceDate.Location = New System.Drawing.Point(9, 132)
        Me.lblServiceDate.Name = "lblServiceDate"
        Me.lblServiceDate.Size = New System.Drawing.Size(84, 13)
        Me.lblServiceDate.TabIndex = 4
        Me.lblServiceDate.Text = "Service  Date = "
        '
        'lblWarnDate
        '
        Me.lblWarnDate.AutoSize = True
        Me.lblWarnDate.Location = New System.Drawing.Point(9, 106)
        Me.lblWarnDate.Name = "lblWarnDate"
        Me.lblWarnDate.Size = New System.Drawing.Size(85, 13)
        Me.lblWarnDate.TabIndex = 3
        Me.lblWarnDate.Text = "Warning Date = "
        '
        'lblKgMultiplier
        '
        Me.lblKgMultiplier.AutoSize = True
        Me.lblKgMultiplier.Location = New System.Drawing.Point(95, 197)
        Me.lblKgMultiplier.Name = "lblKgMultiplier"
        Me.lblKgMultiplier.Size = New System.Drawing.Size(72, 13)
        Me.lblKgMultiplier.TabIndex = 1
        Me.lblKgMultiplier.Text = "kg Multiplier ="
        Me.lblKgMultiplier.Visible = False
        '
        'lblZeroOffset
        '
        Me.lblZeroOffset.AutoSize = True
        Me.lblZeroOffset.Location = New System.Drawing.Point(95, 176)
        Me.lblZeroOffset.Name = "lblZeroOffset"
        Me.lblZeroOffset.Size = New System.Drawing.Size(69, 13)
        Me.lblZeroOffset.TabIndex = 0
        Me.lblZeroOffset.Text = "Zero Offset ="
        Me.lblZeroOffset.Visible = False
        '
        'TabCalibration
        '
        Me.TabCalibration.Controls.Add(Me.btnCalCancel)
        Me.TabCalibration.Controls.Add(Me.lblCalSWL)
        Me.TabCalibration.Controls.Add(Me.lblCalUnits)
        Me.TabCalibration.Controls.Add(Me.Label1)
        Me.TabCalibration.Controls.Add(Me.cbWeight)
        Me.TabCalibration.Controls.Add(Me.tbCalibrate)
        Me.TabCalibration.Controls.Add(Me.btnCalibrate)
        Me.TabCalibration.Location = New System.Drawing.Point(4, 22)
        Me.TabCalibration.Name = "TabCalibration"
        Me.TabCalibration.Padding = New System.Windows.Forms.Padding(3)
        Me.TabCalibration.Size = New System.Drawing.Size(451, 234)
        Me.TabCalibration.TabIndex = 2
        Me.TabCalibration.Text = "Calibration"
        Me.TabCalibration.UseVisualStyleBackColor = True
        '
        'btnCalCancel
        '
        Me.btnCalCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCalCancel.Location = New System.Drawing.Point(370, 66)
        Me.btnCalCancel.Name = "btnCalCancel"
        Me.btnCalCancel.Size = New System.Drawing.Size(75, 23)
        Me.btnCalCancel.TabIndex = 6
        Me.btnCalCancel.Text = "Cancel"
        Me.btnCalCancel.UseVisualStyleBackColor = True
        '
        'lblCalSWL
        '
        Me.lblCalSWL.AutoSize = True
        Me.lblCalSWL.Location = New System.Drawing.Point(8, 20)
        Me.lblCalSWL.Name = "lblCalSWL"
        Me.lblCalSWL.Size = New System.Drawing.Size(80, 13)
        Me.lblCalSWL.TabIndex = 5
        Me.lblCalSWL.Text = "Current SWL = "
        '
        'lblCalUnits
        '
        Me.lblCalUnits.AutoSize = True
        Me.lblCalUnits.Location = New System.Drawing.Point(175, 47)
        Me.lblCalUnits.Name = "lblCalUnits"
        Me.lblCalUnits.Size = New System.Drawing.Size(19, 13)
        Me.lblCalUnits.TabIndex = 4
        Me.lblCalUnits.Text = "kg"
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(8, 47)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(93, 13)
        Me.Label1.TabIndex = 3
        Me.Label1.Text = "Calibration Weight"
        '
        'cbWeight
        '
        Me.cbWeight.FormattingEnabled = True
        Me.cbWeight.Location = New System.Drawing.Point(107, 44)
        Me.cbWeight.Name = "cbWeight"
        Me.cbWeight.Size = New System.Drawing.Size(62, 21)
        Me.cbWeight.TabIndex = 2
        '
        'tbCalibrate
        '
        Me.tbCalibrate.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.tbCalibrate.Enabled = False
        Me.tbCalibrate.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.tbCalibrate.Location = New System.Drawing.Point(3, 137)
        Me.tbCalibrate.Multiline = True
        Me.tbCalibrate.Name = "tbCalibrate"
        Me.tbCalibrate.Size = New System.Drawing.Size(445, 94)
        Me.tbCalibrate.TabIndex = 1
        Me.tbCalibrate.TabStop = False
        Me.tbCalibrate.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'btnCalibrate
        '
        Me.btnCalibrate.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCalibrate.Enabled = False
        Me.btnCalibrate.Location = New System.Drawing.Point(369, 15)
        Me.btnCalibrate.Name = "btnCalibrate"
        Me.btnCalibrate.Size = New System.Drawing.Size(75, 23)
        Me.btnCalibrate.TabIndex = 0
        Me.btnCalibrate.Text = "Start"
        Me.btnCalibrate.UseVisualStyleBackColor = True
        '
        'TabEvents
        '
        Me.TabEvents.Controls.Add(Me.dgEvents)
        Me.TabEvents.Controls.Add(Me.Panel4)
        Me.TabEvents.Location = New System.Drawing.Point(4, 22)
        Me.TabEvents.Name = "TabEvents"
        Me.TabEvents.Padding = New System.Windows.Forms.Padding(3)
        Me.TabEvents.Size = New System.Drawing.Size(451, 234)
        Me.TabEvents.TabIndex = 1
        Me.TabEvents.Text = "Events"
        Me.TabEvents.UseVisualStyleBackColor = True
        '
        'dgEvents
        '
        Me.dgEvents.AllowUserToAddRows = False
        Me.dgEvents.AllowUserToDeleteRows = False
        Me.dgEvents.AllowUserToOrderColumns = True
        Me.dgEvents.AutoSizeColumnsMode = System.Windows.Forms.DataGridViewAutoSizeColumnsMode.DisplayedCells
        Me.dgEvents.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgEvents.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgEvents.EditMode = System.Windows.Forms.DataGridViewEditMode.EditProgrammatically
        Me.dgEvents.Location = New System.Drawing.Point(3, 43)
        Me.dgEvents.Name = "dgEvents"
        Me.dgEvents.Size = New System.Drawing.Size(445, 188)
        Me.dgEvents.TabIndex = 0
        '
        'Panel4
        '
        Me.Panel4.Controls.Add(Me.btnEvImport)
        Me.Panel4.Controls.Add(Me.btnEvExport)
        Me.Panel4.Controls.Add(Me.Label3)
        Me.Panel4.Controls.Add(Me.cbEventType)
        Me.Panel4.Controls.Add(Me.btnEvUpdate)
        Me.Panel4.Dock = System.Windows.Forms.DockStyle.Top
        Me.Panel4.Location = New System.Drawing.Point(3, 3)
        Me.Panel4.Name = "Panel4"
        Me.Panel4.Size = New System.Drawing.Size(445, 40)
        Me.Panel4.TabIndex = 1
        '
        'btnEvImport
        '
        Me.btnEvImport.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEvImport.Location = New System.Drawing.Point(186, 8)
        Me.btnEvImport.Name = "btnEvImport"
        Me.btnEvImport.Size = New System.Drawing.Size(75, 23)
        Me.btnEvImport.TabIndex = 7
        Me.btnEvImport.Text = "Import"
        Me.btnEvImport.UseVisualStyleBackColor = True
        '
        'btnEvExport
        '
        Me.btnEvExport.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEvExport.Location = New System.Drawing.Point(267, 8)
        Me.btnEvExport.Name = "btnEvExport"
        Me.btnEvExport.Size = New System.Drawing.Size(75, 23)
        Me.btnEvExport.TabIndex = 6
        Me.btnEvExport.Text = "Export"
        Me.btnEvExport.UseVisualStyleBackColor = True
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Location = New System.Drawing.Point(3, 13)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(34, 13)
        Me.Label3.TabIndex = 5
        Me.Label3.Text = "Show"
        '
        'cbEventType
        '
        Me.cbEventType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cbEventType.FormattingEnabled = True
        Me.cbEventType.Items.AddRange(New Object() {"Day", "Overspeed", "Clock Adjust", "Service", "All"})
        Me.cbEventType.Location = New System.Drawing.Point(48, 10)
        Me.cbEventType.Name = "cbEventType"
        Me.cbEventType.Size = New System.Drawing.Size(121, 21)
        Me.cbEventType.TabIndex = 4
        '
        'btnEvUpdate
        '
        Me.btnEvUpdate.Anchor = CType((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnEvUpdate.Location = New System.Drawing.Point(348, 8)
        Me.btnEvUpdate.Name = "btnEvUpdate"
        Me.btnEvUpdate.Size = New System.Drawing.Size(75, 23)
        Me.btnEvUpdate.TabIndex = 3
        Me.btnEvUpdate.Text = "Update"
        Me.btnEvUpdate.UseVisualStyleBackColor = True
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.FileToolStripMenuItem, Me.HelpToolStripMenuItem, Me.OptionsToolStripMenuItem})
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Size = New System.Drawing.Size(459, 24)
        Me.MenuStrip1.TabIndex = 3
        Me.MenuStrip1.Text = "MenuStrip1"
        '
        'FileToolStripMenuItem
        '
        Me.FileToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuUpdate, Me.ToolStripSeparator1, Me.ExitToolStripMenuItem})
        Me.FileToolStripMenuItem.Name = "FileToolStripMenuItem"
        Me.FileToolStripMenuItem.Size = New System.Drawing.Size(37, 20)
        Me.FileToolStripMenuItem.Text = "&File"
        '
        'mnuUpdate
        '
        Me.mnuUpdate.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.mnuUpdateControl, Me.mnuUpdateDrive})
        Me.mnuUpdate.Name = "mnuUpdate"
        Me.mnuUpdate.Size = New System.Drawing.Size(164, 22)
        Me.mnuUpdate.Text = "&Update Firmware"
        '
        'mnuUpdateControl
        '
        Me.mnuUpdateControl.Name = "mnuUpdateControl"
        Me.mnuUpdateControl.Size = New System.Drawing.Size(114, 22)
        Me.mnuUpdateControl.Text = "&Control"
        '
        'mnuUpdateDrive
        '
        Me.mnuUpdateDrive.Name = "mnuUpdateDrive"
        Me.mnuUpdateDrive.Size = New System.Drawing.Size(114, 22)
        Me.mnuUpdateDrive.Text = "&Drive"
        '
        'ToolStripSeparator1
        '
        Me.ToolStripSeparator1.Name = "ToolStripSeparator1"
        Me.ToolStripSeparator1.Size = New System.Drawing.Size(161, 6)
        '
        'ExitToolStripMenuItem
        '
        Me.ExitToolStripMenuItem.Name = "ExitToolStripMenuItem"
        Me.ExitToolStripMenuItem.Size = New System.Drawing.Size(164, 22)
        Me.ExitToolStripMenuItem.Text = "&Exit"
        '
        'HelpToolStripMenuItem
        '
        Me.HelpToolStripMenuItem.Alignment = System.Windows.Forms.ToolStripItemAlignment.Right
        Me.HelpToolStripMenuItem.DropDownItems.AddRange(New System.Windows.Forms.ToolStripItem() {Me.AboutToolStripMenuItem})
        Me.HelpToolStripMenuItem.Name = "HelpToolStripMenuItem"
        Me.HelpToolStripMenuItem.Size = New System.Drawing.Size(44, 20)
        Me.HelpToolStripMenuItem.Text = "&Help"
        '
        'AboutToolStripMenuItem
        '
        Me.AboutToolStripMenuItem.Name = "AboutToolStripMenuItem"
        Me.AboutToolStripMenuItem.Size = New System.Drawing.Size(107, 22)
        Me.AboutToolStripMenuItem.Text = "&About"
        '
        'OptionsToolStripMenuItem
        '
        Me.OptionsToolStripMenuItem.Name = "OptionsToolStripMenuItem"
        Me.OptionsToolStripMenuItem.Size = New System.Drawing.Size(61, 20)
        Me.OptionsToolStripMenuItem.Text = "&Options"
        '
        'StatusStrip1
        '
        Me.StatusStrip1.Items.AddRange(New System.Windows.Forms.ToolStripItem() {Me.ToolStripStatusLabel1})
        Me.StatusStrip1.Location = New System.Drawing.Point(0, 431)
        Me.StatusStrip1.Name = "StatusStrip1"
        Me.StatusStrip1.Size = New System.Drawing.Size(459, 22)
        Me.StatusStrip1.TabIndex = 4
        Me.StatusStrip1.Text = "StatusStrip1"
        '
        'ToolStripStatusLabel1
        '
        Me.ToolStripStatusLabel1.Name = "ToolStripStatusLabel1"
        Me.ToolStripStatusLabel1.Size = New System.Drawing.Size(39, 17)
        Me.ToolStripStatusLabel1.Text = "Ready"
        '
        'Timer1
        '
        Me.Timer1.Enabled = True
        '
        'Form1
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(459, 453)
        Me.Controls.Add(Me.Panel3)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.StatusStrip1)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximumSize = New System.Drawing.Size(1200, 800)
        Me.MinimumSize = New System.Drawing.Size(475, 450)
        Me.Name = "Form1"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Hide
        Me.Text = "RENNOLIO Factory Tool"
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.PictureBox1, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel3.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabDetails.ResumeLayout(False)
        Me.TabDetails.PerformLayout()
        CType(Me.dgWeights, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabCalibration.ResumeLayout(False)
        Me.TabCalibration.PerformLayout()
        Me.TabEvents.ResumeLayout(False)
        CType(Me.dgEvents, System.ComponentModel.ISupportInitialize).EndInit()
        Me.Panel4.ResumeLayout(False)
        Me.Panel4.PerformLayout()
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.StatusStrip1.ResumeLayout(False)
        Me.StatusStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents btnConnect As System.Windows.Forms.Button
    Friend WithEvents lblDevice As System.Windows.Forms.Label
    Friend WithEvents cbCommPort As System.Windows.Forms.ComboBox
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents FileToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ExitToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents StatusStrip1 As System.Windows.Forms.StatusStrip
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabDetails As System.Windows.Forms.TabPage
    Friend WithEvents TabEvents As System.Windows.Forms.TabPage
    Friend WithEvents PictureBox1 As System.Windows.Forms.PictureBox
    Friend WithEvents HelpToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents AboutToolStripMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents btnRelease As System.Windows.Forms.Button
    Friend WithEvents lblZeroOffset As System.Windows.Forms.Label
    Friend WithEvents lblKgMultiplier As System.Windows.Forms.Label
    Friend WithEvents lblWarnDate As System.Windows.Forms.Label
    Friend WithEvents lblServiceDate As System.Windows.Forms.Label
    Friend WithEvents ToolStripStatusLabel1 As System.Windows.Forms.ToolStripStatusLabel
    Friend WithEvents lblAtoD As System.Windows.Forms.Label
    Friend WithEvents Timer1 As System.Windows.Forms.Timer
    Friend WithEvents TabCalibration As System.Windows.Forms.TabPage
    Friend WithEvents tbCalibrate As System.Windows.Forms.TextBox
    Friend WithEvents btnCalibrate As System.Windows.Forms.Button
    Friend WithEvents lblCalUnits As System.Windows.Forms.Label
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cbWeight As System.Windows.Forms.ComboBox
    Friend WithEvents lblSwlUnits As System.Windows.Forms.Label
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents cbSWL As System.Windows.Forms.ComboBox
    Friend WithEvents lblCalSWL As System.Windows.Forms.Label
    Friend WithEvents btnSwlSet As System.Windows.Forms.Button
    Friend WithEvents btnCalCancel As System.Windows.Forms.Button
    Friend WithEvents dgEvents As System.Windows.Forms.DataGridView
    Friend WithEvents btnEvUpdate As System.Windows.Forms.Button
    Friend WithEvents dtService As System.Windows.Forms.DateTimePicker
    Friend WithEvents dtWarning As System.Windows.Forms.DateTimePicker
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents cbEventType As System.Windows.Forms.ComboBox
    Friend WithEvents Panel4 As System.Windows.Forms.Panel
    Friend WithEvents btnEvExport As System.Windows.Forms.Button
    Friend WithEvents btnEvImport As System.Windows.Forms.Button
    Friend WithEvents mnuUpdate As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents ToolStripSeparator1 As System.Windows.Forms.ToolStripSeparator
    Friend WithEvents mnuUpdateControl As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuUpdateDrive As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents dgWeights As System.Windows.Forms.DataGridView
    Friend WithEvents lblOverload As System.Windows.Forms.Label
    Friend WithEvents Label7 As System.Windows.Forms.Label
    Friend WithEvents cbOverloadEnable As System.Windows.Forms.CheckBox
    Friend WithEvents cbAutoComm As System.Windows.Forms.CheckBox
    Friend WithEvents OptionsToolStripMenuItem As ToolStripMenuItem
    Friend WithEvents dtLastService As DateTimePicker
    Friend WithEvents Label2 As Label
    Friend WithEvents lblPIN As Label
    Friend WithEvents tbPIN As TextBox
    Friend WithEvents cbUsePIN As CheckBox
End Class
