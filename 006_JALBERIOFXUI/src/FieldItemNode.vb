' Tree node for a field item, whose icon is chosen from the root of the struct tree the item
' belongs to.
Imports JALBERIO.FX.Common
Imports JALBERIO.FX.Profiles
Imports JALBERIO.FX.Objects
Imports JALBERIO.FX.Devices
Imports JALBERIO.FX.Applications
Imports JALBERIO.Common.Interfaces
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Types

Public Class FieldItemNode
  Inherits TreeNode

  Private moFieldItem As IFieldItem

  ''' <summary>
  ''' The cast throws if the item is not a StructItem. Direction is read late-bound before any type
  ''' test, so every root must expose it. Input NVs and Input objects give 24, output NVs and Output
  ''' objects give 25, and CPs and Attributes give 26. Any other root falls through, and the
  ''' function returns Integer's default of 0.
  ''' </summary>
  Private Function pGetFieldIconIndex() As Integer
    Dim oRoot As Object
    Dim eDirection As eDirection

    oRoot = CType(moFieldItem, StructItem).RetrieveRoot
    eDirection = oRoot.Direction

    ' AndAlso binds tighter than OrElse, so each type test is paired with its own direction test.
    If TypeOf oRoot Is NetworkNV AndAlso eDirection = eDirection.INPUT _
        OrElse TypeOf oRoot Is DeviceNV AndAlso eDirection = eDirection.INPUT _
        OrElse TypeOf oRoot Is Input Then

      Return 24
    ElseIf TypeOf oRoot Is NetworkNV AndAlso eDirection = eDirection.OUTPUT _
        OrElse TypeOf oRoot Is DeviceNV AndAlso eDirection = eDirection.OUTPUT _
        OrElse TypeOf oRoot Is Output Then

      Return 25
    ElseIf TypeOf oRoot Is NetworkCP OrElse TypeOf oRoot Is DeviceCP _
        OrElse TypeOf oRoot Is Attribute Then

      Return 26
    End If
  End Function

  Public Sub New(ByVal oFieldItem As IFieldItem)
    MyBase.New()

    moFieldItem = oFieldItem
    Me.Text = oFieldItem.Name
    Me.ImageIndex = pGetFieldIconIndex()
    Me.SelectedImageIndex = Me.ImageIndex

  End Sub

  Public ReadOnly Property IFieldItem() As IFieldItem
    Get
      Return moFieldItem
    End Get
  End Property
End Class
