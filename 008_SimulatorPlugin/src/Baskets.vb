''' <summary>
''' Keeps an ordered list of Basket objects on a synchronized collection base. Baskets can be found
''' by position, by Key or by the simulable item one of their watches holds, and can be reordered or
''' removed by reference. IsLimitReached only reports whether ten or more baskets are held, and Add
''' does not check it, so callers must ask first.
''' </summary>
<System.Runtime.InteropServices.ComVisible(False)> _
Public Class Baskets
    Inherits JALBERIO.Common.Collections.SyncronizedCollection

    Private Const MAX_NUMBER_OF_BASKET As Integer = 10

    Public Sub Add(ByVal basket As Basket)
        InnerList.Add(basket)
    End Sub

    Default Public ReadOnly Property Item(ByVal iIndex As Integer) As Basket
        Get
            Return CType(InnerList(iIndex), Basket)
        End Get
    End Property

    Default Public ReadOnly Property Item(ByVal Key As String) As Basket
        Get
            For i As Integer = 0 To InnerList.Count - 1
                If CType(InnerList(i), Basket).Key = Key Then
                    Return CType(InnerList(i), Basket)
                End If
            Next
            Return Nothing
        End Get
    End Property

    Public ReadOnly Property DefaultBasket() As Basket
        Get
            ' Always returns the entry at index 0, so the list must not be empty.
            Return CType(InnerList(0), Basket)
        End Get
    End Property

    Public Sub ArrangeBasket(ByVal basket As Basket, ByVal basketIndex As Integer)
        ' Moves the basket by removing it and then reinserting it at basketIndex. For example,
        ' moving A in [A,B,C] to index 2 gives [B,C] and then [B,C,A].
        If CType(InnerList(basketIndex), Basket) Is basket Then
        Else
            InnerList.Remove(basket)
            InnerList.Insert(basketIndex, basket)
        End If
    End Sub

    Public Function IsLimitReached() As Boolean
        If Not (InnerList.Count < MAX_NUMBER_OF_BASKET) Then
            Return True
        Else
            Return False
        End If
    End Function

    Public ReadOnly Property GetBasketFromWatch(ByVal item As JALBERIO.FX.ISimulableItem) As Basket
        Get
            For i As Integer = 0 To InnerList.Count - 1
                ' The first basket, in list order, that has a watch holding this exact item
                ' reference wins.
                For Each oWatch As Watch In CType(InnerList(i), Basket).Watches
                    If oWatch.Item Is item Then
                        Return CType(InnerList(i), Basket)
                    End If
                Next
            Next
            Return Nothing
        End Get
    End Property

    Public Sub Remove(ByVal basket As Basket)
        Dim i As Integer
        For i = 0 To InnerList.Count - 1
            If CType(InnerList(i), Basket) Is basket Then
                Exit For
            End If
        Next
        ' When no basket matches, the loop ends with i equal to Count, so nothing is removed.
        If i < InnerList.Count Then InnerList.RemoveAt(i)
    End Sub

End Class
