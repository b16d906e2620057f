' Describes internal PLC variables. An abstract base keeps the name and kind, and each subclass
' fixes the kind in its constructor. A constant also carries an integer value, and a bitfield
' carries a PLCBit array.
Namespace JALBERIO.FX.Objects

   <Serializable()> _
   Public MustInherit Class PLCIntVar
      Private msName As String
      Private meIntVarType As eIntVarType

      ''' <summary>
      ''' Without a modifier this constructor is Public, but MustInherit means only a subclass can
      ''' create an instance.
      ''' </summary>
      Sub New(ByVal Name As String, ByVal IntVarType As eIntVarType)
         Me.msName = Name
         Me.meIntVarType = IntVarType
      End Sub

      Public ReadOnly Property Name As String
         Get
            Return (Me.msName)
         End Get
      End Property

      Public ReadOnly Property IntVarType As eIntVarType
         Get
            Return (Me.meIntVarType)
         End Get
      End Property

   End Class

   <Serializable()> _
   Public Class PLCIntConstVar : Inherits PLCIntVar
      Private miValue As Integer

      Public Sub New(ByVal Name As String, ByVal Value As Integer)
         MyBase.New(Name, eIntVarType.Int_Constant)
         Me.miValue = Value
      End Sub

      Public ReadOnly Property Value As Integer
         Get
            Return (Me.miValue)
         End Get
      End Property

   End Class

   <Serializable()> _
   Public Class PLCIntBitVar : Inherits PLCIntVar
      Public Sub New(ByVal Name As String)
         MyBase.New(Name, eIntVarType.Int_Bit)
      End Sub
   End Class

   <Serializable()> _
   Public Class PLCIntBitfieldVar : Inherits PLCIntVar
      Private maBits As PLCBit()

      Public Sub New(ByVal Name As String, ByVal aBits As PLCBit())
         MyBase.New(Name, eIntVarType.Int_Bitfield)

         ' The given array is stored as is, so later changes by the caller show through Bits.
         Me.maBits = aBits
      End Sub

      Public ReadOnly Property Bits As PLCBit()
         Get
            Return (Me.maBits)
         End Get
      End Property

   End Class

   <Serializable()> _
   Public Class PLCIntByteVar : Inherits PLCIntVar
      Public Sub New(ByVal Name As String)
         MyBase.New(Name, eIntVarType.Int_Byte)
      End Sub
   End Class

End Namespace
