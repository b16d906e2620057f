' Creates dockable DotNetBar windows and the tabs inside them, all held by the one
' DotNetBarManager given to the constructor. Each window is registered under its caller-given name
' plus "Bar", and every other method finds it again by rebuilding that key, so BuildWindow must
' run for a name before DockWindow, AddTab or any tab query uses it. Tabs are DockContainerItems
' named by their caption plus "Tab". The selected-tab methods act on whichever tab the bar
' currently has selected.
Imports DevComponents.DotNetBar
Imports System.Windows.Forms

<System.Runtime.InteropServices.ComVisible(False)> _
Public Class LayoutManager
    ''' <summary>
    ''' Appended to every window name to form the key of its Bar in the manager's Bars collection;
    ''' BuildWindow and every lookup depend on the same suffix.
    ''' </summary>
    Private BAR_NAME_SUFFIX As String = "Bar"
    ''' <summary>
    ''' Appended to a tab's caption to form the DockContainerItem name, e.g. caption "Output" gives
    ''' "OutputTab", which GetTab(windowName, name) matches case-insensitively.
    ''' </summary>
    Private DOCK_ITEM_NAME_SUFFIX As String = "Tab"

    Private moBarMngr As DotNetBarManager

    ''' <summary>
    ''' Keeps the manager for all later calls and switches it to the Office2007 style before any bar
    ''' is built through this class.
    ''' </summary>
    Public Sub New(ByVal barManager As DotNetBarManager)
        moBarMngr = barManager
        moBarMngr.Style = eDotNetBarStyle.Office2007
    End Sub

    ''' <summary>
    ''' Builds a dock-container bar titled name, takes its caption colours from the system's active
    ''' and inactive caption colours, and registers it with the manager under name plus "Bar"; the
    ''' auto-hide animation time is 100.
    ''' </summary>
    Public Function BuildWindow(ByVal name As String, ByVal canHide As Boolean) As Bar
        Dim moBar As New Bar
        With moBar
            .Name = name & BAR_NAME_SUFFIX
            .LayoutType = DevComponents.DotNetBar.eLayoutType.DockContainer
            .Stretch = True
            .AutoHideAnimationTime = 100
            .GrabHandleStyle = eGrabHandleStyle.Caption
            .Text = name
            .ColorScheme.BarCaptionBackground = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.ActiveCaption)
            .ColorScheme.BarCaptionInactiveBackground = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.InactiveCaption)
            .ColorScheme.BarCaptionText = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.ActiveCaptionText)
            .ColorScheme.BarCaptionInactiveText = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.InactiveCaptionText)
            .CanHide = canHide
            .RecalcLayout()
            moBarMngr.Bars.Add(moBar)
        End With
        Return moBar
    End Function

    ''' <summary>
    ''' Same as the two-argument overload, except that tab navigation is on, AlwaysDisplayTab
    ''' decides whether the dock tab shows even with a single item, and the auto-hide animation time
    ''' is 0 instead of 100.
    ''' </summary>
    Public Function BuildWindow(ByVal name As String, ByVal canHide As Boolean, ByVal AlwaysDisplayTab As Boolean) As Bar
        Dim moBar As New Bar
        With moBar
            .Name = name & BAR_NAME_SUFFIX
            .LayoutType = DevComponents.DotNetBar.eLayoutType.DockContainer
            .AlwaysDisplayDockTab = AlwaysDisplayTab
            .TabNavigation = True
            .Stretch = True
            .AutoHideAnimationTime = 0
            .GrabHandleStyle = eGrabHandleStyle.Caption
            .Text = name
            .ColorScheme.BarCaptionBackground = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.ActiveCaption)
            .ColorScheme.BarCaptionInactiveBackground = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.InactiveCaption)
            .ColorScheme.BarCaptionText = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.ActiveCaptionText)
            .ColorScheme.BarCaptionInactiveText = System.Drawing.Color.FromKnownColor(System.Drawing.KnownColor.InactiveCaptionText)
            .CanHide = canHide
            .RecalcLayout()
            moBarMngr.Bars.Add(moBar)
        End With
        Return moBar
    End Function

    ''' <summary>
    ''' Each DockWindow overload finds the bar by windowName plus "Bar", so the window must already
    ''' have been built with BuildWindow.
    ''' </summary>
    Public Sub DockWindow(ByVal windowName As String, ByVal dockSide As eDockSide)
        Dim moBar As Bar = moBarMngr.Bars(windowName & BAR_NAME_SUFFIX)
        moBar.DockSide = dockSide
    End Sub

    ''' <summary>
    ''' DockLine picks which row of bars along that side the window joins.
    ''' </summary>
    Public Sub DockWindow(ByVal windowName As String, ByVal dockSide As eDockSide, ByVal dockLine As Byte)
        Dim moBar As Bar = moBarMngr.Bars(windowName & BAR_NAME_SUFFIX)
        With moBar
            .DockSide = dockSide
            .DockLine = dockLine
        End With
    End Sub

    ''' <summary>
    ''' Adds an offset along the dock line to the side and line set by the other overloads.
    ''' </summary>
    Public Sub DockWindow(ByVal windowName As String, ByVal dockSide As eDockSide, ByVal dockLine As Byte, ByVal dockOffset As Integer)
        Dim moBar As Bar = moBarMngr.Bars(windowName & BAR_NAME_SUFFIX)
        With moBar
            .DockSide = dockSide
            .DockOffset = dockOffset
            .DockLine = dockLine
        End With
    End Sub

    ''' <summary>
    ''' Wraps control in a new DockContainerItem named caption plus "Tab", appends it as the
    ''' window's last tab and recalculates the bar layout so the tab appears.
    ''' </summary>
    Public Sub AddTab(ByVal windowName As String, ByVal name As String, ByVal image As System.Drawing.Image, ByVal control As System.Windows.Forms.Control, ByVal minSize As System.Drawing.Size)
        Dim moBar As Bar = moBarMngr.Bars(windowName & BAR_NAME_SUFFIX)
        Dim newDockItemKey As String = name & DOCK_ITEM_NAME_SUFFIX
        Dim newDockItem As New DockContainerItem(newDockItemKey, name)
        With newDockItem
            .Image = image
            .Control = control
            .MinimumSize = minSize
        End With
        moBar.Items.Add(newDockItem)
        moBar.RecalcLayout()
    End Sub

    ''' <summary>
    ''' Like the other AddTab, but also stores key in the item's Tag, which is the value SelectTab
    ''' compares against.
    ''' </summary>
    Public Sub AddTab(ByVal windowName As String, ByVal name As String, ByVal key As String, ByVal image As System.Drawing.Image, ByVal control As System.Windows.Forms.Control, ByVal minSize As System.Drawing.Size)
        Dim moBar As Bar = moBarMngr.Bars(windowName & BAR_NAME_SUFFIX)
        Dim newDocItemKey As String = name & DOCK_ITEM_NAME_SUFFIX
        Dim newDockItem As New DockContainerItem(newDocItemKey, name)
        With newDockItem
            .Tag = key
            .Image = image
            .Control = control
            .MinimumSize = minSize
        End With
        moBar.Items.Add(newDockItem)
        moBar.RecalcLayout()
    End Sub

    ''' <summary>
    ''' Scans every item and selects the one whose Tag equals tag, looking up its index by item
    ''' name; if several match, the last one wins, and if none matches the selection is left as it
    ''' was.
    ''' </summary>
    Public Sub SelectTab(ByVal windowName As String, ByVal tag As String)
        Dim moBar As Bar = moBarMngr.Bars(windowName & BAR_NAME_SUFFIX)
        For Each moItem As BaseItem In moBar.Items
            If (DirectCast(moItem.Tag, String) = tag) Then
                moBar.SelectedDockTab = moBar.Items.IndexOf(moItem.Name)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Removes the selected tab and selects the one before it, e.g. with tab 2 selected, tab 1
    ''' becomes selected and item 2 is removed. Returns False and changes nothing when no tab is
    ''' selected (-1) or the first tab (0) is selected.
    ''' </summary>
    Public Function RemoveTab(ByVal windowName As String) As Boolean
        Dim moBar As Bar = moBarMngr.Bars(windowName & BAR_NAME_SUFFIX)
        If (Not moBar.Items Is Nothing) Then
            If (moBar.SelectedDockTab <> -1 AndAlso
                moBar.SelectedDockTab <> 0) Then
                Dim iIndex As Integer = moBar.SelectedDockTab
                moBar.SelectedDockTab = iIndex - 1
                moBar.Items.Remove(iIndex)
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Changes the selected tab's caption and renames the item to text plus "Tab", so a later
    ''' GetTab(windowName, text) finds it under the new caption.
    ''' </summary>
    Public Sub RenameTab(ByVal windowName As String, ByVal text As String)
        Dim moBar As Bar = moBarMngr.Bars(windowName & BAR_NAME_SUFFIX)
        If (Not moBar.Items Is Nothing) Then
            If (moBar.SelectedDockTab <> -1) Then
                moBar.Items(moBar.SelectedDockTab).Text = text
                moBar.Items(moBar.SelectedDockTab).Name = text & DOCK_ITEM_NAME_SUFFIX
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns the selected tab, or Nothing when no tab is selected.
    ''' </summary>
    Public Function GetTab(ByVal windowName As String) As DockContainerItem
        Dim moBar As Bar = moBarMngr.Bars(windowName & BAR_NAME_SUFFIX)
        If (Not moBar.Items Is Nothing) Then
            If (moBar.SelectedDockTab <> -1) Then
                Return CType(moBar.Items(moBar.SelectedDockTab), DockContainerItem)
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Finds a tab by caption by comparing name plus "Tab" with each item name, ignoring case, e.g.
    ''' "output" matches "OutputTab"; returns Nothing when no item matches.
    ''' </summary>
    Public Function GetTab(ByVal windowName As String, ByVal name As String) As DockContainerItem
        Dim moBar As Bar = moBarMngr.Bars(windowName & BAR_NAME_SUFFIX)
        If (Not moBar.Items Is Nothing) Then
            For Each moItem As BaseItem In moBar.Items
                If moItem.Name.ToLower = (name & DOCK_ITEM_NAME_SUFFIX).ToLower Then
                    Return CType(moBar.Items(moItem.Name), DockContainerItem)
                End If
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' The index goes straight to the items collection, so it must lie between 0 and GetTabsNumber
    ''' minus one.
    ''' </summary>
    Public Function GetTab(ByVal windowName As String, ByVal tabIndex As Integer) As DockContainerItem
        Dim moBar As Bar = moBarMngr.Bars(windowName & BAR_NAME_SUFFIX)
        If Not (moBar.Items Is Nothing) Then
            Return CType(moBar.Items(tabIndex), DockContainerItem)
        End If
        Return Nothing
    End Function

    Public Function GetTabsNumber(ByVal windowName As String) As Integer
        Dim moBar As Bar = moBarMngr.Bars(windowName & BAR_NAME_SUFFIX)
        If Not (moBar.Items Is Nothing) Then
            Return moBar.Items.Count
        End If
        Return 0
    End Function

    ''' <summary>
    ''' Resizes only the window's first item (index 0), so the window needs at least one tab; the
    ''' bar layout is then recalculated to apply the size.
    ''' </summary>
    Public Sub SetSize(ByVal windowKey As String, ByVal size As System.Drawing.Size)
        Dim bar As DevComponents.DotNetBar.Bar = Me.moBarMngr.Bars(windowKey & BAR_NAME_SUFFIX)
        Dim dock As DockContainerItem = CType(bar.Items.Item(0), DockContainerItem)
        dock.Height = size.Height
        dock.Width = size.Width
        bar.RecalcLayout()
    End Sub

    ''' <summary>
    ''' Attaches the manager's context menu named val to con.
    ''' </summary>
    Public Sub SetContentMenu(ByVal con As Control, ByVal val As String)
        moBarMngr.SetContextMenuEx(con, val)
    End Sub

End Class
