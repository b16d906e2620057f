' Abstract port with a name, a channel count and a direction from the common items library. Each
' constructor sets the name plus a different subset of the other two, and the rest keep their
' defaults. Direction and Type are overridable, so derived ports can report their own values.
Namespace JALBERIO.FX
	<Serializable()> _
    Public MustInherit Class BasePort
        Protected meDirection As JALBERIO.Common.Items.eDirection


        ''' <summary>
        ''' Direction is not set here, so it stays at the enum's zero value unless a derived class
        ''' assigns meDirection or overrides Direction.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal numCh As Short)
            msName = name
            mshNumChannel = numCh
        End Sub

        Public Sub New(ByVal name As String, ByVal direction As JALBERIO.Common.Items.eDirection)
            msName = name
            meDirection = direction
        End Sub

        Public Sub New(ByVal name As String, ByVal direction As JALBERIO.Common.Items.eDirection, ByVal numChannel As Short)
            msName = name
            meDirection = direction
            mshNumChannel = numChannel
        End Sub

#Region " Properties "
        Private msName As String
        ReadOnly Property Name() As String
            Get
                Return msName
            End Get
        End Property

        Private mshNumChannel As Short
        ReadOnly Property NumChannel() As Short
            Get
                Return mshNumChannel
            End Get
        End Property

        Overridable ReadOnly Property Direction() As JALBERIO.Common.Items.eDirection
            Get
                Return meDirection
            End Get
        End Property

        Overridable ReadOnly Property Type() As ePortType
            Get
            End Get
        End Property
#End Region

    End Class
End Namespace
