' Loads trend settings from an interop XML document, edits them and writes them back as XML, or
' compiles them into hex text. The order of calls is fixed. Initialize opens the databases and the
' type builder. LoadInteropFile supplies the source document. Derived classes then call
' LoadApplication, LoadTrends, LoadTrendEvent and AttachItemToTrends before editing through the
' Save methods. SaveTrendsArea rebuilds _outerDoc from the shared _trends, _trendUoM and
' _trendEvent state. CompileTrendsArea runs its own load sequence against a device built from the
' devices database.
Imports System.Xml

Imports JALBERIO.Common.Items
Imports JALBERIO.Common.AddressBook

Imports JALBERIO.Common.Utilities

Imports JALBERIO.FX.Devices
Imports JALBERIO.FX.Events
Imports JALBERIO.FX.Compilers
Imports JALBERIO.FX.AddressBooks
Imports JALBERIO.FX.Applications

Imports JALBERIO.FX.Profiles
Imports JALBERIO.FX.Trends

''' -------------------------------------------------------------------------------------------
''' <summary>
'''     基本 PIF 管理物件
''' </summary>
''' -------------------------------------------------------------------------------------------
Public Class PlugInManager

#Region "模組常數"
    ''' <summary>
    ''' Names of the root element and the measure-system attribute that LoadTrends reads.
    ''' </summary>
    Private Const XML_ELEM_TRENDS As String = "Trends_Area"
    Private Const XML_ELEM_TREND_UOM As String = "TrendUoM"
    Private Const XML_ELEM_TREND_EVENT As String = "TrendEvent"
#End Region

    ''' -------------------------------------------------------------------------------------------
    ''' <summary>
    '''     樣本時間參數 Key
    ''' </summary>
    ''' -------------------------------------------------------------------------------------------
    Protected SP_PERIOD_KEY As String = "01"
    ''' -------------------------------------------------------------------------------------------
    ''' <summary>
    '''     守門員百分比參數 Key
    ''' </summary>
    ''' -------------------------------------------------------------------------------------------
    Protected BF_PERCENTAGE_KEY As String = "10"
    ''' -------------------------------------------------------------------------------------------
    ''' <summary>
    '''     守門員結束模式參數 Key
    ''' </summary>
    ''' -------------------------------------------------------------------------------------------
    Protected BF_END_MODE_KEY As String = "11"
    ''' -------------------------------------------------------------------------------------------
    ''' <summary>
    '''     警示週期參數 Key
    ''' </summary>
    ''' -------------------------------------------------------------------------------------------
    Protected PO_PERIOD_KEY As String = "20"
    ''' -------------------------------------------------------------------------------------------
    ''' <summary>
    '''     警示標頭字串參數 Key
    ''' </summary>
    ''' -------------------------------------------------------------------------------------------
    Protected PO_HEADLINE_STR_KEY As String = "21"

    Private _dbConnects As JALBERIO.Common.DBConnections
    ''' <summary>
    ''' Source document set by LoadInteropFile and read by every load and compile step.
    ''' </summary>
    Private _apxDoc As XmlDocument

    Private _application As Applications.Application
    Private _deviceName As String
    Private _fwVersion As String
    ''' <summary>
    ''' Set by either LoadApplication or CompileTrendsArea. The Services and NumOfServices
    ''' properties need one of them to have run.
    ''' </summary>
    Private _device As Device
    Private _typeBuilder As Types.TypeBuilderEx
    Private _trendUoM As JALBERIO.Common.UoM.MeasureSystem
    Private _trends As TrendsCollection
    Private _trendEvent As TrendEvent
    Private _trendsConfig As TrendsConfig
    Private _NotTags As XmlElement
    ''' <summary>
    ''' Rebuilt on each SaveTrendsArea call; it stays empty when there are no trends.
    ''' </summary>
    Protected _outerDoc As XmlDocument

#Region "Property (Protected)"
    ''' <summary>
    ''' 取得應用程式物件
    ''' </summary>
    ''' <value>應用程式物件</value>
    ''' <remarks></remarks>
    Protected ReadOnly Property Application() As Applications.Application
        Get
            Return _application
        End Get
    End Property
    ''' <summary>
    ''' 取得通知特性標籤集合
    ''' </summary>
    ''' <value>通知特性標籤集合</value>
    ''' <remarks></remarks>
    Protected ReadOnly Property NotificationTags() As XmlElement
        Get
            Return _NotTags
        End Get
    End Property
    ''' <summary>
    '''     取得網路設定檔
    ''' </summary>
    ''' <value>網路設定檔</value>
    ''' -------------------------------------------------------------------------------------------
    Protected ReadOnly Property NetworkProfile() As NetworkProfile
        Get
            ' Needs LoadApplication first, since _application is only set there.
            Return _application.NetworkProfile
        End Get
    End Property
    ''' -------------------------------------------------------------------------------------------
    ''' <summary>
    '''     取得裝置名稱
    ''' </summary>
    ''' <value>裝置名稱</value>
    ''' <remarks></remarks>
    ''' -------------------------------------------------------------------------------------------
    Protected ReadOnly Property DeviceName() As String
        Get
            Return _deviceName
        End Get
    End Property
    ''' -------------------------------------------------------------------------------------------
    ''' <summary>
    '''     取得裝置韌體版本
    ''' </summary>
    ''' <value>裝置韌體版本</value>
    ''' -------------------------------------------------------------------------------------------
    Protected ReadOnly Property DeviceFwVersion() As String
        Get
            Return _fwVersion
        End Get
    End Property
    ''' <summary>
    ''' 取得裝置服務集合
    ''' </summary>
    ''' <value>服務集合類別</value>
    ''' <remarks></remarks>
    Protected ReadOnly Property Services() As Devices.Services.Services
        Get
            Return _device.SupportedServices
        End Get
    End Property
    ''' <summary>
    ''' 取得裝置服務數目
    ''' </summary>
    ''' <value>裝置服務數目</value>
    ''' <remarks></remarks>
    Protected ReadOnly Property NumOfServices() As Integer
        Get
            If _device.SupportedServices IsNot Nothing Then
                Return _device.SupportedServices.Count
            End If
            ' Gives 0 when the device reports no service collection.
            Return 0
        End Get
    End Property
    ''' <summary>
    ''' 取得或設定趨勢 UoM 設定
    ''' </summary>
    ''' <value>趨勢 UoM 設定</value>
    ''' <remarks></remarks>
    Protected Property TrendUoM() As JALBERIO.Common.UoM.MeasureSystem
        Get
            Return _trendUoM
        End Get
        Set(ByVal value As JALBERIO.Common.UoM.MeasureSystem)
            _trendUoM = value
        End Set
    End Property
    ''' <summary>
    ''' 取得趨勢集合
    ''' </summary>
    ''' <value>趨勢集合</value>
    ''' <remarks></remarks>
    Protected ReadOnly Property Trends() As TrendsCollection
        Get
            Return _trends
        End Get
    End Property
    ''' <summary>
    ''' 取得趨勢事件
    ''' </summary>
    ''' <value>趨勢事件</value>
    ''' <remarks></remarks>
    Protected ReadOnly Property TrendEvent() As TrendEvent
        Get
            Return _trendEvent
        End Get
    End Property
    ''' -------------------------------------------------------------------------------------------
    ''' <summary>
    '''     取得應用程式位址簿
    ''' </summary>
    ''' <value>位址簿</value>
    ''' -------------------------------------------------------------------------------------------
    Protected ReadOnly Property AddressBook() As IAddressBook
        Get
            Return _application.AddressBook
        End Get
    End Property
    ''' -------------------------------------------------------------------------------------------
    ''' <summary>
    '''     取得裝置趨勢設定
    ''' </summary>
    ''' <value>趨勢設定</value>
    ''' -------------------------------------------------------------------------------------------
    Protected ReadOnly Property TrendsConfig() As TrendsConfig
        Get
            Return _trendsConfig
        End Get
    End Property
#End Region

#Region "Public Method"
    ''' <summary>
    ''' Must run before the load and compile methods, which use _dbConnects and _typeBuilder.
    ''' </summary>
    Public Overridable Sub Initialize(ByVal dbPath As String, ByVal devName As String, ByVal fwVersion As String)
        _deviceName = devName
        _fwVersion = fwVersion
        _dbConnects = New JALBERIO.Common.DBConnections(dbPath)
        _typeBuilder = Types.TypeBuilderEx.GetInstance(_dbConnects.SNVTFile)
    End Sub

    Public Sub LoadInteropFile(ByVal apxDoc As XmlDocument)
        ' Keeps a reference to the document, so later changes to it are seen by the loads.
        _apxDoc = apxDoc
    End Sub

    ''' <summary>
    ''' 將各項資訊內容儲存於外柱 XML
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub SaveTrendsArea()
        ' A new document is created before the count check, so with no trends the result is an
        ' empty document with no root element.
        _outerDoc = New XmlDocument()    ' Reset
        ' _trends must already exist, which LoadTrends guarantees.
        If _trends.Count = 0 Then
            Exit Sub
        End If

        Dim svTrendMng As TrendManager = New TrendMngrAttrBase()
        Dim svTrendEvtMngr As SysEventMngrAttrBase = New SysEventMngrAttrBase()
        ' The measure system is written by name ("SI" or "US"), the same text _GetUoM maps back on
        ' load (ToString may give one of the enum's aliases).
        Dim elemTrendsArea As XmlElement = svTrendMng.SaveTrends(_outerDoc, _trends, If(_trendUoM = JALBERIO.Common.UoM.MeasureSystem.US, "US", "SI"))
        Dim elemTEvtArea As XmlNode = svTrendEvtMngr.SaveTrendEvent(_outerDoc, _trendEvent)

        ' Export Trend Event to interop file only when there exists one or more event states.
        If elemTEvtArea IsNot Nothing Then
            elemTrendsArea.AppendChild(elemTEvtArea)
        End If

        ' The root is appended only after the optional event element has been added under it.
        _outerDoc.AppendChild(elemTrendsArea)
    End Sub

    Public Sub CompileTrendsArea(ByVal stringAreaOffset As Integer, ByRef export As String)
        ' LoadInteropFile must have run first, or _apxDoc is Nothing.
        Dim docElement As XmlElement = _apxDoc.DocumentElement
        Dim deviceBuilder As DeviceBuilder = New XmlDeviceBuilder(_dbConnects.DevicesPath)
        ' The device and its services come from the devices database by name and firmware version,
        ' not from the interop application, so LoadApplication is not needed here.
        _device = deviceBuilder.Build(_deviceName, _fwVersion)
        _device.AddServices(deviceBuilder.BuildServices(_typeBuilder, _deviceName, _fwVersion))
        ' The configuration is rebuilt here because LoadTrendEvent reads its event template.
        _trendsConfig = New TrendsConfig(_device.TrendSettings)
        _trendsConfig.BuildConfiguration(_typeBuilder)

        Dim elemAppPoints As XmlNode = docElement.SelectSingleNode("ApplicationPoints")
        Dim elemDevPoints As XmlNode = docElement.SelectSingleNode("DevicePoints")
        Dim compInfo As CompileDictionary = New CompileDictionary(elemAppPoints, elemDevPoints)

        ' LoadTrends must come before _SetUnitConversionID, which iterates _trends and reads the
        ' _trendUoM that LoadTrends sets.
        Me.LoadTrends()
        Me._SetUnitConversionID(compInfo)
        Me.LoadTrendEvent()
        Dim trendsCompiler As TrendsCompiler = New DistributedDBTrendsCompiler(compInfo, _typeBuilder, _trends, _trendEvent, stringAreaOffset, _device.SupportedServices)
        Dim dbArea As CDBArea = trendsCompiler.CompileTrends()

        ' The hex of the tables is joined in order, and each TrendEventParameter table is preceded
        ' by ";". For tables A, B (event parameter) and C, the result is hexA;hexBhexC, appended
        ' to the text already in export.
        For Each table As CDBTrendsTable In dbArea.Tables
            If table.Type <> eCDBTrendTable.TrendEventParameter Then
                export = export & ExportManager.ByteToHex(table.Area)
            Else
                export = export & ";" & ExportManager.ByteToHex(table.Area)
            End If
        Next
    End Sub

    Protected Sub LoadApplication()
        Dim db As JALBERIO.Common.DBConnections = _dbConnects
        ' The application manager is built from the database paths opened by Initialize.
        Dim apm As Applications.ApplicationManager = New Applications.ApplicationManager(db.SNVTPath, db.MCTablePath, db.OEMTablePath, db.DevicesPath, db.ObjectsPath)

        _application = apm.LoadInteropApplication(_apxDoc.DocumentElement)
        ' Only the first device application is used for the device and its settings.
        _device = _application.DeviceApplications(0).Device
        _NotTags = _device.NotificationTagSettings
        ' Same configuration build as in CompileTrendsArea, so LoadTrendEvent can follow either
        ' path.
        _trendsConfig = New TrendsConfig(_device.TrendSettings)
        _trendsConfig.BuildConfiguration(_typeBuilder)
    End Sub

    ''' <summary>
    ''' 載入既有的趨勢資料
    ''' </summary>
    ''' <remarks></remarks>
    Protected Sub LoadTrends()
        Dim elemTrendsArea As XmlElement = _apxDoc.DocumentElement.SelectSingleNode(XML_ELEM_TRENDS)
        If elemTrendsArea IsNot Nothing Then
            ' The attribute text becomes the measure system used by _SetUnitConversionID and
            ' written back by SaveTrendsArea.
            Me._trendUoM = _GetUoM(elemTrendsArea.GetAttributeNode(XML_ELEM_TREND_UOM).Value)
            Dim trendMngr As TrendManager = New TrendMngrAttrBase()
            _trends = trendMngr.Build(elemTrendsArea)
        Else
            ' Without a trends element, an empty collection is used so later loops run zero times
            ' and SaveTrendsArea writes nothing.
            _trends = New TrendsCollection()
        End If
    End Sub

    Protected Sub SaveTrend(ByVal ind As Integer, ByVal dispName As String, _
     ByVal mode As JALBERIO.Common.Trends.eTrendMode, ByVal period As Integer, ByVal startCond As JALBERIO.FX.Trends.TriggerCondition, _
     ByVal stopCond As JALBERIO.FX.Trends.TriggerCondition)
        Dim trend As JALBERIO.FX.Trends.Trend
        Dim zeroUnitID As String = "0"

        ' The trend is changed in place in _trends, so the next SaveTrendsArea writes the new
        ' values. Its unit conversion ID is not touched.
        trend = _trends(ind)
        With trend
            .DisplayName = dispName
            .Mode = mode
            .SamplePeriod = period
            .StartCondition = startCond
            .StopCondition = stopCond
        End With
    End Sub

    Protected Sub LoadTrendEvent()
        ' Starts from the configuration's event template, so _trendsConfig must already be built
        ' by LoadApplication or CompileTrendsArea.
        _trendEvent = _trendsConfig.TrendEventTemplate

        ' Same path as XML_ELEM_TRENDS followed by XML_ELEM_TREND_EVENT. Without it, the template
        ' values are kept.
        Dim elemEvtMng As XmlElement = _apxDoc.DocumentElement.SelectSingleNode("Trends_Area/TrendEvent")
        If elemEvtMng IsNot Nothing Then
            Dim sysEventMng As SysEventMngrAttrBase = New SysEventMngrAttrBase()
            sysEventMng.UpdateTrendEvent(_trendEvent, elemEvtMng)
        End If
    End Sub

    Protected Sub SaveTrendEventState(ByVal stateInd As Integer, ByVal isEnabled As Boolean, ByVal isBroadcast As Boolean, ByVal notifications As Notifications)
        ' stateInd indexes _trendEvent.States, so LoadTrendEvent must have run.
        With CType(_trendEvent.States(stateInd), TrendEventState)
            .IsEnabled = isEnabled
            .IsBroadcast = isBroadcast
            .Treatments = notifications
        End With
    End Sub

    Protected Sub SavePriorities(ByVal priority As NotificationPriority())
        ' Cleared first, so the priorities stay Nothing unless a state below needs them. With all
        ' states broadcast, the result is Nothing. With one non-broadcast state that has
        ' treatments, the array is stored. Call this after SaveTrendEventState has set every
        ' state.
        _trendEvent.NotificationPriorities = Nothing    ' 零釋放
        ' The notification priority array needs to be set only when a state is not broadcast and has notifications.
        Dim priorityRequired As Boolean = False
        For Each evtState As TrendEventState In _trendEvent.States
            If Not evtState.IsBroadcast AndAlso evtState.Treatments IsNot Nothing Then
                priorityRequired = True
                Exit For
            End If
        Next
        If priorityRequired Then
            TrendEvent.NotificationPriorities = priority
        End If
    End Sub

    Protected Sub SaveTEventStateParams(ByVal stateInd As Integer, ByVal paramKey As String, ByVal val As String)
        ' The parameter is looked up by key within the chosen state's EventParameters.
        Dim param As JALBERIO.Common.Services.IParameter = CType(_trendEvent.States(stateInd), TrendEventState).EventParameters.GetItemByKey(paramKey)
        ' The text is turned into a value by the parameter's own type, so its format must suit
        ' that type.
        param.Value = param.Type.CreateValue(val)
    End Sub

    ''' -------------------------------------------------------------------------------------------
    ''' <summary>
    '''     取得 Trend 點某個量測單位的 Label
    ''' </summary>
    ''' <param name="ind">項次</param>
    ''' <param name="UoM">要被查詢的量測單位</param>
    ''' <remarks></remarks>
    ''' <returns>查詢到的單位 Label</returns>
    ''' -------------------------------------------------------------------------------------------
    Protected Function GetTrendUoMLabel(ByVal ind As Integer, ByVal UoM As JALBERIO.Common.UoM.MeasureSystem) As String
        ' TrendedItem must have been set, as AttachItemToTrends does.
        Dim type As JALBERIO.Common.Types.Type = _trends(ind).TrendedItem.Type
        If TypeOf (type) Is JALBERIO.Common.Types.INumericType Then
            Return CType(type, JALBERIO.Common.Types.INumericType).UnitsOfMeasures(UoM).Unit.Label
        End If
        ' "#" is the label for any trended type that is not numeric.
        Return "#"
    End Function

    Protected Sub AttachItemToTrends()
        ' 因為該檔案為轉入檔，需將由 PIF 先帶入 Device，再將Items 附著於 Trend 中。
        Dim retriver As New KeyRetriver(_application)
        Dim startCond As JALBERIO.FX.Trends.TriggerCondition
        Dim stopCond As JALBERIO.FX.Trends.TriggerCondition

        For Each trend As JALBERIO.FX.Trends.Trend In _trends
            trend.TrendedItem = retriver.GetItemFromPointKey(trend.Key)

            ' May be Nothing
            startCond = trend.StartCondition
            stopCond = trend.StopCondition
            ' Start and stop conditions are optional, and only those present get a linked item.
            If startCond IsNot Nothing Then
                startCond.LinkedItem = retriver.GetItemFromPointKey(startCond.LinkedItemKey)
            End If
            If stopCond IsNot Nothing Then
                stopCond.LinkedItem = retriver.GetItemFromPointKey(stopCond.LinkedItemKey)
            End If
        Next
    End Sub
#End Region

#Region "Private Method"
    Private Function _GetUoM(ByVal UoM As String) As JALBERIO.Common.UoM.MeasureSystem
        ' Convert UoM string to enumerated type
        Select Case UoM
            Case "SI"
                Return JALBERIO.Common.UoM.MeasureSystem.SI
            Case "US"
                Return JALBERIO.Common.UoM.MeasureSystem.US
        End Select
    End Function

    ''' -------------------------------------------------------------------------------------------
    Private Sub _SetUnitConversionID(ByVal compInfo As CompileDictionary)
        Dim type As JALBERIO.Common.Types.Type
        Dim unitConvID As String
        For Each trend As JALBERIO.FX.Trends.Trend In _trends
            ' The type comes from the item type that the compile dictionary records for the
            ' trend's point key.
            type = _typeBuilder.Build(compInfo.GetItemType(trend.Key))
            ' "0" is kept for types that are not NumericType.
            unitConvID = "0"
            If TypeOf (type) Is JALBERIO.Common.Types.NumericType Then
                Dim uomProfile As JALBERIO.Common.UoM.IUnits = CType(type, JALBERIO.Common.Types.INumericType).UnitsOfMeasures
                ' The unit ID of the trend's measure system is used: with _trendUoM as US, it is
                ' the US unit's UnitID as text.
                unitConvID = uomProfile(Me._trendUoM).UnitID.ToString()
            End If
            trend.SetUnitConvID(unitConvID)
        Next
    End Sub
#End Region

End Class
