' Shows the trend settings for one device, while loading, saving and choosing which UI parts
' appear are left to delegates the caller assigns to the public handler fields. On Load the form
' first styles the grids and icons, then calls both load handlers, asks ConfigureUIHndlr which
' group boxes to keep and removes the others. Apply calls the two save handlers and disables
' itself again. Every handler is invoked without a Nothing check, so all five must be assigned
' before the form loads or Apply is clicked.
Imports System.Drawing
Imports System.Windows.Forms

Imports JALBERIO.FX.Profiles
Imports JALBERIO.FX.Trends
Imports JALBERIO.FX.Devices

Public Class frmMain

    ' Constant texts
    Private Const FRM_TXT_PRFX As String = "Trends plug-in"
    Private Const FRM_TXT_SEPARATOR As String = " - "
    Private Const FRM_TXT_OPEN_BRCKT As String = " ("
    Private Const FRM_TXT_CLOSE_BRCKT As String = ")"

    Private Const FRM_MAIN_ICO_INDX As Integer = 0
    Private Const TAB_CONFIG_ICO_INDX As Integer = 1
    Private Const TAB_NOTIFICATION_ICO_INDX As Integer = 2

#Region "Public delegates definitions"
    Public Delegate Sub LoadTrends()
    Public Delegate Function ConfigureUI() As Boolean()

    Public Delegate Sub LoadTrendEvent()
    Public Delegate Sub SaveTrendEvent()

    Public Delegate Sub SaveTrends()

#End Region

#Region "Public Event Handler methods"
    Public LoadTrendsHndlr As LoadTrends
    Public SaveTrendsHndlr As SaveTrends

    Public LoadTrendEventHndlr As LoadTrendEvent
    Public SaveTrendEventHndlr As SaveTrendEvent

    Public ConfigureUIHndlr As ConfigureUI
#End Region

#Region "Constructor(s)"
    ''' <summary>
    ''' With appName "App" and deviceName "Dev" the caption becomes "Trends plug-in - App (Dev)".
    ''' </summary>
    Public Sub New(ByVal appName As String, ByVal deviceName As String)
        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
        Me.Text = FRM_TXT_PRFX & FRM_TXT_SEPARATOR & appName & _
            FRM_TXT_OPEN_BRCKT & deviceName & FRM_TXT_CLOSE_BRCKT

    End Sub
#End Region

#Region "Form handlers"
    Private Sub frmMain_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Load
        ' UBound gives the last index, so the array holds one flag per eUILayout value; it is
        ' replaced by ConfigureUIHndlr's result, which must be at least as long.
        Dim eUICntrls(UBound(System.Enum.GetValues(GetType(eUILayout)))) As Boolean

        'Initialize default layout
        _InitUIForm()

        'Load Trends Devices
        LoadTrendsHndlr()

        'Interface level 2
        LoadTrendEventHndlr()

        'Configure UI elements
        eUICntrls = ConfigureUIHndlr()

        'Relayout UI controls
        _RelayoutUIForm(eUICntrls)

        'Disable Apply button (no changes yet)
        _EnableApplyButton(False)
    End Sub

    Private Sub btnApply_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnApply.Click
        ' Save the funcionality Trends Data

        ' Save the trend devices data
        SaveTrendsHndlr()

        ' Save the events data
        SaveTrendEventHndlr()

        ' Disable Apply button
        _EnableApplyButton(False)
    End Sub

#End Region

#Region "Private members"
    Private Sub _InitUIForm()

        ' Selection colours match the normal window colours, so selected rows in the three grids
        ' look unselected.
        dgvTrends.RowsDefaultCellStyle.SelectionBackColor = SystemColors.Window
        dgvTrends.RowsDefaultCellStyle.SelectionForeColor = SystemColors.ControlText
        dgvBufferFull.RowsDefaultCellStyle.SelectionBackColor = SystemColors.Window
        dgvBufferFull.RowsDefaultCellStyle.SelectionForeColor = SystemColors.ControlText
        dgvPerOffload.RowsDefaultCellStyle.SelectionBackColor = SystemColors.Window
        dgvPerOffload.RowsDefaultCellStyle.SelectionForeColor = SystemColors.ControlText

        Dim icoRange() As Icon = TrendsPlugInResManager.GetIconRange( _
                                            {"FrmMainIcon", _
                                             "TabConfig", _
                                             "TabNotification"})

        ' Set main frame icon
        With Me
            .Icon = icoRange(FRM_MAIN_ICO_INDX)
            ' The form cannot shrink below its designer size.
            .MinimumSize = .Size
        End With

        ' The images are added in this order so that ImageIndex 0 and 1 below point to the
        ' configuration and notification icons.
        Dim tabIml As New ImageList
        ' Here the order is important.
        tabIml.Images.Add(icoRange(TAB_CONFIG_ICO_INDX))
        tabIml.Images.Add(icoRange(TAB_NOTIFICATION_ICO_INDX))
        tcTrends.ImageList = tabIml

        ' Set tab icons
        tpConfiguration.ImageIndex = 0
        tpServices.ImageIndex = 1

        ' Disable Apply button
        _EnableApplyButton(False)
    End Sub

    Private Sub _RelayoutUIForm(ByVal eUICntrls() As Boolean)
        ' Flow layout

        If (Not eUICntrls(eUILayout.eGbxBufferFull)) Then
            SplitContainer1.Panel1.Controls.Remove(gbxBufferFull)
        End If

        If (Not eUICntrls(eUILayout.eGbxPeriodicOffload)) Then
            SplitContainer1.Panel2.Controls.Remove(gbxPeriodicOffload)
            ' Collapsing the empty second panel lets the buffer-full group take the whole
            ' container.
            SplitContainer1.Panel2Collapsed = True
            SplitContainer1.Dock = DockStyle.Fill
        End If

        If (Not eUICntrls(eUILayout.eGbxPriorities)) Then
            tpServices.Controls.Remove(gbxPriorities)

            ' Without the priorities group, item 1 is removed from each notification-mode combo
            ' that is still shown, and the selection is set from the enum; those enum values must
            ' be valid indices in the shortened list.
            If (eUICntrls(eUILayout.eGbxBufferFull)) Then
                cmbBFNotifMode.Items.RemoveAt(1)
                cmbBFNotifMode.SelectedIndex = eBFNotifMode.NOTIF_LOSSY
            End If

            If (eUICntrls(eUILayout.eGbxPeriodicOffload)) Then
                cmbPONotifMode.Items.RemoveAt(1)
                cmbPONotifMode.SelectedIndex = ePONotifMode.NOTIF_PER_PERIODIC_NOTIF
            End If

            SplitContainer1.Dock = DockStyle.Fill
        End If
    End Sub

    Private Sub _EnableApplyButton(ByVal enabled As Boolean)
        btnApply.Enabled = enabled
    End Sub

    ''' <summary>
    ''' Shared so the caller can run it before creating the form, since EnableVisualStyles only
    ''' affects controls created after the call.
    ''' </summary>
    Public Shared Sub EnabledVisualStyles()
        System.Windows.Forms.Application.EnableVisualStyles()
    End Sub

#End Region

End Class
