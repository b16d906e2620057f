' Collects ITarget items in a BaseSet, accepting only targets and finding them by reference.
Imports JALBERIO.Common.Services
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Items.ItemCollections

Namespace JALBERIO.FX

'Firmware redesign properties defination
<Serializable()> _
Public Class Targets
    Inherits BaseSet

    ''' <summary>
    ''' Overide for custom defined checks for Targets
    ''' </summary>
    ''' <remarks></remarks>

    Public Overrides Sub Add(ByVal item As BaseItem)
        ' Items that are not ITarget are dropped silently, with no error raised.
        If TypeOf (item) Is ITarget Then MyBase.InnerList.Add(item)
    End Sub

    Public Overloads Sub Add(ByVal target As ITarget)
        MyBase.InnerList.Add(target)
    End Sub

    Public Overloads Sub Remove(ByVal target As ITarget)
        MyBase.InnerList.Remove(target)
    End Sub

    ''' <summary>
    ''' Matches by reference identity with Is rather than Equals, returning the zero-based position
    ''' or -1 when the target is absent.
    ''' </summary>
    Public Overloads Function Index(ByVal target As ITarget) As Integer
        Dim i As Integer = 0
        Dim t As ITarget
        For Each o As Object In MyBase.InnerList
            t = CType(o, ITarget)
            If t Is target Then Return i
            i += 1
        Next
        Return -1
    End Function

    Public Overloads ReadOnly Property Item(ByVal Index As Integer) As ITarget
        Get
            Return CType(MyBase.Item(Index), ITarget)
        End Get
    End Property
End Class

End Namespace
