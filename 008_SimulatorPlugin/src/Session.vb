' Holds the state of one simulator session: the loaded device application, its watch baskets, the
' unit system, and flags that tell callers whether the session must be exported, initialised or
' saved. The session name is read at construction from the UserName child of the application
' document's root. SaveOnXml writes that name into a fresh Session document. The check methods
' inspect the application handed over through LoadApplication, so that call must come first. Each
' check stops at the first match it finds and otherwise returns an empty or negative result.
Option Strict On
Option Explicit On

Imports System
Imports System.Xml
Imports System.Runtime.InteropServices
Imports JALBERIO.FX.Applications
Imports JALBERIO.FX.Common
Imports JALBERIO.Common.Utilities
Imports JALBERIO.FX.Profiles
Imports JALBERIO.Common.Interfaces
Imports JALBERIO.Common.UoM
Imports JALBERIO.Common.Types
Imports JALBERIO.FX.Objects
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Types.Signals

<ComVisible(False)> _
Public Class Session

#Region " Members segment "

   ''' <summary>
   ''' Element names shared by SaveOnXml, which writes them, and pSetSessionName, which reads the
   ''' user name back.
   ''' </summary>
   Private Const XML_ELEM_SESSION As String = "Session"
   Private Const XML_ELEM_SESSION_USER_NAME As String = "UserName"

   Private moApp As DeviceApplication

   Private msFilename As String
   Private moAppXmlDoc As XmlDocument
   Private moXmlDoc As XmlDocument
   Private mbNeedExport As Boolean
   Private mbNeedInit As Boolean
   Private mbNeedSave As Boolean
   Private moWatchBaskets As Baskets
   Private mbIsBatch As Boolean
   Private msName As String
   Private moUnitsSystem As MeasureSystem

#End Region

#Region " Constructor segment "

   ''' <summary>
   ''' This form leaves both XML documents and the name unset; only the basket collection is
   ''' created.
   ''' </summary>
   Public Sub New()
      moWatchBaskets = New Baskets
   End Sub

   Public Sub New(ByVal appDoc As XmlDocument, ByVal sessionDoc As XmlDocument)
      MyBase.New()

      moAppXmlDoc = appDoc

      moXmlDoc = sessionDoc
      ' pSetSessionName reads moAppXmlDoc, so it has to run after the assignment above, and appDoc
      ' must have a root element.
      pSetSessionName()

      'creo il basket di default: sempre vuoto
      moWatchBaskets = New Baskets
   End Sub

#End Region

#Region " Property "
   Public Property SystemOfMeasure As MeasureSystem
      Set(ByVal Value As MeasureSystem)
         moUnitsSystem = Value
      End Set
      Get
         Return moUnitsSystem
      End Get
   End Property
   Public ReadOnly Property Name() As String
      Get
         Return msName
      End Get
   End Property
   Public ReadOnly Property Application() As DeviceApplication
      Get
         Return moApp
      End Get
   End Property
   Public ReadOnly Property WatchBaskets() As Baskets
      Get
         Return moWatchBaskets
      End Get
   End Property
   ''' <summary>
   ''' if true I need to export the session
   ''' </summary>
   Public Property NeedExport() As Boolean
      Get
         Return mbNeedExport
      End Get
      Set(ByVal Value As Boolean)
         mbNeedExport = Value
      End Set
   End Property
   Public Property NeedInit() As Boolean
      Get
         Return mbNeedInit
      End Get
      Set(ByVal Value As Boolean)
         mbNeedInit = Value
      End Set
   End Property
   Public Property NeedSave() As Boolean
      Get
         Return mbNeedSave
      End Get
      Set(ByVal Value As Boolean)
         mbNeedSave = Value
      End Set
   End Property
   Public Property XmlDoc() As XmlDocument
      Get
         Return moXmlDoc
      End Get
      Set(ByVal Value As XmlDocument)
         moXmlDoc = Value
      End Set
   End Property
   Public Property AppXmlDoc() As XmlDocument
      Get
         Return moAppXmlDoc
      End Get
      Set(ByVal Value As XmlDocument)
         moAppXmlDoc = Value
      End Set
   End Property

#End Region

#Region " Functions segment "

   Friend Sub LoadApplication(ByVal app As DeviceApplication)
      moApp = app
   End Sub
   ''' <summary>
   ''' Replaces the empty basket collection created by the constructors.
   ''' </summary>
   Friend Sub LoadBaskets(ByVal baskets As Baskets)
      moWatchBaskets = baskets
   End Sub
   ''' <summary>
   ''' Drops the session document and marks export and init as pending; NeedSave, the application
   ''' and the baskets are left unchanged.
   ''' </summary>
   Public Sub Clear()
      moXmlDoc = Nothing
      mbNeedExport = True
      mbNeedInit = True
   End Sub
   ''' <summary>
   ''' Returns True as soon as any application object reports MandatoryConnected; an empty or
   ''' missing object list gives False.
   ''' </summary>
   Public Function CheckForMandatoryItems() As Boolean
      Dim objApps As AppObjects = CType(Application.AppObjects, AppObjects)
      If objApps IsNot Nothing Then
         For Each objApp As AppObject In objApps
            If (objApp.MandatoryConnected) Then Return True
         Next
      End If
      Return False
   End Function

   ''' <summary>
   ''' This methods checks if all the inputs are correctly typed.
   ''' </summary>
   ''' <returns>0 if all is Ok,  1 if non all the inputs are typized, 2 if at least one input is not correctly typized</returns>
   ''' <remarks></remarks>
   Public Function AreAllInputTypized() As Integer
      Dim portList As Ports.Ports
      Dim oProfile As DeviceProfile
      ' The NV scan runs first, so a connected input NV with no type yields 1 even when a port
      ' would also yield 2; if neither case is found, this initial 0 is returned.
      Dim iReturnValue As Integer = 0

      oProfile = CType(Application.Profile, DeviceProfile)
      If oProfile IsNot Nothing Then
         If oProfile.NVs IsNot Nothing Then
            For Each nv As DeviceNV In oProfile.NVs
               If nv.Direction = eDirection.Input AndAlso nv.Type Is Nothing AndAlso nv.IsConnected Then
                  Return 1
               End If
            Next
         End If
      End If

      ' Only AIPort instances are tested here: a port fails when its type is neither fixed nor set
      ' externally.
      portList = Application.Ports

      If Not portList Is Nothing Then
         Dim oAIPort As AIPort
         Dim oSWPort As SWPort
         For Each oSWPort In portList
            If TypeOf oSWPort Is AIPort Then
               oAIPort = CType(oSWPort, AIPort)
               If Not oAIPort.HasFixedType AndAlso Not oAIPort.IsTypeExternallySet Then
                  Return 2
               End If
            End If
         Next
      End If
      Return iReturnValue
   End Function

   Public Function CheckForUnsupportedObject() As String
      Dim sReturn As String = ""

      If moApp.AppObjects IsNot Nothing Then
         For Each oAppObj As AppObject In moApp.AppObjects
            ' SwID is lower-cased before comparing, so the match ignores case. Example: one
            ' gateway named G1 yields the header line, then "- the Gateway named G1" and a line
            ' break.
            If oAppObj.SwID.ToLower = "o_gateway_id" Then
               sReturn &= "- the Gateway named " + oAppObj.UserName & vbCrLf
            End If
            If oAppObj.SwID.ToLower = "o_nrmsens_id" Then
               sReturn &= "- the Room Sensor named " & oAppObj.UserName & vbCrLf
            End If
         Next
      End If
      ' The header is added only when at least one object line was collected, so an empty string
      ' means nothing unsupported was found.
      If sReturn <> "" Then sReturn = "The simulation doesn't support these objects:" & vbCrLf & sReturn
      Return sReturn
   End Function

   Public Function CheckForUnsupportedSensors() As Boolean
      Dim portList As Ports.Ports = Application.Ports
      If Not portList Is Nothing Then
         ' Returns True on the first analog input port whose signal type has one of the three
         ' listed firmware ids; ports without a signal type are skipped.
         For Each oSWPort As SWPort In portList
            If TypeOf oSWPort Is AIPort Then
               Dim oAIPort As AIPort = CType(oSWPort, AIPort)
               Dim sigType As JALBERIO.Common.Signals.SignalType = CType(oAIPort.SignalType, JALBERIO.Common.Signals.SignalType)
               If Not IsNothing(sigType) Then
                  If (sigType.FwID = eSignalFwId.eConditioner_Outside_Temperature) Or _
                     (sigType.FwId = eSignalFwId.eAnalog_Out_Control_Loop_Setpoint) Or _
                     (sigType.FwId = eSignalFwId.eConditioner_Rh) Then Return True
               End If
            End If
         Next
      End If
      Return False
   End Function

   ''' <summary>
   ''' numNV and numCP are written only when the matching profile collection exists; otherwise they
   ''' keep the caller's values, which still take part in the comparison. Example: 300 NVs and 10
   ''' CPs give True, while exactly 255 of each gives False.
   ''' </summary>
   Public Function CheckForBigApplication(ByRef numNV As Integer, ByRef numCP As Integer) As Boolean
      If Application.Profile IsNot Nothing Then
         If CType(Application.Profile, DeviceProfile).NVs IsNot Nothing Then numNV = CType(Application.Profile, DeviceProfile).NVs.Count
         If CType(Application.Profile, DeviceProfile).CPs IsNot Nothing Then numCP = CType(Application.Profile, DeviceProfile).CPs.Count
         If (numNV > 255) Or (numCP > 255) Then Return True
      End If
      Return False
   End Function


   ''' <summary>
   ''' save the header session.
   ''' I don't overload the saveWatch method because I use a specific xmlDoc (sessionDoc or deviceDoc)
   ''' </summary>
   Public Function SaveOnXml() As XmlDocument
      Dim rootSession As XmlElement

      ' Every call replaces moXmlDoc with a new document, so the returned document is also what
      ' XmlDoc exposes afterwards.
      moXmlDoc = New XmlDocument
      rootSession = XMLUtility.AddRoot(moXmlDoc, XML_ELEM_SESSION)
      XMLUtility.AddNode(moXmlDoc, rootSession, XML_ELEM_SESSION_USER_NAME, Name)
      Return moXmlDoc
   End Function

   Private Sub pSetSessionName()
      Dim rootSession As XmlElement = moAppXmlDoc.DocumentElement

      ' If the UserName element is missing, msName keeps its previous value (Nothing after
      ' construction); if present, the value of its first child becomes the name.
      If Not rootSession.SelectSingleNode(XML_ELEM_SESSION_USER_NAME) Is Nothing Then
         msName = rootSession.SelectSingleNode(XML_ELEM_SESSION_USER_NAME).FirstChild.Value
      End If
   End Sub
#End Region

End Class
