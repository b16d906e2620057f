Partial Class FrmMain

#Region "Dispose"
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            If Not moDispatcher Is Nothing Then moDispatcher.Dispose()
            If Not moLoggerMngr Is Nothing Then moLoggerMngr.Dispose()

            'Ripristinare la condizione normale di chiusura:
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        MyBase.Dispose(disposing)
    End Sub
#End Region

#Region " Windows controls "

    Private components As System.ComponentModel.IContainer

    Friend WithEvents DockSite1 As DevComponents.DotNetBar.DockSite
    Friend WithEvents DockContainerItem1 As DevComponents.DotNetBar.DockContainerItem
    Friend WithEvents DockContainerItem2 As DevComponents.DotNetBar.DockContainerItem
    Friend WithEvents DNetBarMngr As DevComponents.DotNetBar.DotNetBarManager
    Friend WithEvents barLeftDockSite As DevComponents.DotNetBar.DockSite
    Friend WithEvents barRightDockSite As DevComponents.DotNetBar.DockSite
    Friend WithEvents barTopDockSite As DevComponents.DotNetBar.DockSite
    Friend WithEvents barBottomDockSite As DevComponents.DotNetBar.DockSite
    Friend WithEvents ImgLstNetBar As System.Windows.Forms.ImageList
    Friend WithEvents HelpPrv As System.Windows.Forms.HelpProvider
    Friend WithEvents tvProfile As System.Windows.Forms.TreeView
    Friend WithEvents tvHardware As System.Windows.Forms.TreeView
    Friend WithEvents tvApplication As System.Windows.Forms.TreeView

#End Region

#Region " Windows Generated Code - DO NOT MODIFY THIS REGION "
    ' Nota: la procedura che segue è richiesta da Progettazione Windows Form
    ' Può essere modificata utilizzando Progettazione Windows Form.  
    ' Non modificarla utilizzando l'editor del codice.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FrmMain))
        Me.DNetBarMngr = New DevComponents.DotNetBar.DotNetBarManager(Me.components)
        Me.barBottomDockSite = New DevComponents.DotNetBar.DockSite
        Me.DockSite1 = New DevComponents.DotNetBar.DockSite
        Me.ImgLstNetBar = New System.Windows.Forms.ImageList(Me.components)
        Me.barLeftDockSite = New DevComponents.DotNetBar.DockSite
        Me.barRightDockSite = New DevComponents.DotNetBar.DockSite
        Me.barTopDockSite = New DevComponents.DotNetBar.DockSite
        Me.HelpPrv = New System.Windows.Forms.HelpProvider
        Me.tvProfile = New System.Windows.Forms.TreeView
        Me.tvHardware = New System.Windows.Forms.TreeView
        Me.tvApplication = New System.Windows.Forms.TreeView
        Me.DockContainerItem1 = New DevComponents.DotNetBar.DockContainerItem
        Me.DockContainerItem2 = New DevComponents.DotNetBar.DockContainerItem
        Me.SuspendLayout()
        '
        'DNetBarMngr
        '
        Me.DNetBarMngr.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.F1)
        Me.DNetBarMngr.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlC)
        Me.DNetBarMngr.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlA)
        Me.DNetBarMngr.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlV)
        Me.DNetBarMngr.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlX)
        Me.DNetBarMngr.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.CtrlZ)
        Me.DNetBarMngr.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.Del)
        Me.DNetBarMngr.AutoDispatchShortcuts.Add(DevComponents.DotNetBar.eShortcut.Ins)
        Me.DNetBarMngr.BottomDockSite = Me.barBottomDockSite
        Me.DNetBarMngr.DefinitionName = "frmMain.DNetBarMngr.xml"
        Me.DNetBarMngr.FillDockSite = Me.DockSite1
        Me.DNetBarMngr.Images = Me.ImgLstNetBar
        Me.DNetBarMngr.LeftDockSite = Me.barLeftDockSite
        Me.DNetBarMngr.LicenseKey = "F962CEC7-CD8F-4911-A9E9-CAB39962FC1F"
        Me.DNetBarMngr.ParentForm = Me
        Me.DNetBarMngr.PopupAnimation = DevComponents.DotNetBar.ePopupAnimation.RandomSlideOrFade
        Me.DNetBarMngr.RightDockSite = Me.barRightDockSite
        Me.DNetBarMngr.ShowCustomizeContextMenu = False
        Me.DNetBarMngr.Style = DevComponents.DotNetBar.eDotNetBarStyle.Office2003
        Me.DNetBarMngr.ThemeAware = False
        Me.DNetBarMngr.TopDockSite = Me.barTopDockSite
        '
        'barBottomDockSite
        '
        Me.barBottomDockSite.AccessibleRole = System.Windows.Forms.AccessibleRole.Window
        Me.barBottomDockSite.BackgroundImageAlpha = CType(255, Byte)
        Me.barBottomDockSite.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.barBottomDockSite.DocumentDockContainer = Nothing
        Me.barBottomDockSite.Location = New System.Drawing.Point(0, 544)
        Me.barBottomDockSite.Name = "barBottomDockSite"
        Me.barBottomDockSite.NeedsLayout = False
        Me.barBottomDockSite.Size = New System.Drawing.Size(592, 22)
        Me.barBottomDockSite.TabIndex = 3
        Me.barBottomDockSite.TabStop = False
        '
        'DockSite1
        '
        Me.DockSite1.AccessibleRole = System.Windows.Forms.AccessibleRole.Window
        Me.DockSite1.BackgroundImageAlpha = CType(255, Byte)
        Me.DockSite1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.DockSite1.DocumentDockContainer = New DevComponents.DotNetBar.DocumentDockContainer
        Me.DockSite1.Location = New System.Drawing.Point(0, 56)
        Me.DockSite1.Name = "DockSite1"
        Me.DockSite1.NeedsLayout = False
        Me.DockSite1.Size = New System.Drawing.Size(592, 488)
        Me.DockSite1.TabIndex = 7
        Me.DockSite1.TabStop = False
        '
        'ImgLstNetBar
        '
        Me.ImgLstNetBar.ImageStream = CType(resources.GetObject("ImgLstNetBar.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImgLstNetBar.TransparentColor = System.Drawing.Color.Transparent
        Me.ImgLstNetBar.Images.SetKeyName(0, "")
        Me.ImgLstNetBar.Images.SetKeyName(1, "")
        Me.ImgLstNetBar.Images.SetKeyName(2, "")
        Me.ImgLstNetBar.Images.SetKeyName(3, "")
        Me.ImgLstNetBar.Images.SetKeyName(4, "")
        Me.ImgLstNetBar.Images.SetKeyName(5, "")
        Me.ImgLstNetBar.Images.SetKeyName(6, "")
        Me.ImgLstNetBar.Images.SetKeyName(7, "")
        Me.ImgLstNetBar.Images.SetKeyName(8, "")
        Me.ImgLstNetBar.Images.SetKeyName(9, "")
        Me.ImgLstNetBar.Images.SetKeyName(10, "")
        Me.ImgLstNetBar.Images.SetKeyName(11, "")
        Me.ImgLstNetBar.Images.SetKeyName(12, "")
        Me.ImgLstNetBar.Images.SetKeyName(13, "")
        Me.ImgLstNetBar.Images.SetKeyName(14, "")
        Me.ImgLstNetBar.Images.SetKeyName(15, "")
        Me.ImgLstNetBar.Images.SetKeyName(16, "")
        Me.ImgLstNetBar.Images.SetKeyName(17, "")
        Me.ImgLstNetBar.Images.SetKeyName(18, "")
        Me.ImgLstNetBar.Images.SetKeyName(19, "edit.ico")
        Me.ImgLstNetBar.Images.SetKeyName(20, "document_add.ico")
        Me.ImgLstNetBar.Images.SetKeyName(21, "document_delete.ico")
        Me.ImgLstNetBar.Images.SetKeyName(22, "pin_red.ico")
        '
        'barLeftDockSite
        '
        Me.barLeftDockSite.AccessibleRole = System.Windows.Forms.AccessibleRole.Window
        Me.barLeftDockSite.BackgroundImageAlpha = CType(255, Byte)
        Me.barLeftDockSite.Dock = System.Windows.Forms.DockStyle.Left
        Me.barLeftDockSite.DocumentDockContainer = Nothing
        Me.barLeftDockSite.Location = New System.Drawing.Point(0, 56)
        Me.barLeftDockSite.Name = "barLeftDockSite"
        Me.barLeftDockSite.NeedsLayout = False
        Me.barLeftDockSite.Size = New System.Drawing.Size(0, 488)
        Me.barLeftDockSite.TabIndex = 0
        Me.barLeftDockSite.TabStop = False
        '
        'barRightDockSite
        '
        Me.barRightDockSite.AccessibleRole = System.Windows.Forms.AccessibleRole.Window
        Me.barRightDockSite.BackgroundImageAlpha = CType(255, Byte)
        Me.barRightDockSite.Dock = System.Windows.Forms.DockStyle.Right
        Me.barRightDockSite.DocumentDockContainer = Nothing
        Me.barRightDockSite.Location = New System.Drawing.Point(592, 56)
        Me.barRightDockSite.Name = "barRightDockSite"
        Me.barRightDockSite.NeedsLayout = False
        Me.barRightDockSite.Size = New System.Drawing.Size(0, 488)
        Me.barRightDockSite.TabIndex = 1
        Me.barRightDockSite.TabStop = False
        '
        'barTopDockSite
        '
        Me.barTopDockSite.AccessibleRole = System.Windows.Forms.AccessibleRole.Window
        Me.barTopDockSite.BackgroundImageAlpha = CType(255, Byte)
        Me.barTopDockSite.Dock = System.Windows.Forms.DockStyle.Top
        Me.barTopDockSite.DocumentDockContainer = Nothing
        Me.barTopDockSite.Location = New System.Drawing.Point(0, 0)
        Me.barTopDockSite.Name = "barTopDockSite"
        Me.barTopDockSite.NeedsLayout = False
        Me.barTopDockSite.Size = New System.Drawing.Size(592, 56)
        Me.barTopDockSite.TabIndex = 2
        Me.barTopDockSite.TabStop = False
        '
        'HelpPrv
        '
        Me.HelpPrv.HelpNamespace = ""
        '
        'tvProfile
        '
        Me.tvProfile.Location = New System.Drawing.Point(40, 96)
        Me.tvProfile.Name = "tvProfile"
        Me.tvProfile.Size = New System.Drawing.Size(121, 32)
        Me.tvProfile.TabIndex = 4
        '
        'tvHardware
        '
        Me.tvHardware.Location = New System.Drawing.Point(40, 136)
        Me.tvHardware.Name = "tvHardware"
        Me.tvHardware.Size = New System.Drawing.Size(121, 32)
        Me.tvHardware.TabIndex = 5
        '
        'tvApplication
        '
        Me.tvApplication.Location = New System.Drawing.Point(40, 176)
        Me.tvApplication.Name = "tvApplication"
        Me.tvApplication.Size = New System.Drawing.Size(121, 32)
        Me.tvApplication.TabIndex = 6
        '
        'DockContainerItem1
        '
        Me.DockContainerItem1.Name = "DockContainerItem1"
        Me.DockContainerItem1.Text = "DockContainerItem1"
        '
        'DockContainerItem2
        '
        Me.DockContainerItem2.Name = "DockContainerItem2"
        Me.DockContainerItem2.Text = "DockContainerItem2"
        '
        'FrmMain
        '
        Me.AutoScaleBaseSize = New System.Drawing.Size(5, 13)
        Me.ClientSize = New System.Drawing.Size(592, 566)
        Me.Controls.Add(Me.DockSite1)
        Me.Controls.Add(Me.tvApplication)
        Me.Controls.Add(Me.tvHardware)
        Me.Controls.Add(Me.tvProfile)
        Me.Controls.Add(Me.barLeftDockSite)
        Me.Controls.Add(Me.barRightDockSite)
        Me.Controls.Add(Me.barTopDockSite)
        Me.Controls.Add(Me.barBottomDockSite)
        Me.HelpPrv.SetHelpKeyword(Me, "F1")
        Me.HelpPrv.SetHelpNavigator(Me, System.Windows.Forms.HelpNavigator.TableOfContents)
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.Name = "FrmMain"
        Me.HelpPrv.SetShowHelp(Me, True)
        Me.StartPosition = System.Windows.Forms.FormStartPosition.Manual
        Me.Text = "SimulatorPlugIn"
        Me.ResumeLayout(False)

    End Sub
#End Region

End Class
