Imports JALBERIO.Common.Items
Imports JALBERIO.FX.Compilers.Objects.Interfaces

Namespace JALBERIO.FX.Compilers.Objects

    ''' <summary>
    ''' One VAV box flow test object of the testing table: its firmware ID, its test mode and the
    ''' points wired to its inputs and outputs, in table order.
    ''' </summary>
    Public Class ObjectCompilingInfo
        Implements IObjectCompilingInfo

        Private mshFwID As Short
        Private mshTestMode As Short
        Private moItems As List(Of ItemCompilingInfo)

        Public Sub New(ByVal fwID As Short, ByVal testMode As Short)
            mshFwID = fwID
            mshTestMode = testMode
            moItems = New List(Of ItemCompilingInfo)
        End Sub

        Public ReadOnly Property FwID() As Short Implements IObjectCompilingInfo.FwID
            Get
                Return mshFwID
            End Get
        End Property

        Public ReadOnly Property TestMode() As Short Implements IObjectCompilingInfo.TestMode
            Get
                Return mshTestMode
            End Get
        End Property

        Public ReadOnly Property Items() As List(Of ItemCompilingInfo) Implements IObjectCompilingInfo.Items
            Get
                Return moItems
            End Get
        End Property

    End Class

    ''' <summary>
    ''' A point of a box flow test object: its hex reference, name, type ID, direction and whether
    ''' it is permanent.
    ''' </summary>
    Public Class ItemCompilingInfo

        Private msReference As String
        Private msDescription As String
        Private msTypeID As String
        Private meDirection As eDirection
        Private mbIsPermanent As Boolean

        Public Sub New(ByVal reference As String, ByVal description As String, ByVal typeID As String, ByVal direction As eDirection, ByVal isPermanent As Boolean)
            msReference = reference
            msDescription = description
            msTypeID = typeID
            meDirection = direction
            mbIsPermanent = isPermanent
        End Sub

        Public ReadOnly Property Reference() As String
            Get
                Return msReference
            End Get
        End Property

        Public ReadOnly Property Description() As String
            Get
                Return msDescription
            End Get
        End Property

        Public ReadOnly Property TypeID() As String
            Get
                Return msTypeID
            End Get
        End Property

        Public ReadOnly Property Direction() As eDirection
            Get
                Return meDirection
            End Get
        End Property

        Public ReadOnly Property IsPermanent() As Boolean
            Get
                Return mbIsPermanent
            End Get
        End Property

    End Class

End Namespace
