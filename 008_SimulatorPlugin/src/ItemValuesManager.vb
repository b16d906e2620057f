' Keeps a record of simulable items whose values have been changed, one per item key, so they can
' be written back to a simulator dispatcher, saved into an XML document and restored from it
' later. When values are restored, keys are resolved against the device application set by
' LoadApplication, so that call must come before LoadFromXml. Shared helpers find an item by key
' across profile variables, configuration properties, ports and native or macro objects,
' descending into struct fields and nested macros. Other shared helpers read and write item values
' from text and map each item kind to a simulation direction.
Imports System.Xml
Imports JALBERIO
Imports JALBERIO.Common
Imports JALBERIO.Common.Types
Imports JALBERIO.Common.UoM
Imports JALBERIO.FX
Imports JALBERIO.FX.Applications
Imports JALBERIO.FX.Objects
Imports JALBERIO.FX.Types
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Utilities

Friend Class ItemValuesManager
    ''' <summary>
    ''' Holds one entry per item key. Registering the same key again replaces the stored item
    ''' instead of adding a second entry.
    ''' </summary>
    Private m_changhedItems As New Dictionary(Of String, JALBERIO.FX.ISimulableItem)
    ''' <summary>
    ''' Lookup source for LoadFromXml. GetSimItem dereferences it directly, so it must be set before
    ''' any values are restored.
    ''' </summary>
    Private m_devApp As DeviceApplication = Nothing
    ''' <summary>
    ''' Unit system given to numeric values restored by LoadFromXml. It defaults to SI until the
    ''' property is set.
    ''' </summary>
    Private m_unit As MeasureSystem = MeasureSystem.SI

    Friend Sub LoadApplication(ByVal app As DeviceApplication)
        m_devApp = app
    End Sub

    Public Property UnitsSystem() As MeasureSystem
        Get
            Return m_unit
        End Get
        Set(ByVal value As MeasureSystem)
            m_unit = value
        End Set
    End Property

    ' Gestione dei valori cambiati
    Public Sub ChangeItemValue(ByVal oItem As JALBERIO.FX.ISimulableItem)
        pRegisterChangedValue(oItem)
    End Sub

    ''' <summary>
    ''' Returns the dictionary's own enumerator, not a copy. Registering a change while a caller is
    ''' still enumerating invalidates it, as with any .NET Dictionary enumerator.
    ''' </summary>
    Public Function GetChangedValues() As Dictionary(Of String, JALBERIO.FX.ISimulableItem).Enumerator
        Return m_changhedItems.GetEnumerator
    End Function

    ''' <summary>
    ''' The dictionary is not cleared here. Each recorded item that implements ISimulableInput is
    ''' written to the dispatcher again, and items of other kinds are skipped.
    ''' </summary>
    Public Sub ResetAllChangedItems(ByVal moDispatcher As FXSimulatorEngine.Dispatcher)
        Dim enuCHI As Dictionary(Of String, JALBERIO.FX.ISimulableItem).Enumerator = m_changhedItems.GetEnumerator
        While enuCHI.MoveNext
            Dim kvp As KeyValuePair(Of String, JALBERIO.FX.ISimulableItem) = enuCHI.Current
            Dim item As JALBERIO.FX.ISimulableItem = kvp.Value
            If TypeOf (item) Is JALBERIO.FX.ISimulableInput Then
                moDispatcher.WriteInput(CType(item, JALBERIO.FX.ISimulableInput))
            End If
        End While
    End Sub

    Public Sub SaveOnXml(ByVal xmlDoc As XmlDocument, ByVal parentNode As XmlNode)
        ' With no changes no ChangedValues node is written, and LoadFromXml reads a missing node
        ' as nothing to restore.
        If m_changhedItems.Count > 0 Then
            Dim parentXMLement As XmlNode = XMLUtility.AddNode(xmlDoc, parentNode, "ChangedValues")
            Dim enuCHI As Dictionary(Of String, JALBERIO.FX.ISimulableItem).Enumerator = m_changhedItems.GetEnumerator
            While enuCHI.MoveNext
                Dim kvp As KeyValuePair(Of String, JALBERIO.FX.ISimulableItem) = enuCHI.Current
                ' Each change becomes an Item element carrying Key and Value attributes, which
                ' LoadFromXml reads back by the same names.
                Dim xmlEl As XmlElement = XMLUtility.AddNode(xmlDoc, parentXMLement, "Item")
                xmlEl.SetAttribute("Key", kvp.Key)
                Dim oValue As Value = kvp.Value.GetValue
                Dim vStr As String
                ' Numeric values are stored as the text of their InternalValue, while all other
                ' values use ToString. SetValue later passes that text to Converter.GetValue with
                ' the item's type.
                If TypeOf oValue Is NumericValue Then
                    Dim vNum As NumericValue = CType(oValue, NumericValue)
                    vStr = vNum.InternalValue.ToString
                Else
                    vStr = oValue.ToString
                End If
                xmlEl.SetAttribute("Value", vStr)
            End While
        End If
    End Sub

    ''' <summary>
    ''' The returned value is simply m_unit, captured before the loop. Restored numbers are tagged
    ''' with m_unit rather than any unit read from the XML.
    ''' </summary>
    Friend Function LoadFromXml(ByVal node As XmlNode) As MeasureSystem
        Dim result As MeasureSystem = m_unit
        ' recupera eventuali variabili salvate
        Dim parentChangesValues As XmlNode = node.SelectSingleNode("ChangedValues")
        If Not parentChangesValues Is Nothing Then
            For Each nodeChange As XmlElement In parentChangesValues.ChildNodes
                Dim key As String = nodeChange.GetAttribute("Key")
                Dim sValue As String = nodeChange.GetAttribute("Value")
                Dim simItem As JALBERIO.FX.ISimulableItem = GetSimItem(m_devApp, key)
                ' Keys that no longer resolve to an item, or items without type info, are skipped
                ' without notice.
                If Not simItem Is Nothing AndAlso Not simItem.GetTypeInfo Is Nothing Then
                    SetValue(simItem, sValue, m_unit)
                    ' Re-registering each restored item makes it part of the next SaveOnXml and
                    ' ResetAllChangedItems.
                    ChangeItemValue(simItem)
                End If
            Next
        End If
        Return result
    End Function

    ''' <summary>
    ''' The key comes from IApplicationItem.Key first and SWPort.Key otherwise. Items of neither
    ''' kind, or with an empty key, are never recorded.
    ''' </summary>
    Private Sub pRegisterChangedValue(ByVal oItem As JALBERIO.FX.ISimulableItem)
        Dim sKey As String = ""
        If TypeOf oItem Is Items.IApplicationItem Then
            Dim odApp As Items.IApplicationItem = CType(oItem, Items.IApplicationItem)
            sKey = odApp.Key
        ElseIf TypeOf oItem Is SWPort Then
            Dim oPort As SWPort = CType(oItem, SWPort)
            sKey = oPort.Key
        End If

        If sKey <> "" Then
            If m_changhedItems.ContainsKey(sKey) Then
                m_changhedItems.Item(sKey) = oItem
            Else
                m_changhedItems.Add(sKey, oItem)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Works on the output that actually feeds out, as resolved by Connector.GetOutputSource, not
    ''' on out itself. The type is built from TypeID only if none is set yet. The value is reset
    ''' when it is missing, and always reset for struct types: to invalid if the type has an invalid
    ''' state, otherwise to its default.
    ''' </summary>
    Public Shared Sub SetType(ByVal out As Output, ByVal oTypeBuilder As TypeBuilderEx)
        Dim outSource As Output = Connector.GetOutputSource(out)
        If outSource.Type Is Nothing Then
            Dim oType As Common.Types.Type = oTypeBuilder.Build(outSource.TypeID)
            outSource.Type = oType
        End If
        If outSource.Value Is Nothing Or TypeOf outSource.Type Is Common.Types.StructType Then
            Dim oType As Common.Types.Type = outSource.Type
            If oType.HasInvalid Then
                outSource.ResetToInvalid()
            Else
                outSource.ResetToDefault()
            End If
        End If
    End Sub

    ''' <summary>
    ''' Never hands back a missing value when the item can create one. Application items are reset
    ''' to invalid and ports to default before the value is read again.
    ''' </summary>
    Public Shared Function GetItemValue(ByVal oItem As JALBERIO.FX.ISimulableItem) As Value
        Dim oVal As Value = oItem.GetValue
        If oVal Is Nothing Then
            If TypeOf oItem Is JALBERIO.Common.Items.IApplicationItem Then
                ' The call goes through Object, so ResetToInvalid is bound at run time on the
                ' concrete item.
                CType(oItem, Object).ResetToInvalid()
                oVal = oItem.GetValue
            ElseIf TypeOf oItem Is SWPort Then
                CType(oItem, SWPort).ResetToDefault()
                oVal = oItem.GetValue
            End If
        End If
        ' An output inside a macro object reports its source output's value. That source is reset
        ' to invalid only when it has no value yet.
        If TypeOf oItem Is Output Then
            Dim out As Output = CType(oItem, Output)
            ' For outputs inside a macro object, the returned value always comes from the source
            ' output, replacing whatever was read above.
            If TypeOf out.ContainerObject Is MacroObject Then
                '' prende il valore dell'output sorgente
                Dim outSource As Output = JALBERIO.FX.Objects.Connector.GetOutputSource(CType(out, JALBERIO.FX.ITarget))
                If outSource.GetValue Is Nothing Then
                    outSource.ResetToInvalid()
                End If
                oVal = outSource.GetValue
            End If
        End If
        Return oVal
    End Function

    ''' <summary>
    ''' The literal text "Invalid" becomes the type's invalid value through Converter.GetInvalid.
    ''' Any other text, for example "21.5", goes to Converter.GetValue with the item's type. Each
    ''' newly built numeric value is tagged with oUnit. Items that are neither application items nor
    ''' ports only raise a message box.
    ''' </summary>
    Public Shared Sub SetValue(ByVal item As JALBERIO.FX.ISimulableItem, ByVal value As String, ByVal oUnit As MeasureSystem)
        Dim oVal As Value = item.GetValue
        If TypeOf oVal Is NumericValue Then
            ' This tags the current value object before it is replaced below, so any other holder
            ' of that object also sees the new unit.
            CType(oVal, NumericValue).System = oUnit
        End If
        If TypeOf item Is JALBERIO.Common.Items.IApplicationItem Then
            If TypeOf item Is Output Then
                Dim outDevice As Output = CType(item, Output)
                If value <> "Invalid" Then
                    outDevice.Value = Items.Converter.GetValue(CType(outDevice.Type, Common.Types.IType), value)
                Else
                    outDevice.Value = Items.Converter.GetInvalid(CType(outDevice.Type, Common.Types.IType))
                End If
                If TypeOf outDevice.Value Is NumericValue Then
                    CType(outDevice.Value, NumericValue).System = oUnit
                End If
                ' The new value is copied to the feeding output so that readers through
                ' GetItemValue see it. Field items are excluded and keep the value only on
                ' themselves.
                Dim outSource As Output = JALBERIO.FX.Objects.Connector.GetOutputSource(CType(outDevice, JALBERIO.FX.ITarget))
                If Not outDevice.IsFieldItem Then
                    outSource.Value = outDevice.Value
                End If
            Else
                ' Other application items have no shared typed Value member here, so Value and
                ' Type are reached through late binding on Object.
                Dim itemToSet As Object = item
                If value <> "Invalid" Then
                    itemToSet.Value = Items.Converter.GetValue(CType(itemToSet.Type, Common.Types.IType), value)
                Else
                    itemToSet.Value = Items.Converter.GetInvalid(CType(itemToSet.Type, Common.Types.IType))
                End If
                If TypeOf itemToSet.Value Is NumericValue Then
                    CType(itemToSet.Value, NumericValue).System = oUnit
                End If
            End If
        ElseIf TypeOf item Is SWPort Then
            ' Ports are converted with their SignalType, and the unit is set before the value is
            ' assigned.
            Dim vVal As IValue = Items.Converter.GetValue(CType(CType(item, SWPort).SignalType, Common.Types.IType), value)
            If TypeOf vVal Is NumericValue Then
                CType(vVal, NumericValue).System = oUnit
            End If
            CType(item, SWPort).Value = vVal
        Else
            MsgBox("WatchManager_LoadFromXml: pSetValue, item not found!!")
        End If
    End Sub

    ''' <summary>
    ''' The search order is profile variables, configuration properties, ports and then application
    ''' objects, and the first match wins. A struct-typed item is searched only through its fields,
    ''' so its own key never matches, only the keys of its leaf fields. A null result means the key
    ''' is unknown in this application.
    ''' </summary>
    Public Shared Function GetSimItem(ByVal devApp As DeviceApplication, ByVal key As String) As JALBERIO.FX.ISimulableItem
        ' vede se è una variabile
        If Not devApp.Profile Is Nothing Then
            For Each nv As Profiles.DeviceNV In CType(devApp.Profile, Profiles.DeviceProfile).NVs
                If TypeOf nv.Type Is Common.Types.StructType Then
                    Dim itemFind As JALBERIO.FX.ISimulableItem = pGetSimFieldItem(CType(nv, Items.StructItem).Fields, key)
                    If Not itemFind Is Nothing Then
                        Return itemFind
                    End If
                Else
                    If CType(nv, Items.StructItem).Key = key Then
                        Return nv
                    End If
                End If
            Next
            For Each cp As Profiles.DeviceCP In CType(devApp.Profile, Profiles.DeviceProfile).CPs
                If TypeOf cp.Type Is Common.Types.StructType Then
                    Dim itemFind As JALBERIO.FX.ISimulableItem = pGetSimFieldItem(CType(cp, Items.StructItem).Fields, key)
                    If Not itemFind Is Nothing Then
                        Return itemFind
                    End If
                Else
                    If CType(cp, Items.StructItem).Key = key Then
                        Return cp
                    End If
                End If
            Next
        End If
        ' vede se è una porta
        If Not devApp.Ports Is Nothing Then
            For Each port As SWPort In devApp.Ports
                If port.Key = key Then
                    Return port
                End If
            Next
        End If
        'vede se una proprietà di un object
        If Not devApp.AppObjects Is Nothing Then
            ' Native objects are scanned directly. Every other object is treated as a macro object
            ' and searched recursively.
            For Each appObj As AppObject In devApp.AppObjects
                If TypeOf appObj Is JALBERIO.FX.Objects.NativeObject Then
                    If appObj.Inputs Is Nothing = False Then
                        ' Inputs are compared by their own key with no descent into fields, unlike
                        ' outputs.
                        For Each inputItem As Input In appObj.Inputs
                            If CType(inputItem, Items.StructItem).Key = key Then
                                Return inputItem
                            End If
                        Next
                    End If
                    For Each outputItem As Output In appObj.Outputs
                        If TypeOf outputItem.Type Is Common.Types.StructType Then
                            Dim itemFind As JALBERIO.FX.ISimulableItem = pGetSimFieldItem(CType(outputItem, Items.StructItem).Fields, key)
                            If Not itemFind Is Nothing Then
                                Return itemFind
                            End If
                        Else
                            If CType(outputItem, Items.StructItem).Key = key Then
                                Return outputItem
                            End If
                        End If
                    Next
                Else 'macro object
                    Dim itemFind As JALBERIO.FX.ISimulableItem = pGetSimMacroItem(CType(appObj, MacroObject), key)
                    If Not itemFind Is Nothing Then
                        Return itemFind
                    End If
                End If
            Next
        End If

        Return Nothing
    End Function

    ''' <summary>
    ''' Field items take the direction of their root item, found recursively. If nothing matches, or
    ''' the root is not simulable, the function ends without Return and yields the default value of
    ''' eSimulDir.
    ''' </summary>
    Public Shared Function RetrieveSimulDir(ByVal item As JALBERIO.FX.ISimulableItem) As eSimulDir
        If TypeOf item Is Profiles.DeviceNV Then
            Dim nv As Profiles.DeviceNV = CType(item, Profiles.DeviceNV)
            If nv.Direction = JALBERIO.Common.Items.eDirection.Input Then
                Return FX.eSimulDir.Input
            Else
                Return FX.eSimulDir.Output
            End If
        ElseIf TypeOf item Is Profiles.DeviceCP Then
            ' Configuration properties always count as inputs, and object inputs count as outputs.
            Return eSimulDir.Input
        ElseIf TypeOf item Is Objects.Input Then
            Return eSimulDir.Output
        ElseIf TypeOf item Is Objects.Output Then
            Dim outputItem As Objects.Output = CType(item, Objects.Output)
            ' Outputs that can be written from the display are reported as both input and output.
            If outputItem.DisplayWritable Then
                Return eSimulDir.InpOut
            Else
                Return eSimulDir.Output
            End If
        ElseIf TypeOf item Is Applications.Ports.AIPort Then
            Return eSimulDir.Input
        ElseIf TypeOf item Is Applications.Ports.DIPort Then
            Return eSimulDir.Input
        ElseIf TypeOf item Is Applications.Ports.AOPort Then
            Return eSimulDir.Output
        ElseIf TypeOf item Is Applications.Ports.DOPort Then
            Return eSimulDir.Output
        ElseIf TypeOf item Is Items.IFieldItem Then
            Dim field As Object = item
            Dim rootItem As Object = CType(field, Items.StructItem).RetrieveRoot
            If TypeOf rootItem Is JALBERIO.FX.ISimulableItem Then
                Return RetrieveSimulDir(CType(rootItem, JALBERIO.FX.ISimulableItem))
            Else
            End If
        Else
        End If
    End Function

    ''' <summary>
    ''' The macro's own inputs and outputs are checked first, then its contained objects in order,
    ''' going depth first into nested macros. The first match ends the whole search.
    ''' </summary>
    Private Shared Function pGetSimMacroItem(ByVal macroObj As MacroObject, ByVal key As String) As JALBERIO.FX.ISimulableItem
        If CType(macroObj, AppObject).Inputs Is Nothing = False Then
            For Each inputItem As Input In CType(macroObj, AppObject).Inputs
                If CType(inputItem, Items.StructItem).Key = key Then
                    Return inputItem
                End If
            Next
        End If
        If Not CType(macroObj, AppObject).Outputs Is Nothing Then
            For Each outputItem As Output In CType(macroObj, AppObject).Outputs
                If TypeOf outputItem.Type Is Common.Types.StructType Then
                    Dim itemFind As JALBERIO.FX.ISimulableItem = pGetSimFieldItem(CType(outputItem, Items.StructItem).Fields, key)
                    If Not itemFind Is Nothing Then
                        Return itemFind
                    End If
                Else
                    If CType(outputItem, Items.StructItem).Key = key Then
                        Return outputItem
                    End If
                End If
            Next
        End If
        For Each appObj As AppObject In macroObj.AppObjects
            If TypeOf appObj Is JALBERIO.FX.Objects.NativeObject Then
                If appObj.Inputs Is Nothing = False Then
                    For Each inputItem As Input In appObj.Inputs
                        If CType(inputItem, Items.StructItem).Key = key Then
                            Return inputItem
                        End If
                    Next
                End If
                For Each outputItem As Output In appObj.Outputs
                    If TypeOf outputItem.Type Is Common.Types.StructType Then
                        Dim itemFind As JALBERIO.FX.ISimulableItem = pGetSimFieldItem(CType(outputItem, Items.StructItem).Fields, key)
                        If Not itemFind Is Nothing Then
                            Return itemFind
                        End If
                    Else
                        If CType(outputItem, Items.StructItem).Key = key Then
                            Return outputItem
                        End If
                    End If
                Next
            Else
                Dim itemFind As JALBERIO.FX.ISimulableItem = pGetSimMacroItem(CType(appObj, MacroObject), key)
                If Not itemFind Is Nothing Then
                    Return itemFind
                End If
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Goes down through nested struct fields and matches only non-struct leaves. For example, a
    ''' key that belongs to a field inside a struct field is found two levels down. Item.Type is
    ''' read through late binding because items are iterated as Object.
    ''' </summary>
    Private Shared Function pGetSimFieldItem(ByVal fieldItems As Items.IFieldItems, ByVal key As String) As JALBERIO.FX.ISimulableItem
        For Each item As Object In fieldItems
            If TypeOf item.Type Is Common.Types.StructType Then
                Dim itemFind As JALBERIO.FX.ISimulableItem = pGetSimFieldItem(CType(item, Items.IStructItem).Fields, key)
                If Not itemFind Is Nothing Then
                    Return itemFind
                End If
            Else
                If CType(item, Items.StructItem).Key = key Then
                    Return CType(item, JALBERIO.FX.ISimulableItem)
                End If
            End If
        Next
        Return Nothing
    End Function
End Class
