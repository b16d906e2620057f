' Represents a device-side network variable whose direction is fixed when it is built. When its
' type is a struct, the constructor builds one child FXDeviceNV per struct field, recursing into
' nested structs, and every child shares the parent's direction. SetNvoCompList assigns the
' compatible-type list directly instead of deriving it from targets.
Imports JALBERIO.FX.Types
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Types

Namespace JALBERIO.FX.Profiles

    ''' <summary>
    ''' Device application network variable class.
    ''' </summary>
    Public Class FXDeviceNV
        Inherits FXDeviceItem

#Region " Construction / Destruction "

        Private meDirection As eDirection
        Private msCompLst As String

        Public Sub New(ByVal name As String, ByVal direction As eDirection)
            Me.New(name, Nothing, False, direction)
        End Sub

        Public Sub New(ByVal name As String, ByVal type As Type, ByVal mandatory As Boolean, ByVal direction As eDirection)
            MyBase.New(name, type, mandatory)
            ' A struct type expands into one child per field; nested struct fields recurse through
            ' this same constructor, so the whole tree is built at once.
            If TypeOf type Is StructType Then
                Dim s As StructType = CType(type, StructType)
                ' The existing child list is cleared before the loop, so children are not appended
                ' after earlier entries.
                If Not (Me.Fields Is Nothing) Then
                    Me.Fields.Clear()
                End If
                ' i starts at 0, so fields A, B and C get indices 0, 1 and 2 in struct field
                ' order.
                Dim i As Integer
                For Each t As Type In s.Fields
                    Dim f As New FXDeviceNV(t.Name, t, False, direction)
                    f.setParent(Me)
                    f.setIndex(i)
                    i += 1
                    Me.Fields.Add(f)
                Next
            End If
            meDirection = direction
        End Sub

#End Region

#Region " Properties "

        ''' <summary>
        ''' This parameter has direction in relation to the application.
        ''' </summary>
        Public Overrides ReadOnly Property Direction() As eDirection
            Get
                Return meDirection
            End Get
        End Property


#End Region

#Region " Methods "

        ''' <summary>
        ''' Stores the list as CompatibleList directly; a later CalculateCompList call overwrites it
        ''' with the list derived from the targets.
        ''' </summary>
        Public Sub SetNvoCompList(ByVal compList As VariableTypeIDs)
            MyBase.moVarTypeIDs = compList
        End Sub

#End Region

#Region " Helper Functions "
#End Region

    End Class

End Namespace
