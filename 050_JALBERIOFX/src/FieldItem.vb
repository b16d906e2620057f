' Represents one field of a structured value: either a leaf that holds a value or a struct whose
' nested fields are held in Fields. Each field keeps its position in its parent, an optional
' range, default and invalid values, a back-link to the parent item and a byte offset. SetOffset
' walks the nested fields to lay them out contiguously. ResetToDefault rebuilds the value from the
' stored default when one exists. FieldItems collects fields and lets callers look them up by
' position or by name.
Imports JALBERIO.FX.Misc
Imports JALBERIO.FX.Types
Imports JALBERIO.Common.Misc
Imports JALBERIO.Common.Exceptions

Namespace JALBERIO.FX

#Region " Class Field item "

    Public Class FieldItem : Inherits BaseItem : Implements ISource, ISimulableItem, ISimulableOutput, ISimulableInput

#Region " Private Members "

        ''' <summary>
        ''' The position within the parent as assigned by the builder. StructManager.SetValues uses
        ''' it to pick this leaf's number out of a value array.
        ''' </summary>
        Private miIndex As Integer
        Private mfMin As Single
        Private mfMax As Single
        Private moParent As BaseItem
        ''' <summary>
        ''' Set only by the name-and-type constructor. The other constructors leave it Nothing.
        ''' </summary>
        Private moInvValue As JALBERIO.FX.Values.ItemValue
        ''' <summary>
        ''' Set only by the constructors that take a value. It is Nothing otherwise, which makes
        ''' ResetToDefault fall back to the base reset.
        ''' </summary>
        Private moDefValue As JALBERIO.FX.Values.ItemValue
        ''' <summary>
        ''' Stays 0 until SetOffset is called, normally through StructManager.SetFieldItemsOffset.
        ''' </summary>
        Private mshOffset As Int16

#End Region

#Region " Public Methods "

        Sub New(ByVal name As String, ByVal index As Integer)
            MyBase.New(name)
            miIndex = index
        End Sub

        Sub New(ByVal name As String, ByVal type As JALBERIO.FX.Types.VariableType, ByVal index As Integer)
            MyBase.New(name, type)
            miIndex = index
            ' The invalid value is derived from the type here only. Fields built with a default
            ' value get no InvalidValue.
            moInvValue = JALBERIO.FX.Values.Converter.GetInvalid(type)
        End Sub

        Sub New(ByVal Name As String, ByVal Type As JALBERIO.FX.Types.VariableType, ByVal Index As Integer, ByVal JALBERIOVal As JALBERIO.FX.Values.ItemValue)
            MyBase.New(Name, Type)
            miIndex = Index
            moDefValue = JALBERIOVal
        End Sub

        ''' <summary>
        ''' Only this constructor sets a range. With any other constructor, Min and Max stay 0.
        ''' </summary>
        Sub New(ByVal Name As String, ByVal Type As JALBERIO.FX.Types.VariableType, ByVal Index As Integer, ByVal Min As Single, ByVal Max As Single, ByVal JALBERIOVal As JALBERIO.FX.Values.ItemValue)
            MyBase.New(Name, Type)
            miIndex = Index
            moDefValue = JALBERIOVal
            mfMin = Min
            mfMax = Max
        End Sub

        Public ReadOnly Property InvalidValue() As JALBERIO.FX.Values.ItemValue
            Get
                Return moInvValue
            End Get
        End Property

        Public ReadOnly Property DefaultValue() As JALBERIO.FX.Values.ItemValue
            Get
                Return moDefValue
            End Get
        End Property

        Public ReadOnly Property Min() As Single
            Get
                Return mfMin
            End Get
        End Property

        Public ReadOnly Property Max() As Single
            Get
                Return mfMax
            End Get
        End Property

        Public Sub SetParent(ByVal oBaseItm As BaseItem)
            moParent = oBaseItm
        End Sub

        Public ReadOnly Property Index() As Integer
            Get
                Return miIndex
            End Get
        End Property

        Public ReadOnly Property Parent() As BaseItem
            Get
                Return moParent
            End Get
        End Property

        Public ReadOnly Property Offset() As Int16
            Get
                Return mshOffset
            End Get
        End Property

        ''' <summary>
        ''' Nested fields start at this field's own offset, not at zero. For example, a struct
        ''' placed at offset 4 whose fields have sizes 2 and 4 gives those fields offsets 4 and 6.
        ''' </summary>
        Friend Sub SetOffset(ByVal offset As Int16)
            mshOffset = offset
            Dim nextOffset As Int16 = offset
            If TypeOf VarType Is StructType Then
                For Each field As FieldItem In Fields
                    field.SetOffset(nextOffset)
                    nextOffset += field.VarType.Size
                Next
            End If
        End Sub

#End Region

#Region " ISource interface "

        Public ReadOnly Property Targets() As Targets Implements ISource.Targets
            Get
                ' The collection is created on first access, so callers never receive Nothing.
                If moTargets Is Nothing Then moTargets = New Targets
                Return moTargets
            End Get
        End Property

#End Region

#Region "IBaseItem Interface"

        Public Function GetFWContext() As FWContext Implements IBaseItem.GetFWContext
        End Function

#End Region

#Region " ISimulable methods "


        ''' <summary>
        ''' The same VarType serves as the type information for both the input and the output
        ''' interface.
        ''' </summary>
        Public Function GetTypeInfo() As JALBERIO.FX.Types.ItemType Implements ISimulableInput.GetTypeInfo, ISimulableOutput.GetTypeInfo
            Return VarType
        End Function

        Public Function GetValue() As JALBERIO.FX.Values.ItemValue Implements ISimulableInput.GetValue, ISimulableOutput.GetValue
            Return Value
        End Function

        Public Sub UpdateValue(ByVal oVal As JALBERIO.FX.Values.ItemValue) Implements ISimulableOutput.UpdateValue
        End Sub

        Public Sub SetValue(ByVal val As JALBERIO.FX.Values.ItemValue) Implements ISimulableInput.SetValue
        End Sub


        Public Overrides Sub ResetToDefault()
            If moDefValue IsNot Nothing Then
                ' A default marked invalid maps to the type's invalid value rather than to a
                ' number.
                If moDefValue.IsInvalid Then
                    Value = JALBERIO.FX.Values.Converter.GetInvalid(VarType)
                Else
                    ' The default is rebuilt by formatting its Single with CStr and parsing it
                    ' through Converter, so the value passes through Single precision and the
                    ' current culture's number format.
                    Value = JALBERIO.FX.Values.Converter.GetDefault(VarType, CStr(moDefValue.ToSingle))
                End If
            Else
                'chech at end of alignament , I must disable because in old version can't find deafault value
                'to check if all work well.
                MyBase.ResetToDefault()

            End If

        End Sub

#End Region


    End Class

#End Region

#Region " Collection of Fields "

    ''' <summary>
    ''' Keeps fields in the order they were added. Positions in this list match the indexes that the
    ''' builder assigns.
    ''' </summary>
    Public Class FieldItems : Inherits CollectionBase

        Public Sub Add(ByVal field As FieldItem)
            Me.InnerList.Add(field)
        End Sub

        Default Public ReadOnly Property Item(ByVal iIndex As Integer) As FieldItem
            Get
                Return CType(Me.InnerList(iIndex), FieldItem)
            End Get
        End Property

        ''' <summary>
        ''' A linear search that returns the first field whose Name matches, or Nothing when none
        ''' does.
        ''' </summary>
        Default Public ReadOnly Property Item(ByVal fieldName As String) As FieldItem
            Get
                Dim oField As FieldItem = Nothing
                For iIndex As Integer = 0 To InnerList.Count - 1
                    If DirectCast(InnerList(iIndex), FieldItem).Name = fieldName Then
                        oField = DirectCast(InnerList(iIndex), FieldItem)
                        Exit For
                    End If
                Next
                Return oField
            End Get
        End Property

    End Class

#End Region

End Namespace
