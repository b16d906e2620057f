' Tree node for an attribute, labelled with its name. The one-argument constructor uses image 8,
' and the other takes the image index from the caller. The attribute is passed to BaseItemNode as
' its item and also kept as a typed field for the Attribute property.
Imports System.Windows.Forms
Imports JALBERIO.FX.Objects

Public Class AttributeNode
    Inherits BaseItemNode

    Private moAttribute As JALBERIO.FX.Objects.Attribute

    Public Sub New(ByVal attribute As JALBERIO.FX.Objects.Attribute)
        MyBase.New(attribute)
        Me.Text = attribute.Name
        Me.ImageIndex = 8
        Me.SelectedImageIndex = 8
        moAttribute = attribute
    End Sub

    Public Sub New(ByVal attribute As JALBERIO.FX.Objects.Attribute, ByVal imageIndex As Integer)
        MyBase.New(attribute)
        Me.Text = attribute.Name
        Me.ImageIndex = imageIndex
        Me.SelectedImageIndex = imageIndex
        moAttribute = attribute
    End Sub

    Public ReadOnly Property Attribute() As JALBERIO.FX.Objects.Attribute
        Get
            Return moAttribute
        End Get
    End Property

End Class
