' Network configuration parameter of input direction that keeps a default value; ResetToDefault
' copies it into Value, and RawDefaultValue serializes it to a hex string. A struct-typed CP
' builds one child CP per struct field. For such a CP, the raw default is the concatenation of
' each leaf field's hex, built recursively from each leaf type's own default rather than from the
' stored default. As a source, it creates its targets collection lazily on first access.
Imports JALBERIO.Common.Interfaces
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Types

Namespace JALBERIO.FX.Profiles

    Public Class FXNetworkCP
        Inherits FXNetworkItem
        Implements IFXSource

        Private moDefVal As IValue


#Region " Construction / Destruction "

        ''' <summary>
        ''' The shorter constructors default to visible, not mandatory, an empty self-doc and,
        ''' unless one is given, no default value.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal type As Type)
            Me.New(name, type, Nothing, True, False, "")
        End Sub

        Public Sub New(ByVal name As String, ByVal type As Type, ByVal defaultVal As IValue)
            Me.New(name, type, defaultVal, True, False, "")
        End Sub

        Public Sub New(ByVal name As String, ByVal type As Type, ByVal visible As Boolean, ByVal mandatory As Boolean)
            Me.New(name, type, Nothing, visible, mandatory, "")
        End Sub

        Public Sub New(ByVal name As String, ByVal type As Type, ByVal defaultVal As IValue, ByVal visible As Boolean, ByVal mandatory As Boolean, ByVal sSelfDoc As String)
            MyBase.New(name, type, visible, mandatory, sSelfDoc)
            ' Child CPs are built visible and not mandatory, with no default; each child's index
            ' is its 0-based position in the struct's field list.
            If TypeOf type Is StructType Then
                Dim s As StructType = CType(type, StructType)
                If Not (Me.Fields Is Nothing) Then
                    Me.Fields.Clear()
                End If
                Dim i As Integer
                For Each t As Type In s.Fields
                    Dim f As New FXNetworkCP(t.Name, t, True, False)
                    f.setParent(Me)
                    f.setIndex(i)
                    i += 1
                    Me.Fields.Add(f)
                Next
            End If
            moDefVal = defaultVal
        End Sub

#End Region

#Region " Properties "


        ''' <summary>
        ''' This parameter has direction in relation to the application.
        ''' </summary>
        Public Overrides ReadOnly Property Direction() As eDirection
            Get
                Return eDirection.In
            End Get
        End Property

        ''' <summary>
        ''' Get Raw NV default value.
        ''' </summary>
        Public ReadOnly Property RawDefaultValue() As String
            Get
                Dim sRes As String
                Dim ms As New System.IO.MemoryStream
                ' A non-struct CP serializes its stored default as binary and hex-encodes it; a
                ' struct CP instead walks its Fields.
                If TypeOf Me.Type Is StructType = False Then
                    'simply defined parameter
                    DirectCast(Me.Type, ITypeEx).Serialize(ms, moDefVal, SerializedFormat.Binary)
                    Return ExportManager.ByteToHex(ms.ToArray)
                Else
                    ' sRes starts as Nothing, which String.Format renders as empty, so field hex
                    ' strings "01" and "0A00" join to "010A00"; with no fields, Nothing is
                    ' returned.
                    For Each oField As IFieldItem In Me.Fields
                        sRes = String.Format("{0}{1}", sRes, pFieldRawDefValue(oField))
                    Next
                    Return sRes
                End If
            End Get
        End Property

#End Region

#Region "IFXSource implementation"

        ''' <summary>
        ''' Targets
        ''' </summary>
        Public ReadOnly Property Targets() As FXTargets Implements IFXSource.Targets
            Get
                If moTargets Is Nothing Then
                    moTargets = New FXTargets
                End If
                Return moTargets
            End Get
        End Property

#End Region

#Region " Methods "

        ''' <summary>
        ''' Set the Value property to its default value.
        ''' </summary>
        Public Overrides Sub ResetToDefault()
            ' Value receives the default passed at construction, which is Nothing for the two
            ' constructors that take none.
            MyBase.Value = Me.moDefVal
        End Sub

#End Region

#Region " Helper Functions "

        ''' <summary>
        ''' Recurses through nested struct fields by casting each one to StructItem to reach its
        ''' children; a leaf contributes its own type's default, serialized as binary hex.
        ''' </summary>
        Private Function pFieldRawDefValue(ByVal oField As IFieldItem) As String
            Dim sRes As String
            If TypeOf oField.Type Is StructType Then
                'there are children - iterate
                Dim so As StructItem = CType(oField, StructItem)
                For Each oSubField As IFieldItem In so.Fields
                    sRes = String.Format("{0}{1}", sRes, pFieldRawDefValue(oSubField))
                Next
            Else
                'simple field
                Dim ms As New System.IO.MemoryStream
                Dim v As IValue = DirectCast(oField.Type, Type).GetDefault
                DirectCast(oField.Type, ITypeEx).Serialize(ms, v, SerializedFormat.Binary)
                sRes = ExportManager.ByteToHex(ms.ToArray)
            End If
            Return sRes
        End Function

#End Region

    End Class

End Namespace
