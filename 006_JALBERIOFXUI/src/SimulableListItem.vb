' List entry for any simulable item, with caption and icon derived from the item's runtime type.
' The caption starts as the default name from pGetSimItemName. UseUserName swaps in the stored
' UserName and ResetToDefaultName recomputes the default. UserName must therefore be set before
' UseUserName is called, or the caption becomes Nothing.
Imports JALBERIO.FX.Common
Imports JALBERIO.FX.Profiles
Imports JALBERIO.FX.Devices
Imports JALBERIO.FX.Objects
Imports JALBERIO.FX.Applications
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Types

Public Class SimulableListItem
    Inherits Windows.Forms.ListViewItem

    Private moSimulableItem As ISimulableItem
    ''' <summary>
    ''' Only stored here and applied to the caption when UseUserName is called; setting it does not
    ''' update Text by itself.
    ''' </summary>
    Private msUserName As String

    Public Sub New(ByVal simulableItem As ISimulableItem)
        moSimulableItem = simulableItem
        Me.Text = pGetSimItemName()
        Me.ImageIndex = pGetSimImageIndex()
    End Sub

    Public Sub New(ByVal simulableItem As ISimulableItem, ByVal imageIndex As Integer)
        moSimulableItem = simulableItem
        Me.Text = pGetSimItemName()
        Me.ImageIndex = imageIndex
    End Sub

    Public Sub UseUserName()
        Me.Text = msUserName
    End Sub

    Public Sub ResetToDefaultName()
        Me.Text = pGetSimItemName()
    End Sub

    Public ReadOnly Property SimulableItem() As ISimulableItem
        Get
            Return moSimulableItem
        End Get
    End Property

    Public Property UserName() As String
        Get
            Return msUserName
        End Get
        Set(ByVal Value As String)
            msUserName = Value
        End Set
    End Property

    Private Function pGetSimItemName() As String

        If TypeOf moSimulableItem Is BaseItem Then
            If TypeOf moSimulableItem Is IFieldItem Then
                Dim oField As IFieldItem = DirectCast(moSimulableItem, IFieldItem)
                ' Field items are named as parent, dot, field; for example, a field b in parent A
                ' gives A.b.
                Return String.Format("{0}{1}{2}", oField.Parent.Name, ".", oField.Name)
            Else
                Return DirectCast(moSimulableItem, JALBERIO.Common.Items.Item).Name
            End If
        ElseIf TypeOf moSimulableItem Is BasePort Then
            Return DirectCast(moSimulableItem, BasePort).Name
        End If
        ' Items that are neither a BaseItem nor a BasePort get Nothing as their caption.
        Return Nothing
    End Function

    Private Function pGetSimImageIndex() As Integer

        Dim imageIndex As Integer
        Dim oRoot As IItem

        ' The type tests run in order and the first match wins, so the specific device, object and
        ' port types are checked before the generic IFieldItem case. An item that matches none
        ' keeps index 0.
        If TypeOf moSimulableItem Is DeviceNV Then
            If DirectCast(moSimulableItem, DeviceNV).Direction = eDirection.Output Then
                imageIndex = 12
            Else
                imageIndex = 13
            End If

        ElseIf TypeOf moSimulableItem Is DeviceCP Then
            imageIndex = 14

        ElseIf TypeOf moSimulableItem Is JALBERIO.FX.Objects.Input Then
            imageIndex = 5

        ElseIf TypeOf moSimulableItem Is JALBERIO.FX.Objects.Output Then
            imageIndex = 6

        ElseIf TypeOf moSimulableItem Is SWPort Then
            If DirectCast(moSimulableItem, SWPort).Type = ePortType.Input Then
                imageIndex = 19
            Else
                imageIndex = 20
            End If
        ElseIf TypeOf moSimulableItem Is IFieldItem Then
            ' Field icons come from the root item, using the same 24/25/26 mapping as
            ' FieldListItem.
            oRoot = DirectCast(SimulableItem, StructItem).RetrieveRoot()
            If (TypeOf oRoot Is DeviceNV) AndAlso DirectCast(oRoot, DeviceNV).Direction = eDirection.Output Then
                imageIndex = 24
            ElseIf TypeOf oRoot Is DeviceCP Then
                imageIndex = 26
            Else
                imageIndex = 25
            End If
        End If

        Return imageIndex
    End Function

End Class
