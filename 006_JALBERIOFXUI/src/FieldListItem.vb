' List entry for one field of a structured item, captioned with the field's complete name and
' keeping the field for retrieval through Field. Its icon is chosen from the root item the field
' belongs to, not from the field itself.
Imports JALBERIO.FX.Common
Imports JALBERIO.FX.Profiles
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Types

Public Class FieldListItem
    Inherits Windows.Forms.ListViewItem
    '----------------------------------------------------------------
    '   Declare the local variables:
    '----------------------------------------------------------------
    Private moField As IFieldItem

    '----------------------------------------------------------------
    '   Define the constructor:
    '----------------------------------------------------------------
    Public Sub New(ByVal field As IFieldItem)
        'set local var to parameters given
        moField = field

        Dim oBaseItem As BaseItem
        ' The field must be both a StructItem and a BaseItem, or these DirectCasts throw
        ' InvalidCastException.
        Dim oRoot As IItem = DirectCast(moField, StructItem).RetrieveRoot()
        oBaseItem = DirectCast(moField, BaseItem)
        Me.Text = oBaseItem.CompleteName

        ' Output NV roots give 24 and CP roots give 26; every other root, input NVs included,
        ' gives 25.
        If (TypeOf oRoot Is DeviceNV) AndAlso DirectCast(oRoot, DeviceNV).Direction = eDirection.Output Then
            Me.ImageIndex = 24
        ElseIf TypeOf oRoot Is DeviceCP Then
            Me.ImageIndex = 26
        Else
            Me.ImageIndex = 25
        End If
    End Sub

    '----------------------------------------------------------------
    '   Define the read-only properties:
    '----------------------------------------------------------------
    Public ReadOnly Property Field() As IFieldItem
        Get
            Return moField
        End Get
    End Property

End Class
