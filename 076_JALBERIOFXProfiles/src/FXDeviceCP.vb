Imports JALBERIO.Common.Interfaces
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Types

Namespace JALBERIO.FX.Profiles

    ''' <summary>
    ''' Device CP class.
    ''' The Set of objects represents device communication parameters (other words - device profile CPs).
    ''' </summary>
    Public Class FXDeviceCP
        Inherits FXDeviceItem
        ''' <summary>
        ''' Default kept apart from Value so ResetToDefault can restore it; Nothing when no default
        ''' was given.
        ''' </summary>
        Private moDefVal As IValue
        Private mbIsExplicit As Boolean

#Region " Construction / Destruction "

        ''' <summary>
        ''' Constructor.
        ''' </summary>
        Public Sub New(ByVal name As String)
            Me.New(name, Nothing, False, Nothing)
        End Sub

        ''' <summary>
        ''' Constructor.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal type As Type, ByVal mandatory As Boolean)
            Me.New(name, type, mandatory, Nothing)
        End Sub

        ''' <summary>
        ''' Constructor.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal type As Type, ByVal mandatory As Boolean, ByVal defaultVal As IValue)
            ' The base constructor runs first so that Fields exists before a struct type rebuilds
            ' it.
            MyBase.New(name, type, mandatory)
            If TypeOf type Is StructType Then
                Dim s As StructType = CType(type, StructType)
                ' Cleared before filling so each struct field is added exactly once, wrapped as an
                ' FXDeviceCP.
                Me.Fields.Clear()
                Dim i As Integer
                For Each t As Type In s.Fields
                    Dim dv As IValue = Nothing
                    ' A field type without a default gets Nothing, so that child's ResetToDefault
                    ' sets its Value to Nothing.
                    If t.HasDefault Then
                        dv = t.Default
                    End If
                    ' Children are never mandatory, whatever the parent's flag; a nested struct
                    ' recurses through this constructor.
                    Dim f As New FXDeviceCP(t.Name, t, False, dv)
                    f.setParent(Me)
                    ' Child index is its 0-based position in the struct, so the third field gets
                    ' 2.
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
                ' Communication parameters are always inputs to the application.
                Return eDirection.In
            End Get
        End Property

        ''' <summary>
        ''' Default Value of CP. 
        ''' </summary>
        Public ReadOnly Property DefaultValue() As IValue
            Get
                Return moDefVal
            End Get
        End Property

        ''' <summary>
        ''' Flag of loading of Explicit Application Parameter.
        ''' </summary>
        Public Property IsExplicit() As Boolean
            Get
                Return mbIsExplicit
            End Get
            Set(ByVal value As Boolean)
                mbIsExplicit = value
            End Set
        End Property

#End Region

#Region "IFXSource/IFXTarget implementation"
#End Region

#Region " Methods "


        ''' <summary>
        ''' Set the Value property to its default value.
        ''' </summary>
        Public Overrides Sub ResetToDefault()
            MyBase.Value = Me.moDefVal
        End Sub

#End Region

#Region " Helper Functions "
#End Region

    End Class

End Namespace
