' Holds internal PLC variables; only adding is typed to PLCIntVar.
Namespace JALBERIO.FX.Objects

   <Serializable()> _
   Public Class PLCIntVars
      Inherits CollectionBase

      Public Sub Add(ByVal oPLCIntVar As PLCIntVar)
         Me.InnerList.Add(oPLCIntVar)
      End Sub

   End Class

End Namespace
