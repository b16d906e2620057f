' Minimal link object whose only public state is its name, stored in msName and exposed through
' Name.
Namespace JALBERIO.FX
    Public Class BaseLink
        Private msName As String
        Private msTag As String

#Region " Properties "
        Property Name() As String
            Get
                Return msName
            End Get
            Set(ByVal value As String)
                msName = value
            End Set
        End Property
#End Region
    End Class
End Namespace
