' Describes firmware items by a 16-bit base index and a byte device index, with an optional
' direction, and lets them be tested for sameness through IComparable. The variable, signal, XTXP
' signal and object item descriptors extend that base with their own data, and all of it is set
' once in the constructors. Comparison looks only at base and device index, plus offset for object
' items, so direction and the subclass data never affect it.
Imports System

Namespace JALBERIO.FX

	Public Class FWContext
		Implements IComparable

		Private _btDevIndex As Byte
		Private _ushIndex As UInt16
		Private _eDirection As JALBERIO.Common.Items.eDirection


		''' <summary>
		''' Leaves Direction at the eDirection default (value 0), since only the three-argument
		''' constructor sets it.
		''' </summary>
		Sub New(index As ushort, devIndex As byte)
			_ushIndex = index
			_btDevIndex = devIndex
		End Sub

        Sub New(index As UInt16, devIndex As Byte, dir As JALBERIO.Common.Items.eDirection)
            _ushIndex = index
            _btDevIndex = devIndex
            _eDirection = dir
        End Sub

		Public ReadOnly Property DeviceIndex() As Byte
			Get
				Return _btDevIndex
			End Get
		End Property

		Public ReadOnly Property BaseIndex() As UInt16
			Get
				Return _ushIndex
			End Get
		End Property

        Public ReadOnly Property Direction() As JALBERIO.Common.Items.eDirection
			Get
				Return _eDirection
			End Get
		End Property

#Region " IComparable Members "

            ''' <summary>
            ''' Works as an equality test rather than an ordering. It returns 0 when both base index
            ''' and device index match, 1 for any other FWContext, and -1 for any object that is not
            ''' an FWContext, including Nothing. For example, (5, 2) against (5, 3) gives 1 in both
            ''' directions, and Direction is ignored.
            ''' </summary>
            Public Overridable Function CompareTo(ByVal oObj As Object) As Integer Implements IComparable.CompareTo
			If TypeOf oObj Is FWContext Then
				Dim obj As FWContext = CType(oObj, FWContext)
				' Base indexes are compared over the full unsigned 16-bit range.
				If obj.BaseIndex = Me.BaseIndex And obj.DeviceIndex = Me.DeviceIndex Then
					Return 0
				End If
			Else
				Return -1
			End If
				Return 1
			End Function

#End Region

    End Class

	Public Class FWVariableDesc
		Inherits FWContext

		Private _eVarType As eVarType

        ''' <summary>
        ''' VarType stays at the eVarType default (0) when this overload is used.
        ''' </summary>
        Sub New(index As UInt16, devIndex As Byte, dir As JALBERIO.Common.Items.eDirection)
            MyBase.New(index, devIndex, dir)
		End Sub

        Sub New(index As UInt16, devIndex As Byte, dir As JALBERIO.Common.Items.eDirection, varType As eVarType)
            MyBase.New(index, devIndex, dir)
			_eVarType = varType
		End Sub

		Public ReadOnly Property VarType() As eVarType
			Get
				Return _eVarType
			End Get
		End Property
	End Class

	Public Class FWSignalDesc
		Inherits FWContext

		Private _ePortType As ePortType

        Sub New(index As UInt16, devIndex As Byte, dir As JALBERIO.Common.Items.eDirection, portType As ePortType)
            MyBase.New(index, devIndex, dir)
			_ePortType = portType
		End Sub

		Public ReadOnly Property PortType() As ePortType
			Get
				Return _ePortType
			End Get
		End Property
	End Class

    Public Class FW_XTXP_SignalDesc
        Inherits FWContext

        Private _ePortType As ePortType
        Private _numXTXPObjs As Byte
        Private _chAddr As Short

        Sub New(ByVal index As UInt16, ByVal devIndex As Byte, ByVal dir As JALBERIO.Common.Items.eDirection, ByVal portType As ePortType, ByVal numXTXP As Byte, ByVal channelAddr As Integer)
            MyBase.New(index, devIndex, dir)
            _ePortType = portType
            _numXTXPObjs = numXTXP
            ' CShort narrows channelAddr to 16 bits; under Visual Basic's default overflow
            ' checking, a value outside -32768..32767 raises OverflowException instead of being
            ' truncated.
            _chAddr = CShort(channelAddr)
        End Sub

        Public ReadOnly Property PortType() As ePortType
            Get
                Return _ePortType
            End Get
        End Property

        ''' <summary>
        ''' Returns the numXTXP value passed to the constructor, unchanged.
        ''' </summary>
        Public ReadOnly Property XTXP_Address() As Byte
            Get
                Return _numXTXPObjs
            End Get
        End Property

        Public ReadOnly Property Channel_Address() As Short
            Get
                Return _chAddr
            End Get
        End Property
    End Class

#Region " FWObjectItemDesc "

    ''' <summary>
    ''' This class handles Objects item defined in schema
    ''' </summary>
    Public Class FWObjectItemDesc
        Inherits FWContext

        Private _eDBType As eFWDBType
        Private _ushOffset As UInt16
        Private _ushSize As UInt16

        ''' <summary>
        ''' Adds the offset to the base test. It returns 0 only when base index, device index and
        ''' offset all match, 1 for another FWObjectItemDesc that differs, and -1 for anything else,
        ''' including a plain FWContext. MyBase.CompareTo is a non-virtual call, so it runs the base
        ''' check instead of recursing into this override; Size and DBType are not compared.
        ''' </summary>
        Public Overrides Function CompareTo(ByVal oObj As Object) As Integer
            If TypeOf oObj Is FWObjectItemDesc Then
                Dim obj As FWObjectItemDesc = CType(oObj, FWObjectItemDesc)
                If MyBase.CompareTo(oObj) = 0 And obj.Offset = Me.Offset Then
                    Return 0
                End If
            Else
                Return -1
            End If
            Return 1
        End Function

        Sub New(ByVal index As UInt16, ByVal devIndex As Byte, ByVal dir As JALBERIO.Common.Items.eDirection, ByVal offset As UInt16, ByVal size As UInt16, ByVal dbType As eFWDBType)
            MyBase.New(index, devIndex, dir)
            _eDBType = dbType
            _ushOffset = offset
            _ushSize = size
        End Sub

        Public ReadOnly Property Offset() As UInt16
            Get
                Return _ushOffset
            End Get
        End Property

        Public ReadOnly Property Size() As UInt16
            Get
                Return _ushSize
            End Get
        End Property

        Public ReadOnly Property DBType() As eFWDBType
            Get
                Return _eDBType
            End Get
        End Property
    End Class

#End Region


End Namespace
