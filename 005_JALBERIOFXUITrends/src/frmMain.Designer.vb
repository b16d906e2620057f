Imports System.ComponentModel
Imports System.Windows.Forms

<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class frmMain
    Inherits System.Windows.Forms.Form

    'Form reemplaza a Dispose para limpiar la lista de componentes.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Requerido por el Diseñador de Windows Forms
    Private components As System.ComponentModel.IContainer

    'NOTA: el Diseñador de Windows Forms necesita el siguiente procedimiento
    'Se puede modificar usando el Diseñador de Windows Forms.  
    'No lo modifique con el editor de código.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.tcTrends = New System.Windows.Forms.TabControl()
        Me.tpConfiguration = New System.Windows.Forms.TabPage()
        Me.dgvTrends = New System.Windows.Forms.DataGridView()
        Me.tpServices = New System.Windows.Forms.TabPage()
        Me.gbxPriorities = New System.Windows.Forms.GroupBox()
        Me.dgvPriorities = New System.Windows.Forms.DataGridView()
        Me.SplitContainer1 = New System.Windows.Forms.SplitContainer()
        Me.gbxBufferFull = New System.Windows.Forms.GroupBox()
        Me.cmbCircBuffer = New System.Windows.Forms.ComboBox()
        Me.lblCircBuffer = New System.Windows.Forms.Label()
        Me.gbxBFullNotif = New System.Windows.Forms.GroupBox()
        Me.lblPercentUoM = New System.Windows.Forms.Label()
        Me.cmbEndMode = New System.Windows.Forms.ComboBox()
        Me.lblEndMode = New System.Windows.Forms.Label()
        Me.cmbBFNotifMode = New System.Windows.Forms.ComboBox()
        Me.updPercentage = New System.Windows.Forms.NumericUpDown()
        Me.dgvBufferFull = New System.Windows.Forms.DataGridView()
        Me.lblBFNotifWays = New System.Windows.Forms.Label()
        Me.lblNotifMode = New System.Windows.Forms.Label()
        Me.lblPercentage = New System.Windows.Forms.Label()
        Me.gbxPeriodicOffload = New System.Windows.Forms.GroupBox()
        Me.lblOffloadUoM = New System.Windows.Forms.Label()
        Me.lblPONotifWays = New System.Windows.Forms.Label()
        Me.cmbPONotifMode = New System.Windows.Forms.ComboBox()
        Me.lblPONotifMode = New System.Windows.Forms.Label()
        Me.txtHdlnString = New System.Windows.Forms.TextBox()
        Me.lblHdlnString = New System.Windows.Forms.Label()
        Me.updOffloadPeriod = New System.Windows.Forms.NumericUpDown()
        Me.lblOffloadPeriod = New System.Windows.Forms.Label()
        Me.cmbActivation = New System.Windows.Forms.ComboBox()
        Me.lblActivation = New System.Windows.Forms.Label()
        Me.dgvPerOffload = New System.Windows.Forms.DataGridView()
        Me.btnOK = New System.Windows.Forms.Button()
        Me.btnCancel = New System.Windows.Forms.Button()
        Me.btnApply = New System.Windows.Forms.Button()
        Me.tcTrends.SuspendLayout()
        Me.tpConfiguration.SuspendLayout()
        CType(Me.dgvTrends, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.tpServices.SuspendLayout()
        Me.gbxPriorities.SuspendLayout()
        CType(Me.dgvPriorities, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SplitContainer1.Panel1.SuspendLayout()
        Me.SplitContainer1.Panel2.SuspendLayout()
        Me.SplitContainer1.SuspendLayout()
        Me.gbxBufferFull.SuspendLayout()
        Me.gbxBFullNotif.SuspendLayout()
        CType(Me.updPercentage, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvBufferFull, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.gbxPeriodicOffload.SuspendLayout()
        CType(Me.updOffloadPeriod, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.dgvPerOffload, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'tcTrends
        '
        Me.tcTrends.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.tcTrends.Controls.Add(Me.tpConfiguration)
        Me.tcTrends.Controls.Add(Me.tpServices)
        Me.tcTrends.HotTrack = True
        Me.tcTrends.Location = New System.Drawing.Point(0, 0)
        Me.tcTrends.Name = "tcTrends"
        Me.tcTrends.Padding = New System.Drawing.Point(6, 5)
        Me.tcTrends.SelectedIndex = 0
        Me.tcTrends.Size = New System.Drawing.Size(826, 408)
        Me.tcTrends.SizeMode = System.Windows.Forms.TabSizeMode.Fixed
        Me.tcTrends.TabIndex = 0
        '
        'tpConfiguration
        '
        Me.tpConfiguration.BackColor = System.Drawing.SystemColors.Control
        Me.tpConfiguration.Controls.Add(Me.dgvTrends)
        Me.tpConfiguration.ImageIndex = 0
        Me.tpConfiguration.Location = New System.Drawing.Point(4, 26)
        Me.tpConfiguration.Name = "tpConfiguration"
        Me.tpConfiguration.Padding = New System.Windows.Forms.Padding(3)
        Me.tpConfiguration.Size = New System.Drawing.Size(818, 378)
        Me.tpConfiguration.TabIndex = 0
        Me.tpConfiguration.Text = "Configuration"
        '
        'dgvTrends
        '
        Me.dgvTrends.AllowUserToAddRows = False
        Me.dgvTrends.AllowUserToResizeRows = False
        Me.dgvTrends.BackgroundColor = System.Drawing.SystemColors.Window
        Me.dgvTrends.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.dgvTrends.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvTrends.Dock = System.Windows.Forms.DockStyle.Fill
        Me.dgvTrends.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.dgvTrends.Location = New System.Drawing.Point(3, 3)
        Me.dgvTrends.MultiSelect = False
        Me.dgvTrends.Name = "dgvTrends"
        Me.dgvTrends.RowHeadersVisible = False
        Me.dgvTrends.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.dgvTrends.Size = New System.Drawing.Size(812, 372)
        Me.dgvTrends.TabIndex = 1
        '
        'tpServices
        '
        Me.tpServices.BackColor = System.Drawing.SystemColors.Control
        Me.tpServices.Controls.Add(Me.gbxPriorities)
        Me.tpServices.Controls.Add(Me.SplitContainer1)
        Me.tpServices.ImageIndex = 1
        Me.tpServices.Location = New System.Drawing.Point(4, 26)
        Me.tpServices.Name = "tpServices"
        Me.tpServices.Padding = New System.Windows.Forms.Padding(3)
        Me.tpServices.Size = New System.Drawing.Size(818, 378)
        Me.tpServices.TabIndex = 1
        Me.tpServices.Text = "Services"
        '
        'gbxPriorities
        '
        Me.gbxPriorities.Anchor = CType(((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbxPriorities.Controls.Add(Me.dgvPriorities)
        Me.gbxPriorities.Location = New System.Drawing.Point(3, 271)
        Me.gbxPriorities.Name = "gbxPriorities"
        Me.gbxPriorities.Size = New System.Drawing.Size(812, 104)
        Me.gbxPriorities.TabIndex = 1
        Me.gbxPriorities.TabStop = False
        Me.gbxPriorities.Text = "Notification priority"
        '
        'dgvPriorities
        '
        Me.dgvPriorities.AllowUserToAddRows = False
        Me.dgvPriorities.AllowUserToDeleteRows = False
        Me.dgvPriorities.AllowUserToResizeRows = False
        Me.dgvPriorities.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvPriorities.BackgroundColor = System.Drawing.SystemColors.Window
        Me.dgvPriorities.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.dgvPriorities.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvPriorities.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.dgvPriorities.Location = New System.Drawing.Point(10, 15)
        Me.dgvPriorities.MultiSelect = False
        Me.dgvPriorities.Name = "dgvPriorities"
        Me.dgvPriorities.RowHeadersVisible = False
        Me.dgvPriorities.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.dgvPriorities.Size = New System.Drawing.Size(792, 83)
        Me.dgvPriorities.TabIndex = 4
        '
        'SplitContainer1
        '
        Me.SplitContainer1.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.SplitContainer1.IsSplitterFixed = True
        Me.SplitContainer1.Location = New System.Drawing.Point(3, 3)
        Me.SplitContainer1.Name = "SplitContainer1"
        '
        'SplitContainer1.Panel1
        '
        Me.SplitContainer1.Panel1.Controls.Add(Me.gbxBufferFull)
        '
        'SplitContainer1.Panel2
        '
        Me.SplitContainer1.Panel2.Controls.Add(Me.gbxPeriodicOffload)
        Me.SplitContainer1.Size = New System.Drawing.Size(812, 265)
        Me.SplitContainer1.SplitterDistance = 405
        Me.SplitContainer1.SplitterWidth = 2
        Me.SplitContainer1.TabIndex = 0
        '
        'gbxBufferFull
        '
        Me.gbxBufferFull.Controls.Add(Me.cmbCircBuffer)
        Me.gbxBufferFull.Controls.Add(Me.lblCircBuffer)
        Me.gbxBufferFull.Controls.Add(Me.gbxBFullNotif)
        Me.gbxBufferFull.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbxBufferFull.Location = New System.Drawing.Point(0, 0)
        Me.gbxBufferFull.Name = "gbxBufferFull"
        Me.gbxBufferFull.Size = New System.Drawing.Size(405, 265)
        Me.gbxBufferFull.TabIndex = 0
        Me.gbxBufferFull.TabStop = False
        Me.gbxBufferFull.Text = "Buffer management"
        '
        'cmbCircBuffer
        '
        Me.cmbCircBuffer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbCircBuffer.FormattingEnabled = True
        Me.cmbCircBuffer.Location = New System.Drawing.Point(118, 17)
        Me.cmbCircBuffer.Name = "cmbCircBuffer"
        Me.cmbCircBuffer.Size = New System.Drawing.Size(139, 21)
        Me.cmbCircBuffer.TabIndex = 3
        '
        'lblCircBuffer
        '
        Me.lblCircBuffer.AutoSize = True
        Me.lblCircBuffer.Location = New System.Drawing.Point(10, 20)
        Me.lblCircBuffer.Name = "lblCircBuffer"
        Me.lblCircBuffer.Size = New System.Drawing.Size(79, 13)
        Me.lblCircBuffer.TabIndex = 1
        Me.lblCircBuffer.Text = "Circular Buffer :"
        '
        'gbxBFullNotif
        '
        Me.gbxBFullNotif.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.gbxBFullNotif.Controls.Add(Me.lblPercentUoM)
        Me.gbxBFullNotif.Controls.Add(Me.cmbEndMode)
        Me.gbxBFullNotif.Controls.Add(Me.lblEndMode)
        Me.gbxBFullNotif.Controls.Add(Me.cmbBFNotifMode)
        Me.gbxBFullNotif.Controls.Add(Me.updPercentage)
        Me.gbxBFullNotif.Controls.Add(Me.dgvBufferFull)
        Me.gbxBFullNotif.Controls.Add(Me.lblBFNotifWays)
        Me.gbxBFullNotif.Controls.Add(Me.lblNotifMode)
        Me.gbxBFullNotif.Controls.Add(Me.lblPercentage)
        Me.gbxBFullNotif.Location = New System.Drawing.Point(3, 44)
        Me.gbxBFullNotif.Name = "gbxBFullNotif"
        Me.gbxBFullNotif.Size = New System.Drawing.Size(399, 218)
        Me.gbxBFullNotif.TabIndex = 0
        Me.gbxBFullNotif.TabStop = False
        Me.gbxBFullNotif.Text = "Buffer full"
        '
        'lblPercentUoM
        '
        Me.lblPercentUoM.AutoSize = True
        Me.lblPercentUoM.Location = New System.Drawing.Point(160, 51)
        Me.lblPercentUoM.Name = "lblPercentUoM"
        Me.lblPercentUoM.Size = New System.Drawing.Size(21, 13)
        Me.lblPercentUoM.TabIndex = 13
        Me.lblPercentUoM.Text = "[%]"
        '
        'cmbEndMode
        '
        Me.cmbEndMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbEndMode.FormattingEnabled = True
        Me.cmbEndMode.Location = New System.Drawing.Point(115, 18)
        Me.cmbEndMode.Name = "cmbEndMode"
        Me.cmbEndMode.Size = New System.Drawing.Size(139, 21)
        Me.cmbEndMode.TabIndex = 12
        '
        'lblEndMode
        '
        Me.lblEndMode.AutoSize = True
        Me.lblEndMode.Location = New System.Drawing.Point(10, 21)
        Me.lblEndMode.Name = "lblEndMode"
        Me.lblEndMode.Size = New System.Drawing.Size(62, 13)
        Me.lblEndMode.TabIndex = 11
        Me.lblEndMode.Text = "End Mode :"
        '
        'cmbBFNotifMode
        '
        Me.cmbBFNotifMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbBFNotifMode.FormattingEnabled = True
        Me.cmbBFNotifMode.Location = New System.Drawing.Point(115, 78)
        Me.cmbBFNotifMode.Name = "cmbBFNotifMode"
        Me.cmbBFNotifMode.Size = New System.Drawing.Size(139, 21)
        Me.cmbBFNotifMode.TabIndex = 10
        '
        'updPercentage
        '
        Me.updPercentage.Location = New System.Drawing.Point(115, 48)
        Me.updPercentage.Name = "updPercentage"
        Me.updPercentage.Size = New System.Drawing.Size(40, 20)
        Me.updPercentage.TabIndex = 9
        Me.updPercentage.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'dgvBufferFull
        '
        Me.dgvBufferFull.AllowUserToAddRows = False
        Me.dgvBufferFull.AllowUserToDeleteRows = False
        Me.dgvBufferFull.AllowUserToResizeRows = False
        Me.dgvBufferFull.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvBufferFull.BackgroundColor = System.Drawing.SystemColors.Window
        Me.dgvBufferFull.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.dgvBufferFull.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvBufferFull.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.dgvBufferFull.Location = New System.Drawing.Point(10, 129)
        Me.dgvBufferFull.MultiSelect = False
        Me.dgvBufferFull.Name = "dgvBufferFull"
        Me.dgvBufferFull.RowHeadersVisible = False
        Me.dgvBufferFull.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.dgvBufferFull.Size = New System.Drawing.Size(385, 83)
        Me.dgvBufferFull.TabIndex = 3
        '
        'lblBFNotifWays
        '
        Me.lblBFNotifWays.AutoSize = True
        Me.lblBFNotifWays.Location = New System.Drawing.Point(10, 112)
        Me.lblBFNotifWays.Name = "lblBFNotifWays"
        Me.lblBFNotifWays.Size = New System.Drawing.Size(93, 13)
        Me.lblBFNotifWays.TabIndex = 2
        Me.lblBFNotifWays.Text = "Notification ways :"
        '
        'lblNotifMode
        '
        Me.lblNotifMode.AutoSize = True
        Me.lblNotifMode.Location = New System.Drawing.Point(10, 81)
        Me.lblNotifMode.Name = "lblNotifMode"
        Me.lblNotifMode.Size = New System.Drawing.Size(95, 13)
        Me.lblNotifMode.TabIndex = 1
        Me.lblNotifMode.Text = "Notification mode :"
        '
        'lblPercentage
        '
        Me.lblPercentage.AutoSize = True
        Me.lblPercentage.Location = New System.Drawing.Point(10, 51)
        Me.lblPercentage.Name = "lblPercentage"
        Me.lblPercentage.Size = New System.Drawing.Size(68, 13)
        Me.lblPercentage.TabIndex = 0
        Me.lblPercentage.Text = "Percentage :"
        '
        'gbxPeriodicOffload
        '
        Me.gbxPeriodicOffload.Controls.Add(Me.lblOffloadUoM)
        Me.gbxPeriodicOffload.Controls.Add(Me.lblPONotifWays)
        Me.gbxPeriodicOffload.Controls.Add(Me.cmbPONotifMode)
        Me.gbxPeriodicOffload.Controls.Add(Me.lblPONotifMode)
        Me.gbxPeriodicOffload.Controls.Add(Me.txtHdlnString)
        Me.gbxPeriodicOffload.Controls.Add(Me.lblHdlnString)
        Me.gbxPeriodicOffload.Controls.Add(Me.updOffloadPeriod)
        Me.gbxPeriodicOffload.Controls.Add(Me.lblOffloadPeriod)
        Me.gbxPeriodicOffload.Controls.Add(Me.cmbActivation)
        Me.gbxPeriodicOffload.Controls.Add(Me.lblActivation)
        Me.gbxPeriodicOffload.Controls.Add(Me.dgvPerOffload)
        Me.gbxPeriodicOffload.Dock = System.Windows.Forms.DockStyle.Fill
        Me.gbxPeriodicOffload.Location = New System.Drawing.Point(0, 0)
        Me.gbxPeriodicOffload.Name = "gbxPeriodicOffload"
        Me.gbxPeriodicOffload.Size = New System.Drawing.Size(405, 265)
        Me.gbxPeriodicOffload.TabIndex = 0
        Me.gbxPeriodicOffload.TabStop = False
        Me.gbxPeriodicOffload.Text = "Periodic Offload management"
        '
        'lblOffloadUoM
        '
        Me.lblOffloadUoM.AutoSize = True
        Me.lblOffloadUoM.Location = New System.Drawing.Point(160, 56)
        Me.lblOffloadUoM.Name = "lblOffloadUoM"
        Me.lblOffloadUoM.Size = New System.Drawing.Size(36, 13)
        Me.lblOffloadUoM.TabIndex = 14
        Me.lblOffloadUoM.Text = "[Hour]"
        '
        'lblPONotifWays
        '
        Me.lblPONotifWays.AutoSize = True
        Me.lblPONotifWays.Location = New System.Drawing.Point(10, 156)
        Me.lblPONotifWays.Name = "lblPONotifWays"
        Me.lblPONotifWays.Size = New System.Drawing.Size(93, 13)
        Me.lblPONotifWays.TabIndex = 13
        Me.lblPONotifWays.Text = "Notification ways :"
        '
        'cmbPONotifMode
        '
        Me.cmbPONotifMode.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbPONotifMode.FormattingEnabled = True
        Me.cmbPONotifMode.Location = New System.Drawing.Point(115, 122)
        Me.cmbPONotifMode.Name = "cmbPONotifMode"
        Me.cmbPONotifMode.Size = New System.Drawing.Size(139, 21)
        Me.cmbPONotifMode.TabIndex = 12
        '
        'lblPONotifMode
        '
        Me.lblPONotifMode.AutoSize = True
        Me.lblPONotifMode.Location = New System.Drawing.Point(10, 125)
        Me.lblPONotifMode.Name = "lblPONotifMode"
        Me.lblPONotifMode.Size = New System.Drawing.Size(95, 13)
        Me.lblPONotifMode.TabIndex = 11
        Me.lblPONotifMode.Text = "Notification mode :"
        '
        'txtHdlnString
        '
        Me.txtHdlnString.Location = New System.Drawing.Point(115, 87)
        Me.txtHdlnString.Name = "txtHdlnString"
        Me.txtHdlnString.Size = New System.Drawing.Size(139, 20)
        Me.txtHdlnString.TabIndex = 10
        '
        'lblHdlnString
        '
        Me.lblHdlnString.AutoSize = True
        Me.lblHdlnString.Location = New System.Drawing.Point(10, 90)
        Me.lblHdlnString.Name = "lblHdlnString"
        Me.lblHdlnString.Size = New System.Drawing.Size(83, 13)
        Me.lblHdlnString.TabIndex = 9
        Me.lblHdlnString.Text = "Headline string :"
        '
        'updOffloadPeriod
        '
        Me.updOffloadPeriod.Location = New System.Drawing.Point(115, 53)
        Me.updOffloadPeriod.Name = "updOffloadPeriod"
        Me.updOffloadPeriod.Size = New System.Drawing.Size(40, 20)
        Me.updOffloadPeriod.TabIndex = 8
        Me.updOffloadPeriod.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'lblOffloadPeriod
        '
        Me.lblOffloadPeriod.AutoSize = True
        Me.lblOffloadPeriod.Location = New System.Drawing.Point(10, 55)
        Me.lblOffloadPeriod.Name = "lblOffloadPeriod"
        Me.lblOffloadPeriod.Size = New System.Drawing.Size(80, 13)
        Me.lblOffloadPeriod.TabIndex = 7
        Me.lblOffloadPeriod.Text = "Offload Period :"
        '
        'cmbActivation
        '
        Me.cmbActivation.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cmbActivation.FormattingEnabled = True
        Me.cmbActivation.Location = New System.Drawing.Point(115, 17)
        Me.cmbActivation.Name = "cmbActivation"
        Me.cmbActivation.Size = New System.Drawing.Size(139, 21)
        Me.cmbActivation.TabIndex = 6
        '
        'lblActivation
        '
        Me.lblActivation.AutoSize = True
        Me.lblActivation.Location = New System.Drawing.Point(10, 20)
        Me.lblActivation.Name = "lblActivation"
        Me.lblActivation.Size = New System.Drawing.Size(60, 13)
        Me.lblActivation.TabIndex = 5
        Me.lblActivation.Text = "Activation :"
        '
        'dgvPerOffload
        '
        Me.dgvPerOffload.AllowUserToAddRows = False
        Me.dgvPerOffload.AllowUserToDeleteRows = False
        Me.dgvPerOffload.AllowUserToResizeRows = False
        Me.dgvPerOffload.Anchor = CType((((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.dgvPerOffload.BackgroundColor = System.Drawing.SystemColors.Window
        Me.dgvPerOffload.BorderStyle = System.Windows.Forms.BorderStyle.Fixed3D
        Me.dgvPerOffload.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.AutoSize
        Me.dgvPerOffload.EditMode = System.Windows.Forms.DataGridViewEditMode.EditOnEnter
        Me.dgvPerOffload.Location = New System.Drawing.Point(10, 173)
        Me.dgvPerOffload.MultiSelect = False
        Me.dgvPerOffload.Name = "dgvPerOffload"
        Me.dgvPerOffload.RowHeadersVisible = False
        Me.dgvPerOffload.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.dgvPerOffload.Size = New System.Drawing.Size(385, 83)
        Me.dgvPerOffload.TabIndex = 4
        '
        'btnOK
        '
        Me.btnOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.btnOK.Location = New System.Drawing.Point(566, 416)
        Me.btnOK.Name = "btnOK"
        Me.btnOK.Size = New System.Drawing.Size(79, 26)
        Me.btnOK.TabIndex = 1
        Me.btnOK.Text = "OK"
        Me.btnOK.UseVisualStyleBackColor = True
        '
        'btnCancel
        '
        Me.btnCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.btnCancel.Location = New System.Drawing.Point(651, 416)
        Me.btnCancel.Name = "btnCancel"
        Me.btnCancel.Size = New System.Drawing.Size(79, 26)
        Me.btnCancel.TabIndex = 2
        Me.btnCancel.Text = "Cancel"
        Me.btnCancel.UseVisualStyleBackColor = True
        '
        'btnApply
        '
        Me.btnApply.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.btnApply.Location = New System.Drawing.Point(736, 416)
        Me.btnApply.Name = "btnApply"
        Me.btnApply.Size = New System.Drawing.Size(79, 26)
        Me.btnApply.TabIndex = 3
        Me.btnApply.Text = "Apply"
        Me.btnApply.UseVisualStyleBackColor = True
        '
        'frmMain
        '
        Me.ClientSize = New System.Drawing.Size(824, 449)
        Me.Controls.Add(Me.btnApply)
        Me.Controls.Add(Me.tcTrends)
        Me.Controls.Add(Me.btnOK)
        Me.Controls.Add(Me.btnCancel)
        Me.MinimizeBox = False
        Me.Name = "frmMain"
        Me.ShowInTaskbar = False
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.[Show]
        Me.Text = "Trends plug-in"
        Me.tcTrends.ResumeLayout(False)
        Me.tpConfiguration.ResumeLayout(False)
        CType(Me.dgvTrends, System.ComponentModel.ISupportInitialize).EndInit()
        Me.tpServices.ResumeLayout(False)
        Me.gbxPriorities.ResumeLayout(False)
        CType(Me.dgvPriorities, System.ComponentModel.ISupportInitialize).EndInit()
        Me.SplitContainer1.Panel1.ResumeLayout(False)
        Me.SplitContainer1.Panel2.ResumeLayout(False)
        Me.SplitContainer1.ResumeLayout(False)
        Me.gbxBufferFull.ResumeLayout(False)
        Me.gbxBufferFull.PerformLayout()
        Me.gbxBFullNotif.ResumeLayout(False)
        Me.gbxBFullNotif.PerformLayout()
        CType(Me.updPercentage, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvBufferFull, System.ComponentModel.ISupportInitialize).EndInit()
        Me.gbxPeriodicOffload.ResumeLayout(False)
        Me.gbxPeriodicOffload.PerformLayout()
        CType(Me.updOffloadPeriod, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.dgvPerOffload, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents tcTrends As System.Windows.Forms.TabControl
    Friend WithEvents tpConfiguration As System.Windows.Forms.TabPage
    Friend WithEvents tpServices As System.Windows.Forms.TabPage
    Friend WithEvents dgvTrends As System.Windows.Forms.DataGridView
    Friend WithEvents btnOK As System.Windows.Forms.Button
    Friend WithEvents btnCancel As System.Windows.Forms.Button
    Friend WithEvents btnApply As System.Windows.Forms.Button
    Friend WithEvents SplitContainer1 As System.Windows.Forms.SplitContainer
    Friend WithEvents gbxBufferFull As System.Windows.Forms.GroupBox
    Friend WithEvents gbxPeriodicOffload As System.Windows.Forms.GroupBox
    Friend WithEvents gbxPriorities As System.Windows.Forms.GroupBox
    Friend WithEvents cmbCircBuffer As System.Windows.Forms.ComboBox
    Friend WithEvents lblCircBuffer As System.Windows.Forms.Label
    Friend WithEvents gbxBFullNotif As System.Windows.Forms.GroupBox
    Friend WithEvents dgvBufferFull As System.Windows.Forms.DataGridView
    Friend WithEvents lblBFNotifWays As System.Windows.Forms.Label
    Friend WithEvents lblNotifMode As System.Windows.Forms.Label
    Friend WithEvents lblPercentage As System.Windows.Forms.Label
    Friend WithEvents dgvPriorities As System.Windows.Forms.DataGridView
    Friend WithEvents dgvPerOffload As System.Windows.Forms.DataGridView
    Friend WithEvents cmbActivation As System.Windows.Forms.ComboBox
    Friend WithEvents lblActivation As System.Windows.Forms.Label
    Friend WithEvents cmbBFNotifMode As System.Windows.Forms.ComboBox
    Friend WithEvents updPercentage As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblPONotifWays As System.Windows.Forms.Label
    Friend WithEvents cmbPONotifMode As System.Windows.Forms.ComboBox
    Friend WithEvents lblPONotifMode As System.Windows.Forms.Label
    Friend WithEvents txtHdlnString As System.Windows.Forms.TextBox
    Friend WithEvents lblHdlnString As System.Windows.Forms.Label
    Friend WithEvents updOffloadPeriod As System.Windows.Forms.NumericUpDown
    Friend WithEvents lblOffloadPeriod As System.Windows.Forms.Label
    Friend WithEvents cmbEndMode As System.Windows.Forms.ComboBox
    Friend WithEvents lblEndMode As System.Windows.Forms.Label
    Friend WithEvents lblPercentUoM As System.Windows.Forms.Label
    Friend WithEvents lblOffloadUoM As System.Windows.Forms.Label

End Class
