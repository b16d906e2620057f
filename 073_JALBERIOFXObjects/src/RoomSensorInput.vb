' Extends Input with an object number, an attribute number, a protocol command and a poll mode
' taken from the constructor, plus a region number and a connection flag set afterwards. The
' values required by IN2ObjectItem are exposed read-only.
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Types

Namespace JALBERIO.FX.Objects
    <Serializable()> Public Class RoomSensorInput
        Inherits Input
        Implements IN2ObjectItem

        Private _n2ObjNumber As String
        Private _writingMode As eN2ProtocolCommand
        Private _pollingMode As eN2PollMode
        ''' <summary>
        ''' This field is not set by the constructor. It is Nothing until assigned through the
        ''' Friend Region property, so only code in the same assembly can set it.
        ''' </summary>
        Private _regionNumber As String
        Private _attributeNumber As String

        Public Sub New(ByVal name As String, _
                       ByVal visible As Boolean, _
                       ByVal compList As String, _
                       ByVal mandatory As Boolean, _
                       ByVal fwInfo As FWInfo, _
                       ByVal typeDep As Boolean, _
                       ByVal n2ObjNum As String, _
                       ByVal attributeNum As String, _
                       ByVal writingMode As eN2ProtocolCommand, _
                       ByVal pollingMode As eN2PollMode)
            ' The base receives name, visibility, compatibility list, mandatory flag, FWInfo and
            ' typeDep. The remaining four values are stored only in this class.
            MyBase.New(name, visible, compList, mandatory, fwInfo, typeDep)
            Me._n2ObjNumber = n2ObjNum
            Me._attributeNumber = attributeNum
            Me._writingMode = writingMode
            Me._pollingMode = pollingMode
        End Sub

        Friend Property Region() As String
            Get
                Return Me._regionNumber
            End Get
            Set(ByVal value As String)
                Me._regionNumber = value
            End Set
        End Property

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
                ' Unlike RoomSensorAttribute, which derives its region from its Type, this returns
                ' the stored region, so it stays Nothing until Region is assigned.
                Return Me._regionNumber
            End Get
        End Property

        ''' <summary>
        ''' IsConnected is a plain flag with no logic in this class. It starts False and changes
        ''' only when set from outside.
        ''' </summary>
        Private _IsConnected As Boolean
        Public Property IsConnected() As Boolean
            Get
                Return Me._IsConnected
            End Get
            Set(ByVal value As Boolean)
                Me._IsConnected = value
            End Set
        End Property

    End Class
End Namespace
