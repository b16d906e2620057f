' Defines the items that belong to an application object: the abstract ObjectItem base, which
' records visibility, firmware info, index and the owning AppObject and serves as both link source
' and target; the typed Inputs, Outputs and Attributes lists; and Output, which expands struct
' types into nested field Outputs and reports its firmware location for simulation. Parent and
' index are set after construction through Friend setters, so until code in this assembly calls
' them ContainerObject is Nothing and Index is 0. Lookups by name or key scan the list and return
' the first match or Nothing.
#Region "Imports"
Imports JALBERIO.FX.Common
Imports JALBERIO.Common.Items
Imports System.Drawing
Imports JALBERIO.Common.Objects
Imports JALBERIO.FX.Types
#End Region

Namespace JALBERIO.FX.Objects


#Region " ObjectItem "

	''' <summary>
	''' 
	''' </summary>
	''' <remarks>
	''' </remarks>
    <Serializable()> _
    Public MustInherit Class ObjectItem
        Inherits BaseItem
        Implements ISource, ITarget, JALBERIO.Common.Items.IObjectItem 

#Region " Fields "

        ''' <summary>
        ''' Fixed at construction; no member changes it, and the IInternalItem.IsVisible setter
        ''' ignores its value.
        ''' </summary>
        Private mbVisible As Boolean
        ''' <summary>
        ''' Firmware placement of the item; stays Nothing when a constructor without an FWInfo
        ''' argument is used, which is why Output.GetFWContext checks it before use.
        ''' </summary>
        Private moFWInfo As FWInfo
        ''' <summary>
        ''' Position of the item in its container, written only through SetIndex; 0 until then.
        ''' </summary>
        Private mshIndex As Short
        ''' <summary>
        ''' Owning object, written only through SetObjectParent; ContainerObject and ObjectParent
        ''' both read this same field.
        ''' </summary>
        Private moParent As AppObject
        ''' <summary>
        ''' List of variable types compatible IDs
        ''' </summary>
        ''' <remarks></remarks>
        Protected moVarTypeIDs As VariableTypeIDs

#End Region

#Region " Constructors "

        ''' <summary>
        ''' The constructors differ only in which BaseItem constructor they call and whether they
        ''' keep an FWInfo; none of them sets the parent, index or compatible list.
        ''' </summary>
        Public Sub New(ByVal sName As String, ByVal bVisible As Boolean)
            MyBase.New(sName)
            mbVisible = bVisible
        End Sub

        Public Sub New(ByVal sName As String, ByVal bVisible As Boolean, ByVal FWInfo As FWInfo)
            MyBase.New(sName)
            mbVisible = bVisible
            moFWInfo = FWInfo
        End Sub

        Public Sub New(ByVal sName As String, ByVal oType As JALBERIO.Common.Types.Type, ByVal bVisible As Boolean)
            MyBase.New(sName, oType)
            mbVisible = bVisible
        End Sub

        Public Sub New(ByVal sName As String, ByVal oType As JALBERIO.Common.Types.Type, ByVal bVisible As Boolean, ByVal FWInfo As FWInfo)
            MyBase.New(sName, oType)
            mbVisible = bVisible
            moFWInfo = FWInfo
        End Sub

        Public Sub New(ByVal sName As String, ByVal sUserName As String, ByVal bVisible As Boolean)
            MyBase.New(sName, sUserName)
            mbVisible = bVisible
        End Sub

#End Region

#Region " Properties "

        ''' <summary>
        ''' Field items built by Output.pCreateFields get a Parent item but no SetObjectParent call,
        ''' so for them this stays Nothing.
        ''' </summary>
        Public ReadOnly Property ContainerObject As IAppObject Implements IObjectItem.ContainerObject
            Get
                Return moParent
            End Get
        End Property

		<Obsolete("The Propery should be replaced by ContainerObject implemented from IAppObject interface")> _
		Public ReadOnly Property ObjectParent() As AppObject
			Get
				Return moParent
			End Get
		End Property

		Public ReadOnly Property IsVisible() As Boolean
			Get
				Return mbVisible
			End Get
		End Property

        Public ReadOnly Property FWInfo() As FWInfo
            Get
                Return moFWInfo
            End Get
        End Property

        Public ReadOnly Property Index() As Short
            Get
                Return mshIndex
            End Get
		End Property

		''' <summary>
		''' Friend, so only code in this assembly can attach the item to an object.
		''' </summary>
		Friend Sub SetObjectParent(ByVal parent As AppObject)
			moParent = parent
		End Sub

		Friend Sub SetIndex(ByVal index As Short)
			mshIndex = index
		End Sub

#End Region

#Region " Methods "

        ''' <summary>
        ''' Add the source of the ITarget Object
        ''' </summary>
        ''' <param name="Src"></param>
        ''' <remarks>
        ''' No SourceChanging or SourceChanged event is raised.
        ''' </remarks>
        Public Function AddSource(ByVal Src As ISource) As BaseLink Implements ITarget.AddSource
            ' Only stores the source; no link object is built, so both this result and the Link
            ' property are Nothing.
            moSource = Src
            Return Nothing
        End Function

        ''' <summary>
        ''' Clear the target list
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        Public Sub Clear() Implements ITarget.Clear
        End Sub

#End Region

#Region " ISource Members "

        ''' <summary>
        ''' Nothing until SetCompatibleList or a derived class assigns moVarTypeIDs.
        ''' </summary>
        Public ReadOnly Property CompatibleList() As VariableTypeIDs Implements ITarget.CompatibleList
            Get
                Return moVarTypeIDs
            End Get
        End Property

        Public ReadOnly Property Link() As BaseLink Implements ITarget.Link
            Get
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property Source() As ISource Implements ITarget.Source
            Get
                Return moSource
            End Get
        End Property

        Public ReadOnly Property Targets() As Targets Implements ISource.Targets
            Get
                ' Created on first read, so an item without targets holds no list while callers
                ' still always get a non-null collection.
                If moTargets Is Nothing Then
                    moTargets = New Targets
                End If
                Return moTargets
            End Get
        End Property

#End Region

#Region " INamedItem Members "

		Public Overrides ReadOnly Property IsPermanent() As Boolean
			Get
				Return False
			End Get
		End Property

#End Region

#Region " IObjectItem Members "

        ''' <summary>
        ''' Exposes the same FWInfo object through the IFwInfo interface type.
        ''' </summary>
        Private ReadOnly Property ObjectItemFWInfo() As IFwInfo Implements IObjectItem.FWInfo
            Get
                Return moFWInfo
            End Get
        End Property

        ''' <summary>
        ''' Keeps the type IDs of the given list as this item's compatible list.
        ''' </summary>
        Private Sub SetCompatibleList(ByVal list As JALBERIO.Common.Types.ITypeInfoList) Implements IObjectItem.SetCompatibleList
            ' The IDs are built from the list's ToString text, so that string form decides which
            ' type IDs are kept.
            moVarTypeIDs = New VariableTypeIDs(list.ToString)
        End Sub

        ''' <summary>
        ''' The base item is never mandatory and ignores writes; derived classes may override both
        ''' accessors.
        ''' </summary>
        Protected Overridable Property ObjectItemMandatory() As Boolean Implements IInternalItem.IsMandatory
            Get
                Return False
            End Get
            Set(ByVal value As Boolean)
            End Set
        End Property

        ''' <summary>
        ''' Visibility is fixed when the item is built, so the setter changes nothing.
        ''' </summary>
        Private Property ObjectItemVisible() As Boolean Implements IInternalItem.IsVisible
            Get
                Return mbVisible
            End Get
            Set(ByVal value As Boolean)
            End Set
        End Property

        ''' <summary>
        ''' Base items report no UI visibility; Output overrides this and the writable flag to map
        ''' them onto Displayable and DisplayWritable.
        ''' </summary>
        Protected Overridable Property ObjectItemUIVisible() As Boolean Implements IInternalItem.IsUIVisible
            Get
                Return False
            End Get
            Set(ByVal value As Boolean)
            End Set
        End Property

        Protected Overridable Property ObjectItemUIWritable() As Boolean Implements IInternalItem.IsUIWritable
            Get
                Return False
            End Get
            Set(ByVal value As Boolean)
            End Set
        End Property

        ''' <summary>
        ''' Both CanChange flags are False, so interface clients are told neither visibility can be
        ''' changed.
        ''' </summary>
        Private ReadOnly Property ObjectItemCanChangeVisibility() As Boolean Implements IInternalItem.CanChangeVisibility
            Get
                Return False
            End Get
        End Property

        Private ReadOnly Property ObjectItemCanChangeUIVisibility() As Boolean Implements IInternalItem.CanChangeUIVisibility
            Get
                Return False
            End Get
        End Property

#End Region

	End Class

#End Region


#Region " BaseCollection Inherited Classes "

	''' <summary>
	''' Class to manage the object inputs
	''' </summary>
	''' <remarks>
	''' </remarks>
    <Serializable()> _
    Public Class Inputs : Inherits Items.ObjectItemList(Of IInput)

        ''' <summary>
        ''' Anything that is not an Input is dropped without error, so this call gives no sign of
        ''' whether the item was added.
        ''' </summary>
        Public Overloads Sub Add(ByVal item As BaseItem)
            If TypeOf item Is Input Then
                MyBase.Add(item)
            End If
        End Sub

        Public Overloads Sub Add(ByVal inp As Input)
            MyBase.Add(inp)
        End Sub

        ''' <summary>
        ''' DirectCast throws if the slot holds something other than an Input.
        ''' </summary>
        Public Default ReadOnly Property Item(ByVal iIndex As Integer) As Input
            Get
                Return DirectCast(m_innerList(iIndex), Input)
            End Get
        End Property

        ''' <summary>
        ''' Linear scan on Name; with duplicate names the first in list order wins, and no match
        ''' gives Nothing.
        ''' </summary>
        Public Default ReadOnly Property Item(ByVal sName As String) As Input
            Get
                For Each Inp As Input In m_innerList
                    If Inp.Name = sName Then
                        Return Inp
                    End If
                Next
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Keys are those written by ObjectFactory.SetObjectItemKeys, such as Obj1\RIN\Start; the
        ''' same first-match rule applies.
        ''' </summary>
        Public ReadOnly Property ItemByKey(ByVal sKey As String) As Input
            Get
                For Each Inp As Input In m_innerList
                    If Inp.Key = sKey Then
                        Return Inp
                    End If
                Next
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Finds the input whose firmware position is one less than the given item's: position 4
        ''' returns the input at position 3. A non-Input argument or no match gives Nothing, and
        ''' every listed input must have an FWInfo for the comparison.
        ''' </summary>
        Public Function DBPrevious(ByVal item As BaseItem) As BaseItem
            If TypeOf item Is Input Then
                Dim NewInp As Input = CType(item, Input)
                For Each Inp As Input In m_innerList
                    If Inp.FWInfo.Position = NewInp.FWInfo.Position - 1 Then Return Inp
                Next
            End If
            Return Nothing
        End Function


    End Class

	''' <summary>
	''' Class to manage the object ouputs
	''' </summary>
	''' <remarks>
	''' </remarks>
    <Serializable()> _
    Public Class Outputs : Inherits Items.ObjectItemList(Of IOutput)

        ''' <summary>
        ''' Same filtering as Inputs.Add: non-Output items are ignored without error.
        ''' </summary>
        Public Overloads Sub Add(ByVal item As BaseItem)
            If TypeOf item Is Output Then
                MyBase.Add(item)
            End If
        End Sub

        Public Overloads Sub Add(ByVal outp As Output)
            MyBase.Add(outp)
        End Sub

        Public Default ReadOnly Property Item(ByVal iIndex As Integer) As Output
            Get
                Return DirectCast(m_innerList(iIndex), Output)
            End Get
        End Property

        ''' <summary>
        ''' Same first-match linear lookup by Name as Inputs, returning Nothing when no output
        ''' matches.
        ''' </summary>
        Public Default ReadOnly Property Item(ByVal sName As String) As Output
            Get
                For Each Outp As Output In m_innerList
                    If Outp.Name = sName Then
                        Return Outp
                    End If
                Next
                Return Nothing
            End Get
        End Property

        Public ReadOnly Property ItemByKey(ByVal oKey As String) As Output
            Get
                For Each Oup As Output In m_innerList
                    If Oup.Key = oKey.ToString Then
                        Return Oup
                    End If
                Next
                Return Nothing
            End Get
        End Property

        ''' <summary>
        ''' Returns the output one firmware position before the given one, e.g. position 7 gives the
        ''' output at 6, or Nothing when there is none.
        ''' </summary>
        Public Function DBPrevious(ByVal item As BaseItem) As BaseItem
            If TypeOf item Is Output Then
                Dim NewOup As Output = CType(item, Output)
                For Each Inp As Output In m_innerList
                    If Inp.FWInfo.Position = NewOup.FWInfo.Position - 1 Then Return Inp
                Next
            End If
            Return Nothing
        End Function

    End Class

	''' <summary>
	''' Class to manage the object attributes
	''' </summary>
	''' <remarks>
	''' </remarks>
    <Serializable()> _
    Public Class Attributes : Inherits Items.Attributes

        Public Overloads Sub Add(ByVal item As BaseItem)
            If TypeOf item Is [Attribute] Then
                MyBase.Add(item)
            End If
        End Sub

        ''' <summary>
        ''' Inserts straight into the inner list at the given index instead of calling MyBase.Add,
        ''' to place the attribute at a chosen position; non-Attribute items are ignored.
        ''' </summary>
        Public Overloads Sub Add(ByVal item As BaseItem, ByVal index As Integer)
            If TypeOf item Is [Attribute] Then
                m_innerList.Insert(index, CType(item, [Attribute]))
            End If
        End Sub

        Public Overloads Sub Add(ByVal att As [Attribute])
            MyBase.Add(att)
        End Sub

        Public Default ReadOnly Property Item(ByVal iIndex As Integer) As [Attribute]
            Get
                Return DirectCast(m_innerList(iIndex), [Attribute])
            End Get
        End Property

        Public Default ReadOnly Property Item(ByVal sName As String) As [Attribute]
            Get
                For Each att As [Attribute] In m_innerList
                    If att.Name = sName Then
                        Return att
                    End If
                Next
                Return Nothing
            End Get
        End Property

        Public Function DBPrevious(ByVal item As BaseItem) As BaseItem
            If TypeOf item Is Input Then
                Dim NewAtt As Input = CType(item, Input)
                For Each Att As Input In m_innerList
                    If Att.FWInfo.Position = NewAtt.FWInfo.Position - 1 Then Return Att
                Next
            End If
            Return Nothing
        End Function

        ''' <summary>
        ''' Returns the first BehaviorAttribute in list order whose IsUnit is set, or Nothing when
        ''' none is.
        ''' </summary>
        Public Function RetrieveUnit() As BehaviorAttribute
            For Each att As [Attribute] In m_innerList
                If TypeOf att Is BehaviorAttribute Then
                    Dim ba As BehaviorAttribute = CType(att, BehaviorAttribute)
                    If ba.IsUnit Then
                        Return CType(att, BehaviorAttribute)
                    End If
                End If
            Next
            Return Nothing
        End Function
        ''' <summary>
        ''' Same search as RetrieveUnit, but for the attribute whose IsType is set.
        ''' </summary>
        Public Function RetrieveType() As BehaviorAttribute
            For Each att As [Attribute] In m_innerList
                If TypeOf att Is BehaviorAttribute Then
                    Dim ba As BehaviorAttribute = CType(att, BehaviorAttribute)
                    If ba.IsType Then
                        Return CType(att, BehaviorAttribute)
                    End If
                End If

            Next
            Return Nothing
        End Function

	End Class

#End Region

#Region " Object Inerited Classes "

    ''' <remarks>
    ''' </remarks>
    <Serializable()> _
    Public Class Output : Inherits ObjectItem
        Implements ISimulableInput, ISimulableOutput, IOutput

#Region " Fields "

        ''' <summary>
        ''' These three flags come from the constructor, and pCreateFields copies each of them to
        ''' every generated field Output.
        ''' </summary>
        Private mbInternal As Boolean
        Private mbDisplayOverridable As Boolean
        ''' <summary>
        ''' Decimal text of the type's NumericID, e.g. 12 becomes "12"; UpdateType refreshes it.
        ''' </summary>
        Private msTypeID As String
        Private mbTypeDependent As Boolean
        Private mbIsDisplayable As Boolean
        Private mbVisible As Boolean
        Private moFWInfo As FWInfo

#End Region

#Region " Constructors "

        ''' <summary>
        ''' Short form: no FWInfo, and the three flags are False because Nothing converts to False
        ''' for a Boolean.
        ''' </summary>
        Public Sub New(ByVal name As String, ByVal oType As JALBERIO.Common.Types.Type, ByVal visible As Boolean)
            Me.New(name, oType, visible, Nothing, Nothing, Nothing, Nothing)
        End Sub

        Public Sub New(ByVal name As String, ByVal varType As JALBERIO.Common.Types.Type, ByVal visible As Boolean, ByVal fwInfo As FWInfo, ByVal [internal] As Boolean, ByVal displayOverridable As Boolean, ByVal typeDependent As Boolean)
            MyBase.New(name, varType, visible, fwInfo)
            ' varType must be a non-null AbstractType, since DirectCast throws otherwise;
            ' concatenating with an empty string turns the number into text.
            msTypeID = "" & DirectCast(varType, JALBERIO.Common.Types.AbstractType).NumericID
            mbInternal = [internal]
            mbDisplayOverridable = displayOverridable
            mbTypeDependent = typeDependent

            'Creazione dei campi
            pCreateFields(varType, visible, fwInfo, [internal], displayOverridable, typeDependent)
        End Sub

#End Region

#Region " Properties "

        ''' <summary>
        ''' Field items join their parent's complete name and their own Name, e.g. Pump.Out1.Speed;
        ''' a top-level output prefixes its container's UserName, so UserName Pump and base name
        ''' Out1 give Pump.Out1, and with no container the result starts with the dot.
        ''' </summary>
        Public Overrides ReadOnly Property CompleteName() As String
            Get
                Dim sName As String = ""
                If Not Parent Is Nothing Then
                    sName = CType(Parent, BaseItem).CompleteName & "." & Name
                Else
                    If Not ContainerObject Is Nothing Then
                        sName &= CType(ContainerObject, IBaseObject).UserName
                    End If
                    sName &= "." & MyBase.CompleteName
                End If
                Return sName
            End Get
        End Property

        ''' <summary>
        ''' The same flag that IInternalItem.IsUIVisible reads and writes through
        ''' ObjectItemUIVisible.
        ''' </summary>
        Public Property Displayable() As Boolean
            Get
                Return mbIsDisplayable
            End Get
            Set(ByVal Value As Boolean)
                mbIsDisplayable = Value
            End Set
        End Property

        Public ReadOnly Property Internal() As Boolean Implements IOutput.IsInternal
            Get
                Return mbInternal
            End Get
        End Property

        ''' <summary>
        ''' Backed by the displayOverridable constructor flag and shared with
        ''' IInternalItem.IsUIWritable.
        ''' </summary>
        Public Property DisplayWritable() As Boolean
            Get
                Return mbDisplayOverridable
            End Get
            Set(ByVal Value As Boolean)
                mbDisplayOverridable = Value
            End Set
        End Property
        Public ReadOnly Property TypeID() As String
            Get
                Return msTypeID
            End Get
        End Property

        ''' <summary>
        ''' Set once by the constructor; UpdateType keeps it and passes it on to the regenerated
        ''' fields.
        ''' </summary>
        Public ReadOnly Property [TypeChangeable]() As Boolean Implements IOutput.IsTypeDependent
            Get
                Return mbTypeDependent
            End Get
        End Property
        Public Overrides ReadOnly Property Direction() As JALBERIO.Common.Items.eDirection
            Get
                Return JALBERIO.Common.Items.eDirection.Output
            End Get
        End Property

        Public Overrides ReadOnly Property ItemCategory() As eItemCategory
            Get
                Return eItemCategory.IC_OUTPUT_IO
            End Get
        End Property

        Protected Overrides Property ObjectItemUIVisible() As Boolean
            Get
                Return mbIsDisplayable
            End Get
            Set(ByVal value As Boolean)
                mbIsDisplayable = value
            End Set
        End Property

        Protected Overrides Property ObjectItemUIWritable() As Boolean
            Get
                Return mbDisplayOverridable
            End Get
            Set(ByVal value As Boolean)
                mbDisplayOverridable = value
            End Set
        End Property

#End Region

#Region " Methods "
        ''' <summary>
        ''' Update output type
        ''' </summary>
        ''' <param name="oType">new type to set</param>
        ''' <remarks>
        ''' </remarks>
        Public Sub UpdateType(ByVal oType As JALBERIO.Common.Types.Type)
            ' Update type information
            msTypeID = "" & CType(oType, JALBERIO.Common.Types.AbstractType).NumericID.ToString
            ' FWInfo must not be Nothing here, and a type longer than 255 makes the Byte
            ' conversion throw OverflowException; field items share this FWInfo object, so they
            ' see the new size too.
            Me.FWInfo.SetSize(CType(oType.Length, Byte))
            ' Type is assigned before pCreateFields because that method reads Me.Type to enumerate
            ' struct fields; reversing the order would rebuild the fields from the old type.
            Me.Type = oType

            pCreateFields(oType, Me.IsVisible, Me.FWInfo, Me.mbInternal, Me.mbDisplayOverridable, Me.mbTypeDependent)
        End Sub

        ''' <summary>
        ''' Creazione campi.
        ''' </summary>
        Private Sub pCreateFields(ByVal VarType As JALBERIO.Common.Types.Type, ByVal visible As Boolean, ByVal FWInfo As FWInfo, ByVal [internal] As Boolean, ByVal displayOverridable As Boolean, ByVal typeDependent As Boolean)
            ' Clearing first means a type change leaves no stale fields; for a non-struct type the
            ' list ends up empty.
            If Not Me.Fields Is Nothing Then
                Me.Fields.Clear()
            End If
            If TypeOf VarType Is JALBERIO.Common.Types.StructType Then
                ' Reads Me.Type rather than VarType, so callers must have assigned the same type
                ' to the item first.
                Dim structType As JALBERIO.Common.Types.StructType = CType(Me.Type, JALBERIO.Common.Types.StructType)
                Dim fieldCount As Integer
                For Each fieldType As JALBERIO.Common.Types.Type In structType.Fields
                    Dim def As JALBERIO.Common.Types.IValue = Nothing
                    If DirectCast(fieldType, JALBERIO.Common.Types.AbstractType).HasDefault Then
                        def = DirectCast(fieldType, JALBERIO.Common.Types.AbstractType).Default
                    End If
                    ' Each field becomes a full Output, so a nested struct field runs
                    ' pCreateFields again and gets its own fields; every field shares this
                    ' output's FWInfo object and flags.
                    Dim fieldItem As JALBERIO.Common.Items.Item = New Output(DirectCast(fieldType, JALBERIO.Common.Types.AbstractType).FieldName, fieldType, visible, FWInfo, [internal], displayOverridable, typeDependent)
                    CType(fieldItem, BaseItem).IsFieldItem = True
                    fieldItem.HasFixedType = True ' field item type is fixed.
                    fieldItem.Parent = Me
                    ' Indices count from 0 in the order StructType.Fields yields them.
                    fieldItem.Index = fieldCount
                    fieldCount += 1
                    Me.Fields.Add(CType(fieldItem, JALBERIO.Common.Items.IFieldItem))
                Next
            End If
        End Sub
        ''' <summary>
        ''' Restituisce messo info di sistema output
        ''' </summary>
        ''' <returns>FWContext</returns>
        ''' <remarks>
        ''' </remarks>
        Public Function GetFWContext() As FWContext Implements ISimulableOutput.GetFWContext
            ' A field item has no container object, so the context is taken from the item
            ' RetrieveRoot returns, which is cast to Output.
            Dim oThisObject As Output = Me
            If oThisObject.ContainerObject Is Nothing Then
                oThisObject = CType(oThisObject.RetrieveRoot, Output)
            End If
            ' A negative execution order yields no context; Convert.ToUInt16 throws
            ' OverflowException for values above 65535.
            If oThisObject.ContainerObject.ExecOrder < 0 Then
                Return Nothing
            End If


            Dim ExecID As UInt16 = Convert.ToUInt16(oThisObject.ContainerObject.ExecOrder)
            Dim RamOffset As UInt16
            ' Without FWInfo the RAM offset stays 0.
            If Not oThisObject.FWInfo Is Nothing Then
                RamOffset = Convert.ToUInt16(oThisObject.FWInfo.Offset)
            End If
            ' Size comes from the root's type, so a field item reports the whole output's size and
            ' offset; e.g. ExecOrder 5, Offset 12 and Length 4 give ExecID 5, RamOffset 12, Size
            ' 4.
            Dim Size As UInt16 = Convert.ToUInt16(oThisObject.Type.Length)
            Dim ofwType As JALBERIO.Common.Objects.eFwDBType = JALBERIO.Common.Objects.eFwDBType.EepromOrBackup
            ' The storage kind is read from this item's own FWInfo and defaults to EepromOrBackup
            ' when there is none.
            Dim myFieldFWInfo As FWInfo = Me.FWInfo
            If Not myFieldFWInfo Is Nothing Then
                ofwType = myFieldFWInfo.Type
            End If
            ' An item stored with its object is reported as EEPROM or backup in the context.
            If ofwType = JALBERIO.Common.Objects.eFwDBType.FromObject Then
                ofwType = JALBERIO.Common.Objects.eFwDBType.EepromOrBackup
            End If

            ' The second argument is always 0 and the direction always Output; CType converts the
            ' storage kind to eFWDBType by its underlying value.
            Return New FWObjectItemDesc(ExecID, 0, JALBERIO.Common.Items.eDirection.Output, RamOffset, Size, CType(ofwType, eFWDBType))
        End Function


        ''' <summary>
        ''' Restituisce riferimento al TypeInfo dell'output
        ''' </summary>
        ''' <returns>AbstractType</returns>
        ''' <remarks>
        ''' </remarks>
        Public Function GetTypeInfo() As JALBERIO.Common.Types.AbstractType Implements ISimulableOutput.GetTypeInfo
            Return Me.Type
        End Function

        ''' <summary>
        ''' Restituisce il valore da aggiornare a SEL
        ''' </summary>
        ''' <returns>Value</returns>
        ''' <remarks>
        ''' </remarks>
        Public Function GetValue() As JALBERIO.Common.Types.Value Implements ISimulableOutput.GetValue
            Return Me.Value
        End Function

        ''' <summary>
        ''' Aggiorna il valore dell'ISimulableInput nella risorsa Plc
        ''' </summary>
        ''' <remarks>
        ''' </remarks>
        Public Sub SetValue(ByVal val As JALBERIO.Common.Types.Value) Implements ISimulableInput.SetValue
            ' SetValue and UpdateValue both assign the Value property, so the input and output
            ' sides of simulation act on the same value.
            Me.Value = val
        End Sub

        ''' <summary>
        ''' Update input type
        ''' </summary>
        ''' <param name="oVal">new type to set</param>
        ''' <remarks>
        ''' </remarks>
        Public Sub UpdateValue(ByVal oVal As JALBERIO.Common.Types.Value) Implements ISimulableOutput.UpdateValue
            Me.Value = oVal
        End Sub

#End Region

    End Class

#End Region

End Namespace
