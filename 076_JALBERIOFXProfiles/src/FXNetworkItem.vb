' Base for network-profile items, adding visible, mandatory and self-doc settings fixed at
' construction, an export index and a position index. Only code in the same assembly can set the
' position, through SetLonIndex. The NV and CP collections call it with their current count on
' each add, so the index equals the order in which items were added.
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Types

Namespace JALBERIO.FX.Profiles

    Public Class FXNetworkItem
        Inherits FXBaseItem

        Private mbVisible As Boolean
        Private mbMandatory As Boolean
        Private msSelfDoc As String
        Private mshLonIndex As Int16
        Private mshExportIndex As Int16

#Region " Construction / Destruction "

        Public Sub New()
            MyBase.New()
        End Sub

        Public Sub New(ByVal name As String)
            MyBase.New(name)
        End Sub

        ''' <summary>
        ''' Without flags, an item is visible and not mandatory; the self-doc stays Nothing unless
        ''' the full constructor is given one.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal type As Type)
            Me.New(name, type, True, False)
        End Sub

        Public Sub New(ByVal name As String, ByVal type As Type, ByVal visible As Boolean, ByVal mandatory As Boolean)
            Me.New(name, type, visible, mandatory, Nothing)
        End Sub

          Public Sub New(ByVal name As String, ByVal type As Type, ByVal visible As Boolean, ByVal mandatory As Boolean, ByVal selfDoc As String)
            MyBase.New(name, type)
            mbMandatory = mandatory
            mbVisible = visible
            msSelfDoc = selfDoc
        End Sub


#End Region

#Region " Properties "

        Public ReadOnly Property IsVisible() As Boolean
            Get
                Return mbVisible
            End Get
        End Property

        Public ReadOnly Property IsMandatory() As Boolean
            Get
                Return mbMandatory
            End Get
        End Property

        ''' <summary>
        ''' Get/Set SelfDoc property. 
        ''' </summary>
        ''' <remarks>SNVT Index if string in case of user defined parameter</remarks>
        Public Property SelfDoc() As String
            Get
                Return msSelfDoc
            End Get
            Set(ByVal value As String)
                msSelfDoc = value
            End Set
        End Property


        ''' <summary>
        ''' Index of the Export element.
        ''' If parameter marked as Not Exported property contains -1.
        ''' </summary>
        Public Property ExportIndex() As Int16
            Get
                ' Stored as given with no range check; it holds 0 until a caller assigns it.
                Return mshExportIndex
            End Get
            Set(ByVal value As Int16)
                mshExportIndex = value
            End Set
        End Property

        Public ReadOnly Property LonIndex() As Int16
            Get
                Return mshLonIndex
            End Get
        End Property

#End Region

#Region " Methods "

        ''' <summary>
        ''' Friend, so only this assembly assigns the position; the collections pass their count
        ''' before adding, which gives 0, 1 and 2 for the first three items.
        ''' </summary>
        Friend Sub SetLonIndex(ByVal index As Int16)
            mshLonIndex = index
        End Sub

#End Region

#Region " Helper Functions "
#End Region

    End Class

End Namespace
