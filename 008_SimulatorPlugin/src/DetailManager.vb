' Shows the details of a selected simulator element as rows of property and value. The abstract
' base fixes the ShowDetail/Clear contract and raises ItemValueModified for derived classes.
' UIDetailManager builds a two-column ListView, docks it as a tab in a layout window, and sends
' each ShowDetail call to one filler chosen by the object's runtime type. Each filler clears the
' rows and adds its own. The last object and software port passed in are kept so Refresh can
' redraw them. For object and device items that are simulable, ItemValueVisualized is raised
' before their rows are filled.
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Types

Imports JALBERIO.FX
Imports JALBERIO.FX.Applications
Imports JALBERIO.FX.Devices
Imports JALBERIO.FX.Objects
Imports JALBERIO.FX.Profiles

<System.Runtime.InteropServices.ComVisible(False)> _
Public MustInherit Class DetailManager
    Implements IItemValueModifier

    ''' <summary>
    ''' Implementations display obj. swPort is extra context that only some kinds of obj use.
    ''' </summary>
    Public MustOverride Sub ShowDetail(ByVal obj As Object, Optional ByVal swPort As SWPort = Nothing)
    Public MustOverride Sub Clear()

    Public Event ItemValueModified As ItemValueModifiedHandler Implements IItemValueModifier.ItemValueModified
    ''' <summary>
    ''' This event is raised when the application is about to set the value of a port.
    ''' </summary>
    Protected Sub OnItemValueModified(ByVal item As JALBERIO.FX.ISimulableInput)
        RaiseEvent ItemValueModified(item)
    End Sub
End Class

<System.Runtime.InteropServices.ComVisible(False)> _
Public Class UIDetailManager
    Inherits DetailManager

    Private Const DETAIL_WINDOW_NAME As String = "Details Window"
    Private Const DETAIL_TAB_NAME As String = "Details"
    Private Const LEFT_BRACKET As String = "("
    Private Const RIGHT_BRACKET As String = ")"
    Private Const DIM_SPACE As Integer = 1
    Private Const ICON_BAR As Integer = 0
    Private Const ICON_DETAIL As Integer = 1


    ''' <summary>
    ''' Declared WithEvents so the Handles clauses on the MouseUp and DoubleClick handlers below are
    ''' bound.
    ''' </summary>
    Private WithEvents moList As ListView

    ''' <summary>
    ''' Alias of moList.Items, set in pBuildListView. The constructor must therefore build the list
    ''' before Clear or ShowDetail is called.
    ''' </summary>
    Private moItems As ListView.ListViewItemCollection
    Private moWindowDetails As DevComponents.DotNetBar.Bar
    ''' <summary>
    ''' Set on a left mouse-up to whether the clicked row's label begins with "Value".
    ''' </summary>
    Private valueSelected As Boolean
    ''' <summary>
    ''' m_ShownObject and m_SwPort hold the arguments of the last ShowDetail call, which Refresh
    ''' replays.
    ''' </summary>
    Private m_ShownObject As Object = Nothing
    Private m_SwPort As JALBERIO.FX.Applications.Ports.SWPort = Nothing
    ''' <summary>
    ''' Holds the shown object or device item, and is reset to Nothing for every other kind of
    ''' element.
    ''' </summary>
    Private moAppItem As JALBERIO.Common.Items.IApplicationItem
    Public Event ItemValueVisualized As ItemValueVisualizedHandler

    Public Sub New(ByVal layoutMngr As LayoutManager, ByVal size As System.Drawing.Size)

        ' The window is built before the list view and the tab so the tab has a host named
        ' DETAIL_WINDOW_NAME.
        moWindowDetails = layoutMngr.BuildWindow(DETAIL_WINDOW_NAME, True)

        pBuildListView(size)

        ' The list view becomes the tab's content at the size given, and the same size sets its
        ' column widths.
        layoutMngr.AddTab(DETAIL_WINDOW_NAME, DETAIL_TAB_NAME, Nothing, CType(moList, Windows.Forms.Control), size)

    End Sub

    Public ReadOnly Property WindowName() As String
        Get
            Return DETAIL_WINDOW_NAME
        End Get
    End Property

    Public Overrides Sub Clear()
        moItems.Clear()
    End Sub

    Public Overrides Sub ShowDetail(ByVal obj As Object, Optional ByVal oSwPort As JALBERIO.FX.Applications.Ports.SWPort = Nothing)
        ' Stored before dispatch, even when obj matches no branch, so Refresh repeats exactly this
        ' call.
        m_ShownObject = obj
        m_SwPort = oSwPort
        ' The first matching TypeOf test wins. An object that matches none, including Nothing,
        ' leaves the rows as they were.
        If TypeOf obj Is AppObject Then
            pShowObj(CType(obj, AppObject))
        ElseIf TypeOf obj Is ObjectItem Then
            If TypeOf (obj) Is JALBERIO.FX.ISimulableItem Then
                ' Raised before the rows are refilled, for simulable object items only.
                RaiseEvent ItemValueVisualized(CType(obj, JALBERIO.FX.ISimulableItem))
            End If
            pShowObjectItem(CType(obj, ObjectItem))
        ElseIf TypeOf obj Is DeviceItem Then
            If TypeOf (obj) Is JALBERIO.FX.ISimulableItem Then
                RaiseEvent ItemValueVisualized(CType(obj, JALBERIO.FX.ISimulableItem))
            End If
            pShowDeviceItem(CType(obj, DeviceItem))
        ElseIf TypeOf obj Is XPPoint Then
            pShowXTXPItem(CType(obj, XPPoint))
        ElseIf TypeOf obj Is HWPort Then
            ' Only hardware ports use the software port argument.
            pShowHardwareItem(CType(obj, HWPort), oSwPort)
        End If
    End Sub

    Public Sub Refresh()
        ' Before any ShowDetail call both stored values are Nothing, so Refresh matches no branch
        ' and changes nothing.
        ShowDetail(m_ShownObject, m_SwPort)
    End Sub

    Public Sub pShowObj(ByVal appObject As AppObject)
        moAppItem = Nothing
        moItems.Clear()

        'Application
        Dim oItem As ListViewItem
        oItem = moItems.Add("Name:")
        oItem.SubItems.Add(appObject.Name)

        oItem = moItems.Add("Description:")
        oItem.SubItems.Add(appObject.Description)

        oItem = moItems.Add("Category:")
        oItem.SubItems.Add(appObject.Category)

        oItem = moItems.Add("Software ID:")
        oItem.SubItems.Add(appObject.SwID)

        ' The four dimension rows appear only when FWDimension is set.
        If appObject.FWDimension IsNot Nothing Then
            oItem = moItems.Add("CDB dimension:")
            oItem.SubItems.Add(appObject.FWDimension.CDB.ToString)
            oItem = moItems.Add("DDB dimension:")
            oItem.SubItems.Add(appObject.FWDimension.DDB.ToString)
            oItem = moItems.Add("SDB dimension:")
            oItem.SubItems.Add(appObject.FWDimension.SDB.ToString)
            oItem = moItems.Add("SHDB dimension:")
            oItem.SubItems.Add(appObject.FWDimension.ShDB.ToString)
        End If

        If TypeOf (appObject) Is NativeObject Then
            ' Inserted after all the rows are added. Index 3 places "Firmware ID:" between
            ' Category and Software ID, while index 2 places "User Name:" between Description and
            ' Category.
            oItem = moItems.Insert(3, "Firmware ID:")
            oItem.SubItems.Add(CType(appObject, NativeObject).FwID.ToString)
        ElseIf TypeOf (appObject) Is MacroObject Then
            oItem = moItems.Insert(2, "User Name:")
            oItem.SubItems.Add(CType(appObject, MacroObject).UserName)
        End If

    End Sub

    Private Sub pShowObjectItem(ByVal objectItem As ObjectItem)
        Dim bSim As Boolean = False
        Dim oItem As ListViewItem
        moAppItem = objectItem

        moItems.Clear()

        Dim oValue As IValue

        oItem = moItems.Add("Name:", ICON_DETAIL)
        oItem.SubItems.Add(objectItem.Name)


        If Not objectItem.Type Is Nothing Then
            oItem = moItems.Add("SNVT:", ICON_DETAIL)
            ' Shown as "NumericID - Name", for example "7 - temp" for ID 7 and name temp.
            oItem.SubItems.Add(CType(objectItem.Type, JALBERIO.Common.Types.AbstractType).NumericID & " - " & CType(objectItem.Type, JALBERIO.Common.Types.AbstractType).Name)
        End If

        ' Added only when a compatible list exists and holds at least one entry.
        If ((Not objectItem.CompatibleList Is Nothing) AndAlso (objectItem.CompatibleList.Count > 0)) Then
            oItem = moItems.Add("Compatible List:", ICON_DETAIL)
            oItem.SubItems.Add(objectItem.CompatibleList.ToString)
        End If


        oValue = objectItem.Value
        Dim sValue As String = ""
        If oValue IsNot Nothing Then
            oItem = moItems.Add("Value:", ICON_DETAIL)
            sValue = oValue.ToString()
            If TypeOf oValue Is NumericValue Then
                ' For numeric values the unit label follows after a space, for example "21.5 °C".
                sValue = sValue & " " & CType(oValue, NumericValue).Unit.Label
            End If
            oItem.SubItems.Add(sValue)
        End If

    End Sub

    Private Sub pShowDeviceItem(ByVal deviceItem As DeviceItem)
        Dim oItem As ListViewItem
        moAppItem = deviceItem

        moItems.Clear()

        Dim oValue As IValue

        oItem = moItems.Add("Name:", ICON_DETAIL)
        oItem.SubItems.Add(deviceItem.Name)

        ' For input items the "Compatible List:" row is always added. Its value cell is empty when
        ' CompatibleList is Nothing, and it shows a message instead of the list when the item is
        ' not connected.
        If deviceItem.Direction = JALBERIO.Common.Items.eDirection.Input Then

            oItem = moItems.Add("Compatible List:", ICON_DETAIL)
            If (Not deviceItem.CompatibleList Is Nothing) Then
                If Not deviceItem.IsConnected Then
                    oItem.SubItems.Add("Item not connected.")
                Else
                    oItem.SubItems.Add(deviceItem.CompatibleList.ToString)
                End If
            End If
        End If



        ' Unlike object items, device items always get an SNVT row, with a placeholder when there
        ' is no type.
        oItem = moItems.Add("SNVT:", ICON_DETAIL)
        If Not deviceItem.Type Is Nothing Then
            oItem.SubItems.Add(CType(deviceItem.Type, JALBERIO.Common.Types.AbstractType).NumericID & " - " & CType(deviceItem.Type, JALBERIO.Common.Types.AbstractType).Name)
        Else
            oItem.SubItems.Add("Type not defined.")
        End If

        oValue = deviceItem.Value
        Dim sUnit As String = ""
        Dim sValue As String = "---"
        If oValue IsNot Nothing Then
            oItem = moItems.Add("Value:", ICON_DETAIL)
            sValue = oValue.ToString()
            If TypeOf oValue Is NumericValue Then
                sUnit = CType(oValue, NumericValue).Unit.Label
                sValue = sValue & " " & sUnit
            End If
            oItem.SubItems.Add(sValue)
        End If

        ' Min and Max rows need both a numeric type and a value. The value is then cast to
        ' NumericValue, so a numeric type is taken to always carry a numeric value.
        If (TypeOf deviceItem.Type Is JALBERIO.Common.Types.NumericType) AndAlso (oValue IsNot Nothing) Then
            Dim nt As JALBERIO.Common.Types.NumericType = CType(deviceItem.Type, JALBERIO.Common.Types.NumericType)
            Dim nv As JALBERIO.Common.Types.NumericValue = CType(oValue, JALBERIO.Common.Types.NumericValue)

            ' The range comes from the type's unit-of-measure entry for the value's measurement
            ' system.
            Dim minVal As Double = nt.UnitsOfMeasures(nv.System).Min
            Dim maxVal As Double = nt.UnitsOfMeasures(nv.System).Max

            Dim sMin As String = minVal.ToString()
            Dim sMax As String = maxVal.ToString()
            ' Strings longer than eight characters switch to scientific notation. For example,
            ' 123456.789 is 10 characters and becomes "1.234568E+005".
            If sMin.Length > 8 Then
                sMin = String.Format("{0:E}", minVal)
            End If
            If sMax.Length > 8 Then
                sMax = String.Format("{0:E}", maxVal)
            End If

            oItem = moItems.Add("Min:", ICON_DETAIL)
            oItem.SubItems.Add(sMin & " " & sUnit)
            oItem = moItems.Add("Max:", ICON_DETAIL)
            oItem.SubItems.Add(sMax & " " & sUnit)

        End If
    End Sub

    Private Sub pShowHardwareItem(ByVal hwPort As HWPort, ByVal swPort As SWPort)


        moAppItem = Nothing

        moItems.Clear()

        Dim oItem As ListViewItem
        oItem = moItems.Add("Name:", ICON_DETAIL)
        oItem.SubItems.Add(hwPort.Name)

        oItem = moItems.Add("Direction:", ICON_DETAIL)
        oItem.SubItems.Add(hwPort.Direction.ToString)

        oItem = moItems.Add("Type:", ICON_DETAIL)
        oItem.SubItems.Add((hwPort.Type).ToString)

        oItem = moItems.Add("Channel Number:", ICON_DETAIL)
        oItem.SubItems.Add(hwPort.NumChannel.ToString)

        If swPort IsNot Nothing Then
            oItem = moItems.Add("Channel Setup:", ICON_DETAIL)
            Dim csSetup As String = ""

            ' A channel setup is worked out only for analog input ports. Other port kinds get an
            ' empty setup cell.
            If TypeOf swPort Is AIPort Then
                Dim swPortSetup As AIPort = CType(swPort, AIPort)

                ' "Undefined" when the type is neither fixed nor set from outside. Otherwise the
                ' cell shows the ID of the port's signal type.
                If (Not swPortSetup.HasFixedType) AndAlso (Not swPortSetup.IsTypeExternallySet) Then
                    csSetup = "Undefined"
                Else
                    csSetup = CType(swPort.SignalType, JALBERIO.Common.Types.AbstractType).ID
                End If
            End If
            oItem.SubItems.Add(csSetup)

            If swPort.Value IsNot Nothing Then
                oItem = moItems.Add("Value:", ICON_DETAIL)
                oItem.SubItems.Add(swPort.Value.ToString)
            End If

        End If
    End Sub


    Private Sub pShowXTXPItem(ByVal oXPpoint As XPPoint)
        'Application
        Dim oItem As ListViewItem
        moAppItem = Nothing
        moItems.Clear()
        oItem = moItems.Add("Name:")
        oItem.SubItems.Add(oXPpoint.SwPortName)

        oItem = moItems.Add("Direction:")
        oItem.SubItems.Add(oXPpoint.Direction.ToString)

        oItem = moItems.Add("Type:")
        oItem.SubItems.Add((oXPpoint.PointType).ToString)

        oItem = moItems.Add("Channel Number:")
        oItem.SubItems.Add(oXPpoint.ObjIndex.ToString)

        oItem = moItems.Add("XP Module:")
        oItem.SubItems.Add(oXPpoint.ModuleName.ToString)

        ' Each point attribute becomes an indented row labelled " - " followed by the attribute
        ' name.
        For Each oAttribute As StandardAttribute In oXPpoint.PointAttributes
            oItem = moItems.Add(" - " & oAttribute.Name)
            oItem.SubItems.Add(oAttribute.Value.ToString)
        Next

    End Sub

    ''' <summary>
    ''' Creates the list view, stores it in moList and moItems, and also returns it.
    ''' </summary>
    Private Function pBuildListView(ByVal size As System.Drawing.Size) As ListView

        moList = New ListView
        moItems = moList.Items

        With moList
            .View = View.Details
            .GridLines = True
            .Alignment = ListViewAlignment.Left
            .BorderStyle = BorderStyle.FixedSingle
            .FullRowSelect = True
            .HeaderStyle = ColumnHeaderStyle.Nonclickable
            .Scrollable = True

            ' Integer division splits the width 1:2. For example, a width of 301 gives columns of
            ' 100 and 200.
            .Columns.Add("Property", size.Width \ 3, HorizontalAlignment.Left)
            .Columns.Add("Value", 2 * size.Width \ 3, HorizontalAlignment.Left)
        End With

        Return moList
    End Function

    Public Property Visible() As Boolean
        Get
            Return moWindowDetails.Visible
        End Get
        Set(ByVal value As Boolean)
            moWindowDetails.Visible = value
            ' The bar's layout is recalculated after its visibility changes so the docked windows
            ' rearrange.
            moWindowDetails.RecalcLayout()
        End Set
    End Property

    Private Sub moList_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles moList.DoubleClick

    End Sub

    Private Sub moList_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles moList.MouseUp
        ' Hit-tests the row under the pointer, and clicks on empty space are ignored.
        Dim item As ListViewItem = moList.GetItemAt(e.X, e.Y)
        If item Is Nothing Then Exit Sub

        If (e.Button = MouseButtons.Left) Then
            ' Only left clicks update the flag. A label prefix match means "Value:" counts as a
            ' value row.
            If item.Text.StartsWith("Value") Then
                valueSelected = True
            Else
                valueSelected = False
            End If
        End If

    End Sub

End Class
