' Summarises a device application's objects into counts and sets. A recursive scan walks the
' object tree, descending into macro objects, and records every non-macro object as an
' ObjectInstance. It counts hardware channels once per distinct signal-and-channel pair, splits
' them into analog or digital inputs and outputs, and collects the setup text of the analog ones.
' Create is the entry point; the scan shares its output collections and ByRef counters across the
' recursion, so totals accumulate over nested macros. The results are fixed in a
' DeviceApplicationInfo through its constructor and read back through the interface properties.
Imports JALBERIO.Common.Collections
Imports JALBERIO.Common.Objects
Imports JALBERIO.Common.Types
Imports JALBERIO.FX.Objects
Imports JALBERIO.Common.Application

Namespace JALBERIO.FX.Applications
Public Class DeviceApplicationInfo
    Implements IDeviceApplicationInfo

    ''' <summary>
    ''' Collected object instances; ObjectInstance equality uses SwId alone.
    ''' </summary>
    Private m_objList As GenericSet(Of IObjectInstance)
    ''' <summary>
    ''' Setup strings of analog input and output channels; an entry can be Nothing when a channel
    ''' has no Setup value.
    ''' </summary>
    Private m_AIChannelSetup As GenericSet(Of String)
    Private m_AOChannelSetup As GenericSet(Of String)
    Private m_numAI As Integer
    Private m_numAO As Integer
    Private m_numDI As Integer
    Private m_numDO As Integer
    ''' <summary>
    ''' Number of distinct signal-and-channel pairs, which equals the AI, AO, DI and DO counts added
    ''' together because each new pair increments exactly one of them.
    ''' </summary>
    Private m_numChannels As Integer
    ''' <summary>
    ''' Count of non-macro objects at any depth, taken from the scan rather than from the size of
    ''' the object set.
    ''' </summary>
    Private m_numObjects As Integer

    Public Sub New(ByVal objList As GenericSet(Of IObjectInstance), ByVal numObjs As Integer, ByVal iAi As Integer, ByVal iAO As Integer, ByVal iDI As Integer, ByVal iDO As Integer, ByVal iChannels As Integer, ByVal AIchSetup As GenericSet(Of String), ByVal AOchSetup As GenericSet(Of String))
        m_objList = objList
        m_numObjects = numObjs
        m_numAI = iAi
        m_numAO = iAO
        m_numDI = iDI
        m_numDO = iDO
        m_AIChannelSetup = AIchSetup
        m_AOChannelSetup = AOchSetup
        m_numChannels = iChannels
    End Sub

    Public Shared Function Create(ByVal oDevApp As DeviceApplication) As IDeviceApplicationInfo
        ' The scan enumerates the application's AppObjects directly, so both must be non-null.
        Return pBuildDeviceAppInfo(oDevApp.AppObjects)
    End Function

    ''' <summary>
    ''' Equality, hashing and ordering all use SwId alone, so two objects sharing a SwId compare
    ''' equal even when their names differ.
    ''' </summary>
    Private Class ObjectInstance
        Implements IObjectInstance

        Private _
        m_name, _
        m_swId As String

        Public Sub New(ByVal name As String, ByVal swId As String)
            m_name = name
            m_swId = swId
        End Sub

#Region "Implements IObjectInstance"

        Public ReadOnly Property Name() As String Implements IObjectInstance.Name
            Get
                Return m_name
            End Get
        End Property

        Public ReadOnly Property SwId() As String Implements IObjectInstance.SwId
            Get
                Return m_swId
            End Get
        End Property

        Public Function CompareTo(ByVal obj As Object) As Integer Implements IComparable.CompareTo
            Dim oApp As IObjectInstance = CType(obj, IObjectInstance)
            Return Me.SwId.CompareTo(oApp.SwId)
        End Function

        Public Overrides Function Equals(ByVal obj As Object) As Boolean
            Dim oApp As IObjectInstance = CType(obj, IObjectInstance)
            Return Me.SwId.Equals(oApp.SwId)
        End Function

        Public Overrides Function GetHashCode() As Integer
            Return Me.SwId.GetHashCode()
        End Function

#End Region

    End Class

    ''' <summary>
    ''' Returns the device app info
    ''' </summary>
    ''' <param name="oAppObjects">The Application Obejct collection</param>
    Private Shared Function pBuildDeviceAppInfo(ByVal oAppObjects As AppObjects) As IDeviceApplicationInfo
        Dim oSet As New GenericSet(Of IObjectInstance)
        Dim iNumOfObjs, iAI, iAO, iDI, iDO As Integer
        Dim oDistinctChannels As New List(Of String)
        Dim oDistinctAISet As New GenericSet(Of String)
        Dim oDistinctAOSet As New GenericSet(Of String)

        ' The counters start at zero and are filled through ByRef parameters.
        iNumOfObjs = ScannAppObjects(oSet, oAppObjects, oDistinctChannels, oDistinctAISet, oDistinctAOSet, iAI, iAO, iDI, iDO)

        Return New DeviceApplicationInfo(oSet, iNumOfObjs, iAI, iAO, iDI, iDO, oDistinctChannels.Count, oDistinctAISet, oDistinctAOSet)

    End Function

    ''' <summary>
    ''' Returns the number of non-macro objects under appObjects, nested macros included, while
    ''' adding to the shared sets and counters.
    ''' </summary>
    Private Shared Function ScannAppObjects(ByVal oSet As GenericSet(Of IObjectInstance), ByVal appObjects As AppObjects, ByRef distinctChannels As List(Of String), ByVal distinctAISetup As GenericSet(Of String), ByVal distinctAOSetup As GenericSet(Of String), ByRef iAI As Integer, ByRef iAO As Integer, ByRef iDI As Integer, ByRef iDO As Integer) As Integer
        Dim oAppObj As IAppObject
        Dim oHwObj As HWObject
        Dim miCh As Int16
        Dim sSetup As String
        Dim miObjs As Integer

        For Each oAppObj In appObjects

            ' Macro objects are neither counted nor recorded themselves; only their contents are.
            If TypeOf oAppObj Is IMacroObject Then
                miObjs += ScannAppObjects(oSet, CType(oAppObj, MacroObject).AppObjects, distinctChannels, distinctAISetup, distinctAOSetup, iAI, iAO, iDI, iDO)

            Else
                oSet.Add(New ObjectInstance(oAppObj.Name, oAppObj.SwID))
                miObjs += 1

                If TypeOf oAppObj Is HWObject Then
                    oHwObj = CType(oAppObj, HWObject)
                    For Each miCh In oHwObj.ChannelNumbers
                        ' The channel key is the signal's integer value, an underscore and the
                        ' channel number, e.g. signal value 1 on channel 3 gives 1_3; a later
                        ' object on the same key adds nothing to the counts or setups.
                        If Not distinctChannels.Contains(CType(oHwObj.SupportedSignal, Integer) & "_" & miCh) Then
                            distinctChannels.Add(CType(oHwObj.SupportedSignal, Integer) & "_" & miCh)
                            If oHwObj.SupportedSignal = ePortType.Analog Then
                                sSetup = pRetrieveSetup(oHwObj)
                                ' Analog channels split by direction: input counts as AI, any
                                ' other direction as AO; digital channels below split the same way
                                ' into DI and DO.
                                If oHwObj.Direction = eDirection.Input Then
                                    distinctAISetup.Add(sSetup)
                                    iAI += 1
                                Else
                                    distinctAOSetup.Add(sSetup)
                                    iAO += 1
                                End If
                            Else
                                If oHwObj.Direction = eDirection.Input Then
                                    iDI += 1
                                Else
                                    iDO += 1
                                End If
                            End If
                        End If
                    Next

                End If
            End If
        Next
        Return miObjs
    End Function

    Private Shared Function pRetrieveSetup(ByVal oHwObj As HWObject) As String
        'Search for the setup
        Dim sSetup As String = Nothing
        Dim oObjItem As ObjectItem = oHwObj.Attributes.Item("Setup")
        Dim oSetupValue As IValue = Nothing

        ' Setup is looked up in the attributes first and then in the inputs; an Inputs entry named
        ' Setup replaces the attribute value whenever it exists, even if its value is Nothing, and
        ' the result is Nothing when neither supplies a value.
        If Not oObjItem Is Nothing Then
            oSetupValue = oObjItem.Value
        End If
        'Check for connect
        oObjItem = oHwObj.Inputs.Item("Setup")
        If Not oObjItem Is Nothing Then
            oSetupValue = oObjItem.Value
        End If

        If Not oSetupValue Is Nothing Then
            sSetup = oSetupValue.ToString
        End If
        Return sSetup
    End Function

#Region "Implements IDeviceApplicationInfo"

    Public ReadOnly Property DistinctObjects() As GenericSet(Of IObjectInstance) Implements IDeviceApplicationInfo.DistinctObjects
        Get
            Return m_objList
        End Get
    End Property

    Public ReadOnly Property NumberOfObjects() As Integer Implements IDeviceApplicationInfo.NumberOfObjects
        Get
            Return m_numObjects
        End Get
    End Property

    Public ReadOnly Property AIChannelSetup() As GenericSet(Of String) Implements IDeviceApplicationInfo.AIChannelSetup
        Get
            Return m_AIChannelSetup
        End Get
    End Property

    Public ReadOnly Property AOChannelSetup() As GenericSet(Of String) Implements IDeviceApplicationInfo.AOChannelSetup
        Get
            Return m_AOChannelSetup
        End Get
    End Property

    Public ReadOnly Property NumberOfAI() As Integer Implements IDeviceApplicationInfo.NumberOfAI
        Get
            Return m_numAI
        End Get
    End Property

    Public ReadOnly Property NumberOfAO() As Integer Implements IDeviceApplicationInfo.NumberOfAO
        Get
            Return m_numAO
        End Get
    End Property

    Public ReadOnly Property NumberOfChannels() As Integer Implements IDeviceApplicationInfo.NumberOfChannels
        Get
            Return m_numChannels
        End Get
    End Property

    Public ReadOnly Property NumberOfDI() As Integer Implements IDeviceApplicationInfo.NumberOfDI
        Get
            Return m_numDI
        End Get
    End Property

    Public ReadOnly Property NumberOfDO() As Integer Implements IDeviceApplicationInfo.NumberOfDO
        Get
            Return m_numDO
        End Get
    End Property

#End Region

End Class
End Namespace
