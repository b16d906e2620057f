' One token of a transition condition: its text, such as a variable name or operator, and its
' kind.
Namespace JALBERIO.FX.Objects

   <Serializable()> _
   Public Class FSMLinkElement
      Private msName As String
      Private msKey As String
      Private meType As eLinkElementType

      Public Sub New(ByVal name As String, ByVal type As eLinkElementType)
         Me.msName = name
         Me.meType = type
      End Sub

      ''' <summary>
      ''' The constructor leaves Key unset; FSMLinkElements assigns "L" plus a counter when it
      ''' stores a copy.
      ''' </summary>
      Public Property Key As String
         Get
            Return (Me.msKey)
         End Get
         Set(ByVal value As String)
            Me.msKey = value
         End Set
      End Property

      Public ReadOnly Property Name As String
         Get
            Return (Me.msName)
         End Get
      End Property

      Public ReadOnly Property Type As eLinkElementType
         Get
            Return (Me.meType)
         End Get
      End Property

   End Class

End Namespace
