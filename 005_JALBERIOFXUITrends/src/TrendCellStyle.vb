' Shared helpers that give DataGridView cells one of three looks from eDgvCellStyle, and that
' build and adjust context menus whose items are named after enum values. The grid rows call
' SetStyle after they create their cells. BuildContextMenu names each menu item with its value's
' ToString text. AddSeparatorItem and EnableMenuItem look items up by that same name, so they only
' work on menus whose item names match the values passed.
#Region " Imports "

Imports System.Windows.Forms
Imports System.Drawing
Imports JALBERIO.Common.Utilities
#End Region


''' <summary>
''' TrendCellStyle.
''' </summary>
Friend Class TrendCellStyle

#Region "Methods"

    ''' <summary>
    ''' Applies one style to every cell passed. eNormal and eDisable set the background and also
    ''' toggle Enabled on DataGridViewExtendedCheckBox cells. eReadOnly only locks editing and gives
    ''' selected cells window colors, leaving BackColor as it was.
    ''' </summary>
    Friend Shared Sub SetStyle(ByVal cellStyle As eDgvCellStyle, ByVal ParamArray Cell() As DataGridViewCell)
        For x As Integer = 0 To UBound(Cell)
            Select Case cellStyle
                Case eDgvCellStyle.eNormal
                    Cell(x).Style.BackColor = SystemColors.Window
                    Cell(x).Style.SelectionBackColor = SystemColors.Window
                    If TypeOf Cell(x) Is DataGridViewExtendedCheckBox Then
                        CType(Cell(x), DataGridViewExtendedCheckBox).Enabled = True
                    End If
                    Cell(x).ReadOnly = False
                Case eDgvCellStyle.eReadOnly
                    Cell(x).Style.SelectionBackColor = SystemColors.Window
                    Cell(x).Style.SelectionForeColor = SystemColors.ControlText
                    Cell(x).ReadOnly = True
                Case eDgvCellStyle.eDisable
                    Cell(x).Style.BackColor = Color.LightGray
                    Cell(x).Style.SelectionBackColor = Color.LightGray
                    Cell(x).Style.SelectionForeColor = SystemColors.ControlText
                    If TypeOf Cell(x) Is DataGridViewExtendedCheckBox Then
                        CType(Cell(x), DataGridViewExtendedCheckBox).Enabled = False
                    End If
                    Cell(x).ReadOnly = True
            End Select
        Next

    End Sub

    ''' <summary>
    ''' Each item's text comes from EnumStringConverter.EnumToString, and its Name is
    ''' aMenuItem(x).ToString. All items share eventHndlr, so the handler can tell them apart by the
    ''' sender's Name.
    ''' </summary>
    Friend Shared Function BuildContextMenu(ByVal eventHndlr As System.EventHandler, ByVal ParamArray aMenuItem() As Object) As ContextMenuStrip
        Dim cxMenu As New ContextMenuStrip
        Dim toolMenu As ToolStripItem = Nothing

        For x As Integer = 0 To UBound(aMenuItem)
            Dim item As String = EnumStringConverter.EnumToString(aMenuItem(x))
            toolMenu = New ToolStripMenuItem(item, Nothing, eventHndlr, aMenuItem(x).ToString)
            cxMenu.Items.Add(toolMenu)
        Next

        Return cxMenu
    End Function

    ''' <summary>
    ''' For each named item, counts positions through the current Items until it meets that item,
    ''' then inserts a separator just after it. An earlier insertion shifts later positions, and the
    ''' rescan picks that up. A name not in the menu gives Nothing, matches no item and adds
    ''' nothing.
    ''' </summary>
    Friend Shared Sub AddSeparatorItem(ByVal cxMenu As ContextMenuStrip, ByVal ParamArray aMenuItem() As Object)
        Dim tInsertAfterItem As ToolStripItem
        Dim nInsertAfter As Integer

        For x As Integer = 0 To UBound(aMenuItem)
            tInsertAfterItem = cxMenu.Items(aMenuItem(x).ToString)
            nInsertAfter = 0
            For Each item As ToolStripItem In cxMenu.Items
                If item Is tInsertAfterItem Then
                    cxMenu.Items.Insert(nInsertAfter + 1, New ToolStripSeparator)
                    Exit For
                Else
                    nInsertAfter += 1
                End If
            Next
        Next

    End Sub

    ''' <summary>
    ''' Each name must exist in the menu, because the item found by the indexer is used directly.
    ''' </summary>
    Friend Shared Sub EnableMenuItem(ByVal cxMenu As ContextMenuStrip, ByVal enabled As Boolean, ByVal ParamArray aMenuItem() As Object)
        For x As Integer = 0 To UBound(aMenuItem)
            cxMenu.Items(aMenuItem(x).ToString).Enabled = enabled
        Next

    End Sub
#End Region

End Class
