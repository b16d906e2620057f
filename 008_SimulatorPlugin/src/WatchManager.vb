' Keeps the session's watch baskets and their watches. It adds, selects, renames, reorders and
' removes baskets, and adds, updates, renames and removes watches on simulable items, raising a
' matching event after each change. A watch on an input pushes the item's value to the dispatcher
' through WriteInput. A watch on an output resolves the real source output and registers it with
' the dispatcher for monitoring. SaveOnXml and LoadFromXml persist the baskets, their watches with
' last values, the runtime-configurable NV types, the AI port signal types and the unit system.
' SetSession must come before any basket or watch call, and SetDispatcher and SetTypeBuilder
' before watches are added or a session is loaded, since those paths use the stored dispatcher and
' type builder.
Imports System.Xml

Imports JALBERIO.FX
Imports JALBERIO.FX.Objects
Imports JALBERIO.FX.Profiles
Imports JALBERIO.FX.Applications
Imports FXSimulatorEngine

Imports JALBERIO.Common
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Types
Imports JALBERIO.Common.UoM
Imports JALBERIO.Common.Objects
Imports JALBERIO.Common.Utilities

<System.Runtime.InteropServices.ComVisible(False)> _
Public Class WatchManager
  Implements IItemValueModifier

#Region " Class constants "

  ''' <summary>
  ''' Basket keys are this prefix followed by a counter, for example "K0" or "K3".
  ''' </summary>
  Private Const BASKET_KEY_PREFIX As String = "K"
  Private Const DEFAULT_BASKET_NAME As String = "Default"

  ''' <summary>
  ''' Element and attribute names of the persisted layout. The indentation mirrors the nesting that
  ''' SaveOnXml writes and LoadFromXml reads: Baskets/Basket holds Name and Watches, and each Watch
  ''' carries Tracked and Removed attributes.
  ''' </summary>
  Private Const XML_ELEM_SESSION As String = "Session"
    Private Const XML_ELEM_SESSION_NAME As String = "Name"
    Private Const XML_ELEM_BASKETS As String = "Baskets"
    Private Const XML_ELEM_BASKET As String = "Basket"
    Private Const XML_ELEM_BASKET_NAME As String = "Name"
    Private Const XML_ELEM_WATCHES As String = "Watches"
    Private Const XML_ELEM_WATCH As String = "Watch"
    Private Const XML_ELEM_WATCH_NAME As String = "Name"
    Private Const XML_ELEM_WATCH_DIRECTION As String = "Direction"
    Private Const XML_ELEM_WATCH_KEY As String = "ItemKey"
    Private Const XML_ELEM_WATCH_SNVT As String = "ItemSNVT"
    Private Const XML_ELEM_WATCH_VALUE As String = "Value"
    Private Const XML_ATTR_WATCH_TRACKED As String = "Tracked"
    Private Const XML_ATTR_WATCH_REMOVED As String = "Removed"

  ''' <summary>
  ''' ApplicationSettings holds AppItem and AIPort children, each with ItemKey and ItemSNVT.
  ''' UnitSystem is written beside it under the same parent node.
  ''' </summary>
  Private Const XML_APPL_SETTINGS As String = "ApplicationSettings"
    Private Const XML_APPL_ITEM As String = "AppItem"
    Private Const XML_UNIT_SYSTEM As String = "UnitSystem"
    Private Const XML_APPL_ITEM_KEY As String = "ItemKey"
    Private Const XML_APPL_ITEM_TYPE As String = "ItemSNVT"
    Private Const XML_AI_PORT As String = "AIPort"
#End Region

#Region " Member variables "

    Protected moSession As Session
    Private moDispatcher As Dispatcher
    ''' <summary>
    ''' Number used for the next basket key. SetSession seeds it from the basket count and AddBasket
    ''' increments it; Clear and RemoveBasket leave it unchanged.
    ''' </summary>
    Private miKey As Integer
    Private miStartIndex As Integer
    ''' <summary>
    ''' Target basket of the AddWatch and RemoveWatch overloads that take no basket key. AddBasket
    ''' and SelectBasket set it, and Clear resets it to Nothing.
    ''' </summary>
    Private moCurrBasket As Basket
    Private moBaskets As Baskets

    Private moUnitSystem As MeasureSystem

    Private moTypeBuilder As JALBERIO.FX.Types.TypeBuilderEx

#End Region

#Region " Events "

    Public Event AddedBasket As AddedBasketHandler
    Public Event SelectedBasket As SelectedBasketHandler
    Public Event RemovedBasket As RemovedBasketHandler
    Public Event RenamedBasket As RenamedBasketHandler

    Public Event AddedWatch As AddedWatchHandler
    Public Event RenamedWatch As RenamedWatchHandler
    Public Event UpdatedWatch As UpdatedWatchHandler
    Public Event RemovedWatch As RemovedWatchHandler

    Public Event ItemValueModified As ItemValueModifiedHandler Implements IItemValueModifier.ItemValueModified

    ''' <summary>
    ''' Gives subclasses a way to raise ItemValueModified, the event that IItemValueModifier
    ''' requires.
    ''' </summary>
    Protected Sub OnItemValueModified(ByVal item As JALBERIO.FX.ISimulableInput)
        RaiseEvent ItemValueModified(item)
    End Sub

#End Region

    ''' <summary>
    ''' Seeding the key counter with the existing basket count makes new keys follow the loaded
    ''' ones. With two baskets present, the next AddBasket produces "K2". The session's measure
    ''' system also becomes the unit system used when restoring watch values.
    ''' </summary>
    Friend Sub SetSession(ByVal session As Session)
        moSession = session
        miKey = session.WatchBaskets.Count
        moUnitSystem = moSession.SystemOfMeasure
    End Sub


    Friend Sub SetDispatcher(ByVal dispatcher As Dispatcher)
        moDispatcher = dispatcher
    End Sub

    Friend Sub SetTypeBuilder(ByVal typeBuilder As JALBERIO.FX.Types.TypeBuilderEx)
        moTypeBuilder = typeBuilder
    End Sub

    ''' <summary>
    ''' Adds a basket named "Default" with key "K0" straight into the session. It does not advance
    ''' miKey, does not make the basket current and raises no AddedBasket.
    ''' </summary>
    Friend Sub BuildDefault()
        Dim basketKey As String
        Dim oBasket As Basket

        basketKey = String.Format("{0}{1}", BASKET_KEY_PREFIX, 0)

        oBasket = New Basket(DEFAULT_BASKET_NAME, basketKey)

        moSession.WatchBaskets.Add(oBasket)
    End Sub

    ''' <summary>
    ''' Returns Nothing when the node has no child list, and expects an ApplicationSettings child.
    ''' Settings are applied first so that configurable NV types and AI port signal types exist
    ''' before any watch is rebuilt against those items.
    ''' </summary>
    Friend Function LoadFromXml(ByVal node As System.Xml.XmlNode) As MeasureSystem
        If node.ChildNodes Is Nothing Then
            Return Nothing
        End If

        Dim applSettingsInfo As XmlNode = node.SelectSingleNode(XML_APPL_SETTINGS)

        For Each appItem As XmlNode In applSettingsInfo.ChildNodes
            pApplySettings(appItem)
        Next

        '******* Recupero il sistema di misurazione scelto ed eventualmente
        '******* lo applico alla sessione corrente.
        Dim measureSystemNode As XmlNode = node.SelectSingleNode(XML_UNIT_SYSTEM)
        ' SI is the fallback. Only the exact text "US" selects the US system, which is why
        ' SaveOnXml writes "US" for it.
        Dim oMeasureSystem As MeasureSystem = UoM.MeasureSystem.SI
        If Not (measureSystemNode Is Nothing) Then
            If measureSystemNode.InnerText = "US" Then
                oMeasureSystem = UoM.MeasureSystem.US
            End If
        End If

        ' Comment nodes are skipped. The Name and ApplicationSettings cases do nothing here, since
        ' settings were already applied above.
        For Each subNode As XmlNode In node.ChildNodes
            If Not (subNode.NodeType = System.Xml.XmlNodeType.Comment) Then
                Select Case subNode.Name
                    Case "Name"
                    Case XML_ELEM_BASKETS
                        If Not (subNode.ChildNodes Is Nothing) Then
                            Dim oBasket As Basket
                            Dim wathcesNode As XmlNode

                            For Each basketNode As XmlNode In subNode.ChildNodes
                                ' Each Basket element becomes a new basket through AddBasket. That
                                ' call assigns a fresh key from miKey (keys are not stored in the
                                ' file), makes the basket current and raises AddedBasket. The
                                ' basket's Watch children are then rebuilt into it by
                                ' pCreateWatch.
                                If Not (basketNode.NodeType = System.Xml.XmlNodeType.Comment) And basketNode.Name = XML_ELEM_BASKET Then
                                    '*** Recupero il nome del basket e lo aggiungo alla collezione
                                    oBasket = AddBasket(basketNode.SelectSingleNode(XML_ELEM_BASKET_NAME).FirstChild.Value)
                                    wathcesNode = basketNode.SelectSingleNode(XML_ELEM_WATCHES)
                                    For Each dataWatchesNode As XmlNode In wathcesNode.ChildNodes
                                        If Not (dataWatchesNode.NodeType = System.Xml.XmlNodeType.Comment) And dataWatchesNode.Name = XML_ELEM_WATCH Then
                                            '*** Accedo ai nodi della base dove sono elencate tutte le proprietà dell'instanza
                                            '*** della classe Watch e ne creo una
                                            pCreateWatch(dataWatchesNode, oBasket)
                                        End If
                                    Next
                                End If
                            Next
                        End If
                    Case XML_APPL_SETTINGS
                End Select
            End If
        Next
        ' The result is only returned, not applied. Values restored during this load were
        ' converted with moUnitSystem as it stood at the time.
        Return oMeasureSystem
    End Function

    Friend ReadOnly Property DispatcherState() As eDispState
        Get
            ' Requires SetDispatcher to have been called, otherwise moDispatcher is Nothing.
            Return moDispatcher.SimStatus
        End Get
    End Property

    Public ReadOnly Property CurrentBasket() As Basket
        Get
            Return moCurrBasket
        End Get
    End Property

    ''' <summary>
    ''' The setter changes only the unit system used when restoring watch values. The session's
    ''' SystemOfMeasure, which SaveOnXml writes, stays untouched.
    ''' </summary>
    Public Property UnitsSystem() As MeasureSystem
        Get
            Return moUnitSystem
        End Get
        Set(ByVal oValue As MeasureSystem)
            moUnitSystem = oValue
        End Set
    End Property

    ''' <summary>
    ''' Example: with miKey at 3, the basket gets key "K3" and miKey becomes 4. The new basket is
    ''' made current before AddedBasket fires, so handlers already see it as CurrentBasket.
    ''' </summary>
    Public Overridable Function AddBasket(ByVal name As String) As Basket
        Dim key As String

        key = String.Format("{0}{1}", BASKET_KEY_PREFIX, miKey)
        miKey += 1

        Dim basket As New Basket(name, key)

        moSession.WatchBaskets.Add(basket)
        moCurrBasket = basket

        RaiseEvent AddedBasket(basket)
        Return basket
    End Function

    ''' <summary>
    ''' The current basket changes before SelectedBasket is raised. The lookup is by key in the
    ''' session's basket collection.
    ''' </summary>
    Public Overridable Sub SelectBasket(ByVal key As String)
        moCurrBasket = moSession.WatchBaskets(key)
        RaiseEvent SelectedBasket(key)
    End Sub

    ''' <summary>
    ''' Empties the basket's watch list before removing the basket from the session, then raises
    ''' RemovedBasket with the key.
    ''' </summary>
    Public Overridable Sub RemoveBasket(ByVal key As String)
        Dim basket As Basket

        basket = moSession.WatchBaskets(key)
        basket.Watches.Clear()
        moSession.WatchBaskets.Remove(basket)

        RaiseEvent RemovedBasket(key)
    End Sub

    Public Sub RenameBasket(ByVal newName As String, ByVal key As String)
        Dim basket As Basket

        basket = moSession.WatchBaskets(key)
        basket.Name = newName

        RaiseEvent RenamedBasket(key)
    End Sub

    ''' <summary>
    ''' Positioning is left to the collection's ArrangeBasket with the requested index.
    ''' </summary>
    Public Overridable Sub ReorderBasket(ByVal key As String, ByVal index As Integer)
        Dim basket As Basket

        basket = moSession.WatchBaskets(key)
        moSession.WatchBaskets.ArrangeBasket(basket, index)
    End Sub

    Public Overridable Function IsBasketLimitReached() As Boolean
        Return moSession.WatchBaskets.IsLimitReached()
    End Function

    Public Overridable Function GetBasketFromWatch(ByVal item As JALBERIO.FX.ISimulableItem) As Basket
        Return moSession.WatchBaskets.GetBasketFromWatch(item)
    End Function

    ''' <summary>
    ''' Requires a current basket. The watch starts with Logged set to False. For an input, the root
    ''' item (the struct root for a field) is written to the dispatcher. For an output, the resolved
    ''' source is registered for monitoring. When pGetSimulOut gives Nothing, for example an input
    ''' fed by a device NV or CP, the watch is still stored and announced but nothing is registered
    ''' with the dispatcher.
    ''' </summary>
    Public Overridable Function AddWatch(ByVal item As JALBERIO.FX.ISimulableItem, ByVal dir As eSimulDir) As Watch
        Dim w As New Watch(item, dir, moCurrBasket.Key)
        Dim simIn As JALBERIO.FX.ISimulableInput
        Dim simOut As JALBERIO.FX.ISimulableOutput

        w.Logged = False

        moCurrBasket.Watches.Add(w)

        If dir = eSimulDir.Input Then
            simIn = pGetSimulInput(item)
            moDispatcher.WriteInput(simIn)
        ElseIf dir = eSimulDir.Output Then
            simOut = pGetSimulOut(item)
            If Not simOut Is Nothing Then
                moDispatcher.AddWatch(simOut, eWatchMode.Monitoring)
            End If
        End If

        RaiseEvent AddedWatch(w)

        Return w
    End Function

    ''' <summary>
    ''' Same flow as the overload above, but for a basket chosen by key and with an explicit watch
    ''' name. pCreateWatch uses this overload when restoring saved watches.
    ''' </summary>
    Public Overridable Function AddWatch(ByVal item As JALBERIO.FX.ISimulableItem, ByVal dir As eSimulDir, ByVal basketKey As String, ByVal sName As String) As Watch
        Dim basket As Basket = moSession.WatchBaskets(basketKey)
        Dim w As New Watch(item, dir, basket.Key, sName)
        Dim simIn As JALBERIO.FX.ISimulableInput
        Dim simOut As JALBERIO.FX.ISimulableOutput

        w.Logged = False

        basket.Watches.Add(w)

        If dir = eSimulDir.Input Then
            simIn = pGetSimulInput(item)
            moDispatcher.WriteInput(simIn)
        ElseIf dir = eSimulDir.Output Then
            simOut = pGetSimulOut(item)
            If Not simOut Is Nothing Then
                moDispatcher.AddWatch(simOut, eWatchMode.Monitoring)
            End If
        End If

        RaiseEvent AddedWatch(w)

        Return w
    End Function

    ''' <summary>
    ''' Works on the current basket. Input watches have nothing registered with the dispatcher to
    ''' undo. For outputs, the dispatcher is asked to drop the watched item as passed in.
    ''' </summary>
    Public Overridable Sub RemoveWatch(ByVal item As JALBERIO.FX.ISimulableItem, ByVal dir As eSimulDir)
        moCurrBasket.Watches.Remove(item)

        If dir = eSimulDir.Input Then
        ElseIf dir = eSimulDir.Output Then
            moDispatcher.RemoveWatch(item)
        End If

        RaiseEvent RemovedWatch(item, moCurrBasket.Key)
    End Sub

    ''' <summary>
    ''' Like the overload above, but the basket is chosen by key. When the simulation is stopped,
    ''' removing an output also flushes the dispatcher's queue of removable watches.
    ''' </summary>
    Public Overridable Sub RemoveWatch(ByVal item As JALBERIO.FX.ISimulableItem, ByVal dir As eSimulDir, ByVal basketKey As String)
        Dim basket As Basket = moSession.WatchBaskets(basketKey)

        basket.Watches.Remove(item)

        If dir = eSimulDir.Input Then
        ElseIf dir = eSimulDir.Output Then
            moDispatcher.RemoveWatch(item)

            ' Siamo alla fine della sessione con l'utente che ha rimosso degli item
            ' non loggabili; pulisco la coda delle rimovibili.
            If moDispatcher.SimStatus = eDispState.SimStop Then
                moDispatcher.ClearRemovableFromWatchList()
            End If
        End If

        RaiseEvent RemovedWatch(item, basket.Key)
    End Sub

    ''' <summary>
    ''' Searches every basket, matching the watch's item by reference identity.
    ''' </summary>
    Public Function ExistWatch(ByVal item As JALBERIO.FX.ISimulableItem) As Boolean
        If pGetWatch(item) Is Nothing Then
            Return False
        Else
            Return True
        End If
    End Function

    ''' <summary>
    ''' Limited to one basket. The match is by reference identity of the item.
    ''' </summary>
    Public Function ExistWatch(ByVal item As JALBERIO.FX.ISimulableItem, ByVal basketKey As String) As Boolean
        Dim basket As Basket = moSession.WatchBaskets(basketKey)
        Dim watch As Watch

        For Each watch In basket.Watches
            If watch.Item Is item Then
                Return True
            End If
        Next

        Return False
    End Function

    Public Overridable Function GetWatch(ByVal item As JALBERIO.FX.ISimulableItem) As Watch
        Return pGetWatch(item)
    End Function

    ''' <summary>
    ''' Only inputs are written to the dispatcher again, since outputs are refreshed by monitoring.
    ''' UpdatedWatch fires only when some basket holds a watch on the item.
    ''' </summary>
    Public Overridable Sub UpdateWatch(ByVal item As JALBERIO.FX.ISimulableItem, ByVal dir As eSimulDir)
        Dim simIn As JALBERIO.FX.ISimulableInput
        Dim watch As Watch

        If dir = eSimulDir.Input Then
            simIn = pGetSimulInput(item)
            moDispatcher.WriteInput(simIn)
        End If

        watch = pGetWatch(item)
        If Not watch Is Nothing Then
            RaiseEvent UpdatedWatch(watch)
        End If
    End Sub

    ''' <summary>
    ''' Renames only the first matching watch in the basket. RenamedWatch is raised even when no
    ''' watch matched.
    ''' </summary>
    Public Overridable Sub RenameWatch(ByVal item As JALBERIO.FX.ISimulableItem, ByVal basketKey As String, ByVal newName As String)
        Dim basket As Basket = moSession.WatchBaskets(basketKey)
        Dim watch As Watch

        For Each watch In basket.Watches
            If watch.Item Is item Then
                watch.Name = newName
                Exit For
            End If
        Next

        RaiseEvent RenamedWatch(item, basketKey)
    End Sub

    ''' <summary>
    ''' Works without a session, in which case only the current basket is reset.
    ''' </summary>
    Public Overridable Sub Clear()
        If Not (moSession Is Nothing) Then
            moSession.WatchBaskets.Clear()
        End If
        moCurrBasket = Nothing
    End Sub

    ''' <summary>
    ''' Writes Baskets, ApplicationSettings and UnitSystem as siblings under parentNode. Only basket
    ''' names are stored, so LoadFromXml gives baskets new keys.
    ''' </summary>
    Public Sub SaveOnXml(ByVal xmlDoc As System.Xml.XmlDocument, _
                         ByVal parentNode As System.Xml.XmlNode)
        Dim node As System.Xml.XmlNode = XMLUtility.AddNode(xmlDoc, parentNode, XML_ELEM_BASKETS)

        For Each oBasket As Basket In moSession.WatchBaskets
            Dim basketNode As System.Xml.XmlNode

            basketNode = XMLUtility.AddNode(xmlDoc, node, XML_ELEM_BASKET)
            XMLUtility.AddNode(xmlDoc, basketNode, XML_ELEM_BASKET_NAME, oBasket.Name)
            Dim destWatchNode As System.Xml.XmlNode = XMLUtility.AddNode(xmlDoc, basketNode, XML_ELEM_WATCHES)
            For Each oWatch As Watch In oBasket.Watches
                pSaveSingleWatch(xmlDoc, destWatchNode, oWatch, False)
            Next
        Next

        Dim subNode As System.Xml.XmlNode
        Dim appNode As System.Xml.XmlNode = XMLUtility.AddNode(xmlDoc, parentNode, XML_APPL_SETTINGS)

        '******* Memorizzo nel nodo delle ApplicationSetting di questa sessione le NV 
        '*******  che hanno Type configurabile e che quindi possono essere riconfigurate
        '******* runtime dall'utente
        Dim devProf As DeviceProfile = moSession.Application.Profile
        If Not (devProf Is Nothing) Then
            Dim dNV As DeviceNV
            For Each dNV In devProf.NVs
                ' An NV is saved only if its type is configurable and already assigned. The type
                ' goes out as its NumericID so that pApplySettings can rebuild it through the type
                ' builder.
                If (Not dNV.HasFixedType) AndAlso Not dNV.Type Is Nothing Then
                    subNode = XMLUtility.AddNode(xmlDoc, appNode, XML_APPL_ITEM)
                    XMLUtility.AddNode(xmlDoc, subNode, XML_APPL_ITEM_KEY, dNV.Key)
                    XMLUtility.AddNode(xmlDoc, subNode, XML_APPL_ITEM_TYPE, dNV.Type.NumericID.ToString)
                End If
            Next
        End If

        Dim ports As Ports.Ports = moSession.Application.Ports
        If Not ports Is Nothing Then
            Dim oPort As SWPort
            For Each oPort In ports
                ' An AI port is saved only when its type is configurable and was set externally,
                ' as pApplySettings marks it. The signal type ID is stored so it can be matched
                ' again against the port's CompList.
                If TypeOf oPort Is AIPort Then
                    Dim oAIP As AIPort = oPort
                    If (Not oAIP.HasFixedType) AndAlso oAIP.IsTypeExternallySet Then
                        subNode = XMLUtility.AddNode(xmlDoc, appNode, XML_AI_PORT)
                        XMLUtility.AddNode(xmlDoc, subNode, XML_APPL_ITEM_KEY, oAIP.Key)
                        XMLUtility.AddNode(xmlDoc, subNode, XML_APPL_ITEM_TYPE, oAIP.SignalType.ID)
                    End If
                End If
            Next
        End If

        '******* Aggingo al nodo generale il sistema muisura di questa sessione di lavoro.
        ' MeasureSystem has aliases (US = IMPERIAL = USCustomary ...), so ToString may give any of
        ' them; LoadFromXml takes the name "US".
        XMLUtility.AddNode(xmlDoc, parentNode, XML_UNIT_SYSTEM, If(moSession.SystemOfMeasure = UoM.MeasureSystem.US, "US", moSession.SystemOfMeasure.ToString))
    End Sub

    ''' <summary>
    ''' Watches without a value are not written at all. Direction is stored as the integer of Mode,
    ''' which pGetSimulDir reads back. The Removed attribute records the flag passed in, and
    ''' pCreateWatch restores the value of a removed entry without recreating its watch.
    ''' </summary>
    Public Sub pSaveSingleWatch(ByVal xmlDoc As System.Xml.XmlDocument, ByVal watchesNode As System.Xml.XmlNode, ByVal oWatch As Watch, ByVal isRemovedItem As Boolean)
        Dim oVal As Value = oWatch.Value

        If Not oVal Is Nothing Then
            Dim watchNode = XMLUtility.AddNode(xmlDoc, watchesNode, XML_ELEM_WATCH)

            XMLUtility.AddAttribute(xmlDoc, watchNode, XML_ATTR_WATCH_TRACKED, oWatch.Tracked.ToString)
            XMLUtility.AddAttribute(xmlDoc, watchNode, XML_ATTR_WATCH_REMOVED, isRemovedItem.ToString)
            XMLUtility.AddNode(xmlDoc, watchNode, XML_ELEM_WATCH_NAME, oWatch.Name)
            XMLUtility.AddNode(xmlDoc, watchNode, XML_ELEM_WATCH_DIRECTION, CInt(oWatch.Mode).ToString)
            XMLUtility.AddNode(xmlDoc, watchNode, XML_ELEM_WATCH_KEY, oWatch.Key)
            ' ItemSNVT holds a type reference chosen by item kind. An Output stores its type's
            ' NumericID. An application item stores its own type's NumericID, or the root struct's
            ' NumericID when it is a field. Any other item stores the string ID of its type info,
            ' which pCreateWatch checks against an AI port's CompList.
            If TypeOf oWatch.Item Is JALBERIO.FX.Objects.Output Then
                XMLUtility.AddNode(xmlDoc, watchNode, XML_ELEM_WATCH_SNVT, CType(oWatch.Item, JALBERIO.FX.Objects.Output).Type.NumericID.ToString)
            ElseIf TypeOf oWatch.Item Is JALBERIO.Common.Items.IApplicationItem Then
                Dim oItem As Object = oWatch.Item
                ' oItem is typed as Object, so IsFieldItem is resolved late-bound at run time.
                If Not oItem.IsFieldItem Then
                    XMLUtility.AddNode(xmlDoc, watchNode, XML_ELEM_WATCH_SNVT, oWatch.Item.GetTypeInfo.NumericID.ToString)
                Else
                    XMLUtility.AddNode(xmlDoc, watchNode, XML_ELEM_WATCH_SNVT, CType(oItem, StructItem).RetrieveRoot.Type.NumericID.ToString)
                End If
            Else
                XMLUtility.AddNode(xmlDoc, watchNode, XML_ELEM_WATCH_SNVT, oWatch.Item.GetTypeInfo.ID)
            End If
            ' Invalid values are stored as the text "Invalid". Numeric values store InternalValue,
            ' and all others store their ToSingle conversion.
            Dim sValueToSave = "Invalid"

            If Not oVal.IsInvalid Then
                '*** Nel caso di type numerico è necessario memorizzare il valore interno
                '*** Per gli enum è necessario memorizzare l'ID (che identifica univoacmente
                '*** la costante enum) e non il valore (poichè costoso da ricavare al momento
                '*** in cui dovrà essere effettuata la selezione).
                If TypeOf oVal Is NumericValue Then
                    Dim dInternalValue As Double = CType(oVal, NumericValue).InternalValue
                    sValueToSave = dInternalValue.ToString
                Else
                    Dim value As Single = oVal.ToSingle
                    sValueToSave = value.ToString
                End If
            End If

            XMLUtility.AddNode(xmlDoc, watchNode, XML_ELEM_WATCH_VALUE, sValueToSave)
        End If

    End Sub

#Region " Private "
    '***************************************************************************
    '  Name: pGetSimulOut 
    '  Description:  Function used to Handle simulation and watch objects being
    '              registered to the Dispatcher.  In traditional non-simulation
    '              plugin applications, the Watch handlers in the SimulationView
    '              and the Watch View are two separate instances of objects.  
    '              This creates a problem because they are then different items
    '              being watched on the screen and they both get reported to the
    '              Dispatcher and two watches are created.  The result being a
    '              duplicate value being displayed for values that are connected
    '              between components. (IE a value on the Analog Output and
    '              connected Equipment Variables Temperature value.)
    '***************************************************************************
    Private Function pGetSimulOut(ByVal item As JALBERIO.FX.ISimulableItem) As JALBERIO.FX.ISimulableOutput
        ' Field items go to their struct root. A root that is an Output inside a macro object is
        ' followed through the connector to its real source, and any other root is used directly.
        ' A connected input returns its root source only when that source is an Output. It returns
        ' Nothing when the source is a device NV or CP, and also when the input is unconnected or
        ' fed by anything else. An Output resolves through GetOutputSource, and any other item is
        ' returned unchanged.
        Dim outVal As JALBERIO.FX.ISimulableOutput = Nothing
        Dim objOutput As Object
        Dim objInput As Input
        Dim objSource As Object
        Dim gItem As Object
        If TypeOf item Is IFieldItem Then
            gItem = item
            objOutput = CType(gItem, StructItem).RetrieveRoot
            If TypeOf objOutput Is Output AndAlso TypeOf CType(objOutput, Output).ContainerObject Is IMacroObject Then
                outVal = Connector.GetOutputSource(CType(objOutput, JALBERIO.FX.ITarget))
            Else
                outVal = objOutput
            End If
        ElseIf TypeOf item Is Input Then
            objInput = item
            If objInput.Connected Then
                objSource = Connector.GetRootSource(objInput)
                If TypeOf objSource Is DeviceNV Or TypeOf objSource Is DeviceCP Then
                    Return Nothing
                Else
                    If TypeOf objSource Is Output Then
                        outVal = objSource
                    End If
                End If
            End If
        ElseIf TypeOf item Is Output Then
            Dim objOut As Output = Connector.GetOutputSource(item)
            outVal = objOut
        Else
            outVal = item
        End If


        Return outVal

    End Function

  ''' <summary>
  ''' For a field item, RetrieveRoot is called on the field and then again on the result, and that
  ''' final object is written to the dispatcher. Any other item is returned unchanged.
  ''' </summary>
  Private Function pGetSimulInput(ByVal item As JALBERIO.FX.ISimulableItem) As JALBERIO.FX.ISimulableInput
    Dim gItem As Object
    If TypeOf item Is IFieldItem Then
      gItem = item
      gItem = CType(gItem, StructItem).RetrieveRoot
      Return CType(gItem, StructItem).RetrieveRoot
    Else
      Return item
    End If
  End Function

  ''' <summary>
  ''' Reads ItemKey and ItemSNVT first, so both elements must be present with text. An AIPort entry
  ''' takes the signal type from the matching port's CompList by ID, marks it externally set and
  ''' resets the port to its default value. If the ID is not in the list, the port is left as it is.
  ''' An AppItem entry rebuilds the NV type and restores its value from an existing watch.
  ''' </summary>
  Private Sub pApplySettings(ByVal appItem As XmlNode)
    Dim oKey As String = appItem.SelectSingleNode(XML_APPL_ITEM_KEY).FirstChild.Value
    Dim sType As String = appItem.SelectSingleNode(XML_APPL_ITEM_TYPE).FirstChild.Value
    Select Case appItem.Name
      Case XML_AI_PORT
        Dim ports As Ports.Ports = moSession.Application.Ports
        If Not ports Is Nothing Then
          Dim oPort As SWPort
          For Each oPort In ports
            If TypeOf oPort Is AIPort Then
              Dim oAIP As AIPort = oPort
              If oKey = oPort.Key Then
                Dim oType As JALBERIO.Common.Signals.SignalType = Nothing
                If Not oAIP.CompList Is Nothing Then
                  oType = oAIP.CompList.Find(Function(s) s.ID = sType)
                End If
                If Not oType Is Nothing Then
                  oPort.SignalType = oType
                  oAIP.IsTypeExternallySet = True
                  oPort.ResetToDefault()
                End If
              End If
            End If
          Next
        End If
      Case XML_APPL_ITEM
        Dim oType As JALBERIO.Common.Types.Type
        ' The application profile is cast to DeviceProfile. A NV's type is built from the stored
        ' NumericID only when it has none yet. Struct types also rebuild the NV's fields and reset
        ' it to invalid.
        For Each oDeviceItem As DeviceNV In CType(moSession.Application.Profile, DeviceProfile).NVs
          If oKey = oDeviceItem.Key Then
            If oDeviceItem.Type Is Nothing Then
              oType = moTypeBuilder.Build(sType)
              oDeviceItem.Type = oType
              If TypeOf oType Is StructType Then
                oDeviceItem.ResetFields(CType(oType, StructType).Fields)
                oDeviceItem.Key = oDeviceItem.Key
                oDeviceItem.ResetToInvalid()
              End If
            End If
            Dim watch As Watch

            ' oType is assigned only when a type was built above. If the NV already had a type,
            ' oType stays Nothing here, and the watch is looked up on the NV itself rather than on
            ' its fields.
            If TypeOf oType Is StructType Then
              watch = pFindFieldWatch(oDeviceItem.Fields)
            Else
              watch = pGetWatch(oDeviceItem)
            End If
            ' With no watch found, the NV is made invalid; otherwise it takes the watch's current
            ' value.
            If watch Is Nothing Then
              oDeviceItem.ResetToInvalid()
            Else
              oDeviceItem.Value = watch.Value
            End If
          End If
        Next
    End Select
  End Sub

  ''' <summary>
  ''' Depth-first over the fields. The first scalar field met ends the search and returns its watch
  ''' or Nothing, while a nested struct ends it only when it yields a watch. For fields [a, b] with
  ''' a watch only on b, the result is Nothing.
  ''' </summary>
  Private Function pFindFieldWatch(ByVal oFields As JALBERIO.Common.Items.IFieldItems) As Watch
    Dim oField As JALBERIO.Common.Items.IFieldItem
    Dim subWatch As Watch

    For Each oField In oFields
      If TypeOf oField.Type Is JALBERIO.Common.Types.StructType Then
        subWatch = pFindFieldWatch(CType(oField, JALBERIO.Common.Items.IStructItem).Fields)
        If Not subWatch Is Nothing Then
          Return subWatch
        End If
      Else
        Return pGetWatch(oField)
      End If
    Next
    Return Nothing
  End Function

  ''' <summary>
  ''' Boolean.Parse accepts the "True"/"False" text that SaveOnXml writes. A missing attribute
  ''' yields an empty string and Parse throws. If a child element appears more than once, the last
  ''' one wins.
  ''' </summary>
  Private Sub pCreateWatch(ByVal watchNode As XmlNode, ByVal basket As Basket)
    Dim elem As XmlElement = CType(watchNode, XmlElement)
    Dim tracked As Boolean = Boolean.Parse(elem.GetAttribute(XML_ATTR_WATCH_TRACKED))
    Dim removed As Boolean = Boolean.Parse(elem.GetAttribute(XML_ATTR_WATCH_REMOVED))
    Dim oName As String = Nothing
    Dim oDir As eSimulDir
    Dim oKey As String = Nothing
    Dim sType = ""
    Dim oVal As String = Nothing

    For Each subNode As XmlNode In watchNode.ChildNodes
      If Not (subNode.NodeType = System.Xml.XmlNodeType.Comment) Then
        Select Case subNode.Name
          Case XML_ELEM_WATCH_NAME
            oName = subNode.FirstChild.Value
          Case XML_ELEM_WATCH_DIRECTION
            oDir = pGetSimulDir(subNode.FirstChild.Value)
          Case XML_ELEM_WATCH_KEY
            oKey = subNode.FirstChild.Value
          Case XML_ELEM_WATCH_SNVT
            sType = subNode.FirstChild.Value
          Case XML_ELEM_WATCH_VALUE
            oVal = subNode.FirstChild.Value
        End Select
      End If
    Next

    ' The item is found by key in the application. An unknown key drops the entry without error.
    Dim oItem As JALBERIO.FX.ISimulableItem = ItemValuesManager.GetSimItem(moSession.Application, oKey)

    If Not oItem Is Nothing Then
      If TypeOf oItem Is Output Then
        ItemValuesManager.SetType(CType(oItem, Output), moTypeBuilder)
      End If

      ' A watch is restored only if the item has type info. For an AI port whose CompList exists,
      ' the stored type ID must also be in that list. A device item must be connected, or its
      ' struct root must be when the item is a field.
      Dim bCanAddWatch As Boolean = Not (oItem.GetTypeInfo Is Nothing)
      If TypeOf oItem Is AIPort Then
        Dim oAIP As AIPort = CType(oItem, AIPort)
        If Not oAIP.CompList Is Nothing Then
          bCanAddWatch = Not (oAIP.CompList.Find(Function(s) s.ID = sType) Is Nothing)
        End If
      End If
      If bCanAddWatch AndAlso TypeOf oItem Is DeviceItem Then
        Dim oDItem As Object = oItem
        If oDItem.IsFieldItem() Then
          '*** Nel caso in cui si stia creando un linked watch su di un field appartenente
          '*** ad un item di tipo struttura, effettuo un test sull'esposizione della
          '*** struttura (quindi del punto padre del field) e non sul field.
          bCanAddWatch = CType(CType(oDItem, StructItem).RetrieveRoot, DeviceItem).IsConnected
        Else
          bCanAddWatch = oDItem.IsConnected
        End If
      End If
      If bCanAddWatch Then
        ' The saved value is restored whenever the item qualifies, using moUnitSystem. Only
        ' entries not flagged Removed get a watch; a Removed="True" entry sets the item's value
        ' and nothing more.
        ItemValuesManager.SetValue(oItem, oVal, moUnitSystem)
        If Not removed Then
          Dim w As Watch = AddWatch(oItem, oDir, basket.Key, oName)
        End If
      End If
    End If
  End Sub

  ''' <summary>
  ''' "1" maps to Input and "0" to Output. Any other text leaves the function without a Return, so
  ''' the enum's default (zero) value comes back.
  ''' </summary>
  Private Function pGetSimulDir(ByVal direction As String) As eSimulDir
    Select Case direction
      Case "1"
        Return eSimulDir.Input
      Case "0"
        Return eSimulDir.Output
      Case Else
    End Select

  End Function

  ''' <summary>
  ''' Walks baskets in collection order and returns the first watch whose Item is the same object
  ''' reference, or Nothing when none matches.
  ''' </summary>
  Private Function pGetWatch(ByVal item As JALBERIO.FX.ISimulableItem) As Watch
    Dim w As Watch

    For Each basket As Basket In moSession.WatchBaskets
      For Each w In basket.Watches
        If w.Item Is item Then
          Return w
        End If
      Next
    Next

    Return Nothing
  End Function

#End Region

End Class
