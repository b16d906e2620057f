' Describes a text variable type whose byte size is given by the caller at construction, with a
' fixed region of 7. ExistInvalid is not overridden, so it falls back to the base getter, which
' returns False.
Imports JALBERIO.FX.Interfaces
Imports JALBERIO.FX.Types


Namespace JALBERIO.FX.Types
	Public Class TextualType
		Inherits VariableType
		'-------------------------------------------------------------------------------
#Region "Declaration"
		Private mshSize As Short
#End Region

#Region "Constante"
		Private Const TEXT_N2REGION As Byte = 7
#End Region

		'-------------------------------------------------------------------------------
#Region "Constructor"
		''' <summary>
		''' The size is stored exactly as given; the constructor does not check its range.
		''' </summary>
		Public Sub New(ByVal name As String, ByVal ID As String, ByVal factor As Byte, ByVal size As Short)
			MyBase.New(name, ID, factor)
			mshSize = size
		End Sub

		Public Sub New(ByVal name As String, ByVal index As Integer, ByVal factor As Byte, ByVal size As Short)
			MyBase.New(name, index, factor)
			mshSize = size
		End Sub
#End Region

		'-------------------------------------------------------------------------------
#Region "Public Properties"
#Region "Overriden properties"
		Public Overrides ReadOnly Property NativeType() As JALBERIO.FX.Interfaces.eNativeType
			Get
				Return (eNativeType.Textual)
			End Get
		End Property

		Public Overrides ReadOnly Property Size() As Short
			Get
				Return (mshSize)
			End Get
		End Property

		Public Overrides ReadOnly Property N2Region() As Byte
			Get
				Return (TEXT_N2REGION)
			End Get
		End Property
#End Region

#End Region
	End Class
End Namespace
