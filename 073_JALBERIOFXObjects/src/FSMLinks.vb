' Holds a state machine's transitions; only adding is typed to FSMLink.
Namespace JALBERIO.FX.Objects

   <Serializable()> _
   Public Class FSMLinks
      Inherits CollectionBase

      Public Sub Add(ByVal FSMLink As FSMLink)
         Me.InnerList.Add(FSMLink)
      End Sub

   End Class


End Namespace
