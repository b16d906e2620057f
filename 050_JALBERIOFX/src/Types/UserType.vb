' Describes a user-defined variable type that only fixes its native type to User. Size, region and
' ExistInvalid fall through to the base getters, which return 0, 0 and False, and Factor is 0 when
' the object is built without one.
Imports JALBERIO.FX.Interfaces
Imports JALBERIO.FX.Types


Namespace JALBERIO.FX.Types
	Public Class UserType
		Inherits VariableType
		'-------------------------------------------------------------------------------
#Region "Constructors"
		Public Sub New(ByVal Name As String, ByVal ID As String)
			MyBase.New(Name, ID)
		End Sub

		Public Sub New(ByVal Name As String, ByVal Index As Integer)
			MyBase.New(Name, Index)
		End Sub

		Public Sub New(ByVal Name As String, ByVal ID As String, ByVal Factor As Byte)
			MyBase.New(Name, ID, Factor)
		End Sub

		Public Sub New(ByVal Name As String, ByVal Index As Integer, ByVal Factor As Byte)
			MyBase.New(Name, Index, Factor)
		End Sub
#End Region

		'-------------------------------------------------------------------------------
#Region "Public Overriden Properties"
		Public Overrides ReadOnly Property NativeType() As JALBERIO.FX.Interfaces.eNativeType
			Get
				Return (eNativeType.User)
			End Get
		End Property
#End Region
	End Class
End Namespace
