' An input item that takes its type and value from whatever root source it is connected to, and
' keeps a list of variable type IDs it accepts. That list comes from a comma-separated string,
' from a ready-made list, or from the intersection of its targets' compatible lists via
' CalculateCompList. Mandatory and type-dependent flags are fixed by the constructors, though the
' mandatory flag can also be set through ObjectItemMandatory. Extended status is not stored but
' read from the size in FWInfo.
Option Strict On
Option Explicit On 

Imports JALBERIO.Common.Types
Imports JALBERIO.Common.Items
Imports JALBERIO.FX.Types


Namespace JALBERIO.FX.Objects


    <Serializable()> _
    Public Class Input
        Inherits ObjectItem
        Implements ISimulableOutput, IInput

        ''' <summary>
        ''' Read through Mandatory and read or written through the ObjectItemMandatory override, so
        ''' both see the same value.
        ''' </summary>
        Private mbMandatory As Boolean
        Private mbIsExtended As Boolean
        ''' <summary>
        ''' Exposed as TypeChangeable for IInput.IsTypeDependent; only the constructor taking a
        ''' typeDependent argument can set it to True.
        ''' </summary>
        Private mbTypeDependent As Boolean

        ''' <summary>
        ''' Constructor
        ''' </summary>
        Sub New(ByVal name As String, ByVal visible As Boolean, ByVal compLst As String, ByVal mandatory As Boolean)

            MyBase.New(name, visible)
            ' Each comma-separated entry becomes one type ID, so "A,B" yields two IDs.
            moVarTypeIDs = pBuildCompList(compLst)
            mbMandatory = mandatory
            mbTypeDependent = False
        End Sub

        ''' <summary>
        ''' Constructor
        ''' </summary>
        Sub New(ByVal name As String, ByVal visible As Boolean, ByVal compLst As String, ByVal mandatory As Boolean, ByVal fwInfo As FWInfo, ByVal typeDependent As Boolean)

            MyBase.New(name, visible, fwInfo)
            mbMandatory = mandatory
            moVarTypeIDs = pBuildCompList(compLst)
            mbTypeDependent = typeDependent

        End Sub

        ''' <summary>
        ''' Constructor
        ''' </summary>
        Sub New(ByVal name As String, ByVal visible As Boolean, ByVal compLst As VariableTypeIDs, ByVal mandatory As Boolean, ByVal fwInfo As FWInfo)

            MyBase.New(name, visible, fwInfo)
            mbMandatory = mandatory
            moVarTypeIDs = compLst
            mbTypeDependent = False

        End Sub

        ''' <summary>
        ''' Replaces the current list with the types accepted by every target; with no targets the
        ''' list becomes Nothing.
        ''' </summary>
        Public Sub CalculateCompList()

            moVarTypeIDs = pCalculateCompList()

        End Sub

        Public Sub UpdateCompatibilityList(ByVal compList As String)

            moVarTypeIDs = pBuildCompList(compList)
        End Sub

#Region "Properties"


        Public ReadOnly Property Mandatory() As Boolean
            Get
                Return mbMandatory
            End Get
        End Property

        Public ReadOnly Property IsExtended() As Boolean Implements IInput.IsExtended
            Get
                ' A size of 2 means a plain input and 3 an extended one; any other size shows a
                ' message box and the getter then yields False, the Boolean default.
                Select Case FWInfo.Size
                    Case 2
                        Return False
                    Case 3
                        Return True
                    Case Else
                        MsgBox("Class Input, IsExtended Property: Size illegal")
                End Select
            End Get
        End Property

        Public ReadOnly Property TypeChangeable() As Boolean Implements IInput.IsTypeDependent
            Get
                Return mbTypeDependent
            End Get
        End Property

        Protected Overrides Property ObjectItemMandatory() As Boolean
            Get
                Return mbMandatory
            End Get
            Set(ByVal value As Boolean)
                mbMandatory = value
            End Set
        End Property

#End Region

        ''' <summary>
        ''' Get FW context of this object (an input has none, so always null)
        ''' </summary>
        ''' 
        Public Function GetFWContext() As FWContext Implements ISimulableOutput.GetFWContext

            Return Nothing

        End Function

        ''' <summary>
        ''' Get the type info of this input
        ''' </summary>
        ''' 
        Public Function GetTypeInfo() As AbstractType Implements ISimulableOutput.GetTypeInfo

            ' The type is taken from the root of the connector chain rather than the immediate
            ' source, so chained connections report the original item's type.
            If Connected Then
                Dim root As BaseItem = Connector.GetRootSource(Me)
                Return root.Type
            Else
                Return Nothing
            End If

        End Function


        ''' <summary>
        ''' gets value of the correspondent input 
        ''' </summary>
        ''' 
        Public Function GetValue() As Value Implements ISimulableOutput.GetValue
            ' Like GetTypeInfo, the value is read from the root source each time; an unconnected
            ' input returns Nothing.
            If Connected Then
                Dim root As BaseItem = Connector.GetRootSource(Me)
                Return root.Value
            Else
                Return Nothing
            End If
        End Function

        ''' <summary>
        ''' Does nothing, since an input holds no value of its own and GetValue always reads it from
        ''' the source.
        ''' </summary>
        Public Sub UpdateValue(ByVal oVal As Value) Implements ISimulableOutput.UpdateValue

        End Sub

        Public Overrides ReadOnly Property Direction() As eDirection
            Get
                Return eDirection.Input
            End Get
        End Property

        Public Overrides ReadOnly Property ItemCategory() As eItemCategory
            Get
                Return eItemCategory.IC_INPUT_IO
            End Get
        End Property

#Region "Private Methods"

        Private Function pBuildCompList(ByVal list As String) As VariableTypeIDs

            Dim rList As New VariableTypeIDs
            Dim sArray() As String
            Dim i As Integer

            ' Entries are not trimmed, so "A, B" gives "A" and " B" as distinct IDs.
            sArray = Split(list, ",")

            For i = 0 To sArray.GetUpperBound(0)

                rList.Add(sArray(i))

            Next

            Return rList

        End Function

        Private Function pCalculateCompList() As VariableTypeIDs

            Dim sName As String
            Dim bAdd As Boolean
            Dim oList As VariableTypeIDs
            Dim rList As New VariableTypeIDs
            Dim target As ITarget
            Dim typeList As VariableTypeIDs

            If Targets.Count > 0 Then

                If Targets.Count > 1 Then

                    ' Starts from the first target and keeps the smallest list, using strict
                    ' less-than so the earliest target wins ties; scanning the smallest list
                    ' checks the fewest candidates.
                    oList = Targets.Item(0).CompatibleList

                    'find the target with minimum compatible types
                    For Each target In Targets

                        If target.CompatibleList.Count < oList.Count Then

                            oList = target.CompatibleList

                        End If
                    Next

                    ' A type is kept only if every target lists it. For targets {A,B,C} and {B,C},
                    ' the smallest is {B,C}, and both appear in the first target, so the result is
                    ' {B,C}.
                    For Each sName In oList

                        bAdd = True

                        'for any compatible type of the target with less compatible types
                        For Each target In Targets

                            'check if the type is compatible with all the other targets
                            If Not target.CompatibleList.Exist(sName) Then

                                bAdd = False
                                Exit For

                            End If

                        Next

                        If bAdd Then

                            rList.Add(sName)

                        End If
                    Next

                Else

                    ' With a single target, its compatible list is returned as is, with no
                    ' intersection.
                    rList = Targets.Item(0).CompatibleList

                End If

                Return rList
            Else
                ' No targets means there is nothing to intersect, so Nothing is returned instead
                ' of an empty list.
                Return Nothing
            End If

        End Function

#End Region

    End Class

End Namespace
