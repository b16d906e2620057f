' Describes a numeric variable type: its native encoding, region, scaling coefficients and unit,
' plus the min, max, invalid and default values that go with it. Constructors with fewer arguments
' fill the missing parts from defaults tied to the native type, while the longer ones take the min
' and max, and optionally an invalid value, from the caller. Size is derived from the native type.
' ExistInvalid depends both on the native type and on whether an invalid value is set. A private
' helper applies the coefficients as A × 10^B × (value + C).
Imports JALBERIO.FX.Interfaces
Imports JALBERIO.FX.Types

Namespace JALBERIO.FX.Types
	Public Class NumericType
		Inherits variableType
		'-------------------------------------------------------------------------------
#Region "Declarations"

		Private meNativeType As eNativeType
		Private mbtN2Region As Byte
		''' <summary>
		''' Scaling coefficients: A multiplies, B is a power-of-ten exponent, and C is an offset
		''' added before scaling.
		''' </summary>
		Private mshACoef As Short
		Private mshBCoef As Short
		Private mshCCoef As Short
		Private msUnits As String
		Private mfMinVal As Single
		Private mfMaxVal As Single
		''' <summary>
		''' NaN means no invalid value is defined; ExistInvalid tests for this.
		''' </summary>
		Private mfInvalidVal As Single
		Private mfDefaultVal As Single

#End Region

#Region "Constantes"
		Private Const NO_UNIT As String = "NoAvailableUnit"
		Private Const MIN_SN1 As Single = -128.0
		Private Const MAX_SN1 As Single = 127.0
		Private Const MIN_SN2 As Single = 0
		Private Const MAX_SN2 As Single = 65535
		Public Const INVALID_FLOAT As Integer = &H7F810000

#End Region

#Region "Constructor"

		''' <summary>
		''' Shortest form: the unit is set to NO_UNIT, the range comes from the native type, and the
		''' coefficients are set to 1, 0, 0, which makes the scaling an identity.
		''' </summary>
		Public Sub New(ByVal name As String, ByVal ID As String, ByVal factor As Byte, _
					ByVal nativeType As eNativeType, ByVal N2Region As Byte)
			MyBase.New(name, ID, factor)
			meNativeType = nativeType
			mbtN2Region = N2Region
			msUnits = NO_UNIT
			pSetDefaultForValues(nativeType)
			pSetDefaultForCoefs()
		End Sub

		Public Sub New(ByVal name As String, ByVal ID As String, ByVal factor As Byte, _
					ByVal nativeType As eNativeType, ByVal N2Region As Byte, _
					ByVal ACoef As Short, ByVal BCoef As Short, ByVal CCoef As Short)
			MyBase.New(name, ID, factor)
			meNativeType = nativeType
			mbtN2Region = N2Region
			msUnits = NO_UNIT
			mshACoef = ACoef
			mshBCoef = BCoef
			mshCCoef = CCoef
			pSetDefaultForValues(nativeType)
		End Sub

		''' <summary>
		''' A Nothing unit falls back to NO_UNIT; the range and invalid value still come from the
		''' native-type defaults.
		''' </summary>
		Public Sub New(ByVal name As String, ByVal ID As String, ByVal factor As Byte, _
					ByVal nativeType As eNativeType, ByVal N2Region As Byte, _
					ByVal ACoef As Short, ByVal BCoef As Short, ByVal CCoef As Short, _
					ByVal Units As String)
			MyBase.New(name, ID, factor)
			meNativeType = nativeType
			mbtN2Region = N2Region
			mshACoef = ACoef
			mshBCoef = BCoef
			mshCCoef = CCoef
			If Units Is Nothing Then
				msUnits = NO_UNIT
			Else
				msUnits = Units
			End If
			pSetDefaultForValues(nativeType)
		End Sub

		''' <summary>
		''' The caller supplies the range, so the native-type defaults are not applied; the invalid
		''' and default values are set to NaN, meaning none.
		''' </summary>
		Public Sub New(ByVal name As String, ByVal ID As String, ByVal factor As Byte, _
					ByVal nativeType As eNativeType, ByVal N2Region As Byte, _
					ByVal ACoef As Short, ByVal BCoef As Short, ByVal CCoef As Short, _
					ByVal Units As String, ByVal minVal As Single, ByVal maxVal As Single)
			MyBase.New(name, ID, factor)
			meNativeType = nativeType
			mbtN2Region = N2Region
			mshACoef = ACoef
			mshBCoef = BCoef
			mshCCoef = CCoef
			If Units Is Nothing Then
				msUnits = NO_UNIT
			Else
				msUnits = Units
			End If
			mfMinVal = minVal
			mfMaxVal = maxVal
			mfInvalidVal = Single.NaN
			mfDefaultVal = Single.NaN
		End Sub

		Public Sub New(ByVal name As String, ByVal ID As String, ByVal factor As Byte, _
					ByVal nativeType As eNativeType, ByVal N2Region As Byte, _
					ByVal ACoef As Short, ByVal BCoef As Short, ByVal CCoef As Short, _
					ByVal Units As String, ByVal minVal As Single, ByVal maxVal As Single, _
					ByVal invalidVal As Single)
			MyBase.New(name, ID, factor)
			meNativeType = nativeType
			mbtN2Region = N2Region
			mshACoef = ACoef
			mshBCoef = BCoef
			mshCCoef = CCoef
			If Units Is Nothing Then
				msUnits = NO_UNIT
			Else
				msUnits = Units
			End If
			mfMinVal = minVal
			mfMaxVal = maxVal
			mfInvalidVal = invalidVal
			mfDefaultVal = Single.NaN
		End Sub

#End Region

		'-------------------------------------------------------------------------------
#Region "Public Properties"

		Public Overrides ReadOnly Property NativeType() As JALBERIO.FX.Interfaces.eNativeType
			Get
				Return (meNativeType)
			End Get
		End Property

		Public Overrides ReadOnly Property Size() As Short
			Get
				Return (pLength(meNativeType))
			End Get
		End Property

		Public Overrides ReadOnly Property N2Region() As Byte
			Get
				Return (mbtN2Region)
			End Get
		End Property

		''' <summary>
		''' Float always reports an invalid value. Any other type reports one only when mfInvalidVal
		''' is not NaN, which needs the constructor that takes invalidVal, or a native type that
		''' pSetDefaultForValues does not list, which leaves the field at 0.
		''' </summary>
		Public Overrides ReadOnly Property ExistInvalid() As Boolean
			Get
				If meNativeType = eNativeType.Float Then
					Return (True)
				Else
					If Single.IsNaN(mfInvalidVal) Then
						Return (False)
					Else
						Return (True)
					End If
				End If

			End Get
		End Property

#Region "Additional Property"

		Public ReadOnly Property ACoef() As Short
			Get
				Return (mshACoef)
			End Get
		End Property

		Public ReadOnly Property BCoef() As Short
			Get
				Return (mshBCoef)
			End Get
		End Property

		Public ReadOnly Property CCoef() As Short
			Get
				Return (mshCCoef)
			End Get
		End Property

		Public ReadOnly Property Units() As String
			Get
				Return (msUnits)
			End Get
		End Property

		Public ReadOnly Property DefaultValue() As Single
			Get
				Return (mfDefaultVal)
			End Get
		End Property

		Public ReadOnly Property InvalidValue() As Single
			Get
				Return (mfInvalidVal)
			End Get
		End Property

		Public ReadOnly Property MaxValue() As Single
			Get
				Return (mfMaxVal)
			End Get
		End Property

		Public ReadOnly Property MinValue() As Single
			Get
				Return (mfMinVal)
			End Get
		End Property

#End Region

#End Region

#Region "Private Method"

		''' <summary>
		''' Byte width by native type: SN1, UN1 and BF1 give 1; SN2, UN2, ShortFloat and BF2 give 2;
		''' every other type, Float included, gives 4.
		''' </summary>
		Private Function pLength(ByVal nativeType As eNativeType) As Short
			If nativeType = eNativeType.SN1 Or _
			   nativeType = eNativeType.UN1 Or _
			   nativeType = eNativeType.BF1 Then
				Return (1)
			ElseIf nativeType = eNativeType.SN2 Or _
			       nativeType = eNativeType.UN2 Or _
			       nativeType = eNativeType.ShortFloat Or _
			       nativeType = eNativeType.BF2 Then
				Return (2)
			Else
				Return (4)
			End If
		End Function

		Private Sub pSetDefaultForCoefs()
			mshACoef = 1
			mshBCoef = 0
			mshCCoef = 0
		End Sub

		''' <summary>
		''' Fills the range and invalid value from the native type; for example, SN1 gives -128 to
		''' 127, and UN2 and BF2 give 0 to 65535. Types not listed keep whatever the fields already
		''' held, and the default value is set to NaN in every case.
		''' </summary>
		Private Sub pSetDefaultForValues(ByVal nativeType As eNativeType)
			Select Case nativeType
				Case eNativeType.UN1, eNativeType.BF1
					mfMinVal = 0
					mfMaxVal = 255
					mfInvalidVal = Single.NaN
				Case eNativeType.SN1
					mfMinVal = MIN_SN1
					mfMaxVal = MAX_SN1
					mfInvalidVal = Single.NaN
				Case eNativeType.SN2
					mfMinVal = Short.MinValue
					mfMaxVal = Short.MaxValue
					mfInvalidVal = Single.NaN
				Case eNativeType.UN2, eNativeType.BF2
					mfMinVal = MIN_SN2
					mfMaxVal = MAX_SN2
					mfInvalidVal = Single.NaN
				Case eNativeType.ShortFloat
					mfMinVal = Single.MinValue
					mfMaxVal = Single.MaxValue
					mfInvalidVal = Single.NaN
				Case eNativeType.Float
					mfMinVal = Single.MinValue
					mfMaxVal = Single.MaxValue
					' The integer constant is converted to Single by its numeric value, not by its
					' bit pattern.
					mfInvalidVal = CInt(INVALID_FLOAT)
			End Select
			mfDefaultVal = Single.NaN
		End Sub

		''' <summary>
		''' ^ binds tighter than *, so this computes A × 10^B × (val + C). For example, A 5, B -1, C
		''' 2 and val 10 give 5 × 0.1 × 12 = 6.
		''' </summary>
		Private Function pConvertValue(ByVal val As Single) As Single
			Return (CType(mshACoef * 10 ^ mshBCoef * (val + mshCCoef), Single))
		End Function

#End Region

	End Class
End Namespace
