Namespace JALBERIO.FX.Objects

   <Serializable()> _
   Public Class PLCInput
      Inherits Input
      ''' <summary>
      ''' Upper end of the input address range, and MemoryAddress counts down from it.
      ''' </summary>
      Private Const MAX_ADDRESS As Byte = 255
      Private msAlias As String
      Private maBits As PLCBit()
      ''' <summary>
      ''' Starts at the enum's zero value until the setter runs.
      ''' </summary>
      Private meConnType As PLC_Connection_Type

      Public Sub New(ByVal name As String, ByVal visible As Boolean, ByVal compLst As String, ByVal mandatory As Boolean, ByVal fwInfo As FWInfo)
         ' Passes every argument through to Input unchanged and adds a fixed False as the last
         ' base argument. Alias, bits and connection type stay unset here.
         MyBase.New(name, visible, compLst, mandatory, fwInfo, False)
      End Sub

      Public Property AliasName As String
         Get
            Return (Me.msAlias)
         End Get
         Set(ByVal Value As String)
            Me.msAlias = Value
         End Set
      End Property

      ''' <summary>
      ''' Nothing until LoadBits is called.
      ''' </summary>
      Public ReadOnly Property Bits As PLCBit()
         Get
            Return (Me.maBits)
         End Get
      End Property

      ''' <summary>
      ''' Inputs are addressed down from 255, so Index 0 gives 255 and Index 3 gives 252. CByte
      ''' throws OverflowException when Index lies outside 0 to 255.
      ''' </summary>
      Public ReadOnly Property MemoryAddress As Byte
         Get
            ' Byte minus Byte stays a Byte, and since CByte caps the operand at 255 the
            ' subtraction cannot underflow. For example, Index 10 gives 255 - 10 = 245.
            Return (MAX_ADDRESS - CByte(Me.Index))
         End Get
      End Property

      Friend Sub LoadBits(ByVal bits() As PLCBit)
         ' Stores the caller's array reference itself, so later edits to that array show through
         ' Bits. Passing Nothing resets Bits to Nothing.
         Me.maBits = bits
      End Sub

      Public Property ConnectionType As PLC_Connection_Type
         Get
            Return (Me.meConnType)
         End Get
         Set(ByVal Value As PLC_Connection_Type)
            Me.meConnType = Value
         End Set
      End Property

   End Class

End Namespace
