Namespace JALBERIO.FX.Objects

   ''' <summary>
   ''' Marked Serializable so a bit travels with the PLC input or output that holds it in its Bits
   ''' array.
   ''' </summary>
   <Serializable()> _
   Public Class PLCBit
      Private msName As String
      Private mbtIndex As Byte

      ''' <summary>
      ''' This constructor leaves the index at 0.
      ''' </summary>
      Public Sub New(ByVal name As String)
         Me.msName = name
      End Sub

      Public Sub New(ByVal name As String, ByVal index As Byte)
         Me.msName = name
         ' Only this constructor sets the bit index, and nothing below exposes it again.
         Me.mbtIndex = index
      End Sub

      ''' <summary>
      ''' Read-only, so the name given at construction cannot change afterwards.
      ''' </summary>
      Public ReadOnly Property Name As String
         Get
            Return (Me.msName)
         End Get
      End Property

   End Class

End Namespace
