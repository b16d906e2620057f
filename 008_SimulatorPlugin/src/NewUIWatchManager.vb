' Shows a tabbed watch window in which each basket of the base WatchManager gets a DotNetBar tab
' whose attached control is a three-column ListView of name, value and unit. Public methods first
' update the basket model through MyBase, then change the matching list. moListView always follows
' the selected tab and is reassigned on tab change, basket load and Clear. Items arrive by drag
' and drop, become typed list rows filled with their current values, and are refreshed later under
' a shared Mutex, with updates from other threads marshalled through Invoke. Mouse, key and
' label-edit handlers turn user actions into events, renames or value edits.
Imports System.Threading
Imports JALBERIO.FX
Imports JALBERIO.FX.Applications
Imports JALBERIO.FX.Objects
Imports JALBERIO.FX.Profiles
Imports JALBERIO.FX.UI
Imports JALBERIO.Common.Types
Imports JALBERIO.Common.Types.Signals
Imports JALBERIO.FX.Simulator.DispatcherEngine
Imports DotNetBar = DevComponents.DotNetBar
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Objects
Imports JALBERIO.Common.Types.UI
Imports JALBERIO.Common.UoM

''' <summary>
''' Hidden from COM. Extends WatchManager; each method that changes baskets or watches calls the
''' base first and then mirrors the change in the tab control.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class NewUIWatchManager
    Inherits WatchManager

#Region "Declaration"
#Region "Constants"

    ''' <summary>
    ''' Text of the title bar, also returned by WindowName.
    ''' </summary>
    Private Const WATCH_WINDOW_NAME As String = "Watch window"
    ''' <summary>
    ''' Appended to a tab's Name, so a basket called "Sheet1" gets the tab Name "Sheet1Tab".
    ''' </summary>
    Private Const TAB_NAME_SUFFIX As String = "Tab"
    ''' <summary>
    ''' Key of the tab the constructor creates. That tab sits at index 0, which TabMoved never lets
    ''' move.
    ''' </summary>
    Private Const DEFAULT_BASKET_KEY As String = "K0"
    Private Const DEFAULT_BASKET_NAME As String = "Default"
    ''' <summary>
    ''' Indexes into SubItems. Index 0 is the row's own Text, and pFillUpListItem appends indexes 1
    ''' and 2.
    ''' </summary>
    Private Const COLUMN_NAME_INDEX As Integer = 0
    Private Const COLUMN_VALUE_INDEX As Integer = 1
    Private Const COLUMN_UNIT As Integer = 2
    ''' <summary>
    ''' Stored in the clicked row's Tag by MouseUp so that DoubleClick knows which column was hit.
    ''' </summary>
    Private Const NAME_ZONE As String = "Name Zone"
    Private Const VALUE_ZONE As String = "Value Zone"
#End Region

#Region "Fields"
    ''' <summary>
    ''' WithEvents binds the SelectedTabChanged, TabMoved and BeforeTabDisplay handlers below.
    ''' </summary>
    Private WithEvents moWatchTabControl As DotNetBar.TabControl
    ''' <summary>
    ''' List of the selected tab. Because the field is WithEvents, each new assignment moves the
    ''' drag, mouse, key and label-edit handlers to the newly assigned list, so only the visible
    ''' list raises them.
    ''' </summary>
    Private WithEvents moListView As ListView
    ''' <summary>
    ''' Last row hit by MouseUp, read by EditItem, DoubleClick and KeyDown. It is reset to Nothing
    ''' at the start of each MouseUp.
    ''' </summary>
    Private moListItem As ListViewItem
#End Region

#Region "Events"
    Public Delegate Sub ReorderedBasketHandler()
    ''' <summary>
    ''' Signature of pUpdateListItem(item), so UpdateWatch can pass it to Control.Invoke.
    ''' </summary>
    Private Delegate Sub WatchUpdater(ByVal item As JALBERIO.FX.ISimulableItem)

    Public Event ReorderedBasket As ReorderedBasketHandler
    ''' <summary>
    ''' SelectedWatch is raised on a left-button release over a row, ContextMenuLaunched on a
    ''' right-button release. Both carry the row's item.
    ''' </summary>
    Public Event SelectedWatch(ByVal item As JALBERIO.FX.ISimulableItem)
    Public Event ContextMenuLaunched(ByVal item As JALBERIO.FX.ISimulableItem)
    ''' <summary>
    ''' Raised by pAddItemToWatch when no value can be obtained; such an item is not added as a
    ''' watch.
    ''' </summary>
    Public Event AddedItemWithNullValue(ByVal item As JALBERIO.FX.ISimulableItem)
    ''' <summary>
    ''' Raised when Delete is pressed. The row is not removed here; removal is left to subscribers.
    ''' </summary>
    Public Event ItemRemovedByUser(ByVal item As JALBERIO.FX.ISimulableItem)
#End Region

#End Region

#Region "Construction"
    ''' <summary>
    ''' Builds the title bar, the tab control and the tooltip inside the given panel, creates the
    ''' tab for the default basket, and makes that tab's list the current list.
    ''' </summary>
    Public Sub New(ByVal panelWatch As Panel)
        MyBase.New()

        moWatchTitleBar = New Label
        moWatchTabControl = New DotNetBar.TabControl
        moToolTip = New System.Windows.Forms.ToolTip

        ' The title bar is added before the tab control; with the BringToFront in
        ' pConfigWatchTabControl, the Fill-docked tab control takes the space left below the
        ' Top-docked label.
        panelWatch.Controls.Add(moWatchTitleBar)
        panelWatch.Controls.Add(moWatchTabControl)

        pConfigWatchTitleBar()
        pConfigWatchTabControl()
        pConfigToolTip()

        'Create a default Basket
        pAddTab(DEFAULT_BASKET_NAME, DEFAULT_BASKET_KEY, Nothing, pBuildListView())
        ' The default tab's list becomes the target of AddWatch and UpdateWatch before any
        ' tab-change event has run.
        moListView = CType(pGetTabFromKey(DEFAULT_BASKET_KEY).AttachedControl, ListView)

        moListViewMutex = New Mutex
    End Sub
#End Region

#Region "Watch Window"

    Public ReadOnly Property WindowName() As String
        Get
            Return NewUIWatchManager.WATCH_WINDOW_NAME
        End Get
    End Property

    ''' <summary>
    ''' For each basket, this creates its tab if missing, selects the basket in the model only (the
    ''' visible tab is not changed), and appends a row per watch to that tab's list after any rows
    ''' it already holds. After the loop the model's current basket is the last one in the
    ''' collection.
    ''' </summary>
    Public Sub DrawBasket(ByVal baskets As Baskets)
        Dim basket As Basket
        Dim lstView As ListView
        Dim listItem As ListViewItem

        For Each basket In baskets
            If pGetTabFromKey(basket.Key) Is Nothing Then
                pAddTab(basket.Name, basket.Key, Nothing, pBuildListView())
            End If

            'Retrieve the good List View and add the suitable Item
            MyBase.SelectBasket(basket.Key)
            lstView = CType(pGetTabFromKey(basket.Key).AttachedControl, ListView)
            For Each watch As Watch In basket.Watches
                listItem = pBuildListItem(watch.Item)
                pFillUpListItem(listItem, watch.Item)
                lstView.Items.Add(listItem)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Creates any missing tabs, then fills only the first basket's list. Other tabs are filled by
    ''' pLoadWatch when SelectedTabChanged shows them. An empty collection only adds nothing.
    ''' </summary>
    Public Sub LoadBaskets(ByVal baskets As Baskets)

        'Adds Tabs to DotNetBar
        For Each basket As Basket In baskets
            If pGetTabFromKey(basket.Key) Is Nothing Then
                pAddTab(basket.Name, basket.Key, Nothing, pBuildListView())
            End If
        Next

        'Selects the first basket (if any)
        If baskets.Count > 0 Then
            Dim basket As Basket = baskets(0)
            MyBase.SelectBasket(basket.Key)
            moListView = CType(pGetTabFromKey(basket.Key).AttachedControl, ListView)
            pLoadWatch(basket)
        End If
    End Sub

#End Region

#Region "Basket"
    ''' <summary>
    ''' Repeats a naming dialog until the user confirms a name no tab already uses (compared
    ''' case-insensitively) or cancels. The base creates the basket and its key first, and the tab
    ''' is then added under that key and selected. The suggestion comes from the tab count: with 3
    ''' tabs it is "Sheet3".
    ''' </summary>
    Public Overloads Function AddBasket() As Basket
        Dim sName As String = pGetAvailableTabName()
        Dim isDone As Boolean = False
        Dim newBasket As Basket = Nothing
        Dim dialog As FrmNameSheet
        Dim newName As String
        Dim result As DialogResult

        Do

            dialog = New FrmNameSheet(sName, True)
            result = dialog.ShowDialog()

            If result = DialogResult.OK Then
                newName = dialog.NewName
                If pExistTab(newName) = False Then
                    newBasket = MyBase.AddBasket(newName)
                    pAddTab(newName, newBasket.Key, Nothing, pBuildListView())
                    pSelectTab(newBasket.Key)
                    isDone = True

                Else
                    MessageBox.Show("A sheet with this name already exist, insert a new name", "Name already exist", _
                        MessageBoxButtons.OK, MessageBoxIcon.Information, _
                        MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
                    ' The next pass builds a fresh dialog that again proposes sName, not the name
                    ' that was rejected.
                    dialog = Nothing
                End If
            Else
                isDone = True
            End If

        Loop While isDone = False

        Return Nothing
    End Function

    ''' <summary>
    ''' Renames the current basket through a dialog loop like the one in AddBasket. The key is read
    ''' before the dialog opens. Because pExistTab also checks the current tab, retyping its own
    ''' name in any letter case is rejected.
    ''' </summary>
    Public Overloads Sub RenameBasket()

        Dim result As DialogResult
        Dim dialog As FrmNameSheet
        Dim sName As String = CurrentBasket.Name
        Dim sKey As String = CurrentBasket.Key
        Dim newName As String
        Dim isDone As Boolean = False

        Do

            dialog = New FrmNameSheet(sName, False)

            result = dialog.ShowDialog()

            If result = DialogResult.OK Then
                newName = dialog.NewName
                If pExistTab(newName) = False Then
                    'newName is a new name and isn't already exist
                    'Starts the rename foreach object
                    Me.RenameBasket(newName, sKey)
                    pRenameTab(newName)
                    isDone = True

                Else
                    MessageBox.Show("A sheet with this name already exist, insert a new name", "Name already exist", _
                        MessageBoxButtons.OK, MessageBoxIcon.Information, _
                        MessageBoxDefaultButton.Button1, MessageBoxOptions.DefaultDesktopOnly)
                    dialog = Nothing
                End If
            Else
                isDone = True
            End If

        Loop While isDone = False
    End Sub

    ''' <summary>
    ''' Removes a Basket.
    ''' </summary>
    ''' <param name="key">The key of the Basket to remove.</param>
    Public Overrides Sub RemoveBasket(ByVal key As String)

        ' Asks for confirmation only when the current basket holds watches; No is the default
        ' button. The base removes the basket by key, but pRemoveTab drops the selected tab, so
        ' callers pass the key of the selected basket.
        If CurrentBasket.IsEmpty = False Then
            Dim result As DialogResult = MessageBox.Show("Sheet isn't empty. Delete anyway?", "Sheet not empty", _
                MessageBoxButtons.YesNo, MessageBoxIcon.Question, _
                MessageBoxDefaultButton.Button2, MessageBoxOptions.DefaultDesktopOnly)

            If result = DialogResult.No Then
                Exit Sub
            End If
        End If

        MyBase.RemoveBasket(key)

        pRemoveTab()
    End Sub

    ''' <summary>
    ''' Copies the visible tab order into the model. i starts at 0, so tabs shown as K0, K2, K1 give
    ''' the calls (K0,0), (K2,1), (K1,2).
    ''' </summary>
    Public Sub ReorderBasket()
        Dim i As Integer

        For Each tab As DotNetBar.TabItem In moWatchTabControl.Tabs
            MyBase.ReorderBasket(DirectCast(tab.ItemData, String), i)
            i += 1
        Next
    End Sub

    ''' <summary>
    ''' Selects the basket in the model, then its tab. Changing the selected tab can raise
    ''' SelectedTabChanged, which selects the basket again and reloads its list.
    ''' </summary>
    Public Overrides Sub SelectBasket(ByVal key As String)
        MyBase.SelectBasket(key)
        pSelectTab(key)
    End Sub

    Public Overrides Function IsBasketLimitReached() As Boolean
        Return MyBase.IsBasketLimitReached
    End Function

#End Region

#Region "Watch"

    ''' <summary>
    ''' An item found by GetBasketFromWatch in any basket, the current one included, is refused with
    ''' a message naming that basket. Otherwise the base adds it to the current basket and a row is
    ''' appended to moListView under the mutex.
    ''' </summary>
    Public Overrides Function AddWatch(ByVal item As JALBERIO.FX.ISimulableItem, ByVal dir As eSimulDir) As Watch
        'If an item with the same fullpath is already in a list box which isn't the current sheet's one Inform the user and exit function
        Dim sheetWhereLinkedItemIs As Basket = MyBase.GetBasketFromWatch(item)
        If sheetWhereLinkedItemIs Is Nothing Then
            MyBase.AddWatch(item, dir)

            moListViewMutex.WaitOne()

            Dim listItem As ListViewItem = pBuildListItem(item)
            pFillUpListItem(listItem, item)
            moListView.Items.Add(listItem)

            moListViewMutex.ReleaseMutex()
        Else
            MsgBox("The item is already present in the sheet: " & sheetWhereLinkedItemIs.Name & _
                ", please remove it if you want insert it in another sheet.")
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Same duplicate check as the other overload, but the row goes to the list of the tab keyed
    ''' basketKey. A tab with that key must exist, since its AttachedControl is read without a
    ''' check.
    ''' </summary>
    Public Overrides Function AddWatch(ByVal item As JALBERIO.FX.ISimulableItem, ByVal dir As JALBERIO.FX.eSimulDir, ByVal basketKey As String, ByVal sName As String) As Watch
        'If an item with the same fullpath is already in a list box which isn't the current sheet's one Inform the user and exit function
        Dim sheetWhereLinkedItemIs As Basket = MyBase.GetBasketFromWatch(item)
        If sheetWhereLinkedItemIs Is Nothing Then
            MyBase.AddWatch(item, dir, basketKey, sName)

            'Retrieve the good List View
            Dim tabItem As DotNetBar.TabItem = pGetTabFromKey(basketKey)
            Dim lstView As ListView = CType(tabItem.AttachedControl, ListView)

            moListViewMutex.WaitOne()

            'Build a ListView Item and insert it in the List View
            Dim listItem As ListViewItem = pBuildListItem(item)
            pFillUpListItem(listItem, item)
            lstView.Items.Add(listItem)

            moListViewMutex.ReleaseMutex()
        Else
            MsgBox("The item is already present in the sheet: " & sheetWhereLinkedItemIs.Name & _
                ", please remove it if you want insert it in another sheet.")
        End If
        Return Nothing
    End Function


    ''' <summary>
    ''' Scans every tab's rows for the row whose item is this exact reference. It renames the watch
    ''' in the basket keyed by that tab and sets the row text. Only the first match is handled. The
    ''' mutex is held for the whole scan and released on both exits.
    ''' </summary>
    Public Sub RenameWatch(ByVal item As JALBERIO.FX.ISimulableItem, ByVal newName As String)
        moListViewMutex.WaitOne()

        'Iterates over all tabs
        For Each tabItem As DotNetBar.TabItem In moWatchTabControl.Tabs

            Dim lstView As ListView = CType(tabItem.AttachedControl, ListView)

            'Iterates over all list item
            For Each listItem As ListViewItem In lstView.Items

                Dim itmOff As JALBERIO.FX.ISimulableItem = pGetSimulableItem(listItem)

                'Compares two item's references ==> less time consuming than fullpath comparison
                If itmOff Is item Then

                    'Update the baskets' watch
                    MyBase.RenameWatch(item, tabItem.ItemData.ToString, newName)
                    listItem.Text = newName
                    moListViewMutex.ReleaseMutex()
                    Exit Sub
                End If
            Next
        Next

        moListViewMutex.ReleaseMutex()
    End Sub

    ''' <summary>
    ''' Finds the row holding this exact item in any tab and removes it from both the model (by that
    ''' tab's key) and the list.
    ''' </summary>
    Public Overrides Sub RemoveWatch(ByVal item As JALBERIO.FX.ISimulableItem, ByVal dir As JALBERIO.FX.eSimulDir)
        moListViewMutex.WaitOne()

        'Iterates over all tabs
        For Each tabItem As DotNetBar.TabItem In moWatchTabControl.Tabs

            Dim lstView As ListView = CType(tabItem.AttachedControl, ListView)

            'Iterates over all list item
            For Each listItem As ListViewItem In lstView.Items

                Dim itmOff As JALBERIO.FX.ISimulableItem = pGetSimulableItem(listItem)

                'Compares two item's references ==> less time consuming than fullpath comparison
                If itmOff Is item Then

                    ' The owning basket is read before the removal, while the model can still find
                    ' it, so its name can be shown afterwards.
                    Dim linkedBasket As Basket = MyBase.GetBasketFromWatch(item)

                    'Remove the item from the baskets
                    MyBase.RemoveWatch(item, dir, tabItem.ItemData.ToString)

                    'Removes
                    lstView.Items.Remove(listItem)

                    ' The lock is released before the message box, so the modal box does not hold
                    ' the mutex. Exit Sub follows straight after Items.Remove, so the enumeration
                    ' of the changed collection does not go on.
                    moListViewMutex.ReleaseMutex()

                    If CurrentBasket IsNot linkedBasket Then
                        MsgBox("The watch has been removed from the sheet: " & linkedBasket.Name)
                    End If
                    Exit Sub
                End If
            Next
        Next

        moListViewMutex.ReleaseMutex()
    End Sub

    ''' <summary>
    ''' Starts in-place editing of the name column of the last clicked row by hit-testing just
    ''' inside its left edge: a row at Y = 34 is probed at (1, 35). AfterLabelEdit then cleans and
    ''' applies the new name.
    ''' </summary>
    Public Sub EditItem(ByVal item As JALBERIO.FX.ISimulableItem)
        If moListItem IsNot Nothing Then
            Dim nameListItem As ListViewItem = moListView.GetItemAt(1, moListItem.Position.Y + 1)
            moListView.LabelEdit = True
            nameListItem.BeginEdit()
        End If
    End Sub

    ''' <summary>
    ''' Updates the model, then refreshes only the selected list. When called from a thread other
    ''' than the list's own, Invoke runs the refresh on the list's thread and waits for it. Rows in
    ''' other tabs are refreshed when their tab is shown.
    ''' </summary>
    Public Overrides Sub UpdateWatch(ByVal item As JALBERIO.FX.ISimulableItem, ByVal dir As JALBERIO.FX.eSimulDir)
        MyBase.UpdateWatch(item, dir)

        If moListView IsNot Nothing Then
            If moListView.InvokeRequired Then
                moListView.Invoke(New WatchUpdater(AddressOf pUpdateListItem), item)
            Else
                pUpdateListItem(item)
            End If
        End If
    End Sub

    ''' <summary>
    ''' After the base is cleared, moListView is set to Nothing so that UpdateWatch and
    ''' pUpdateListItem skip their work and the list handlers are unbound. No default tab is
    ''' recreated here.
    ''' </summary>
    Public Overrides Sub Clear()
        MyBase.Clear()

        moListView = Nothing

        moWatchTabControl.Tabs.Clear()

        ' Removes the detached ListViews backwards, so removing one does not shift the indexes
        ' still to visit. The TabStrip the control uses for its own tab headers is kept.
        For i As Integer = moWatchTabControl.Controls.Count - 1 To 0 Step -1
            Dim ctrl As Control = moWatchTabControl.Controls(i)
            If Not TypeOf ctrl Is DotNetBar.TabStrip Then
                moWatchTabControl.Controls.Remove(ctrl)
            End If
        Next
    End Sub

#End Region

#Region "GUI"
    ''' <summary>
    ''' The label is docked at the top with a fixed 16-pixel height. Its colours follow its Focused
    ''' state at creation through pSetLabelColor.
    ''' </summary>
    Private Sub pConfigWatchTitleBar()
        With moWatchTitleBar
            .BorderStyle = BorderStyle.FixedSingle
            .Dock = DockStyle.Top
            .Height = 16
            .Text = WATCH_WINDOW_NAME
            .TextAlign = ContentAlignment.MiddleLeft
        End With

        pSetLabelColor(moWatchTitleBar.Focused)
    End Sub

    ''' <summary>
    ''' CanReorderTabs allows the tab dragging that TabMoved restricts. Tabs are drawn at the
    ''' bottom.
    ''' </summary>
    Private Sub pConfigWatchTabControl()
        With moWatchTabControl
            .AutoHideSystemBox = False
            .CanReorderTabs = True
            .Dock = DockStyle.Fill
            .Style = DotNetBar.eTabStripStyle.OneNote
            .TabAlignment = DotNetBar.eTabStripAlignment.Bottom
            .BringToFront()
        End With
    End Sub

    ''' <summary>
    ''' Delays are in milliseconds: the tip appears after 2 s and stays for 3 s.
    ''' </summary>
    Private Sub pConfigToolTip()
        With moToolTip
            .AutoPopDelay = 3000
            .InitialDelay = 2000
        End With
    End Sub

    ''' <summary>
    ''' Uses the system caption colours: active ones when focused, inactive ones otherwise.
    ''' </summary>
    Private Sub pSetLabelColor(ByVal isFocused As Boolean)
        If isFocused Then
            moWatchTitleBar.BackColor = Color.FromKnownColor(KnownColor.ActiveCaption)
            moWatchTitleBar.ForeColor = Color.FromKnownColor(KnownColor.ActiveCaptionText)
        Else
            moWatchTitleBar.BackColor = Color.FromKnownColor(KnownColor.InactiveCaption)
            moWatchTitleBar.ForeColor = Color.FromKnownColor(KnownColor.InactiveCaptionText)
        End If
    End Sub

#Region "Tab Control"
    ''' <summary>
    ''' Adds a tab into the TabControl 
    ''' </summary>
    ''' <param name="name">The text to display for this tab.</param>
    ''' <param name="key">The key to be stored in the tab.</param>
    ''' <param name="image">The Image to display.</param>
    ''' <param name="control">The Control to store</param>
    Private Sub pAddTab(ByVal name As String, ByVal key As String, ByVal image As Image, ByVal control As Control)
        ' The list is added to the TabControl's Controls and then attached to the tab. The basket
        ' key goes into ItemData, which pGetTabFromKey, pSelectTab, ReorderBasket, AfterLabelEdit
        ' and the tab handlers read back.
        Dim tabItem As New DotNetBar.TabItem()
        'Adds the control (the list) into the TabControl
        With moWatchTabControl
            .Controls.Add(control)
            .Tabs.Add(tabItem)
        End With

        'Sets the list as his corresponding Tab attached control
        tabItem.AttachedControl = control
        'Sets the tab properties
        With tabItem
            .Name = name & TAB_NAME_SUFFIX
            .Text = name
            .ItemData = key
        End With
    End Sub

    ''' <summary>
    ''' Renames the current tab
    ''' </summary>
    ''' <param name="text">The new text to display</param>
    Private Sub pRenameTab(ByVal text As String)
        ' Finds the selected tab through its index and sets both the displayed text and the
        ' suffixed Name.
        If Not moWatchTabControl.Tabs Is Nothing Then

            Dim tabIndex As Integer = moWatchTabControl.Tabs.IndexOf(moWatchTabControl.SelectedTab)
            Dim currentTab As DotNetBar.TabItem = moWatchTabControl.Tabs(tabIndex)
            currentTab.Text = text
            currentTab.Name = text & TAB_NAME_SUFFIX
        End If
    End Sub

    ''' <summary>
    ''' Removes the current tab
    ''' </summary>
    Private Sub pRemoveTab()
        ' Removes whichever tab is selected, not a tab looked up by key.
        If Not moWatchTabControl.Tabs Is Nothing Then
            moWatchTabControl.Tabs.Remove(moWatchTabControl.SelectedTab)
        End If
    End Sub

    ''' <summary>
    ''' Returns the first tab whose ItemData text equals the key, or Nothing when the control has no
    ''' child controls or no tab matches.
    ''' </summary>
    Private Function pGetTabFromKey(ByVal key As String) As DotNetBar.TabItem
        If moWatchTabControl.HasChildren Then
            For Each tabItem As DotNetBar.TabItem In moWatchTabControl.Tabs
                If tabItem.ItemData.ToString = key Then
                    Return tabItem
                End If
            Next
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Selects the tab whose ItemData matches. If several match the last one wins, and if none
    ''' match the selection is left unchanged.
    ''' </summary>
    Private Sub pSelectTab(ByVal tag As String)
        Dim item As DotNetBar.TabItem
        For i As Integer = 0 To moWatchTabControl.Tabs.Count - 1
            item = moWatchTabControl.Tabs.Item(i)

            If item.ItemData.ToString = tag Then
                moWatchTabControl.SelectedTab = item
            End If
        Next
    End Sub

    ''' <summary>
    ''' Compares display texts in lower case, so "sheet1" matches an existing "Sheet1".
    ''' </summary>
    Private Function pExistTab(ByVal name As String) As Boolean
        If Not moWatchTabControl.HasChildren Then Return False
        For Each tab As DotNetBar.TabItem In moWatchTabControl.Tabs
            If tab.Text.ToLower = name.ToLower Then
                Return True
            End If
        Next

        Return False
    End Function

    ''' <summary>
    ''' Built from the tab count, so it can repeat an existing name. With tabs Default and Sheet2 it
    ''' proposes "Sheet2", and AddBasket's duplicate check then asks again.
    ''' </summary>
    Private Function pGetAvailableTabName() As String
        Return "Sheet" & moWatchTabControl.Tabs.Count
    End Function
#End Region

#Region "ListView"

    ''' <summary>
    ''' Makes the new tab's list current, refreshes every row from its item, selects the matching
    ''' basket in the model, and lets pLoadWatch fill the list if its row count differs from the
    ''' basket's watches. Each refresh call scans the whole list, so n rows cost n scans.
    ''' </summary>
    Private Sub moWatchTabControl_SelectedTabChanged(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.TabStripTabChangedEventArgs) Handles moWatchTabControl.SelectedTabChanged
        If e.NewTab IsNot Nothing Then
            moListView = CType(e.NewTab.AttachedControl, ListView)
            If moListView IsNot Nothing Then
                'Updates all listItems of the basket
                For Each listItem As ListViewItem In moListView.Items
                    pUpdateListItem(pGetSimulableItem(listItem))
                Next
            End If

            If e.NewTab.ItemData IsNot Nothing Then
                MyBase.SelectBasket(e.NewTab.ItemData.ToString)
            End If
            pLoadWatch(CurrentBasket)
        End If
    End Sub

    ''' <summary>
    ''' Cancels the move while the dispatcher is running and whenever index 0 is involved, so the
    ''' first tab stays first. A move from index 2 to 0 is cancelled. ReorderedBasket is raised
    ''' whether or not the move was cancelled.
    ''' </summary>
    Private Sub moWatchTabControl_TabMoved(ByVal sender As Object, ByVal e As DevComponents.DotNetBar.TabStripTabMovedEventArgs) Handles moWatchTabControl.TabMoved
        If DispatcherState = FXSimulatorEngine.eDispState.SimRun Then
            e.Cancel = True
        End If

        'Avoid to change the Default Tab place and avoid to put another tab in the first place.
        If e.NewIndex = 0 Or e.OldIndex = 0 Then
            e.Cancel = True
        End If

        RaiseEvent ReorderedBasket()
    End Sub

    ''' <summary>
    ''' Refreshes the values of the current list before the tabs are displayed.
    ''' </summary>
    Private Sub moWatchTabControl_BeforeTabDisplay(ByVal sender As Object, ByVal e As System.EventArgs) Handles moWatchTabControl.BeforeTabDisplay
        If moListView IsNot Nothing Then
            'Updates all listItems of the basket
            For Each listItem As ListViewItem In moListView.Items
                pUpdateListItem(pGetSimulableItem(listItem))
            Next
        End If
    End Sub

    ''' <summary>
    ''' Builds the list used for every tab. Column widths come from the tab control's width at that
    ''' moment with integer division: a width of 401 gives 200 for Name and 100 each for Value and
    ''' Unit. AllowDrop lets the DragOver and DragDrop handlers receive drops.
    ''' </summary>
    Private Function pBuildListView() As ListView
        Dim list As New ListView

        With list
            .AllowDrop = True
            .BorderStyle = BorderStyle.FixedSingle
            .Columns.Add("Name", moWatchTabControl.Width \ 2, HorizontalAlignment.Left)
            .Columns.Add("Value", moWatchTabControl.Width \ 4, HorizontalAlignment.Center)
            .Columns.Add("Unit", moWatchTabControl.Width \ 4, HorizontalAlignment.Center)
            .Dock = DockStyle.Fill
            .FullRowSelect = True
            .GridLines = True
            .MultiSelect = False
            .SmallImageList = UIManager.ImageList()
            .View = View.Details
        End With

        Return list
    End Function

    ''' <summary>
    ''' Wraps an item in the row class for its kind. The field check comes first, so an item that is
    ''' a field is wrapped as a FieldListItem even when it is also one of the later types.
    ''' IsFieldItem is read late-bound through Object. Items of other kinds give Nothing.
    ''' </summary>
    Private Function pBuildListItem(ByVal item As JALBERIO.FX.ISimulableItem) As ListViewItem
        If TypeOf item Is JALBERIO.Common.Items.IApplicationItem Then
            Dim logicItem As Object = item

            If logicItem.IsFieldItem Then
                Return New FieldListItem(CType(item, JALBERIO.Common.Items.IFieldItem))
            ElseIf TypeOf item Is DeviceNV Then
                Return New NVListItem(CType(item, DeviceNV))
            ElseIf TypeOf item Is DeviceCP Then
                Return New CPListItem(CType(item, DeviceCP))
            ElseIf TypeOf item Is Output Then
                Return New OutputListItem(CType(item, Output))
            ElseIf TypeOf item Is Input Then
                Return New InputListItem(CType(item, Input))
            End If
        ElseIf TypeOf item Is SWPort Then
            Return New SWPortListItem(CType(item, SWPort))
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Appends the value and unit sub-items after the row's Text, creating the columns 1 and 2 that
    ''' pUpdateListItem later overwrites by index. It must therefore run exactly once on each new
    ''' row.
    ''' </summary>
    Private Sub pFillUpListItem(ByVal listItem As ListViewItem, ByVal item As JALBERIO.FX.ISimulableItem)
        Dim value As JALBERIO.Common.Types.Value = Nothing, strVal As String = Nothing
        Dim unit As String = pGetSimItemUnit(item)
        If TypeOf item Is SWPort Then
            value = item.GetValue
        ElseIf TypeOf item Is JALBERIO.Common.Items.IApplicationItem Then
            Dim logicItem As Object = item

            If logicItem.IsFieldItem Then
                'field 
                value = item.GetValue()
                ' A field with no value of its own whose root is an Output inside a macro object
                ' takes its value from the field of the same name on that output's connector
                ' source.
                If value Is Nothing Then
                    Dim oob, baToRetrieve As Object

                    'Gets the basket if it's a field (Output root)
                    oob = CType(logicItem, StructItem).RetrieveRoot
                    If TypeOf oob Is Output AndAlso TypeOf CType(oob, ObjectItem).ContainerObject Is IMacroObject Then
                        'gets the basket if it's an Embroiled field (get the Connector)
                        baToRetrieve = Connector.GetOutputSource(CType(oob, Output))

                        For Each oFi As JALBERIO.Common.Items.IFieldItem In CType(baToRetrieve, StructItem).Fields
                            If CType(oFi, IItem).Name = CType(item, JALBERIO.Common.Items.IFieldItem).Name Then
                                value = CType(CType(oFi, IItem).Value, JALBERIO.Common.Types.Value)
                                Exit For
                            End If
                        Next
                    End If
                End If
            ElseIf TypeOf item Is Input Then
                ' An Input shows the value of its root source, and an Output the value of its
                ' output source, not their own values.
                Dim baToRetrieve As Object
                baToRetrieve = Connector.GetRootSource(CType(item, Input))
                value = baToRetrieve.Value
            ElseIf TypeOf item Is Output Then
                Dim baToRetrieve As Object
                baToRetrieve = Connector.GetOutputSource(CType(item, Output))
                value = baToRetrieve.Value
            Else
                value = item.GetValue()
            End If
        Else
            value = item.GetValue()
        End If

        ' An invalid value shows "Invalid" and a missing one shows "???". In both cases the unit
        ' column is left empty.
        If Not value Is Nothing Then
            If value.IsInvalid Then
                strVal = "Invalid"
                unit = ""
            Else
                strVal = value.ToString()
            End If
        Else
            strVal = "???"
            unit = ""
        End If

        listItem.SubItems.Add(strVal)
        listItem.SubItems.Add(unit)
    End Sub

    ''' <summary>
    ''' Refreshes every matching row of the current list under the mutex. It does nothing when there
    ''' is no current list.
    ''' </summary>
    Private Sub pUpdateListItem(ByVal item As JALBERIO.FX.ISimulableItem)
        If moListView Is Nothing Then Exit Sub

        moListViewMutex.WaitOne()
        pUpdateItems(moListView, item)
        moListViewMutex.ReleaseMutex()
    End Sub

    ''' <summary>
    ''' Resizes only the current list's columns, with the same half and quarter split as
    ''' pBuildListView.
    ''' </summary>
    Public Sub ResizeTheList()
        With moListView
            .Columns(NewUIWatchManager.COLUMN_NAME_INDEX).Width = moWatchTabControl.Width \ 2
            .Columns(NewUIWatchManager.COLUMN_VALUE_INDEX).Width = moWatchTabControl.Width \ 4
            .Columns(NewUIWatchManager.COLUMN_UNIT).Width = moWatchTabControl.Width \ 4
        End With
    End Sub

    ''' <summary>
    ''' Uses the manager's current UnitsSystem.
    ''' </summary>
    Public Sub RefreshUnit()
        RefreshUnit(UnitsSystem)
    End Sub

    ''' <summary>
    ''' For each row of the current list, this sets the measure system on the row item's numeric
    ''' value and rewrites the row. SWPort rows are handled in their own branch and leave obj as
    ''' Nothing; other rows read Type and Value late-bound.
    ''' </summary>
    Public Sub RefreshUnit(ByVal ms As MeasureSystem)
        For Each listItem As ListViewItem In moListView.Items

            Dim obj As Object = Nothing
            Dim sp As SWPort
            If TypeOf listItem Is FieldListItem Then
                obj = CType(listItem, FieldListItem).Field
            ElseIf TypeOf listItem Is NVListItem Then
                obj = CType(listItem, NVListItem).NV
            ElseIf TypeOf listItem Is CPListItem Then
                obj = CType(listItem, CPListItem).CP
            ElseIf TypeOf listItem Is SWPortListItem Then
                sp = CType(listItem, SWPortListItem).SWPort
                If TypeOf sp.Value Is NumericValue Then
                    CType(sp.Value, NumericValue).System = ms
                    pUpdateListItem(listItem, sp)
                End If
            ElseIf TypeOf listItem Is InputListItem Then
                obj = CType(listItem, InputListItem).Input
            ElseIf TypeOf listItem Is OutputListItem Then
                obj = CType(listItem, OutputListItem).Output
            End If

            If obj IsNot Nothing AndAlso TypeOf obj.Type Is NumericType Then
                CType(obj.Value, NumericValue).System = ms
                pUpdateListItem(listItem, obj)
            End If

        Next
    End Sub

    ''' <summary>
    ''' Finds the rows affected by a change to item. NV, CP and SWPort rows match by reference.
    ''' Input rows match when item is the input's Source. Output rows match on the output or its
    ''' connector source and always display the source. A field row matches directly, or, when its
    ''' root is a macro Output, when item's root is that output's connector source, the names agree
    ''' and item has a value.
    ''' </summary>
    Private Sub pUpdateItems(ByVal lstView As ListView, ByVal item As JALBERIO.FX.ISimulableItem)
        Dim output As Output
        Dim outputItem As Object
        For Each listItem As ListViewItem In lstView.Items
            If TypeOf listItem Is FieldListItem Then
                If CType(listItem, FieldListItem).Field Is item Then
                    pUpdateListItem(listItem, item)
                Else
                    'Verify if the item is an embroiled field
                    Dim fli As Object = CType(listItem, FieldListItem).Field
                    fli = CType(fli, StructItem).RetrieveRoot
                    If TypeOf fli Is Output AndAlso TypeOf CType(fli, ObjectItem).ContainerObject Is IMacroObject Then
                        output = CType(fli, Output)
                        Dim outputParent As Object = Connector.GetOutputSource(output)
                        If TypeOf item Is JALBERIO.Common.Items.IApplicationItem Then
                            outputItem = item
                            If outputParent Is CType(outputItem, JALBERIO.Common.Items.StructItem).RetrieveRoot Then
                                If CType(outputItem, JALBERIO.Common.Items.Item).Name = CType(CType(listItem, FieldListItem).Field, JALBERIO.Common.Items.IItem).Name Then
                                    If item.GetValue() IsNot Nothing Then
                                        'Update the suitable field
                                        pUpdateListItem(listItem, item)
                                    End If
                                End If
                            End If
                        End If

                    End If
                End If

            ElseIf TypeOf listItem Is NVListItem Then
                If CType(listItem, NVListItem).NV Is item Then pUpdateListItem(listItem, item)
            ElseIf TypeOf listItem Is CPListItem Then
                If CType(listItem, CPListItem).CP Is item Then pUpdateListItem(listItem, item)
            ElseIf TypeOf listItem Is SWPortListItem Then
                If CType(listItem, SWPortListItem).SWPort Is item Then pUpdateListItem(listItem, item)
            ElseIf TypeOf listItem Is InputListItem Then
                If CType(CType(listItem, InputListItem).Input, ObjectItem).Source Is item Then
                    pUpdateListItem(listItem, item)
                End If
            ElseIf TypeOf listItem Is OutputListItem Then
                output = CType(listItem, OutputListItem).Output
                Dim outputSource As Object = Connector.GetOutputSource(output)

                If output Is item OrElse outputSource Is item Then pUpdateListItem(listItem, outputSource)
            End If
        Next
    End Sub

    ''' <summary>
    ''' Rewrites columns 1 and 2 of an existing row. A missing value shows "---" with no unit. An
    ''' invalid value shows "Invalid" but still gets a unit when its type is numeric. The numeric
    ''' value's system is set to UnitsSystem before the unit label is read, so the label matches the
    ''' current system.
    ''' </summary>
    Private Sub pUpdateListItem(ByVal listItem As ListViewItem, ByVal item As JALBERIO.FX.ISimulableItem)
        Dim value As IValue = item.GetValue()
        Dim type As IType = item.GetTypeInfo()
        Dim unit As String = ""
        Dim strVal As String

        If value Is Nothing Then
            strVal = "---"
        Else
            strVal = value.ToString

            If value.IsInvalid Then
                strVal = "Invalid"
            End If

            If TypeOf type Is INumericType Then
                CType(value, NumericValue).System = UnitsSystem
                unit = CType(value, INumericValue).Unit.Label
            End If
        End If

        listItem.SubItems(COLUMN_VALUE_INDEX).Text = strVal
        listItem.SubItems(COLUMN_UNIT).Text = unit
    End Sub

    ''' <summary>
    ''' Fills the current list from the basket, with each row's text taken from the watch name.
    ''' Equal counts of watches and rows are taken to mean the list is already loaded; otherwise
    ''' every watch is appended to any rows already present.
    ''' </summary>
    Private Sub pLoadWatch(ByVal basket As Basket)
        If moListView Is Nothing Then
            Exit Sub
        ElseIf basket.Watches.Count = moListView.Items.Count Then
            Exit Sub
        End If

        For Each watch As Watch In basket.Watches
            Dim listItem As ListViewItem = pBuildListItem(watch.Item)
            listItem.Text = watch.Name
            pFillUpListItem(listItem, watch.Item)
            moListView.Items.Add(listItem)
        Next
    End Sub

#Region "DragDrop"
    ''' <summary>
    ''' Offers Copy for any dragged data; DragDrop then decides whether the data holds a usable
    ''' item.
    ''' </summary>
    Private Sub moListView_DragOver(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles moListView.DragOver
        e.Effect = DragDropEffects.Copy
    End Sub

    ''' <summary>
    ''' Tries the formats in a fixed order, DeviceNV, DeviceCP, Output, PLCOutput, AIPort, AOPort,
    ''' DIPort, DOPort, and keeps the first one found. If none is present, item stays Nothing and
    ''' pAddItemToWatch does nothing.
    ''' </summary>
    Private Sub moListView_DragDrop(ByVal sender As Object, ByVal e As System.Windows.Forms.DragEventArgs) Handles moListView.DragDrop
        Dim item As JALBERIO.FX.ISimulableItem
        item = CType(e.Data.GetData(GetType(DeviceNV)), JALBERIO.FX.ISimulableItem)

        If item Is Nothing Then
            item = CType(e.Data.GetData(GetType(DeviceCP)), JALBERIO.FX.ISimulableItem)
        End If

        If item Is Nothing Then
            item = CType(e.Data.GetData(GetType(Output)), JALBERIO.FX.ISimulableItem)
        End If

        If item Is Nothing Then
            item = CType(e.Data.GetData(GetType(PLCOutput)), JALBERIO.FX.ISimulableItem)
        End If

        If item Is Nothing Then
            item = CType(e.Data.GetData(GetType(AIPort)), JALBERIO.FX.ISimulableItem)
        End If

        If item Is Nothing Then
            item = CType(e.Data.GetData(GetType(AOPort)), JALBERIO.FX.ISimulableItem)
        End If

        If item Is Nothing Then
            item = CType(e.Data.GetData(GetType(DIPort)), JALBERIO.FX.ISimulableItem)
        End If

        If item Is Nothing Then
            item = CType(e.Data.GetData(GetType(DOPort)), JALBERIO.FX.ISimulableItem)
        End If

        pAddItemToWatch(item)
    End Sub

    ''' <summary>
    ''' Adds a dropped item as a watch. A structure with Fields is not added itself; each field is
    ''' passed back in recursively, so nested structures end up as one watch per leaf. The direction
    ''' maps INPUT to Input and OUTPUT to Output, and anything else stays NOT_DEFINED.
    ''' </summary>
    Private Sub pAddItemToWatch(ByVal item As JALBERIO.FX.ISimulableItem)
        Dim dir As eSimulDir = eSimulDir.NOT_DEFINED

        If Not item Is Nothing Then
            If TypeOf item Is JALBERIO.Common.Items.IApplicationItem Then
                Dim ba As Object = item

                If Not CType(ba, StructItem).Fields Is Nothing Then
                    For Each oFI As JALBERIO.FX.ISimulableItem In CType(ba, StructItem).Fields
                        pAddItemToWatch(oFI)
                    Next
                    Exit Sub
                Else
                    Select Case ba.Direction
                        Case eDirection.INPUT
                            dir = eSimulDir.Input
                        Case eDirection.OUTPUT
                            dir = eSimulDir.Output
                    End Select
                End If

            ElseIf TypeOf item Is BasePort Then
                Select Case CType(item, BasePort).Direction
                    Case eDirection.INPUT
                        dir = eSimulDir.Input
                    Case eDirection.OUTPUT
                        dir = eSimulDir.Output
                End Select

                If TypeOf item Is AIPort Then
                    Dim port As AIPort = CType(item, AIPort)

                    ' An AI port needs either a fixed type or one set externally before it can be
                    ' watched.
                    If Not port.HasFixedType AndAlso Not port.IsTypeExternallySet Then
                        MessageBox.Show("The AI port hasn't a type. Please define it.", "Warning", _
                        MessageBoxButtons.OK, MessageBoxIcon.Warning)
                        Exit Sub
                    End If
                End If
            End If
        End If

        If item Is Nothing Then Exit Sub

        ' Items without type information are refused with a warning. A missing value raises
        ' AddedItemWithNullValue and skips the add. Numeric values are switched to UnitsSystem
        ' first. The overridden AddWatch then applies the duplicate check.
        If Not item.GetTypeInfo() Is Nothing Then
            Dim value As JALBERIO.Common.Types.Value = ItemValuesManager.GetItemValue(item)
            If value Is Nothing Then
                RaiseEvent AddedItemWithNullValue(item)
            End If

            If value IsNot Nothing Then
                If TypeOf value Is NumericValue Then
                    CType(value, NumericValue).System = UnitsSystem
                End If

                AddWatch(item, dir)
            End If
        Else
            MessageBox.Show("The item hasn't a type. Please define it.", "Warning", _
                        MessageBoxButtons.OK, MessageBoxIcon.Warning)
        End If
    End Sub
#End Region

#Region "MouseClick"

    Dim moPreviouslistItem As ListViewItem = Nothing
    Private moWatchTitleBar As Label
    ''' <summary>
    ''' Serializes changes to list rows between the UI thread and threads calling UpdateWatch. It is
    ''' locked in both AddWatch overloads, RenameWatch, RemoveWatch and pUpdateListItem.
    ''' </summary>
    Private moListViewMutex As Mutex
    Private moToolTip As System.Windows.Forms.ToolTip

    ''' <summary>
    ''' Hit-tests the release point and records both the row and the column zone. With column widths
    ''' 200 and 100, X = 150 tags the Name zone and X = 250 the Value zone. X = 200 exactly, or X in
    ''' the Unit column, leaves the Tag as it was.
    ''' </summary>
    Private Sub moListView_MouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles moListView.MouseUp
        moListItem = Nothing

        Dim listItem As ListViewItem = moListView.GetItemAt(e.X, e.Y)
        If listItem Is Nothing Then Exit Sub
        Dim firstColumnWidth As Integer = moListView.Columns(COLUMN_NAME_INDEX).Width
        Dim SecondColumnWidth As Integer = moListView.Columns(COLUMN_VALUE_INDEX).Width + firstColumnWidth
        moListItem = listItem

        If e.X < firstColumnWidth Then
            moListItem.Tag = NAME_ZONE
        ElseIf e.X > firstColumnWidth AndAlso e.X < SecondColumnWidth Then
            moListItem.Tag = VALUE_ZONE
        End If

        'Selects the item

        If e.Button = MouseButtons.Left Then
            ' LabelEdit is on only after a name-zone double-click or EditItem, so a plain click
            ' does not start editing.
            If moListView.LabelEdit Then
                listItem.BeginEdit()
            End If

            RaiseEvent SelectedWatch(pGetSimulableItem(listItem))

        ElseIf e.Button = MouseButtons.Right Then
            'RIGHT-CLICK: Opens a ContextMenu
            'allows to WriteReadOnly and delete Item from a Watch
            RaiseEvent ContextMenuLaunched(pGetSimulableItem(listItem))
        End If
    End Sub

#End Region

#Region "DoubleClick"
    ''' <summary>
    ''' Relies on the row and Tag that MouseUp recorded. In the name zone it only turns LabelEdit
    ''' on, so a later left-button release starts the rename. Elsewhere an editable input opens a
    ''' value editor; on OK the value is written, the session is marked as needing a save, listeners
    ''' are notified and the row is refreshed. The editor is disposed whatever the result.
    ''' </summary>
    Private Sub moListView_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles moListView.DoubleClick
        If moListItem Is Nothing Then
            Exit Sub
        ElseIf moListItem.Tag.ToString = NAME_ZONE Then
            moListView.LabelEdit = True
        Else
            Dim si As JALBERIO.FX.ISimulableInput
            Dim logicItem As Object

            si = pGetSimulableInput(moListItem)
            logicItem = si

            If Not logicItem Is Nothing Then
                Dim editor As IFormEditor = FormManager.GetEditor(UnitsSystem, CType(logicItem, IItem))
                editor.ShowEditor()
                If editor.DialogResult = DialogResult.OK Then

                    logicItem.Value = CType(editor.Value, JALBERIO.Common.Types.Value)

                    moSession.NeedSave = True

                    OnItemValueModified(si)

                    UpdateWatch(si, eSimulDir.Input)
                End If
                CType(editor, Form).Dispose()
            Else
                ' Rows that pGetSimulableInput rejects are edited only when they hold an SWPort
                ' with INPUT direction, using an editor built from the port's type and current
                ' value.
                Dim item As JALBERIO.FX.ISimulableItem = pGetSimulableItem(moListItem)

                If TypeOf item Is SWPort Then
                    Dim port As SWPort = CType(item, SWPort)

                    If port.Direction = eDirection.INPUT Then
                        Dim editor As IFormEditor = FormManager.GetEditor(UnitsSystem, item.GetTypeInfo, item.GetValue)
                        editor.ShowEditor()
                        If editor.DialogResult = DialogResult.OK Then
                            port.Value = CType(editor.Value, JALBERIO.Common.Types.Value)

                            moSession.NeedSave = True

                            OnItemValueModified(CType(item, JALBERIO.FX.ISimulableInput))

                            UpdateWatch(item, eSimulDir.Input)
                        End If
                        CType(editor, Form).Dispose()
                    End If
                End If

            End If
        End If
    End Sub
#End Region

#Region "KeyDown"
    ''' <summary>
    ''' Delete acts on the last clicked row, not on the ListView's own selection.
    ''' </summary>
    Private Sub moListView_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles moListView.KeyDown
        If e.KeyCode = Keys.Delete Then
            If moListItem Is Nothing Then
                Exit Sub
            Else
                Dim simItem As JALBERIO.FX.ISimulableItem = pGetSimulableItem(moListItem)
                RaiseEvent ItemRemovedByUser(simItem)
            End If
        End If
    End Sub
#End Region

#Region "Rename"

    ''' <summary>
    ''' Fired after the End of List Item Edit
    ''' </summary>
    Private Sub moListView_AfterLabelEdit(ByVal sender As Object, ByVal e As LabelEditEventArgs) Handles moListView.AfterLabelEdit
        Dim isPassed As Boolean
        'Cancels the default behavior of the ListView
        e.CancelEdit = True
        moListView.LabelEdit = False

        If moListView.Items(e.Item).Text = vbNullString Or e.Label = vbNullString Then
            Exit Sub
        End If

        Dim listItem As ListViewItem = moListView.Items(e.Item)
        Dim oldText As String = listItem.Text

        listItem.Text = vbNullString

        ' Keeps only letters, digits and underscores from the first characters of the label. For a
        ' label longer than 25 characters, indexes 0 to 25 (26 characters) are scanned. "Pump 1-A"
        ' becomes "Pump1A". If no character passes, the old text is restored; otherwise the watch
        ' is renamed in the selected tab's basket.
        Dim ch As Char() = e.Label.ToCharArray
        Dim imax As Integer
        If ch.Length > 25 Then
            imax = 25
        Else
            imax = ch.Length - 1
        End If

        For j As Integer = 0 To imax
            If Char.IsLetterOrDigit(ch(j)) Or ch(j) = "_"c Then
                isPassed = True
                listItem.Text &= ch(j)
            End If
        Next

        If Not isPassed Then
            listItem.Text = oldText
        Else
            'listItem.Text already contains the good item's name.
            MyBase.RenameWatch(pGetSimulableItem(listItem), Me.moWatchTabControl.SelectedTab.ItemData.ToString, listItem.Text)
        End If

    End Sub
#End Region

#Region "ZoneGetter"

    ''' <summary>
    ''' Maps a row back to its item. A field row returns its field only when the field is a
    ''' DeviceNV, DeviceCP, Input or Output. Any other case gives Nothing.
    ''' </summary>
    Private Function pGetSimulableItem(ByVal listItem As ListViewItem) As JALBERIO.FX.ISimulableItem
        If TypeOf listItem Is NVListItem Then
            Return CType(listItem, NVListItem).NV

        ElseIf TypeOf listItem Is CPListItem Then
            Return CType(listItem, CPListItem).CP

        ElseIf TypeOf listItem Is InputListItem Then
            Return CType(listItem, InputListItem).Input

        ElseIf TypeOf listItem Is OutputListItem Then
            Return CType(listItem, OutputListItem).Output

        ElseIf TypeOf listItem Is FieldListItem Then
            Dim oob As Object = CType(listItem, FieldListItem).Field

            If TypeOf oob Is DeviceNV Then
                Return CType(oob, DeviceNV)
            ElseIf TypeOf oob Is DeviceCP Then
                Return CType(oob, DeviceCP)
            ElseIf TypeOf oob Is Input Then
                Return CType(oob, Input)
            ElseIf TypeOf oob Is Output Then
                Return CType(oob, Output)
            End If
        ElseIf TypeOf listItem Is SWPortListItem Then
            Return CType(CType(listItem, SWPortListItem).SWPort, JALBERIO.FX.ISimulableItem)
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the row's item only when it may be edited as an input: NV rows with INPUT direction,
    ''' every CP row, and field rows whose root is an INPUT DeviceNV or a DeviceCP. Input, Output
    ''' and SWPort rows give Nothing, which sends DoubleClick to its SWPort branch.
    ''' </summary>
    Private Function pGetSimulableInput(ByVal listItem As ListViewItem) As JALBERIO.FX.ISimulableInput
        If TypeOf listItem Is NVListItem AndAlso CType(listItem, NVListItem).NV.Direction = eDirection.INPUT Then
            Return CType(listItem, NVListItem).NV
        ElseIf TypeOf listItem Is CPListItem Then
            Return CType(listItem, CPListItem).CP
        ElseIf TypeOf listItem Is FieldListItem Then
            Dim oob As Object = CType(listItem, FieldListItem).Field
            Dim oobb As Object = CType(oob, StructItem).RetrieveRoot
            If TypeOf oobb Is DeviceNV AndAlso CType(oobb, DeviceNV).Direction = eDirection.INPUT Then
                Return CType(oob, DeviceNV)
            ElseIf TypeOf oobb Is DeviceCP Then
                Return CType(oob, DeviceCP)
            End If
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Gives the unit label for the current UnitsSystem: from the NumericType of an application
    ''' item, or from the AnalogType signal of an analog port. Otherwise it gives an empty string.
    ''' </summary>
    Private Function pGetSimItemUnit(ByVal simulableItem As JALBERIO.FX.ISimulableItem) As String
        If TypeOf simulableItem Is JALBERIO.Common.Items.IApplicationItem Then
            Dim bi As Object = simulableItem
            If TypeOf bi.Type Is NumericType Then
                With CType(bi.Type, NumericType).UnitsOfMeasures(Me.UnitsSystem)
                    Return .Unit.Label
                End With
            End If
        End If

        If TypeOf simulableItem Is AnalogPort Then
            Dim ap As AnalogPort = CType(simulableItem, AnalogPort)
            If TypeOf CType(ap, SWPort).SignalType Is AnalogType Then
                With CType(CType(ap, SWPort).SignalType, AnalogType).UnitsOfMeasures(Me.UnitsSystem)
                    Return .Unit.Label
                End With
            End If
        End If
        Return ""
    End Function

#End Region
#End Region

#End Region
End Class
