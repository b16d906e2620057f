Namespace JALBERIO.FX.Objects

   <Serializable()> _
   Public Class PLCOutput
      Inherits Output
      Private maBits As PLCBit()
      Private msAlias As String
      ''' <summary>
      ''' Starts at the enum's zero value until ConnectionType is set.
      ''' </summary>
      Private meConnType As PLC_Connection_Type

      Public Sub New(ByVal name As String, ByVal varType As JALBERIO.Common.Types.Type, _
                     ByVal visible As Boolean, ByVal fwInfo As FWInfo, ByVal internal As Boolean, _
                     ByVal displayOverridable As Boolean)
         ' Forwards varType, internal and displayOverridable to Output with a fixed False
         ' appended. Unlike PLCInput, this has no compLst or mandatory arguments.
         MyBase.New(name, varType, visible, fwInfo, internal, displayOverridable, False)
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
            ' Returns the stored array reference, not a copy, so a caller can change its elements
            ' in place.
            Return (Me.maBits)
         End Get
      End Property

      Public Property ConnectionType As PLC_Connection_Type
         Get
            Return (Me.meConnType)
         End Get
         Set(ByVal Value As PLC_Connection_Type)
            ' Assigned without any check, so any value of the enum is accepted.
            Me.meConnType = Value
         End Set
      End Property

      ''' <summary>
      ''' Outputs are addressed up from 0, so Index 5 gives 5, while PLCInput counts down from 255.
      ''' CByte throws OverflowException outside 0 to 255.
      ''' </summary>
      Public ReadOnly Property MemoryAddress As Byte
         Get
            ' No offset is applied here, so Index 0 maps to address 0 and Index 255 to address
            ' 255.
            Return (CByte(Me.Index))
         End Get
      End Property

      Friend Sub LoadBits(ByVal bits() As PLCBit)
         ' Replaces the whole array with the caller's reference, and Nothing clears Bits again.
         Me.maBits = bits
      End Sub

   End Class

End Namespace
