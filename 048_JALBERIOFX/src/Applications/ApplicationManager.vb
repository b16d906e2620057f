' Loads application description XML, from a file path or from UTF-8 bytes, into Application
' objects of several kinds (Express, SkinStudio, CommPro N2, CommPro BACnet, interop and plain),
' and writes edited values back into the same XML. The full loaders share one pipeline: read the
' header's major version, build a NetworkProfile from the ApplicationProfile element, build one
' DeviceApplication for the root and one per SlaveConfigurations child, attach them, load the
' profile, build connections, update each device profile, then assign export indexes and load
' export areas. The constructors set three builder fields that every load shares. The save methods
' find nodes by Key attribute or element name and overwrite their values, pairing each non-CPU
' device application with the SlaveConfigurations child at the same position.
Imports JALBERIO.FX.Common
Imports JALBERIO.FX.Common.Utilities
Imports JALBERIO.FX.Profiles
Imports JALBERIO.FX.Devices
Imports JALBERIO.FX.Objects
Imports JALBERIO.FX.Events
Imports JALBERIO.FX.Trends
Imports JALBERIO.FX.AddressBooks
Imports JALBERIO.Common.Utilities
Imports JALBERIO.Common.Interfaces
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Types
Imports JALBERIO.Common.Devices
Imports JALBERIO.Common.Express
Imports JALBERIO.Common.SkinStudio
Imports JALBERIO.Common.CommPro
Imports JALBERIO.FX.Profiles.Skin
Imports JALBERIO.FX.Profiles.BACnet
Imports JALBERIO.FX.Profiles.N2
Imports JALBERIO.FX.Profiles.LON
Imports JALBERIO.FX.Applications.Interfaces
Imports System.Xml
Imports System.IO
Imports JALBERIO.FX.Types
Imports System.Text

Namespace JALBERIO.FX.Applications

    Public Class ApplicationManager


#Region " Const "
        ''' <summary>
        ''' Element names and XPath strings used to walk the application document. Except for
        ''' XML_APP_PROFILE, they are relative to whatever node they are selected from, so the same
        ''' name can resolve under the root or under a slave configuration child.
        ''' </summary>
        Const XML_ELEM_MAIN As String = "MainAssembly"

        Const XML_ELEM_DEVICE_NAME As String = "Device"
        Const XML_ELEM_DEVICE_FW_VERSION As String = "FWVersion"


        Const XML_ELEM_EXPORT As String = "Export"
        Const XML_ELEM_DISPLAY As String = "Display"
        Const XML_ELEM_MAIN_MACRO As String = "Macro"
        Const XML_ELEM_NAME As String = "Name"
        Const XML_ELEM_PROFILE As String = "Profile"
        ''' <summary>
        ''' The leading // makes this path start from the document root whatever the context node
        ''' is, so root.SelectSingleNode and xmlDoc.SelectSingleNode return the same element with
        ''' it.
        ''' </summary>
        Const XML_APP_PROFILE As String = "//Configuration/ApplicationProfile"
        Const XML_APP_NETWORK_PROFILES As String = "NetworkProfiles"
        Const XML_ELEM_PROFILE_CPS As String = "CPs"
        Const XML_ELEM_CONNECTIONS As String = "Connections"
        Const XML_ELEM_APPOBJECTS As String = "AppObjects"
        Const XML_ELEM_MACRO As String = "O_Macro"
        Const XML_ELEM_SLAVE_CONFIG As String = "SlaveConfigurations"
        Const XML_ELEM_CONFIGURATION As String = "Configuration"

        Const XML_ELEM_EVENTS As String = "Events"
        Const XML_ELEM_TRENDS As String = "Trends_Area"
        Const XML_ELEM_SERVICES As String = "Services_Area"
        Const XML_ELEM_ADDRESS_BOOK As String = "AddressBook"
        Const XML_ELEM_MACRO_CONFIGURATION As String = "I_Configuration"
        Const XML_ELEM_MACRO_INTERFACE As String = "I_AppObject"
        Const XML_ELEM_INPUTS As String = "InReferences"
        Const XML_ELEM_OBJ_ATT As String = "Attributes"
        Const XML_ELEM_VALUE As String = "Value"
        Const XML_ELEM_FIELDS As String = "Fields"

        ''' <summary>
        ''' Key is compared with each network item's PointKey when values are saved; the save code
        ''' writes the value through the literal "Value" attribute name.
        ''' </summary>
        Const XML_ATTR_VALUE As String = "Value"
        Const XML_ATTR_KEY As String = "Key"
#End Region

#Region " Private Fields "

        ''' <summary>
        ''' Type builder obtained from TypeBuilderEx.GetInstance and passed on to every object,
        ''' profile, connection and device application builder this class creates.
        ''' </summary>
        Private moTypeBuilder As TypeBuilderEx
        ''' <summary>
        ''' Device builder reading DevicesPath; only the two longer constructors set it, and
        ''' LoadInteropApplication also uses it to update services and resources.
        ''' </summary>
        Private moDevBuilder As DeviceBuilder
        ''' <summary>
        ''' Object builder, created after the type builder because it takes that builder; the
        ''' one-argument constructor leaves it Nothing.
        ''' </summary>
        Private moObjBuilder As ObjectBuilder

#End Region

#Region " Ctor "


        ''' <summary>
        ''' The type definition file is looked for as SNVTs.xml directly inside typesPath, joined
        ''' with a backslash, and the same folder serves as both NVO table paths.
        ''' </summary>
        Public Sub New(ByVal typesPath As String)
            moTypeBuilder = TypeBuilderEx.GetInstance(typesPath & "\SNVTs.xml")
            moTypeBuilder.SetNVOTablesPaths(typesPath, typesPath)
        End Sub

        ''' <summary>
        ''' Same type setup as the one-path form, plus object and device builders reading their own
        ''' folders; the type builder must exist first because ObjectBuilder receives it.
        ''' </summary>
        Public Sub New(ByVal typesPath As String, _
                       ByVal DevicesPath As String, _
                       ByVal objectsPath As String)
            moTypeBuilder = TypeBuilderEx.GetInstance(typesPath & "\SNVTs.xml")
            moTypeBuilder.SetNVOTablesPaths(typesPath, typesPath)
            Me.moObjBuilder = New ObjectBuilder(objectsPath, Me.moTypeBuilder)
            moDevBuilder = New XmlDeviceBuilder(DevicesPath)
        End Sub

        ''' <summary>
        ''' SetNVOTablesPaths takes the OEM table folder first and the MC table folder second, the
        ''' reverse of this constructor's parameter order, so the arguments are swapped on purpose
        ''' when passed.
        ''' </summary>
        Public Sub New(ByVal typesPath As String, _
                       ByVal MCTablePath As String, _
                       ByVal OEMTablePath As String, _
                       ByVal DevicesPath As String, _
                       ByVal objectsPath As String)
            moTypeBuilder = TypeBuilderEx.GetInstance(typesPath & "\SNVTs.xml")
            moTypeBuilder.SetNVOTablesPaths(OEMTablePath, MCTablePath)
            Me.moObjBuilder = New ObjectBuilder(objectsPath, Me.moTypeBuilder)
            moDevBuilder = New XmlDeviceBuilder(DevicesPath)
        End Sub

#End Region

#Region " Public Methods "
        Public Event ApplicationLoading(ByVal state As eLoadingState)

        ''' <summary>
        ''' Maps the part string to one section and builds only that section: "Device" gives Device,
        ''' "Profile" gives DeviceProfile, "Object" gives DeviceProfileObject. Any other string
        ''' leaves eEntity at the enum's zero value. The builder gets all three shared builders.
        ''' </summary>
        Public Function LoadNetDevice(ByVal el As XmlElement, _
                                  ByVal part As String) As DeviceApplication
            Dim eEntity As eDeviceApplicationSection
            Dim XDocBuilder As DeviceApplicationBuilder
            Dim collDevApd As New ArrayList
            XDocBuilder = New ApdDeviceApplicationBuilder(moTypeBuilder, moObjBuilder, moDevBuilder)
            Select Case part
                Case XML_ELEM_DEVICE_NAME
                    eEntity = eDeviceApplicationSection.Device
                Case XML_ELEM_PROFILE
                    eEntity = eDeviceApplicationSection.DeviceProfile
                Case "Object"
                    eEntity = eDeviceApplicationSection.DeviceProfileObject
            End Select
            ' BuildSection parses only the requested section of el, so deeper parts of the device
            ' application are not filled for lighter sections.
            Dim devApplication As DeviceApplication = XDocBuilder.BuildSection(el, eEntity)
            collDevApd.Add(devApplication)
            Dim sDevice As String = devApplication.Device.Name
            Return devApplication
        End Function

        ''' <summary>
        ''' Parses the header of root with ApdApplicationHeaderBuilder and returns only the major
        ''' part of its version; minor and build parts are dropped.
        ''' </summary>
        Public Function GetApplicationVersion(ByVal root As XmlElement) As Integer
            Dim XAppHBuilder As ApplicationHeaderBuilder
            Dim XAppHeader As ApplicationHeader
            XAppHBuilder = New ApdApplicationHeaderBuilder
            XAppHeader = XAppHBuilder.Build(root)
            Return XAppHeader.Version.Major
        End Function

        ''' <summary>
        ''' Major version 4 or above counts as the new format; for example a header version of 3.9
        ''' has major 3 and gives False, while 4.0 gives True. Every version-aware loader branches
        ''' on this result.
        ''' </summary>
        Public Function IsNewVersion(ByVal root As XmlElement) As Boolean
            Dim XAppVersion As Integer = GetApplicationVersion(root)
            Return (XAppVersion >= 4)
        End Function

        ''' <summary>
        ''' Loads the whole Express application for new-format files: device applications for the
        ''' root and every slave configuration, the point-only network profile, connections, export
        ''' order for CPs and NVs, and the CDB areas from the Export element.
        ''' </summary>
        Public Function LoadExpressApplication(ByVal fileName As String) As IExpressApplication
            Dim appDoc As XmlDocument = New XmlDocument
            ' With no resolver the parser does not fetch external DTDs or entities named in the
            ' file; the same setting is used by every load in this class.
            appDoc.XmlResolver = Nothing
            appDoc.Load(fileName)
            Dim root As XmlElement = appDoc.DocumentElement
            Dim bNewVersion As Boolean = Me.IsNewVersion(root)
            If bNewVersion Then

                ' The root must have a Name element whose first child is a text node; if either is
                ' missing this line throws a NullReferenceException.
                Dim AppName As String = root.SelectSingleNode(XML_ELEM_NAME).FirstChild.Value

                ' True requests application points only, so no N2 or LON protocol profile is
                ' attached to this profile; the token passed to ExpressApplication is derived from
                ' it.
                Dim prof As NetworkProfile = pLoadNetworkProfile(appDoc, True)
                Dim oToken As New SkinStudioTokens(prof)
                Dim expApp As Application = New ExpressApplication(AppName, bNewVersion, oToken.ApplicationToken)

                Dim XDocBuilder As DeviceApplicationBuilder
                ' A new ApdDeviceBuilder is passed instead of moDevBuilder, so device descriptions
                ' for this load do not come from the XmlDeviceBuilder built from DevicesPath.
                XDocBuilder = New ApdDeviceApplicationBuilder(moTypeBuilder, moObjBuilder, New ApdDeviceBuilder)

                Dim collDevApd As New ArrayList()
                ' The root device application goes first and each SlaveConfigurations child
                ' follows in document order; the save methods depend on this order when they match
                ' slaves to XML children by position.
                collDevApd.Add(XDocBuilder.BuildSection(root, eDeviceApplicationSection.DeviceProfile))

                Dim SCNode As XmlElement = root.SelectSingleNode(XML_ELEM_SLAVE_CONFIG)
                If SCNode IsNot Nothing Then
                    For Each n As XmlNode In SCNode.ChildNodes
                        collDevApd.Add(XDocBuilder.BuildSection(n, eDeviceApplicationSection.DeviceProfile))
                    Next
                End If

                For Each devApplication As DeviceApplication In collDevApd
                    expApp.DeviceApplications.Add(devApplication)
                Next
                ' LoadProfile runs after the device applications are attached and before the
                ' connection step, which passes expApp.NetworkProfile to ConnectionManager.Build.
                expApp.LoadProfile(prof)

                Dim connElement As XmlElement = root.SelectSingleNode(XML_ELEM_CONNECTIONS)

                ' The Connections element is optional; without it no connections are built, but
                ' the device profile update below still runs.
                If connElement IsNot Nothing Then
                    Dim connManager As IConnectionManager = New FX.Applications.ConnectionManager(Me.moTypeBuilder)
                    connManager.Build(expApp.NetworkProfile, expApp.DeviceApplications, connElement)
                End If

                ' UpdateDeviceProfile runs only after connections are built, and for every
                ' attached device application, slaves included.
                For Each devApplication As DeviceApplication In expApp.DeviceApplications
                    XDocBuilder.UpdateDeviceProfile(devApplication)
                Next

                ' Export indexes are assigned from the application's CDB format before the areas
                ' are loaded with that same format; _loadAreas returns Nothing when the root has
                ' no Export element.
                With expApp
                    Me._setExportOrderForCPs(.CDBFormat, .DeviceApplications)
                    Me._setExportOrderForNVs(.CDBFormat, .DeviceApplications)
                    .LoadCDBAreas(Me._loadAreas(root, .CDBFormat))
                End With

                Return expApp
            Else
                ' For major versions below 4 nothing past the header is read: the result is an
                ' ExpressApplication named "Old Application" with an empty token.
                Return New ExpressApplication("Old Application", bNewVersion, "")
            End If

        End Function


        ''' <summary>
        ''' Builds the full network profile (AppPointsOnly False), so an N2 or LON protocol profile
        ''' is attached when present, then turns it into an ISkinProfile through SkinProfileBuilder.
        ''' No device applications or connections are loaded.
        ''' </summary>
        Public Function LoadSkinStudioApplication(ByVal fileName As String) As ISkinStudioApplication
            Dim appDoc As New XmlDocument
            Dim root As XmlElement
            Dim bNewVersion As Boolean
            Dim skinApp As ISkinStudioApplication = Nothing
            appDoc.XmlResolver = Nothing
            appDoc.Load(fileName)
            root = appDoc.DocumentElement
            bNewVersion = Me.IsNewVersion(root)
            If bNewVersion Then
                Dim AppName As String = root.SelectSingleNode(XML_ELEM_NAME).FirstChild.Value
                Dim prof As NetworkProfile = pLoadNetworkProfile(appDoc, False)
                Dim skinProf As ISkinProfile = SkinProfileBuilder.Build(prof)
                Dim oToken As New SkinStudioTokens(prof)
                skinApp = New SkinStudioApplication(AppName, skinProf, oToken, bNewVersion)

            Else
                ' For old-format files both the skin profile and the tokens are Nothing, and the
                ' name is fixed to "Old Application".
                skinApp = New SkinStudioApplication("Old Application", Nothing, Nothing, bNewVersion)
            End If
            Return skinApp

        End Function
        ''' <summary>
        ''' The file-path overload makes no version check and always takes the reduced
        ''' pLoadCommProN2Application path, while the byte-array overload runs the full pipeline for
        ''' new-format files.
        ''' </summary>
        Public Function LoadCommProN2Application(ByVal fileName As String) As ICommProN2Application
            Dim appDoc As XmlDocument = New XmlDocument
            appDoc.XmlResolver = Nothing
            appDoc.Load(fileName)
            Return Me.pLoadCommProN2Application(appDoc)
        End Function


        ''' <summary>
        ''' Decodes the bytes as UTF-8 through _buildXML. New-format files go through the full
        ''' device, profile and connection pipeline with export ordering but no CDB area load; older
        ''' files fall back to pLoadCommProN2Application on the same document.
        ''' </summary>
        Public Function LoadCommProN2Application(ByVal file() As Byte) As ICommProN2Application
            Dim appDoc As XmlDocument = New XmlDocument
            Dim exportArr(1) As String

            appDoc = Me._buildXML(file, Encoding.UTF8)
            Dim root As XmlElement = appDoc.DocumentElement
            Dim bNewVersion As Boolean = Me.IsNewVersion(root)

            If bNewVersion Then
                Dim AppName As String = root.SelectSingleNode(XML_ELEM_NAME).FirstChild.Value

                Dim prof As NetworkProfile = pLoadNetworkProfile(appDoc, True)

                Dim oToken As New SkinStudioTokens(prof)


                ' _getExport returns the concatenated export text in slot 0 and the Display text
                ' in slot 1, which become the second and third constructor arguments; the root
                ' must have an Export element.
                exportArr = Me._getExport(root)

                Dim CommProbApplication As CommProN2Application = New CommProN2Application(AppName, exportArr(0), exportArr(1))

                Dim XDocBuilder As DeviceApplicationBuilder
                XDocBuilder = New ApdDeviceApplicationBuilder(moTypeBuilder, moObjBuilder, New ApdDeviceBuilder)

                Dim collDevApd As New ArrayList
                collDevApd.Add(XDocBuilder.BuildSection(root, eDeviceApplicationSection.DeviceProfile))

                Dim SCNode As XmlElement = root.SelectSingleNode(XML_ELEM_SLAVE_CONFIG)
                If SCNode IsNot Nothing Then
                    For Each n As XmlNode In SCNode.ChildNodes
                        collDevApd.Add(XDocBuilder.BuildSection(n, eDeviceApplicationSection.DeviceProfile))
                    Next
                End If

                For Each devApplication As DeviceApplication In collDevApd
                    CommProbApplication.DeviceApplications.Add(devApplication)
                Next

                ' LoadProfile runs before the connection step, which reads
                ' CommProbApplication.NetworkProfile.
                CommProbApplication.LoadProfile(prof)

                Dim connElement As XmlElement = root.SelectSingleNode(XML_ELEM_CONNECTIONS)

                If connElement IsNot Nothing Then
                    Dim connManager As IConnectionManager = New FX.Applications.ConnectionManager(Me.moTypeBuilder)
                    connManager.Build(CommProbApplication.NetworkProfile, CommProbApplication.DeviceApplications, connElement)
                End If

                ' Each device profile is updated after connections are built, including the slave
                ' device applications added above.
                For Each devApplication As DeviceApplication In CommProbApplication.DeviceApplications
                    XDocBuilder.UpdateDeviceProfile(devApplication)
                Next


                'Load all export
                With CommProbApplication
                    ' Only the export indexes are set here; unlike the Express load, no CDB areas
                    ' are read for CommPro applications.
                    Me._setExportOrderForCPs(.CDBFormat, .DeviceApplications)
                    Me._setExportOrderForNVs(.CDBFormat, .DeviceApplications)
                End With

                Return CommProbApplication
            Else
                Return Me.pLoadCommProN2Application(appDoc)
            End If

        End Function


        ''' <summary>
        ''' Light load from a path: only the Name text and the export strings are read, and the path
        ''' is stored with SetFileName. No version check is made and no profile or device
        ''' applications are built.
        ''' </summary>
        Public Function LoadCommProBACnetApplication(ByVal fileName As String) As ICommProBACnetApplication
            Dim appDoc As XmlDocument = New XmlDocument
            appDoc.XmlResolver = Nothing
            appDoc.Load(fileName)
            Dim exportArr() As String = Me._getExport(appDoc.DocumentElement)
            Dim AppName As String = appDoc.DocumentElement.SelectSingleNode(XML_ELEM_NAME).FirstChild.Value

            Dim commProbApplication As New CommProBACnetApplication(AppName, exportArr(0), exportArr(1))

            commProbApplication.SetFileName(fileName)

            Return commProbApplication
        End Function
        ''' <summary>
        ''' The byte overload runs the full pipeline without a version check. Its network profile
        ''' comes straight from ApdNewNetworkProfileBuilder, so no protocol profile is attached.
        ''' </summary>
        Public Function LoadCommProBACnetApplication(ByVal appFile() As Byte) As ICommProBACnetApplication
            Dim appDoc As XmlDocument
            Dim exportArr(1) As String

            appDoc = Me._buildXML(appFile, Encoding.UTF8)
            Dim AppName As String = appDoc.DocumentElement.SelectSingleNode(XML_ELEM_NAME).FirstChild.Value
            Dim XNetworkProfileBuilder As ApdNewNetworkProfileBuilder = New ApdNewNetworkProfileBuilder(Me.moTypeBuilder)
            ' This literal is the same absolute path as XML_APP_PROFILE; if the element is absent,
            ' Build receives Nothing.
            Dim prof As NetworkProfile = XNetworkProfileBuilder.Build(appDoc.SelectSingleNode("//Configuration/ApplicationProfile"))

            exportArr = Me._getExport(appDoc.DocumentElement)

            Dim CommProbApplication As ICommProBACnetApplication = New CommProBACnetApplication(AppName, exportArr(0), exportArr(1))

            Dim XDocBuilder As DeviceApplicationBuilder
            XDocBuilder = New ApdDeviceApplicationBuilder(moTypeBuilder, moObjBuilder, New ApdDeviceBuilder)

            Dim collDevApd As New ArrayList()
            collDevApd.Add(XDocBuilder.BuildSection(appDoc.DocumentElement, eDeviceApplicationSection.DeviceProfile))

            ' Slave configurations are searched directly under the document element, the same
            ' place the save methods look for them.
            Dim SCNode As XmlElement = appDoc.DocumentElement.SelectSingleNode(XML_ELEM_SLAVE_CONFIG)
            If SCNode IsNot Nothing Then
                For Each n As XmlNode In SCNode.ChildNodes
                    collDevApd.Add(XDocBuilder.BuildSection(n, eDeviceApplicationSection.DeviceProfile))
                Next
            End If

            For Each devApplication As DeviceApplication In collDevApd
                CommProbApplication.DeviceApplications.Add(devApplication)
            Next

            ' The variable is typed as the interface, so LoadProfile is called through a cast to
            ' the concrete CommProBACnetApplication.
            CType(CommProbApplication, CommProBACnetApplication).LoadProfile(prof)

            Dim connElement As XmlElement = appDoc.DocumentElement.SelectSingleNode(XML_ELEM_CONNECTIONS)

            If connElement IsNot Nothing Then
                Dim connManager As IConnectionManager = New FX.Applications.ConnectionManager(Me.moTypeBuilder)
                connManager.Build(CommProbApplication.NetworkProfile, CommProbApplication.DeviceApplications, connElement)
            End If

            For Each devApplication As DeviceApplication In CommProbApplication.DeviceApplications
                XDocBuilder.UpdateDeviceProfile(devApplication)
            Next


            'Load all export
            With CommProbApplication
                ' CPs get their export indexes before NVs, using the format the application
                ' reports after its device applications and profile are loaded.
                Me._setExportOrderForCPs(.CDBFormat, .DeviceApplications)
                Me._setExportOrderForNVs(.CDBFormat, .DeviceApplications)
            End With

            Return CommProbApplication

        End Function

        ''' <summary>
        ''' Decodes the whole array with the given encoding into one string and parses it with
        ''' LoadXml, with the resolver cleared as in the file-based loads.
        ''' </summary>
        Private Function _buildXML(ByVal file() As Byte, ByVal enc As Encoding) As XmlDocument
            Dim strXML As String = enc.GetString(file)
            Dim xmlDoc As New XmlDocument()
            xmlDoc.XmlResolver = Nothing
            xmlDoc.LoadXml(strXML)
            Return xmlDoc
        End Function

        ''' <summary>
        ''' Parses the original bytes, overwrites values from app in place and returns the document
        ''' re-encoded as UTF-8; nodes that are not touched keep their original content. Permanent
        ''' network items are written for any format, device CPs only for the Distributed format.
        ''' </summary>
        Public Function saveCommProN2Application(ByVal app As ICommProN2Application, ByVal apd() As Byte) As Byte()
            Dim appFX As Application = app
            Dim node As XmlNode = Nothing
            Dim macroNodeMainMacro As XmlElement
            Dim niagaraNodeInRefers As XmlElement = Nothing
            Dim appDom As XmlDocument = Me._buildXML(apd, Encoding.UTF8)
            Dim root As XmlElement = appDom.DocumentElement
            Dim profileNode As XmlElement = root.SelectSingleNode(XML_APP_PROFILE)
            Dim attr As XmlAttribute
            Dim singleNode As XmlNode


            If appFX.NetworkProfile IsNot Nothing Then
                ' Only permanent network items are written back; each is matched to the
                ' ApplicationProfile child whose Key attribute text equals its PointKey.
                For Each networkItem As INetworkItem In appFX.NetworkProfile.NetworkItems
                    If networkItem.IsPermanent Then
                        For Each xn As XmlNode In profileNode.ChildNodes
                            ' Every child checked before the match must carry a Key attribute with
                            ' a text child, or this comparison throws.
                            If xn.Attributes(XML_ATTR_KEY).FirstChild.Value = networkItem.PointKey Then
                                node = xn : Exit For
                            End If
                        Next
                        ' The match's Value attribute receives the item value's ToString text.
                        attr = node.Attributes("Value")
                        attr.Value = networkItem.Value.ToString()
                    End If
                Next
            End If

            ' The device CP write-back needs the Distributed format and a non-null collection. And
            ' evaluates both operands, so CDBFormat is read even when DeviceApplications is
            ' Nothing.
            If appFX.CDBFormat = eCDBApplicationFormat.Distributed And _
                appFX.DeviceApplications IsNot Nothing Then

                ' Counts the non-CPU device applications already handled and serves as the index
                ' into SlaveConfigurations children. For [CPU, slaveA, slaveB] the CPU uses the
                ' root macro, slaveA child 0 and slaveB child 1, matching the load order.
                Dim slavecont As Integer = 0
                For Each devApd As DeviceApplication In appFX.DeviceApplications


                    Select Case devApd.Device.DeviceType
                        ' The Control_CPU device's inputs are the InReferences of the root's main
                        ' macro under AppObjects/O_Macro/I_AppObject.
                        Case eDeviceType.Control_CPU
                            'root node...
                            macroNodeMainMacro = CType(root.SelectSingleNode("AppObjects/O_Macro/I_AppObject"), XmlElement)
                            niagaraNodeInRefers = CType(macroNodeMainMacro.SelectSingleNode(XML_ELEM_INPUTS), XmlElement)

                        Case Else
                            macroNodeMainMacro = CType(root.SelectSingleNode(XML_ELEM_SLAVE_CONFIG), XmlElement)
                            If macroNodeMainMacro IsNot Nothing Then
                                ' ChildNodes counts every node type, so this positional match
                                ' relies on the slave children being the only child nodes of
                                ' SlaveConfigurations.
                                macroNodeMainMacro = CType(macroNodeMainMacro.ChildNodes(slavecont), XmlElement)
                                macroNodeMainMacro = CType(macroNodeMainMacro.SelectSingleNode("AppObjects/O_Macro/I_AppObject"), XmlElement)
                                niagaraNodeInRefers = CType(macroNodeMainMacro.SelectSingleNode(XML_ELEM_INPUTS), XmlElement)
                                slavecont = slavecont + 1
                            End If

                    End Select
                    ' Device applications with no profile or no CP list are skipped, but a slave
                    ' still advances the counter above.
                    If devApd.Profile IsNot Nothing AndAlso _
                        CType(devApd.Profile, DeviceProfile).CPs IsNot Nothing Then


                        For Each dc As DeviceCP In CType(devApd.Profile, DeviceProfile).CPs
                            ' Only explicit CPs are written; each needs a child named exactly
                            ' after the CP under InReferences, holding a Value element with a text
                            ' node.
                            If dc.IsExplicit Then
                                'recherche du  noeud de la valeur a changer
                                singleNode = niagaraNodeInRefers.SelectSingleNode(dc.Name)

                                Dim NodeValue As XmlNode = singleNode.SelectSingleNode(XML_ELEM_VALUE)

                                ' Struct CPs are written field by field into the Fields element;
                                ' enum CPs store the numeric state value from ToState rather than
                                ' the display text; all others use the value's ToString.
                                If TypeOf dc.Type Is StructType Then
                                    Dim mynode As XmlNode = singleNode.SelectSingleNode(XML_ELEM_FIELDS)
                                    Me._saveFieldValuesForDeviceCPs(mynode, CType(dc, StructItem).Fields)
                                ElseIf TypeOf dc.Type Is EnumType Then
                                    NodeValue.FirstChild.Value = CType(dc.Value, EnumValue).ToState.Value.ToString()
                                Else
                                    NodeValue.FirstChild.Value = dc.Value.ToString()
                                End If

                            End If
                        Next
                    End If
                Next

            End If
            ' Encoding.UTF8.GetBytes emits no byte-order mark, so the result starts directly with
            ' the XML text, including any declaration kept in OuterXml.
            Return System.Text.Encoding.UTF8.GetBytes(appDom.OuterXml)
        End Function

        ''' <summary>
        ''' Same write-back as the N2 save, applied to a BACnet application: permanent network items
        ''' for any format, explicit device CPs only for the Distributed format, UTF-8 in and out.
        ''' </summary>
        Public Function SaveCommProBACnetApplication(ByVal CommProBACnetApplication As ICommProBACnetApplication, ByVal appFile() As Byte) As Byte()
            Dim appFX As Application = CommProBACnetApplication
            Dim node As XmlNode = Nothing
            Dim macroNodeMainMacro As XmlElement
            Dim niagaraNodeInRefers As XmlElement = Nothing
            Dim appDom As XmlDocument = Me._buildXML(appFile, Encoding.UTF8)
            Dim root As XmlElement = appDom.DocumentElement
            Dim profileNode As XmlElement = root.SelectSingleNode(XML_APP_PROFILE)
            Dim attr As XmlAttribute
            Dim singleNode As XmlNode


            If appFX.NetworkProfile IsNot Nothing Then
                ' Each permanent network item needs a matching ApplicationProfile child with its
                ' Key attribute; the write goes to that child's Value attribute.
                For Each networkItem As INetworkItem In appFX.NetworkProfile.NetworkItems
                    If networkItem.IsPermanent Then
                        For Each xn As XmlNode In profileNode.ChildNodes
                            If xn.Attributes(XML_ATTR_KEY).FirstChild.Value = networkItem.PointKey Then
                                node = xn : Exit For
                            End If
                        Next
                        attr = node.Attributes("Value")
                        attr.Value = networkItem.Value.ToString()
                    End If
                Next
            End If

            If appFX.CDBFormat = eCDBApplicationFormat.Distributed And _
                appFX.DeviceApplications IsNot Nothing Then

                ' Position counter into the SlaveConfigurations children; the k-th non-CPU device
                ' application maps to child k, counting from zero.
                Dim slaveCnt As Integer = 0
                For Each devApd As DeviceApplication In appFX.DeviceApplications


                    Select Case devApd.Device.DeviceType
                        Case eDeviceType.Control_CPU
                            macroNodeMainMacro = CType(root.SelectSingleNode("AppObjects/O_Macro/I_AppObject"), XmlElement)
                            niagaraNodeInRefers = CType(macroNodeMainMacro.SelectSingleNode(XML_ELEM_INPUTS), XmlElement)

                        Case Else
                            macroNodeMainMacro = CType(root.SelectSingleNode(XML_ELEM_SLAVE_CONFIG), XmlElement)
                            If macroNodeMainMacro IsNot Nothing Then
                                macroNodeMainMacro = CType(macroNodeMainMacro.ChildNodes(slaveCnt), XmlElement)
                                macroNodeMainMacro = CType(macroNodeMainMacro.SelectSingleNode("AppObjects/O_Macro/I_AppObject"), XmlElement)
                                niagaraNodeInRefers = CType(macroNodeMainMacro.SelectSingleNode(XML_ELEM_INPUTS), XmlElement)
                                slaveCnt = slaveCnt + 1
                            End If
                    End Select
                    If devApd.Profile IsNot Nothing AndAlso _
                        CType(devApd.Profile, DeviceProfile).CPs IsNot Nothing Then


                        ' Explicit CPs are located by their exact name under the selected
                        ' InReferences element, as in the N2 save.
                        For Each dc As DeviceCP In CType(devApd.Profile, DeviceProfile).CPs
                            If dc.IsExplicit Then
                                'recherche du  noeud de la valeur a changer
                                singleNode = niagaraNodeInRefers.SelectSingleNode(dc.Name)

                                Dim NodeValue As XmlNode = singleNode.SelectSingleNode(XML_ELEM_VALUE)

                                ' Struct values go through the field writer, enum values store the
                                ' state number, and other values store their ToString text.
                                If TypeOf dc.Type Is StructType Then
                                    Dim mynode As XmlNode = singleNode.SelectSingleNode(XML_ELEM_FIELDS)
                                    Me._saveFieldValuesForDeviceCPs(mynode, CType(dc, StructItem).Fields)
                                ElseIf TypeOf dc.Type Is EnumType Then
                                    NodeValue.FirstChild.Value = CType(dc.Value, EnumValue).ToState.Value.ToString()
                                Else
                                    NodeValue.FirstChild.Value = dc.Value.ToString()
                                End If

                            End If
                        Next
                    End If
                Next

            End If
            Return System.Text.Encoding.UTF8.GetBytes(appDom.OuterXml)
        End Function

        ''' <summary>
        ''' Builds a single device application from the whole root with Build rather than
        ''' BuildSection, so SlaveConfigurations children are not loaded. The header, the optional
        ''' network profile and connections follow, but no export indexes or CDB areas are set.
        ''' </summary>
        Public Function LoadApplication(ByVal sFileName As String) As Application

            Dim oXDoc As New XmlDocument

            oXDoc.XmlResolver = Nothing
            oXDoc.Load(sFileName)

            Dim devAppXMLElem As XmlElement = Nothing
            Dim userProfileXMLElement As XmlElement = Nothing
            Dim appName As String = Nothing
            Dim _application As Application = Nothing
            Dim lstDeviceApp As ArrayList = Nothing
            Dim deviceApp As DeviceApplication = Nothing
            Dim nkProfile As NetworkProfile = Nothing
            Dim APDNKPBuilder As ApdNewNetworkProfileBuilder = Nothing
            Dim connElems As XmlElement = Nothing
            Dim XDocBuilder As DeviceApplicationBuilder = Nothing


            devAppXMLElem = CType(oXDoc.DocumentElement, XmlElement)

            ' Uses moObjBuilder and moDevBuilder, so this path depends on a constructor that set
            ' them.
            XDocBuilder = New ApdDeviceApplicationBuilder(moTypeBuilder, moObjBuilder, moDevBuilder)

            lstDeviceApp = New ArrayList
            deviceApp = XDocBuilder.Build(devAppXMLElem)

            lstDeviceApp.Add(deviceApp)


            _application = New Application(appName)


            For Each deviceApp In lstDeviceApp
                _application.DeviceApplications.Add(deviceApp)
            Next

            Dim appHeaderBuilder As ApplicationHeaderBuilder = New ApdApplicationHeaderBuilder
            Dim appHeader As ApplicationHeader
            appHeader = appHeaderBuilder.Build(devAppXMLElem)
            ' The header is read from the same root, so version information is available on the
            ' returned application.
            _application.LoadHeader(headerInfo:=appHeader)

            'Load Network Profile
            userProfileXMLElement = CType(devAppXMLElem.SelectSingleNode(XML_APP_PROFILE), XmlElement)
            ' The profile is optional; without ApplicationProfile, nkProfile stays Nothing and
            ' that is what ConnectionManager.Build receives below.
            If userProfileXMLElement IsNot Nothing Then
                APDNKPBuilder = New ApdNewNetworkProfileBuilder(moTypeBuilder)
                nkProfile = APDNKPBuilder.Build(userProfileXMLElement)
                _application.LoadProfile(nkProfile)
            End If

            'Connection
            connElems = CType(devAppXMLElem.SelectSingleNode(XML_ELEM_CONNECTIONS), XmlElement)

            If connElems IsNot Nothing Then

                Dim connManager As IConnectionManager = New FX.Applications.ConnectionManager(Me.moTypeBuilder)
                connManager.Build(nkProfile, _application.DeviceApplications, connElems)
            End If

            'Load DeviceApplication

            For Each deviceApp In _application.DeviceApplications
                ' Device profiles are updated after connections, as in the other loaders.
                XDocBuilder.UpdateDeviceProfile(deviceApp)
            Next
            Return _application

        End Function


#Region "InterOp"


        ''' <summary>
        ''' Loads an application from an element using the Apx builders instead of the Apd ones. The
        ''' order is: root device application, user profile, optional BACnet protocol profile, slave
        ''' device applications, connections, then services, hardware resources and the address book
        ''' for the first device.
        ''' </summary>
        Public Function LoadInteropApplication(ByVal el As XmlElement) As Application
            Dim coll As ArrayList
            Dim abBuilder As AddressBookBuilder
            Dim addrBookElem As XmlElement
            Dim app As Application
            Dim ssfxProfile As Global.JALBERIO.FX.Profiles.BACnet.Interfaces.IBACnetProfile
            Dim ssfxProfileMan As Global.JALBERIO.FX.Profiles.BACnet.Interfaces.IBACnetProfileManager
            Dim ssfxProfileXmlElem As XmlElement
            Dim connManager As IConnectionManager
            Dim connElem As XmlElement
            Dim devAppBuilder As DeviceApplicationBuilder
            Dim uProfBuilder As NetworkProfileBuilder
            Dim uProfElem As XmlElement
            Dim servicesElem As XmlElement
            Dim appName As String = ""

            ' Name is optional here; without it the application gets an empty name.
            If el.SelectSingleNode(XML_ELEM_NAME) IsNot Nothing Then
                appName = el.SelectSingleNode(XML_ELEM_NAME).FirstChild.Value
            End If
            app = New Application(appName)

            coll = New ArrayList
            devAppBuilder = New ApxDeviceApplicationBuilder(Me.moTypeBuilder, moObjBuilder, Me.moDevBuilder)
            ' The root device application is built first but attached only after the slaves are
            ' added, so it keeps index 0 in DeviceApplications.
            coll.Add(devAppBuilder.Build(el))
            With app
                'Load Network Profile
                uProfElem = CType(el.SelectSingleNode(XML_APP_PROFILE), XmlElement)
                If uProfElem IsNot Nothing Then
                    uProfBuilder = New ApxNewNetworkProfileBuilder(Me.moTypeBuilder)
                    .LoadProfile(uProfBuilder.Build(uProfElem))
                End If

                ' The BACnet profile is read only when NetworkProfiles/BACnetProfile exists. It
                ' relies on the user profile loaded just above, because BuildItemsSupplier
                ' receives .NetworkProfile.
                ssfxProfileXmlElem = CType(el.SelectSingleNode("NetworkProfiles/BACnetProfile"), Global.System.Xml.XmlElement)

                If ssfxProfileXmlElem IsNot Nothing Then
                    ssfxProfileMan = New Global.JALBERIO.FX.Profiles.BACnet.BACnetProfileManager
                    ' The item supplier is built from the BACnetInfo element before Load, Update
                    ' then receives the application name and the Device element text, and the
                    ' result becomes the network profile's ProtocolProfile.
                    ssfxProfileMan.BuildItemsSupplier(.NetworkProfile, CType(el.SelectSingleNode("BACnetInfo"), Global.System.Xml.XmlElement), moTypeBuilder)
                    ssfxProfile = ssfxProfileMan.Load(ssfxProfileXmlElem)
                    ' The Device element must exist with a text child whenever a BACnet profile is
                    ' present, or this line throws.
                    ssfxProfileMan.Update(ssfxProfile, .Name, el.SelectSingleNode(XML_ELEM_DEVICE_NAME).FirstChild.Value)
                    .NetworkProfile.ProtocolProfile = ssfxProfile
                End If
            End With

            Dim slaveConfigElem As XmlElement = CType(el.SelectSingleNode(XML_ELEM_SLAVE_CONFIG), XmlElement)

            If slaveConfigElem IsNot Nothing Then
                For Each n As XmlNode In slaveConfigElem.ChildNodes
                    coll.Add(devAppBuilder.Build(n))
                Next
            End If

            For Each da As DeviceApplication In coll
                app.DeviceApplications.Add(da)
            Next

            connElem = CType(el.SelectSingleNode(XML_ELEM_CONNECTIONS), XmlElement)

            If connElem IsNot Nothing Then
                connManager = New ConnectionManager(Me.moTypeBuilder)
                connManager.Build(app.NetworkProfile, app.DeviceApplications, connElem)
            End If

            ' Services_Area is optional. When present it updates the supported services and
            ' hardware resources of DeviceApplications(0), the root device application added
            ' first.
            servicesElem = CType(el.SelectSingleNode(XML_ELEM_SERVICES), XmlElement)

            If servicesElem IsNot Nothing Then
                'Update Services from Xml
                Me.moDevBuilder.UpdateServices(app.DeviceApplications(0).Device.SupportedServices, servicesElem, Me.moTypeBuilder)
                Me.moDevBuilder.UpdateResources(app.DeviceApplications(0).Device.SupportedHwResources, servicesElem, Me.moTypeBuilder)

                ' The address book is read only from inside Services_Area and is loaded into the
                ' application through AddressBookBuilder with the shared type builder.
                addrBookElem = CType(servicesElem.SelectSingleNode(XML_ELEM_ADDRESS_BOOK), XmlElement)

                If addrBookElem IsNot Nothing Then
                    abBuilder = New AddressBooks.AddressBookBuilder
                    app.LoadAddressBook(abBuilder.BuildAddressBook(addrBookElem, Me.moTypeBuilder))
                End If
            End If

            Return app
        End Function

#End Region

        ''' <summary>
        ''' Loads the file with external resolution off and hands its root element to
        ''' _loadApplicationPart; the element overload below does the same without reading a file.
        ''' </summary>
        Public Function LoadApplication(ByVal filename As String, ByVal appPart As eApplicationSection) As Application
            Dim app As Application
            Dim appDoc As New XmlDocument
            appDoc.XmlResolver = Nothing
            appDoc.Load(filename)
            Dim rootEl As XmlElement = appDoc.DocumentElement
            app = Me._loadApplicationPart(rootEl, appPart)
            Return app
        End Function

        Public Function LoadApplication(ByVal rootEl As XmlElement, ByVal appPart As eApplicationSection) As Application
            Dim app As Application = Me._loadApplicationPart(rootEl, appPart)
            Return app
        End Function

        ''' <summary>
        ''' Writes network CP values, device CP values and CDB areas into srcDoc in place, saves it
        ''' to trgFileName, then writes a text log of the export areas beside it. Unlike the CommPro
        ''' saves, device CPs are written for any format.
        ''' </summary>
        Public Sub SaveExpressApplication(ByVal expApp As IExpressApplication, ByVal srcDoc As XmlDocument, ByVal trgFileName As String)
            Dim appFX As Application = expApp
            Dim decompiler As ApplicationDecompiler
            Dim node As XmlNode = Nothing
            Dim niagaraNodeInRefers As XmlElement = Nothing
            Dim macroNodeMainMacro As XmlElement
            Dim logWriter As StreamWriter
            Dim root As XmlElement = srcDoc.DocumentElement
            Dim profileNode As XmlElement = CType(root.SelectSingleNode(XML_APP_PROFILE), XmlElement)
            Dim attr As XmlAttribute
            Dim NodeValue As XmlNode
            Dim slaveCnt As Integer
            Dim strValue As String
            Dim singleNode As XmlNode

            With appFX
                If .NetworkProfile IsNot Nothing Then
                    ' Every network CP is written here, not only permanent items. Numeric values
                    ' use InternalValue, struct values use the brace text from
                    ' _buildExpressStructValue, and other values use ToString.
                    For Each netCP As NetworkCP In .NetworkProfile.CPs
                        For Each xn As XmlNode In profileNode.ChildNodes
                            If xn.Attributes(XML_ATTR_KEY).FirstChild.Value = netCP.PointKey Then
                                node = xn : Exit For
                            End If
                        Next
                        attr = node.Attributes("Value")
                        strValue = ""
                        If TypeOf netCP.Value Is NumericValue Then
                            strValue = CType(netCP.Value, NumericValue).InternalValue.ToString()
                        ElseIf TypeOf netCP.Value Is IStructValue Then
                            ' Two numeric fields 1 and 2 give the text "{ 1  2 }", which is stored
                            ' in the Value attribute.
                            strValue = Me._buildExpressStructValue(CType(netCP, StructItem).Fields)
                        Else
                            strValue = netCP.Value.ToString()
                        End If
                        attr.Value = strValue
                    Next
                End If

                If .DeviceApplications IsNot Nothing Then
                    ' slaveCnt starts at zero and indexes SlaveConfigurations children for non-CPU
                    ' device applications, in the same order the loaders added them.
                    For Each devApd As DeviceApplication In .DeviceApplications
                        Select Case devApd.Device.DeviceType
                            Case eDeviceType.Control_CPU
                                'root node...
                                macroNodeMainMacro = CType(root.SelectSingleNode("AppObjects/O_Macro/I_AppObject"), XmlElement)
                                niagaraNodeInRefers = CType(macroNodeMainMacro.SelectSingleNode(XML_ELEM_INPUTS), XmlElement)

                            Case Else
                                macroNodeMainMacro = CType(root.SelectSingleNode(XML_ELEM_SLAVE_CONFIG), XmlElement)
                                If macroNodeMainMacro IsNot Nothing Then
                                    macroNodeMainMacro = CType(macroNodeMainMacro.ChildNodes(slaveCnt), XmlElement)
                                    macroNodeMainMacro = CType(macroNodeMainMacro.SelectSingleNode("AppObjects/O_Macro/I_AppObject"), XmlElement)
                                    niagaraNodeInRefers = CType(macroNodeMainMacro.SelectSingleNode(XML_ELEM_INPUTS), XmlElement)
                                    slaveCnt = slaveCnt + 1
                                End If
                        End Select

                        If devApd.Profile IsNot Nothing AndAlso _
                            CType(devApd.Profile, DeviceProfile).CPs IsNot Nothing Then

                            For Each dc As DeviceCP In CType(devApd.Profile, DeviceProfile).CPs
                                If dc.IsExplicit Then
                                    ' Each explicit CP needs a matching element under InReferences
                                    ' with a Value child.
                                    singleNode = niagaraNodeInRefers.SelectSingleNode(dc.Name)
                                    NodeValue = singleNode.SelectSingleNode("Value")
                                    If Not TypeOf dc.Type Is StructType Then
                                        ' Non-struct CPs, enums included, are written as Single
                                        ' text, formatted with the current culture's number
                                        ' format.
                                        NodeValue.FirstChild.Value = dc.Value.ToSingle.ToString()
                                    Else
                                        Dim mynode As XmlNode = singleNode.SelectSingleNode(XML_ELEM_FIELDS)
                                        Me._saveFieldValuesForDeviceCPs(mynode, CType(dc, StructItem).Fields)
                                    End If
                                End If
                            Next
                        End If
                    Next
                End If

                ' The CDB areas are written into root before srcDoc.Save, so the saved file
                ' contains them.
                decompiler = New ApplicationDecompiler()
                decompiler.SaveAreas(appFX.CDBAreas, root, appFX.CDBFormat)
                srcDoc.Save(trgFileName)

                ' The log path replaces the last four characters of trgFileName with ".txt"; for
                ' example "app.xml" becomes "app.txt". The path needs a three-letter extension
                ' with its dot.
                logWriter = New StreamWriter(Left(trgFileName, Len(trgFileName) - 4) & ".txt")
                ' Header areas are logged as a distributed header. Control application areas log
                ' their standalone header table and, when present, the CP values table. Other area
                ' types are not logged. Bytes are turned into hex text with
                ' ExportManager.ByteToHex.
                For Each area As CDBArea In .CDBAreas
                    If TypeOf area Is HeaderArea Then
                        ExportLogger.CreateDistributedHeaderLogger(ExportManager.ByteToHex(area.Area), logWriter)
                    ElseIf TypeOf area Is ControlApplicationArea Then
                        ExportLogger.CreateStandAloneHeaderLogger(ExportManager.ByteToHex(area.Tables(eCDBApplicationTable.StandaloneHeader).Area), logWriter)
                        If area.Tables(eCDBApplicationTable.CPsValuesTable) IsNot Nothing Then
                            ExportLogger.CreateCPValsTable(ExportManager.ByteToHex(area.Tables(eCDBApplicationTable.CPsValuesTable).Area), logWriter)
                        End If
                    End If
                Next
                logWriter.Close()
            End With
        End Sub


#End Region

#Region " Private Methods "

        ''' <summary>
        ''' Writes object attribute values into the XML by recursion. A macro object recurses into
        ''' its own objects with sub_el as the new base, so each level goes one
        ''' O_Macro/I_Configuration/AppObjects deeper.
        ''' </summary>
        Private Sub _saveAppObj(ByVal appObjects As AppObjects, ByVal rootEl As XmlElement)
            Dim sub_el As XmlElement = CType(rootEl.SelectSingleNode("O_Macro/I_Configuration/AppObjects"), XmlElement)
            Dim tmp_el As XmlElement
            Dim xattribs As XmlElement
            Dim nodeList As XmlNodeList

            For Each appObject As AppObject In appObjects
                If TypeOf appObject Is MacroObject Then
                    _saveAppObj(CType(appObject, MacroObject).AppObjects, sub_el)
                Else


                    ' Candidate elements are named after the object's SwID; the first one whose
                    ' first child's inner text equals UserName is updated and the search stops.
                    nodeList = sub_el.SelectNodes(appObject.SwID.ToString())
                    For Each _node As XmlNode In nodeList
                        If appObject.UserName = _node.FirstChild.InnerText Then
                            tmp_el = CType(_node.SelectSingleNode(XML_ELEM_OBJ_ATT), XmlElement)

                            For Each attrib As Attribute In appObject.Attributes
                                ' Attributes without a matching element under Attributes are
                                ' skipped; matched ones receive the value as Single text.
                                xattribs = CType(tmp_el.SelectSingleNode(attrib.Name), XmlElement)
                                If xattribs IsNot Nothing Then
                                    xattribs.FirstChild.Value = attrib.Value.ToSingle.ToString()
                                End If

                            Next
                            Exit For
                        End If
                    Next

                End If
            Next
        End Sub

        ''' <summary>
        ''' Dispatches to a loader for the requested section, then loads the header from rootEl into
        ''' whatever application that loader returned. Any other section shows a message box.
        ''' </summary>
        Private Function _loadApplicationPart(ByVal rootEl As XmlElement, ByVal appPart As eApplicationSection) As Application
            Dim app As Application = Nothing

            Select Case appPart
                Case eApplicationSection.NetProfile
                    app = Me._loadApplicationNetworkProfile(rootEl)
                Case eApplicationSection.NetProfile_DeviceApps_Basic
                    app = Me._loadNetworkDeviceProfiles(rootEl, eDeviceApplicationSection.Device)
                Case eApplicationSection.NetProfile_DeviceApps_DevProfile
                    app = Me._loadNetworkDeviceProfiles(rootEl, eDeviceApplicationSection.DeviceProfile)
                Case eApplicationSection.NetProfile_DeviceApps_DevProfObject
                    app = Me._loadNetworkDeviceProfiles(rootEl, eDeviceApplicationSection.DeviceProfileObject)
                Case eApplicationSection.Export
                    app = Me._loadExportAreas(rootEl)
                Case Else
                    MsgBox("ApplicationManager_LoadApplication: section to manage")

            End Select

            Dim XAppHBuilder As ApplicationHeaderBuilder
            Dim XAppHeader As ApplicationHeader

            XAppHBuilder = New ApdApplicationHeaderBuilder
            XAppHeader = XAppHBuilder.Build(rootEl)

            app.LoadHeader(headerInfo:=XAppHeader)

            Return app
        End Function

        ''' <summary>
        ''' Builds only the Device section with a builder that has only the type builder, attaches
        ''' it to an unnamed application, and then loads the Export areas. The format is read from
        ''' app.CDBFormat after the device application is added.
        ''' </summary>
        Private Function _loadExportAreas(ByVal el As XmlElement) As Application
            Dim coll As ArrayList
            Dim app As Application
            Dim areas As CDBAreas

            Dim devappBuilder As DeviceApplicationBuilder = New ApdDeviceApplicationBuilder(Me.moTypeBuilder)

            app = New Application("")
            coll = New ArrayList()

            Dim devApp As DeviceApplication = devappBuilder.BuildSection(el, eDeviceApplicationSection.Device)
            coll.Add(devApp)

            For Each deviceApp As DeviceApplication In coll
                app.DeviceApplications.Add(deviceApp)
            Next

            areas = Me._loadAreas(el, app.CDBFormat)
            app.LoadCDBAreas(areas)

            Return app
        End Function

        ''' <summary>
        ''' The fullest section loader: root and slave device applications built at the requested
        ''' section depth, Name, optional profile, optional connections, device profile updates,
        ''' export indexes for CPs and NVs, and CDB areas.
        ''' </summary>
        Private Function _loadNetworkDeviceProfiles(ByVal el As XmlElement, ByVal Section As eDeviceApplicationSection) As Application
            Dim coll As ArrayList
            Dim app As Application
            Dim areas As CDBAreas
            Dim connManager As IConnectionManager
            Dim connElems As XmlElement
            Dim devAppBuilder As DeviceApplicationBuilder
            Dim userProfBuilder As NetworkProfileBuilder
            Dim userProfElem As XmlElement
            Dim networkProfile As NetworkProfile = Nothing

            devAppBuilder = New ApdDeviceApplicationBuilder(Me.moTypeBuilder, moObjBuilder, Me.moDevBuilder)
            coll = New ArrayList
            Dim devApplication As DeviceApplication = CType(devAppBuilder.BuildSection(el, Section), DeviceApplication)

            coll.Add(devApplication)
            Dim deviceName As String = devApplication.Device.Name
            Dim SCNode As XmlNode = el.SelectSingleNode(XML_ELEM_SLAVE_CONFIG)
            If SCNode IsNot Nothing Then
                For Each n As XmlNode In SCNode.ChildNodes
                    ' Only element children of SlaveConfigurations are built, so comments or
                    ' whitespace nodes under it are skipped.
                    If TypeOf n Is XmlElement Then
                        Dim elemToBuild As XmlElement = CType(n, XmlElement)
                        devApplication = CType(devAppBuilder.BuildSection(elemToBuild, Section), DeviceApplication)
                        coll.Add(devApplication)
                    End If
                Next
            End If

            ' The root must have a Name element with a text child, or this throws.
            app = New Application(el.SelectSingleNode(XML_ELEM_NAME).FirstChild.Value)


            For Each devApplication In coll
                app.DeviceApplications.Add(devApplication)
            Next

            With app
                'Load Network Profile
                userProfElem = CType(el.SelectSingleNode(XML_APP_PROFILE), XmlElement)

                If userProfElem IsNot Nothing Then
                    userProfBuilder = New ApdNewNetworkProfileBuilder(Me.moTypeBuilder)
                    networkProfile = userProfBuilder.Build(userProfElem)
                    .LoadProfile(networkProfile)

                End If

                'Add Connections....
                connElems = CType(el.SelectSingleNode(XML_ELEM_CONNECTIONS), XmlElement)

                If connElems IsNot Nothing Then

                    connManager = New ConnectionManager(Me.moTypeBuilder)
                    ' networkProfile is Nothing here when ApplicationProfile is absent, and that
                    ' value goes to ConnectionManager.Build.
                    connManager.Build(networkProfile, .DeviceApplications, connElems)
                End If

                For Each devApp As DeviceApplication In .DeviceApplications
                    devAppBuilder.UpdateDeviceProfile(devApp)
                Next

                ' Export indexes are assigned after the profile updates and before the areas are
                ' loaded with the same CDB format.
                Me._setExportOrderForCPs(.CDBFormat, .DeviceApplications)
                Me._setExportOrderForNVs(.CDBFormat, .DeviceApplications)
                areas = Me._loadAreas(el, .CDBFormat)
                .LoadCDBAreas(areas)
            End With

            Return app
        End Function

        ''' <summary>
        ''' Builds the Device section of the root and the optional user profile under the fixed name
        ''' "XXX". It reads the Export element first, so a root without Export throws here.
        ''' </summary>
        Private Function _loadApplicationNetworkProfile(ByVal el As XmlElement) As Application
            Dim coll As ArrayList
            Dim app As Application
            Dim devApp As DeviceApplication
            Dim netProfElem As XmlElement
            Dim devAppBuilder As DeviceApplicationBuilder
            Dim userProfBuilder As NetworkProfileBuilder
            Dim userProfile As NetworkProfile

            Dim exportArr(1) As String
            exportArr = Me._getExport(el)

            devAppBuilder = New ApdDeviceApplicationBuilder(Me.moTypeBuilder, moObjBuilder, Me.moDevBuilder)
            coll = New ArrayList()
            devApp = devAppBuilder.BuildSection(el, eDeviceApplicationSection.Device)
            app = New Application("XXX")
            app.DeviceApplications.Add(devApp)

            'Load Network Profile
            netProfElem = CType(el.SelectSingleNode(XML_APP_PROFILE), XmlElement)
            If netProfElem IsNot Nothing Then

                userProfBuilder = New ApdNewNetworkProfileBuilder(Me.moTypeBuilder)
                userProfile = userProfBuilder.Build(netProfElem)
                app.LoadProfile(userProfile)
            End If

            Return app
        End Function

        ''' <summary>
        ''' Splits the Export element's children into two strings. The Display child's text goes to
        ''' slot 1, and the text of every other child that has a first child is appended in document
        ''' order to slot 0. For example, A="ab", Display="D", B="cd" gives {"abcd", "D"}. Without
        ''' Display, slot 1 stays Nothing.
        ''' </summary>
        Private Function _getExport(ByVal el As XmlElement) As String()
            Dim acc As New Text.StringBuilder
            Dim exports(1) As String
            Dim exportNode As XmlNode = el.SelectSingleNode(XML_ELEM_EXPORT)
            For Each child As XmlNode In exportNode.ChildNodes
                If child.Name = XML_ELEM_DISPLAY Then
                    exports(1) = child.FirstChild.Value
                ElseIf child.FirstChild IsNot Nothing Then
                    ' A child whose first child is an element has a Nothing Value, and
                    ' StringBuilder.Append adds nothing for it.
                    acc.Append(child.FirstChild.Value)
                End If
            Next
            exports(0) = acc.ToString()
            Return exports
        End Function

        ''' <summary>
        ''' Writes struct field values by recursion. A nested struct descends into the element named
        ''' after the field; a scalar field writes ToString into the Value child of the element
        ''' named after it.
        ''' </summary>
        Private Sub _saveFieldValues(ByVal parentNode As XmlNode, _
                                     ByVal fields As IFieldItems)
            Dim singleNode As XmlNode = Nothing
            Dim valueNode As XmlNode
            Dim nodesList As XmlNodeList

            For Each fieldItem As BaseItem In fields
                If TypeOf fieldItem.Type Is StructType Then
                    singleNode = parentNode.SelectSingleNode(fieldItem.Name)
                    Me._saveFieldValues(singleNode, CType(fieldItem, IStructItem).Fields)
                Else

                    nodesList = parentNode.SelectNodes(fieldItem.Name)
                    ' When several elements share the field name, the last one with more than one
                    ' child node is chosen; otherwise the single match, at index 0, is used.
                    If nodesList.Count > 1 Then
                        For Each candidate As XmlNode In nodesList
                            If candidate.ChildNodes IsNot Nothing AndAlso candidate.ChildNodes.Count > 1 Then
                                singleNode = candidate
                            End If
                        Next
                    Else
                        singleNode = nodesList.Item(0)
                    End If
                    valueNode = singleNode.SelectSingleNode("Value")
                    valueNode.FirstChild.Value = fieldItem.Value.ToString()

                End If
            Next
        End Sub

        ''' <summary>
        ''' Writes device CP struct fields where each field is an element named after it. Nested
        ''' structs recurse into one of its Fields children, and scalars write into its Value child,
        ''' with enum fields storing the state number.
        ''' </summary>
        Private Sub _saveFieldValuesForDeviceCPs(ByVal parentNode As XmlNode, _
                                     ByVal fields As IFieldItems)
            Dim singleNode As XmlNode
            Dim nodesList As XmlNodeList
            Dim valueNode As XmlNode
            Dim fieldNode As XmlNode = Nothing

            For Each fieldItem As BaseItem In fields
                singleNode = parentNode.SelectSingleNode(fieldItem.Name)
                If TypeOf fieldItem.Type Is StructType Then
                    nodesList = singleNode.SelectNodes(XML_ELEM_FIELDS)
                    ' With several Fields children, the last one with more than one child node
                    ' wins; with one, it is used directly.
                    If nodesList.Count > 1 Then
                        For Each struct As XmlNode In nodesList
                            If struct.ChildNodes IsNot Nothing AndAlso struct.ChildNodes.Count > 1 Then
                                fieldNode = struct
                            End If
                        Next
                    Else
                        fieldNode = nodesList.Item(0)
                    End If

                    Me._saveFieldValuesForDeviceCPs(fieldNode, CType(fieldItem, IStructItem).Fields)

                Else
                    valueNode = singleNode.SelectSingleNode("Value")
                    If TypeOf fieldItem.Type Is EnumType Then
                        valueNode.FirstChild.Value = CType(fieldItem.Value, EnumValue).ToState.Value.ToString()
                    Else
                        valueNode.FirstChild.Value = fieldItem.Value.ToString()
                    End If

                End If

            Next
        End Sub

        ''' <summary>
        ''' Returns Nothing when the root has no Export element; otherwise the areas are parsed from
        ''' that element using the given CDB format.
        ''' </summary>
        Private Function _loadAreas(ByVal rootEl As XmlElement, ByVal format As eCDBApplicationFormat) As CDBAreas
            Dim areas As CDBAreas = Nothing
            Dim loader As ApplicationDecompiler = New ApplicationDecompiler()
            Dim expAreas As XmlElement = CType(rootEl.SelectSingleNode(XML_ELEM_EXPORT), XmlElement)
            If expAreas IsNot Nothing Then
                areas = loader.LoadAreas(expAreas, format)
            End If
            Return areas
        End Function

        ''' <summary>
        ''' Assigns export indexes to device CPs by format. Distributed copies each CP's own Index,
        ''' CDBARD_3_0 and Standalone copy the index of the network CP it comes from, and other
        ''' formats change nothing.
        ''' </summary>
        Private Sub _setExportOrderForCPs(ByVal dbFormat As eCDBApplicationFormat, _
                                          ByVal devApps As DeviceApplications)
            Dim netCP As NetworkCP
            Dim devApp As DeviceApplication
            Dim deviceProfile As DeviceProfile
            If dbFormat = eCDBApplicationFormat.Distributed Then
                'Export id the same of index
                For Each dApd As DeviceApplication In devApps
                    deviceProfile = dApd.Profile
                    If deviceProfile IsNot Nothing AndAlso deviceProfile.CPs IsNot Nothing Then
                        For Each dCP As DeviceCP In deviceProfile.CPs
                            ' For example Index 7 gives ExportIndex 7; the Int16 conversion throws
                            ' an OverflowException for values outside -32768 to 32767.
                            dCP.ExportIndex = CType(dCP.Index, Global.System.Int16)
                        Next
                    End If

                Next

            ElseIf dbFormat = eCDBApplicationFormat.CDBARD_3_0 Or dbFormat = eCDBApplicationFormat.Standalone Then
                'The export index is the same in profile.
                'Only one device enabled (Old XXX)
                devApp = devApps(0)
                ' Only the first device application is handled, and each of its CPs must have a
                ' NetworkCP as Source for this cast to succeed.
                deviceProfile = devApp.Profile
                If deviceProfile IsNot Nothing AndAlso deviceProfile.CPs IsNot Nothing Then
                    For Each dCP As DeviceCP In deviceProfile.CPs
                        netCP = CType(dCP.Source, NetworkCP)
                        dCP.ExportIndex = netCP.ExportIndex
                    Next
                End If
            Else
                'CDBNotSET NO ACTIONS

            End If
        End Sub

        ''' <summary>
        ''' Same scheme as for CPs, with two differences: the copy from the source applies only to
        ''' CDBARD_3_0, not Standalone, and only to output NVs. Input NVs keep the index they
        ''' already had.
        ''' </summary>
        Private Sub _setExportOrderForNVs(ByVal dbFormat As eCDBApplicationFormat, _
                                          ByVal devApps As DeviceApplications)
            Dim NetNV As NetworkNV
            Dim devApp As DeviceApplication
            Dim deviceProfile As DeviceProfile
            If dbFormat = eCDBApplicationFormat.Distributed Then
                'Export id the same of index
                For Each dApd As DeviceApplication In devApps
                    deviceProfile = dApd.Profile
                    If deviceProfile IsNot Nothing AndAlso deviceProfile.NVs IsNot Nothing Then
                        For Each dNV As DeviceNV In deviceProfile.NVs
                            ' Each NV's own Index becomes its export index, converted to Int16
                            ' under the same range limit as CPs.
                            dNV.ExportIndex = CType(dNV.Index, Global.System.Int16)
                        Next
                    End If

                Next

            ElseIf dbFormat = eCDBApplicationFormat.CDBARD_3_0 Then
                'The export index is the same in profile.
                'Only one device enabled (Old XXX)
                devApp = devApps(0)
                ' Only the first device application's profile is used; output NVs must have a
                ' NetworkNV as Source.
                deviceProfile = devApp.Profile
                If deviceProfile IsNot Nothing AndAlso deviceProfile.NVs IsNot Nothing Then
                    For Each dNV As DeviceNV In deviceProfile.NVs
                        If dNV.Direction = eDirection.Output Then
                            NetNV = CType(dNV.Source, NetworkNV)
                            dNV.ExportIndex = NetNV.ExportIndex
                        End If
                    Next
                End If
            Else
                'CDBNotSET or CDBNotARD(only AIAs) NO ACTIONS

            End If
        End Sub

        '23/04/2012
        Private Function _buildExpressStructValue(ByVal fields As IFieldItems) As String
            ' Builds the brace text for struct values by recursion. Each field is padded with a
            ' space on both sides, nested structs add inner braces, and numeric fields use
            ' InternalValue. For example fields 1 and {2, 3} give "{ 1  { 2  3 } }".
            Dim finalStruct As String = String.Empty
            finalStruct &= "{"
            For Each item As JALBERIO.Common.Items.IFieldItem In fields
                If TypeOf item.Value Is StructValue Then
                    finalStruct &= " " & Me._buildExpressStructValue(CType(item, StructItem).Fields) & " "
                ElseIf TypeOf item.Value Is INumericValue Then
                    finalStruct &= " " & CType(item.Value, NumericValue).InternalValue.ToString() & " "
                Else
                    finalStruct &= " " & item.Value.ToString() & " "
                End If
            Next
            finalStruct &= "}"

            Return finalStruct
        End Function

#End Region

#Region " Internal Methods "

        ''' <summary>
        ''' Reduced CommPro N2 load: Name, export strings, one Device section, and a network profile
        ''' in either layout. Without ApplicationProfile it uses the old builders on
        ''' //Configuration/Profile; otherwise it uses the new builders, with the protocol profile
        ''' read from NetworkProfiles/N2Profile.
        ''' </summary>
        Private Function pLoadCommProN2Application(ByVal xmlDoc As XmlDocument) As ICommProN2Application
            Dim commProApplication As CommProN2Application
            Dim XDocBuilder As DeviceApplicationBuilder
            Dim devAppl As DeviceApplication
            Dim exportArr() As String
            Dim N2FXProfileBuilder As N2FXProfileBuilder
            Dim appName As String
            Dim XNPBuilder As NetworkProfileBuilder
            Dim prof As NetworkProfile
            Dim root As XmlElement
            Dim profPath As String
            Dim profXmlElem As XmlElement

            Dim SkinStudyToken As SkinStudioTokens = Nothing

            root = xmlDoc.DocumentElement
            exportArr = Me._getExport(root)
            appName = root.SelectSingleNode(XML_ELEM_NAME).FirstChild.Value
            commProApplication = New CommProN2Application(appName, exportArr(0), exportArr(1))

            'Try to get new profile format
            profXmlElem = CType(xmlDoc.SelectSingleNode(XML_APP_PROFILE), XmlElement)
            If profXmlElem Is Nothing Then
                'Old style
                XNPBuilder = New ApdNetworkProfileBuilder(Me.moTypeBuilder)
                N2FXProfileBuilder = New OldN2ProfileBuilder()
                profPath = "//Configuration/Profile"
                profXmlElem = CType(xmlDoc.SelectSingleNode(profPath), XmlElement)
            Else

                XNPBuilder = New ApdNewNetworkProfileBuilder(Me.moTypeBuilder)
                N2FXProfileBuilder = New N2FXProfileBuilder()
                profPath = "//Configuration/NetworkProfiles/N2Profile"
            End If

            ' The device builder has only the type builder, and only the Device section of the
            ' root is built; slave configurations are not read here.
            XDocBuilder = New ApdDeviceApplicationBuilder(moTypeBuilder)
            devAppl = CType(XDocBuilder.BuildSection(root, eDeviceApplicationSection.Device), DeviceApplication)
            commProApplication.DeviceApplications.Add(devAppl)
            prof = XNPBuilder.Build(profXmlElem)

            ' Any exception while building the N2 protocol profile is caught and ignored, so the
            ' ProtocolProfile assignment is skipped and loading continues.
            Try

                ' The paths are absolute, so selecting from root finds the same element as
                ' selecting from the document.
                profXmlElem = CType(root.SelectSingleNode(profPath), XmlElement)
                prof.ProtocolProfile = N2FXProfileBuilder.Build(prof, profXmlElem)
            Catch
            End Try
            commProApplication.LoadProfile(prof)
            ' The token is set only when the profile builder returned a profile.
            If prof IsNot Nothing Then

                SkinStudyToken = New SkinStudioTokens(prof)
                commProApplication.SetToken(SkinStudyToken.ApplicationToken)
            End If
            Return commProApplication
        End Function

        ''' <summary>
        ''' Always builds the profile from ApplicationProfile. When AppPointsOnly is False it
        ''' attaches an N2 protocol profile if N2Profile exists, otherwise a LON one if LONProfile
        ''' exists, so N2 wins when both are present.
        ''' </summary>
        Private Function pLoadNetworkProfile(ByVal xmlDoc As XmlDocument, ByVal AppPointsOnly As Boolean) As NetworkProfile
            Dim lonXmlProfile, n2XmlProfile As XmlElement
            Dim lonProfBuilder As Global.JALBERIO.FX.Profiles.LON.LONProfileBuilder
            Dim n2ProfBuilder As Global.JALBERIO.FX.Profiles.N2.N2FXProfileBuilder
            Dim nkProfile As NetworkProfile
            Dim APDNKPBuilder As ApdNewNetworkProfileBuilder
            Dim userProfileXMLElement As XmlElement
            userProfileXMLElement = CType(xmlDoc.SelectSingleNode(XML_APP_PROFILE), XmlElement)
            APDNKPBuilder = New ApdNewNetworkProfileBuilder(Me.moTypeBuilder)
            ' If ApplicationProfile is missing, the builder receives Nothing.
            nkProfile = APDNKPBuilder.Build(userProfileXMLElement)

            If Not AppPointsOnly Then
                n2XmlProfile = CType(xmlDoc.SelectSingleNode("//Configuration/NetworkProfiles/N2Profile"), XmlElement)
                lonXmlProfile = CType(xmlDoc.SelectSingleNode("//Configuration/NetworkProfiles/LONProfile"), XmlElement)
                If n2XmlProfile IsNot Nothing Then
                    n2ProfBuilder = New N2FXProfileBuilder()

                    nkProfile.ProtocolProfile = n2ProfBuilder.Build(nkProfile, n2XmlProfile)

                ElseIf lonXmlProfile IsNot Nothing Then
                    lonProfBuilder = New LON.LONProfileBuilder(Me.moTypeBuilder)
                    nkProfile.ProtocolProfile = lonProfBuilder.Build(nkProfile, lonXmlProfile)
                End If

            End If
            Return nkProfile
        End Function


#End Region

    End Class


End Namespace
