' Ordered list of condition tokens that stamps each stored copy with the key "L" plus a running
' counter. The link code reads that key as the token's position.
Namespace JALBERIO.FX.Objects

   <Serializable()> _
   Public Class FSMLinkElements
      Inherits CollectionBase
      Private Const KEY_PREFIX As String = "L"
      ''' <summary>
      ''' Counts items added since the last clear, so keys match positions only for a list filled
      ''' after clear or when new.
      ''' </summary>
      Private miKey As Integer

      Public Sub Add(ByVal FSMLinkEl As FSMLinkElement)
         Me.InnerList.Add(FSMLinkEl)
         miKey += 1
      End Sub

      Public Sub clear()
         Me.InnerList.Clear()
         miKey = 0
      End Sub

      Public Sub Insert(ByVal FSMLinkEl As FSMLinkElement)
         ' Stores a fresh copy, so one element can go into several lists, each copy with its own
         ' key.
         Dim oElement As New FSMLinkElement(FSMLinkEl.Name, FSMLinkEl.Type)
         oElement.Key = String.Format("{0}{1}", KEY_PREFIX, miKey.ToString)
         Me.Add(oElement)
      End Sub

      Public Sub Clone(ByVal elements As FSMLinkElements)
         Dim oOriginEl As FSMLinkElement
         Dim oDestinEl As FSMLinkElement

         For Each oOriginEl In elements
            oDestinEl = New FSMLinkElement(oOriginEl.Name, oOriginEl.Type)
            oDestinEl.Key = String.Format("{0}{1}", KEY_PREFIX, miKey.ToString)
            Me.Add(oDestinEl)
         Next

      End Sub

      Default Public ReadOnly Property Item(ByVal index As Integer) As FSMLinkElement
         Get
            Return CType(Me.InnerList(index), FSMLinkElement)
         End Get
      End Property

   End Class

End Namespace
