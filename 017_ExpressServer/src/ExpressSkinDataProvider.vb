' Resolves reference strings from skin pages into live application items and wraps each one in a
' cached skin variable. RetrieveItem parses the reference into an APDRefUri. _retrieveItem then
' picks a path by its level (network, device or object) and its type (whole point or field point),
' and the helpers search the network profile or device profiles, going down into struct fields
' when sub-indexes are given. SetApplication and SetVariables must be called before RetrieveItem,
' since the lookup reads _app and the cache in _skinVars; SetTempVariables is optional. The
' current measure system lives in _eUoMSet, is handed to each new variable and is pushed to all
' cached ones when it changes.
Imports JALBERIO.Common.Application
Imports JALBERIO.Skin.RefUri
Imports JALBERIO.Common.Items

''' <summary>
''' Implements IDataProvider so callers can ask for items by reference string and set the unit
''' system.
''' </summary>
Public Class ExpressSkinDataProvider
    Implements JALBERIO.Common.Items.Providers.IDataProvider

    ''' <summary>
    ''' Holds the network profile and device applications that _retrieveItem searches; it stays
    ''' Nothing until SetApplication runs.
    ''' </summary>
    Private _app As JALBERIO.Common.Express.IExpressApplication
    ''' <summary>
    ''' Every skin variable created in RetrieveItem receives this value, and the UnitsOfMeasure
    ''' setter rewrites it.
    ''' </summary>
    Private _eUoMSet As JALBERIO.Common.UoM.MeasureSystem
    Private Const OBJ_INVALID As String = "!"

#Region "Variables"
    ''' <summary>
    ''' Cache of skin variables looked up by reference ID; RetrieveItem reuses an entry when there
    ''' is one and adds one otherwise.
    ''' </summary>
    Private _skinVars As SkinVariables
    ''' <summary>
    ''' Each element is read as a TempSkinVariable, and its stored string value overrides the live
    ''' item value on retrieval.
    ''' </summary>
    Private _tempSkinVars As SkinVariables
#End Region

    Friend Sub SetApplication(ByVal app As JALBERIO.Common.Express.IExpressApplication)
        _app = app
    End Sub

    Friend Sub SetVariables(ByVal skinVars As SkinVariables)
        _skinVars = skinVars
    End Sub

    Friend Sub SetTempVariables(ByVal skinVars As SkinVariables)
        _tempSkinVars = skinVars
    End Sub

#Region "Retrieve item"

    ''' <summary>
    ''' Converts the URI's indexes to Int16, where Convert.ToInt16 throws OverflowException above
    ''' 32767, and then chooses the lookup by level. At each level a CpPoint returns the whole item,
    ''' while a CpFieldPoint passes the converted sub-indexes down to reach a field. Any path that
    ''' finds nothing leaves the result as Nothing.
    ''' </summary>
    Private Function _retrieveItem(ByVal refUri As APDRefUri) As IApplicationItem
        Dim aSubIndexes As Int16()
        Dim myItem As IApplicationItem = Nothing
        Dim iDev As Int16
        Dim iIndex As Int16
        Dim appObj As JALBERIO.FX.Objects.AppObject
        Dim devProfile As IDeviceProfile
        Select Case refUri.Level
            Case APDRefUri.APDRequestLevel.Network
                iIndex = Convert.ToInt16(refUri.Index)
                If refUri.Type = APDRefUri.APDRequestType.CpPoint Then
                    myItem = _retrieveItemFromNetwork(_app.NetworkProfile, JALBERIO.FX.eVarType.NETWORK_ITEM, iIndex, Nothing)
                ElseIf refUri.Type = APDRefUri.APDRequestType.CpFieldPoint Then
                    aSubIndexes = _convertArray(refUri.SubIndexes)
                    myItem = _retrieveItemFromNetwork(_app.NetworkProfile, JALBERIO.FX.eVarType.NETWORK_ITEM, iIndex, aSubIndexes)
                Else
                    MsgBox("ExpressSkinDataProvider_retrieveItem: network item type to manage")
                End If

            Case APDRefUri.APDRequestLevel.Device
                iDev = Convert.ToInt16(refUri.DeviceIndex)
                ' The device index is a zero-based position in DeviceApplications, not a stored
                ' ID.
                devProfile = _retrieveDeviceProfile(_app.DeviceApplications, iDev)
                iIndex = Convert.ToInt16(refUri.Index)
                If refUri.Type = APDRefUri.APDRequestType.CpPoint Then
                    myItem = _retrieveItemFromDeviceProfile(devProfile, iIndex, Nothing)
                ElseIf refUri.Type = APDRefUri.APDRequestType.CpFieldPoint Then
                    aSubIndexes = _convertArray(refUri.SubIndexes)
                    myItem = _retrieveItemFromDeviceProfile(devProfile, iIndex, aSubIndexes)
                Else
                    MsgBox("ExpressSkinDataProvider_retrieveItem: device item type to manage")
                End If

            Case APDRefUri.APDRequestLevel.Object
                iDev = Convert.ToInt16(refUri.DeviceIndex)
                Dim iObj As Int16 = Convert.ToInt16(refUri.ObjectIndex)
                appObj = _retrieveAppObject(_app.DeviceApplications, iDev, iObj)
                iIndex = Convert.ToInt16(refUri.Index)
                If refUri.Type = APDRefUri.APDRequestType.CpPoint Then
                    myItem = _retrieveItemFromAppObj(appObj, iIndex, Nothing)
                ElseIf refUri.Type = APDRefUri.APDRequestType.CpFieldPoint Then
                    aSubIndexes = _convertArray(refUri.SubIndexes)
                    myItem = _retrieveItemFromAppObj(appObj, iIndex, aSubIndexes)
                Else
                    MsgBox("ExpressSkinDataProvider_retrieveItem: object item type to manage")
                End If
            Case Else
                MsgBox("ExpressSkinDataProvider_retrieveItem: item level to manage")
        End Select

        Return myItem
    End Function

    ''' <summary>
    ''' Only permanent network items can match. The first permanent item whose Index equals index is
    ''' returned, so later items with the same index are never reached. A Nothing profile or no
    ''' match gives Nothing.
    ''' </summary>
    Private Function _retrieveItemFromNetwork(ByVal netProfile As JALBERIO.Common.Network.INetworkProfile, _
                                              ByVal varType As JALBERIO.FX.eVarType, _
                                              ByVal index As Int16, _
                                              ByVal subIndexes As Int16()) As IApplicationItem
        If netProfile IsNot Nothing Then
            If varType = JALBERIO.FX.eVarType.NETWORK_ITEM Then
                For Each netItem In netProfile.NetworkItems
                    If netItem.IsPermanent AndAlso netItem.Index = index Then
                        If subIndexes Is Nothing Then
                            Return netItem
                        Else
                            Return _retrieveField(netItem, subIndexes)
                        End If
                    End If
                Next
            ElseIf varType = JALBERIO.FX.eVarType.UNDEFINED Then
                MsgBox("ExpressSkinDataProvider_retrieveItemFromNetwork: type to manage")
            End If
        End If
        Return Nothing
    End Function

    ''' <summary>
    ''' Counts positions from zero while walking the list, so index 2 returns the profile of the
    ''' third application. A negative or too large index runs past the end and gives Nothing.
    ''' </summary>
    Private Function _retrieveDeviceProfile(ByVal devApps As List(Of IDeviceApplication), ByVal index As Int16) As IDeviceProfile
        Dim devIndex As Int16
        For Each devApp In devApps
            If devIndex = index Then
                Return CType(devApp.Profile, IDeviceProfile)
            End If
            devIndex += 1
        Next
        Return Nothing
    End Function

    Private Function _retrieveAppObject(ByVal devApps As List(Of IDeviceApplication), _
                                        ByVal devindex As Int16, _
                                        ByVal objindex As Int16) As JALBERIO.FX.Objects.AppObject
        Return Nothing
    End Function

    ''' <summary>
    ''' Returns the first CP whose Index matches. A non-explicit match is still returned after the
    ''' message box is shown. A Nothing profile or CP list gives Nothing.
    ''' </summary>
    Private Function _retrieveItemFromDeviceProfile(ByVal devProfile As IDeviceProfile, _
                                                    ByVal index As Int16, _
                                                    ByVal subIndexes As Int16()) As IApplicationItem
        If devProfile IsNot Nothing AndAlso devProfile.DeviceCPs IsNot Nothing Then
            For Each dynCP In devProfile.DeviceCPs
                If dynCP.Index = index Then
                    If dynCP.IsExplicit = False Then
                        MsgBox("ExpressSkinDataProvider_retrieveItemFromDeviceProfile: CP not explicit")
                    End If
                    If subIndexes Is Nothing Then
                        Return dynCP
                    Else
                        Return _retrieveField(dynCP, subIndexes)
                    End If
                End If
            Next
        End If
        Return Nothing
    End Function

    Private Function _retrieveItemFromAppObj(ByVal appObj As JALBERIO.FX.Objects.AppObject, _
                                             ByVal index As Int16, _
                                             ByVal subIndexes As Int16()) As IApplicationItem
        Return Nothing
    End Function

    ''' <summary>
    ''' Copies element by element, so {3, 1} becomes {3, 1}. An empty array gives an empty array,
    ''' and any value above Int16.MaxValue makes Convert.ToInt16 throw OverflowException.
    ''' </summary>
    Private Function _convertArray(ByVal subIndexes As System.UInt16()) As Int16()

        Dim aResult As Int16() = New Int16(subIndexes.GetLength(0) - 1) {}
        For i As Int32 = 0 To subIndexes.GetLength(0) - 1
            aResult(i) = Convert.ToInt16(subIndexes(i))
        Next

        Return aResult

    End Function

    ''' <summary>
    ''' Goes down one or two struct levels: with {2, 0} it takes field 2 of item, then field 0 of
    ''' that field. Each step casts with CType, so an item that is not an IStructItem raises
    ''' InvalidCastException. Three or more sub-indexes give Nothing.
    ''' </summary>
    Private Function _retrieveField(ByVal item As IApplicationItem, _
                                    ByVal subIndexes As Int16()) As IApplicationItem
        If subIndexes.GetLength(0) = 1 Then
            Return CType(item, IStructItem).Fields(subIndexes(0))
        ElseIf subIndexes.GetLength(0) = 2 Then
            Dim appItem As IApplicationItem = CType(item, IStructItem).Fields(subIndexes(0))
            Return CType(appItem, IStructItem).Fields(subIndexes(1))
        Else
            MsgBox("ExpressSkinDataProvider_retrieveField: level to manage")
        End If
        Return Nothing
    End Function

#End Region

    '-------------------------------------------------------------------------------
    ' RetrieveItem
    '-------------------------------------------------------------------------------
    Public Function RetrieveItem(ByVal reference As String) As JALBERIO.Common.Items.IItem Implements JALBERIO.Common.Items.Providers.IDataProvider.RetrieveItem
        Dim myVar As ItemSkinVariable = Nothing
        Dim refUri As New APDRefUri(reference)
        ' The application item is looked up first, but a skin variable is built or reused only
        ' when the URI has an ID. A reference without an ID returns Nothing even if the item was
        ' found.
        Dim appItem As IApplicationItem = _retrieveItem(refUri)

        If refUri.ID IsNot Nothing Then
            myVar = CType(_skinVars(refUri.ID), ItemSkinVariable)
            If myVar Is Nothing Then
                ' Struct-typed items get the struct variant of the variable. The choice is made
                ' only once, when the variable is first cached.
                If TypeOf appItem.Type Is JALBERIO.Common.Types.IStructType Then
                    myVar = New StructItemSkinVariable(refUri.ID, appItem, _eUoMSet, refUri)
                Else
                    myVar = New ItemSkinVariable(refUri.ID, appItem, _eUoMSet, refUri)
                End If
                _skinVars.Add(myVar)
            End If

            ' Compare with temporary variables
            If _tempSkinVars IsNot Nothing Then
                ' Values are compared as strings. For a temp value of "12.5" against a live value
                ' printing "10", the item is set from "12.5" through Converter.GetValue using the
                ' item's type, while the literal "Invalid" resets the item instead. The loop stops
                ' at the first matching ID whose value differs; matches whose values already agree
                ' let the scan continue.
                For Each var As TempSkinVariable In _tempSkinVars
                    If var.ID = refUri.ID Then
                        If appItem.Value.ToString <> var.Value Then
                            ' Which is different
                            If var.Value = "Invalid" Then
                                appItem.ResetToInvalid()
                            Else
                                appItem.Value = JALBERIO.Common.Items.Converter.GetValue(appItem.Type, var.Value)
                            End If
                            Exit For
                        End If
                    End If
                Next
            End If

        End If

        Return myVar

    End Function

    '-------------------------------------------------------------------------------
    ' Timeout
    '-------------------------------------------------------------------------------
    Public Property Timeout() As Integer Implements JALBERIO.Common.Items.Providers.IDataProvider.Timeout
        Get

        End Get
        Set(ByVal Value As Integer)

        End Set
    End Property

    '-------------------------------------------------------------------------------
    ' UnitsOfMeasure
    '-------------------------------------------------------------------------------
    Public Property UnitsOfMeasure() As JALBERIO.Common.UoM.eMeasureSystem Implements JALBERIO.Common.Items.Providers.IDataProvider.UnitsOfMeasure
        Get
            ' Maps SI to Primary and US to Secondary; any other stored value falls through and
            ' returns the type's default.
            Select Case _eUoMSet
                Case JALBERIO.Common.UoM.MeasureSystem.SI
                    Return JALBERIO.Common.Units.MeasurementSystem.Primary
                Case JALBERIO.Common.UoM.MeasureSystem.US
                    Return JALBERIO.Common.Units.MeasurementSystem.Secondary
            End Select
        End Get
        Set(ByVal Value As JALBERIO.Common.UoM.eMeasureSystem)

            ' A value that matches neither case leaves _eUoMSet unchanged, but the loop below
            ' still runs.
            Select Case Value
                Case JALBERIO.Common.Units.MeasurementSystem.Primary
                    _eUoMSet = JALBERIO.Common.UoM.MeasureSystem.SI
                Case JALBERIO.Common.Units.MeasurementSystem.Secondary
                    _eUoMSet = JALBERIO.Common.UoM.MeasureSystem.US
            End Select

            Dim skinVar As SkinVariable
            ' Pushes the current system into every cached variable so variables created earlier
            ' follow the change; _skinVars must be set before this setter is used.
            For Each skinVar In _skinVars
                skinVar.UnitOfMeasure = _eUoMSet
            Next

        End Set
    End Property


End Class
