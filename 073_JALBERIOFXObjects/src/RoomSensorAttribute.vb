' Extends StandardAttribute with an object number, an attribute number, a protocol command and a
' poll mode, exposed read-only through IN2ObjectItem. All four are fixed at construction.
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Types

Namespace JALBERIO.FX.Objects
    <Serializable()> Public Class RoomSensorAttribute
        Inherits StandardAttribute
        Implements IN2ObjectItem

        Private _n2ObjNumber As String
        Private _attributeNumber As String
        ''' <summary>
        ''' _writingMode backs ProtocolCommand and _pollingMode backs Mode.
        ''' </summary>
        Private _writingMode As eN2ProtocolCommand
        Private _pollingMode As eN2PollMode

        Public Sub New(ByVal name As String, _
                    ByVal type As Type, _
                       ByVal visible As Boolean, _
                       ByVal fwInfo As FWInfo, _
                       ByVal min As Single, _
                       ByVal max As Single, _
                       ByVal n2ObjNum As String, _
                       ByVal attributeNum As String, _
                       ByVal writingMode As eN2ProtocolCommand, _
                       ByVal pollingMode As eN2PollMode)
            ' Name, type, visibility, FWInfo, min and max go to the base. The four values that
            ' follow are stored only here and are never changed afterwards.
            MyBase.New(name, type, visible, fwInfo, min, max)
            Me._n2ObjNumber = n2ObjNum
            Me._attributeNumber = attributeNum
            Me._writingMode = writingMode
            Me._pollingMode = pollingMode
        End Sub

        Public ReadOnly Property AttNumber() As String Implements IN2ObjectItem.AttNumber
            Get
                Return Me._attributeNumber
            End Get
        End Property

        Public ReadOnly Property Mode() As eN2PollMode Implements IN2ObjectItem.Mode
            Get
                Return Me._pollingMode
            End Get
        End Property

        Public ReadOnly Property ObjNumber() As String Implements IN2ObjectItem.ObjNumber
            Get
                Return Me._n2ObjNumber
            End Get
        End Property

        Public ReadOnly Property ProtocolCommand() As eN2ProtocolCommand Implements IN2ObjectItem.ProtocolCommand
            Get
                Return Me._writingMode
            End Get
        End Property

        Public ReadOnly Property RegNumber() As String Implements IN2ObjectItem.RegNumber
            Get
                ' RegNumber is not stored. It is read from the current Type's
                ' TypeInfo.N2NativeRegion on each call, so it follows whatever Type the attribute
                ' holds at that moment.
                Return Me.Type.TypeInfo.N2NativeRegion.ToString
            End Get
        End Property

    End Class
End Namespace
