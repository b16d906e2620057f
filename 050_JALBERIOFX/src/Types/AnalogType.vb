' Describes an analog signal type by mapping its subtype ID string to a fixed range and unit when
' the object is built, and exposes them through the read-only Min, Max and Units properties. The
' ID, firmware ID and direction are also passed on to the base SignalType, and the same ID string
' selects one case of the Select in the constructor. Input and output subtypes share one lookup,
' so several IDs give the same range; the linear, square-root and output 0-10 V forms are one
' example. Nothing changes after construction.
Imports JALBERIO.FX.Interfaces
Imports JALBERIO.FX.Types


Namespace JALBERIO.FX.Types
	Public Class AnalogType
		Inherits SignalType
		'-------------------------------------------------------------------------------
#Region "Declarations"
		''' <summary>
		''' Lower bound of the range, in the unit held in msUnits.
		''' </summary>
		Private mfMin As Single
		Private mfMax As Single
		''' <summary>
		''' Unit string chosen from the UNIT_ constants; it stays Nothing when the ID matches no
		''' case.
		''' </summary>
		Private msUnits As String
#End Region

#Region "Constants"
		' Available units
		Const UNIT_VOLT As String = "Volt"
		Const UNIT_M_AMPERE As String = "mAmpere"
		Const UNIT_TEMP_C As String = "°C"
		Const UNIT_M_VOLT As String = "mVolt"
		Const UNIT_U_AMPERE As String = "uAmpere"

		' Analog input subTypes
		Const AI_LINEAR_0_10_V As String = "Linear0-10Volts"
		Const AI_LINEAR_INPUT_CONV As String = "Linear_from_input_converter"
		Const AI_LINEAR_0_2_V As String = "Linear0-2Volts"
		Const AI_LINEAR_0_20_MA As String = "Linear0_20mA"
		Const AI_DELTAP_VOLTAGE As String = "DeltaP_Voltage"
		Const AI_RES_2000_O As String = "Resistance_2000_Ohms"
		Const AI_A99 As String = "A99"
		Const AI_NTC_2252_O As String = "NTC_2252_Ohms"
		Const AI_NI_1000_JC As String = "Ni1000_JC"
		Const AI_PT_1000 As String = "Pt1000"
		Const AI_RATIOMETRIC As String = "RatioMetric"
		Const AI_SQUARE_ROOT_0_10_V As String = "SquareRoot0-10Volts"
		Const AI_SQUARE_ROOT_0_2_V As String = "SquareRoot0-2Volts"
		Const AI_SQUARE_ROOT_0_20_MA As String = "SquareRoot0-20mA"
		Const AI_RES_1660_O As String = "Resistance_1660_Ohms"
		Const AI_NTC_10_KO As String = "NTC_10_kOhms"
		Const AI_NI_1000_JC_EXT As String = "Ni1000_JC_Extended"
		Const AI_LINEAR_2_10_V As String = "Linear2-10Volts"
		Const AI_LINEAR_04_2_V As String = "Linear0.4-2Volts"
		Const AI_LINEAR_4_20_MA As String = "Linear4-20mA"
		Const AI_NI_1000_LANDIS As String = "Ni1000_Landis"
		Const AI_NI_1000_DIN As String = "Ni1000_DIN"
		Const AI_PT_1000_EXT As String = "Pt1000_ext"

		' Analog Output sub types
		Const AO_0_10_V As String = "Voltage_0-10Volts"
		''' <summary>
		''' The mVolt and uAmpere output variants span the same range as 0-10 V or 0-20 mA,
		''' expressed in units 1000 times smaller.
		''' </summary>
		Const AO_0_20_MA As String = "Current_0-20mA"
		Const AO_0_10_mV As String = "Voltage_0-10000mVolts"
		Const AO_0_20_uA As String = "Current_0-20000uA"
		Const AO_4_20_uA As String = "Current_4000-20000uA"

#End Region

		'-------------------------------------------------------------------------------
#Region "Constructors"
		''' <summary>
		''' Range and unit depend only on sID; an ID that matches none of the cases leaves Min and
		''' Max at 0 and Units at Nothing. For example, "Linear4-20mA" gives Min 4, Max 20 and Units
		''' "mAmpere", while "Current_4000-20000uA" gives 4000 to 20000 in "uAmpere".
		''' </summary>
		Public Sub New(ByVal sID As String, ByVal fwID As Byte, ByVal dir As eDirection)
			MyBase.New(sID, fwID, dir)

			Select Case sID
				' Each ID constant appears in exactly one case, so the order of the cases does not
				' change which range is picked.
				Case AO_0_10_mV
					mfMin = 0
					mfMax = 10000
					msUnits = UNIT_M_VOLT
				Case AO_0_20_uA
					mfMin = 0
					mfMax = 20000
					msUnits = UNIT_U_AMPERE
				Case AO_4_20_uA
					mfMin = 4000
					mfMax = 20000
					msUnits = UNIT_U_AMPERE

				Case AI_LINEAR_0_10_V, AI_SQUARE_ROOT_0_10_V, AO_0_10_V, AI_LINEAR_INPUT_CONV
					mfMin = 0
					mfMax = 10
					msUnits = UNIT_VOLT
				Case AI_LINEAR_0_2_V, AI_SQUARE_ROOT_0_2_V
					mfMin = 0
					mfMax = 2
					msUnits = UNIT_VOLT
				Case AI_LINEAR_0_20_MA, AI_SQUARE_ROOT_0_20_MA, AO_0_20_MA
					mfMin = 0
					mfMax = 20
					msUnits = UNIT_M_AMPERE
				Case AI_LINEAR_2_10_V
					mfMin = 2
					mfMax = 10
					msUnits = UNIT_VOLT
				Case AI_LINEAR_04_2_V
					mfMin = 0.4
					mfMax = 2
					msUnits = UNIT_VOLT
				Case AI_LINEAR_4_20_MA
					mfMin = 4
					mfMax = 20
					msUnits = UNIT_M_AMPERE
				' The ratiometric input spans 0.5 to 4.5 V, so neither end of the range is zero.
				Case AI_RATIOMETRIC
					mfMin = 0.5
					mfMax = 4.5
					msUnits = UNIT_VOLT
				Case AI_A99
					mfMin = -45
					mfMax = 110
					msUnits = UNIT_TEMP_C
				Case AI_PT_1000
					mfMin = -50
					mfMax = 500
					msUnits = UNIT_TEMP_C
				Case AI_PT_1000_EXT
					mfMin = -50
					mfMax = 500
					msUnits = UNIT_TEMP_C
				Case AI_NTC_2252_O
					mfMin = -40
					mfMax = 150
					msUnits = UNIT_TEMP_C
				Case AI_NTC_10_KO
					mfMin = -40
					mfMax = 150
					msUnits = UNIT_TEMP_C
				Case AI_NI_1000_JC
					mfMin = -40
					mfMax = 120
					msUnits = UNIT_TEMP_C
				Case AI_NI_1000_JC_EXT
					mfMin = 20
					mfMax = 280
					msUnits = UNIT_TEMP_C
				Case AI_NI_1000_DIN
					mfMin = -60
					mfMax = 180
					msUnits = UNIT_TEMP_C
				Case AI_NI_1000_LANDIS
					mfMin = -50
					mfMax = 160
					msUnits = UNIT_TEMP_C
				' The resistance and DeltaP subtypes get a zero-width range, with Min and Max both
				' 0; the resistance subtypes are still labelled in °C.
				Case AI_RES_1660_O
					mfMin = 0
					mfMax = 0
					msUnits = UNIT_TEMP_C
				Case AI_RES_2000_O
					mfMin = 0
					mfMax = 0
					msUnits = UNIT_TEMP_C
				Case AI_DELTAP_VOLTAGE
					mfMin = 0
					mfMax = 0
					msUnits = UNIT_VOLT
			End Select
		End Sub
#End Region


		' It shall be noted that not all values are available for every analog type.
		' We've already ensured that when creating this applicative instance though
		Public ReadOnly Property Units As String
			Get
				Return (msUnits)
			End Get
		End Property

		Public ReadOnly Property Min As Single
			Get
				Return (mfMin)
			End Get
		End Property

		Public ReadOnly Property Max As Single
			Get
				Return (mfMax)
			End Get
		End Property
	End Class
End Namespace
