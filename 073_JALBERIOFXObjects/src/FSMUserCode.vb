' Carries lines of user-written code with an optional label; the one-argument constructor leaves
' Label as Nothing.
Namespace JALBERIO.FX.Objects

   <Serializable()> _
   Public Class FSMUserCode
      Private msLabel As String
      Private maLines As String()

      Public Sub New(ByVal label As String, ByVal lines() As String)
         Me.msLabel = label
         ' The array is kept by reference, so the caller's later changes to it show through
         ' CodeLines.
         Me.maLines = lines
      End Sub

      Public Sub New(ByVal lines() As String)
         Me.maLines = lines
      End Sub

      Public ReadOnly Property Label As String
         Get
            Return (Me.msLabel)
         End Get
      End Property

      Public ReadOnly Property CodeLines As String()
         Get
            Return (Me.maLines)
         End Get
      End Property

   End Class

End Namespace
