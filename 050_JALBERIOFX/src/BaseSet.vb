Namespace JALBERIO.FX
	' Base CollectionBase class for a set of items
	' Every derived class must use this interface because provide all methods needed for base access

	' By default every FxSet will be serializable
	<Serializable()> _
    Public Class BaseSet
        Inherits CollectionBase

#Region " Methods "
        ''' <summary>
        ''' Goes straight to InnerList, so the CollectionBase OnInsert and OnValidate hooks do not
        ''' run. Duplicates are accepted.
        ''' </summary>
        Public Overridable Overloads Sub Add(ByVal item As BaseItem)
            MyBase.InnerList.Add(item)
        End Sub

        ''' <summary>
        ''' index must be between 0 and Count, otherwise ArrayList throws
        ''' ArgumentOutOfRangeException.
        ''' </summary>
        Public Overridable Overloads Sub Add(ByVal item As BaseItem, ByVal index As Integer)
            MyBase.InnerList.Insert(index, item)
        End Sub

        Public Overridable ReadOnly Property Item(ByVal index As Integer) As BaseItem
            Get
                Return CType(MyBase.InnerList(index), BaseItem)
            End Get
        End Property

        ''' <summary>
        ''' A linear search that returns the first item whose Key matches, or Nothing when none
        ''' does.
        ''' </summary>
        Public Overridable ReadOnly Property Item(ByVal key As String) As BaseItem
            Get
                Dim index As Integer
                Dim currentItem As BaseItem
                Dim retItem As BaseItem = Nothing

                currentItem = Nothing
                For index = 0 To MyBase.InnerList.Count - 1
                    currentItem = CType(MyBase.InnerList.Item(index), BaseItem)
                    If (currentItem.Key = key) Then
                        retItem = currentItem
                        Exit For
                    End If
                Next

                Return retItem
            End Get

        End Property

        Public Overridable Sub Sort()
            ' Don't do nothing by default 
            Return
        End Sub

        Public Overridable Function DBPrevious(ByVal item As BaseItem) As BaseItem
            Return Nothing
        End Function


        ''' <summary>
        ''' Removes the first item that Equals the given one. Nothing happens when the item is
        ''' absent.
        ''' </summary>
        Public Overridable Overloads Sub Remove(ByVal item As BaseItem)
            MyBase.InnerList.Remove(item)
        End Sub

#End Region

    End Class
End Namespace
