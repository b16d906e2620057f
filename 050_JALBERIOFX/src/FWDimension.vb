Option Explicit On

Namespace JALBERIO.FX

    <Serializable()> _
    Public Class FWDimension

        ''' <summary>
        ''' Each field starts at 0, so any value that a shorter constructor overload leaves out
        ''' reads back as 0.
        ''' </summary>
        Private miCDB As Integer
        Private miDDB As Integer
        Private miSDB As Integer
        Private miShDB As Integer


        ''' <summary>
        ''' With no arguments, all four values stay 0, and nothing in this class writes SDB or ShDB
        ''' afterwards.
        ''' </summary>
        Public Sub New()

        End Sub

        ''' <summary>
        ''' The overloads fill values only in the order CDB, DDB, SDB, ShDB, so a caller must pass
        ''' the earlier ones to set a later one; for example, New(5, 7) gives CDB 5, DDB 7, SDB 0
        ''' and ShDB 0.
        ''' </summary>
        Public Sub New(ByVal CDB As Integer)
            miCDB = CDB
        End Sub

        Public Sub New(ByVal CDB As Integer, ByVal DDB As Integer)
            miCDB = CDB
            miDDB = DDB
        End Sub

        Public Sub New(ByVal CDB As Integer, ByVal DDB As Integer, ByVal SDB As Integer)
            miCDB = CDB
            miDDB = DDB
            miSDB = SDB
        End Sub

        Public Sub New(ByVal CDB As Integer, ByVal DDB As Integer, ByVal SDB As Integer, ByVal shDB As Integer)
            miCDB = CDB
            miDDB = DDB
            miSDB = SDB
            miShDB = shDB
        End Sub


        ''' <summary>
        ''' The CDB and DDB setters store any Integer, including negative numbers and zero, without
        ''' any check.
        ''' </summary>
        Public Property CDB() As Integer
            Get
                Return miCDB
            End Get
            Set(ByVal value As Integer)
                miCDB = value
            End Set
        End Property

        Public Property DDB() As Integer
            Get
                Return miDDB
            End Get
            Set(ByVal value As Integer)
                miDDB = value
            End Set
        End Property

        ''' <summary>
        ''' SDB and ShDB have no setter, so only a constructor can give them a value.
        ''' </summary>
        Public ReadOnly Property SDB() As Integer
            Get
                Return miSDB
            End Get
        End Property

        Public ReadOnly Property ShDB() As Integer
            Get
                Return miShDB
            End Get
        End Property

    End Class

End Namespace
