' Extends ItemType with a direction and a byte FwID. Both constructors pass sID as the type name,
' leaving ItemType.ID as Nothing. The one-argument constructor leaves FwID at 0 and Direction at
' the enum's zero value.
Namespace JALBERIO.FX.Types
Public Class SignalType : Inherits ItemType

    Sub New(ByVal sID As String)
        MyBase.New(sID)
    End Sub

    Sub New(ByVal sID As String, ByVal fwID As Byte, ByVal dir As eDirection)
        MyBase.New(sID)
        mbtFwID = fwID
        meDirection = dir
    End Sub

    Private meDirection As eDirection
    Public ReadOnly Property Direction() As eDirection
        Get
            Return meDirection
        End Get
    End Property

    Private mbtFwID As Byte
    Public ReadOnly Property FwID() As Byte
        Get
            Return mbtFwID
        End Get
    End Property

End Class
End Namespace
