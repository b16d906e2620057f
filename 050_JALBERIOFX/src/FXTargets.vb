' Holds an item's targets on top of FXBaseSet. The FXBaseItem overload stores only items that
' implement ITarget, and the IFXTarget overloads add, remove and locate entries by reference.
Namespace JALBERIO.FX
Public Class FXTargets : Inherits FXBaseSet

    Public Sub New()
        MyBase.New()
    End Sub

    Public Overrides Sub Add(ByRef item As FXBaseItem)
        ' Items that do not implement ITarget are dropped without any error.
        If TypeOf (item) Is ITarget Then
            Me.InnerList.Add(item)
        End If
    End Sub

    Public Overloads Sub Add(ByVal target As IFXTarget)
        Me.InnerList.Add(target)
    End Sub

    Public Overloads Sub Remove(ByVal target As IFXTarget)
        Me.InnerList.Remove(target)
    End Sub

    ''' <summary>
    ''' The search compares by reference rather than by equality, and returns -1 when the target is
    ''' absent.
    ''' </summary>
    Public Overloads Function Index(ByVal target As IFXTarget) As Integer
        Dim i As Integer = 0
        Dim oTarget As IFXTarget
        For Each oTmp As Object In InnerList
            oTarget = CType(oTmp, IFXTarget)
            If oTarget Is target Then
                Return i
            End If
            i += 1
        Next
        Return -1
    End Function

    Public Overloads Default ReadOnly Property Item(ByVal Index As Integer) As ITarget
        Get
            ' The base indexer casts to FXBaseItem first, so an entry added through the IFXTarget
            ' overload must also be an FXBaseItem to be read here.
            Return CType(MyBase.Item(Index), ITarget)
        End Get
    End Property


End Class
End Namespace
