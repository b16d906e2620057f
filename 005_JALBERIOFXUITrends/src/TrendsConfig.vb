Option Explicit On

Imports JALBERIO.FX.Trends
Imports JALBERIO.FX.Events
Imports JALBERIO.FX.Types
Imports JALBERIO.Common.Types

''' <summary>
''' Holds the trend limits and sample-period bounds read from one XML element. Every value except
''' the constants stays at its default until BuildConfiguration has run.
''' </summary>
Public Class TrendsConfig

	' *******************************************************************
	'							Private variables
	' *******************************************************************
	' Xml configuration
    Private Const XML_ELEM_MAX_NUM As String = "MaxNum"
    Private Const XML_ELEM_CIRC_BUFFER As String = "CircularBuffer"
    Private Const XML_ELEM_COND_SUPPORT As String = "ConditionsSupport"
    Private Const XML_ELEM_SHARED_SPERIOD As String = "SharedSamplePeriod" ' Set if Sampling period parameters is shared by all trends.
    Private Const XML_ELEM_TRENDS_PARAMS As String = "TrendParameters"    ' Parameters for each trend (pls se. parameters.xml for more details)
    Private Const XML_ELEM_TREND_EVENT As String = "TrendEvent"           ' Event template for trends
	' Trends
	Private _maxTrendsNum As Integer			' Maximum number of trends which can be created in the trends plug-in.
	Private Const MAX_USR_NAME_LEN As Integer = 30		' Maximum defined user length
    Private Const SMPL_PERIOD_DEF_VAL As Integer = 1	' Default value for trends sample period.
    Private Const SAMPLE_PERIOD_KEY As String = "01"	' Sampling period key in trends parameters list.
	Private _circBufferSupp As Boolean			' Support of circular buffer in trends 
	Private _condsSupp As Boolean				' Support of conditionen for trends.
    Private _sharedSPeriod As Boolean           ' If Sampling period parameters are shared.
	Private _trendsParams As Parameters	        ' List of parameters which defines trend
    Private _trendEvent As TrendEvent           ' Event used as template for trend event
	' Xml definition of clas (e x. Typical ++_LogicMngrCfg.xml file)
	Private _trendsConfig As Xml.XmlElement
	
	' *******************************************************************
	'								Constructors
	' *******************************************************************
	Public Sub New(ByVal trendsConfig As Xml.XmlElement)
		' Xml which describe the class.
		_trendsConfig = trendsConfig
	End Sub
	
	' *******************************************************************
	'							Public methods
	' *******************************************************************	
	Public Sub BuildConfiguration(ByVal typeBuilder As TypeBuilderEx)
        ' Create instance of factory.
        Dim trendsManager As New TrendMngrNodeBase
        Dim evntManager As New SysEventMngrNodeBase
        ' Read mandatory configuration data.
        _maxTrendsNum = CInt(_trendsConfig.SelectSingleNode(XML_ELEM_MAX_NUM).FirstChild.Value)
        _circBufferSupp = CBool(_trendsConfig.SelectSingleNode(XML_ELEM_CIRC_BUFFER).FirstChild.Value)
        _condsSupp = CBool(_trendsConfig.SelectSingleNode(XML_ELEM_COND_SUPPORT).FirstChild.Value)
        ' CBool on text accepts "True" or "False" in any case, and numeric text: "0" gives False
        ' and "5" gives True.
        _sharedSPeriod = CBool(_trendsConfig.SelectSingleNode(XML_ELEM_SHARED_SPERIOD).FirstChild.Value)
        ' Read parameters list and trend event.
        _trendsParams = CType(trendsManager, TrendManager).BuildTrendsParameters(_trendsConfig, typeBuilder)
        _trendEvent = evntManager.BuildTrendEvent(_trendsConfig, typeBuilder)
    End Sub

	
	' *******************************************************************
	'						Public properties implementation 
	' *******************************************************************	
	Public ReadOnly Property MaxTrendsNum() As Integer
		Get 
			Return _maxTrendsNum
		End Get
	End Property
    Public ReadOnly Property MaxUserNameLength() As Integer
        Get
            Return MAX_USR_NAME_LEN
        End Get
    End Property
	Public ReadOnly Property CircularBufferSupported() As Boolean
		Get 
			Return _circBufferSupp
		End Get
	End Property
	Public ReadOnly Property ConditionsSupported() As Boolean
		Get 
			Return _condsSupp
		End Get
	End Property
    Public ReadOnly Property SharedSamplePeriod() As Boolean
        Get
            Return _sharedSPeriod
        End Get
    End Property
    ''' <summary>
    ''' Returns the fixed constant only; it is not checked against MinSPeriodValue or
    ''' MaxSPeriodValue.
    ''' </summary>
    Public ReadOnly Property DefaultSPeriodValue() As Integer
        Get
            Return SMPL_PERIOD_DEF_VAL
        End Get
    End Property
    Public ReadOnly Property MaxSPeriodValue() As Integer
        Get
            ' The entry under SAMPLE_PERIOD_KEY must be a BaseItem whose Type is a NumericType,
            ' otherwise the casts throw. CInt rounds a fractional bound half to even, so 2.5
            ' becomes 2.
            Return CInt(CType(_trendsParams.Item(SAMPLE_PERIOD_KEY).Type, NumericType).Max.ToNumeric())
        End Get
    End Property
    Public ReadOnly Property MinSPeriodValue() As Integer
        Get
            Return CInt(CType(_trendsParams.Item(SAMPLE_PERIOD_KEY).Type, NumericType).Min.ToNumeric())
        End Get
    End Property
    Public ReadOnly Property TrendEventTemplate() As JALBERIO.FX.Events.TrendEvent
        Get
            Return _trendEvent
        End Get
    End Property
End Class
