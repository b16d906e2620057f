' Hosts an Express application for a skin: it builds an ApplicationManager from folders under the
' database path, loads the application, and hands it, with fresh variable collections, to an
' ExpressSkinDataProvider that the skin reads through DataProvider. LoadApplication(filename) must
' run before LoadVariables, SaveExpressFile, SaveApplication or CompileApplication, because those
' use the manager, the application and the collections it creates. CompileApplication pushes
' permanent network values to their device targets, compiles each device profile into a table and
' swaps it into the matching control logic area, then refreshes the header checksum for new-format
' applications. Express files are small XML documents holding the category, template and skin
' names, the current measure system and the changed variables.
Imports JALBERIO.FX.Compilers
Imports JALBERIO.Common.Items
Imports JALBERIO.Common.Utilities
Imports System.IO
Imports System.Xml
Imports JALBERIO.Common.Types
Imports JALBERIO.Common.IO.ADC
Imports JALBERIO.Common.UoM
Imports JALBERIO.Common.Exceptions
Imports JALBERIO.Common.Express
Imports JALBERIO.Common
Imports JALBERIO.Common.Application
Imports JALBERIO.Common.Network
Imports JALBERIO.FX
Imports JALBERIO.FX.Common
Imports JALBERIO.FX.Objects
Imports JALBERIO.FX.App
Imports JALBERIO.FX.Target
Imports JALBERIO.FX.Project
Imports JALBERIO.FX.FXFile
Imports JALBERIO.FX.Applications
Imports JALBERIO.Common.IO
Imports JALBERIO.Common.IO.HEX
Imports JALBERIO.Skin.RefUri
Imports JALBERIO.Skin.Server.Utilities
Imports JALBERIO.FX.Calculations

Public Class Server
    Private msDatabasePath As String

    ''' <summary>
    ''' Indices into the array built by pInitPaths; MC_TABLE_TYPES_PATH_INDEX is also its upper
    ''' bound, so the array has five slots, of which only the types, objects and devices slots are
    ''' passed on to the ApplicationManager.
    ''' </summary>
    Private Const TYPES_PATH_INDEX = 0
    Private Const OBJECTS_PATH_INDEX = 1
    Private Const DEVICES_PATH_INDEX = 2
    Private Const OEM_TABLE_TYPES_PATH_INDEX = 3
    Private Const MC_TABLE_TYPES_PATH_INDEX = 4

    ''' <summary>
    ''' Element names shared by SaveExpressFile, RetrieveExpressInfo and LoadVariables; the writer
    ''' and the readers must use the same spelling, so renaming one, UnitOfMeausure included, makes
    ''' existing files unreadable.
    ''' </summary>
    Private Const XML_ROOT_EL As String = "ExpressProject"

    Private Const XML_ELEM_APPLICATION As String = "Application"
    Private Const XML_ELEM_CATEGORY_NAME As String = "CategoryName"
    Private Const XML_ELEM_TEMPLATE_NAME As String = "Name"
    Private Const XML_ELEM_SKIN_NAME As String = "SkinName"
    Private Const XML_ELEM_UNIT_OF_MEAUSURE As String = "UnitOfMeausure"
    Private Const XML_ELEM_CURRENT_UNIT As String = "CurrentUnit"
    Private Const XML_ELEM_VARIABLES As String = "Variables"
    Private Const XML_ELEM_VARIABLE As String = "Variable"
    Private Const XML_ELEM_VARIABLE_ID As String = "ID"
    Private Const XML_ELEM_VARIABLE_VALUE As String = "Value"

    ''' <summary>
    ''' Replaced by _buildApplicationManager on every load; SaveApplication uses it directly, so a
    ''' load must come first.
    ''' </summary>
    Private _AppMngr As ApplicationManager
    Private _app As IExpressApplication
    Private _sFilename As String
    Private _skinVars As SkinVariables
    ''' <summary>
    ''' SaveExpressFile casts every entry of _skinVars to ItemSkinVariable, while _tempVars holds
    ''' the TempSkinVariable ID and value pairs read by LoadVariables; both are replaced with empty
    ''' collections each time a new-format application loads.
    ''' </summary>
    Private _tempVars As SkinVariables
    Private _skinDataProvider As ExpressSkinDataProvider

    Public Delegate Sub ApplicationLoadedHandler()
    Public Event ApplicationLoaded As ApplicationLoadedHandler

    ''' <summary>
    ''' Stores the database root that pInitPaths expands on every load.
    ''' </summary>
    Public Sub New(ByVal dbPath As String)
        msDatabasePath = dbPath
        ' The type, device and object builders find the database through DBConnections.
        DBConnections.CreateInstance(dbPath)
        _skinDataProvider = New ExpressSkinDataProvider()
    End Sub

    Public ReadOnly Property CurrentApplication() As IExpressApplication
        Get
            Return _app
        End Get
    End Property

    Public ReadOnly Property DataProvider() As JALBERIO.Common.Items.Providers.IDataProvider
        Get
            Return _skinDataProvider
        End Get
    End Property

    Public Property ApplicationFilename() As String
        Get
            Return _sFilename
        End Get
        Set(ByVal value As String)
            _sFilename = value
        End Set
    End Property

    ''' <summary>
    ''' Runs only while no filename has been set, and then passes that still-unset filename to
    ''' LoadExpressApplication; unlike the overload it neither checks the format nor resets the
    ''' variable collections, and it is the only shown method that raises ApplicationLoaded.
    ''' </summary>
    Public Sub LoadApplication()
        If _sFilename Is Nothing Then
            Dim sPath() As String

            'Envirornment is ready for loading default application
            'Quick inits paths for 
            'AP
            sPath = pInitPaths(msDatabasePath)

            _AppMngr = _buildApplicationManager(sPath)
            _app = _AppMngr.LoadExpressApplication(_sFilename)
            'This code sets a new application to DataProvider
            _skinDataProvider.SetApplication(_app)

            RaiseEvent ApplicationLoaded()
        End If
    End Sub

    ''' <summary>
    ''' Builds a fresh manager on every call and loads the file; when IsNewApplication is False it
    ''' throws an ExpressException, with _app already holding the rejected application. For accepted
    ''' applications, the provider gets new empty variable and temporary-variable collections before
    ''' the application, so values from a previous load are dropped. ApplicationLoaded is not raised
    ''' here.
    ''' </summary>
    Public Function LoadApplication(ByVal filename As String) As IExpressApplication
        Dim sMsg = "Application is in old format, convert it with Fx-Builder."
        Dim sPath() As String

        'Quick inits paths for 
        'AP
        sPath = pInitPaths(msDatabasePath)

        _AppMngr = _buildApplicationManager(sPath)
        _app = _AppMngr.LoadExpressApplication(filename)

        If Not _app.IsNewApplication Then

            Throw New ExpressException(sMsg)

        Else

            ' Cleaning memory variables data
            _skinVars = New SkinVariables()

            _skinDataProvider.SetVariables(_skinVars)

            _tempVars = New SkinVariables()
            _skinDataProvider.SetTempVariables(_tempVars)

            ' Setting the new application to DataProvider
            _skinDataProvider.SetApplication(_app)
        End If

        Return _app

    End Function

    ''' <summary>
    ''' Network values are pushed to the device targets before any table is compiled from the device
    ''' profiles.
    ''' </summary>
    Public Sub CompileApplication()
        _updateValues()
        _compileTables()
    End Sub

    ''' <summary>
    ''' Reloads the source XML and lets the manager write the current application to targetFilename
    ''' using that document; it relies on _AppMngr and _app from an earlier load.
    ''' </summary>
    Public Sub SaveApplication(ByVal srcFilename As String, ByVal targetFilename As String)
        Dim xDoc As New XmlDocument
        Dim sPath() As String

        xDoc.Load(srcFilename)

        sPath = pInitPaths(msDatabasePath)

        _AppMngr.SaveExpressApplication(_app, xDoc, targetFilename)


    End Sub

    ''' <summary>
    ''' Expects rootEl to contain a Variables element whose element children each hold ID and Value
    ''' elements with text; if any of these is missing or empty, the lookup fails with a
    ''' NullReferenceException. For example, a Variable with ID a and Value 5 adds a
    ''' TempSkinVariable a with the text 5. Entries are appended to the existing _tempVars, so
    ''' reading the same file twice duplicates them.
    ''' </summary>
    Public Sub LoadVariables(ByVal rootEl As XmlElement)
        Dim xNode As XmlNode = rootEl.SelectSingleNode(XML_ELEM_VARIABLES)
        Dim sID, sValue As String
        Dim var As TempSkinVariable

        For Each childNode As XmlNode In xNode.ChildNodes
            ' ChildNodes can also contain whitespace and comment nodes, which have no ID child and
            ' are skipped.
            If childNode.NodeType = XmlNodeType.Element Then
                sID = childNode.SelectSingleNode(XML_ELEM_VARIABLE_ID).FirstChild.Value
                sValue = childNode.SelectSingleNode(XML_ELEM_VARIABLE_VALUE).FirstChild.Value
                var = New TempSkinVariable(sID, sValue)
                _tempVars.Add(var)
            End If
        Next

        _skinDataProvider.SetTempVariables(_tempVars)

    End Sub


    ''' <summary>
    ''' Always builds a new document rather than editing one: the ExpressProject root, then
    ''' Application with the three names, UnitOfMeausure with the provider's measure system, and
    ''' Variables with the changed entries.
    ''' </summary>
    Public Sub SaveExpressFile(ByVal addFilename As String, ByVal catName As String, ByVal aptName As String, ByVal skcName As String)
        Dim xDoc As New XmlDocument
        Dim xNode As XmlNode
        Dim xNodeVars As XmlNode
        Dim xNodeVariable As XmlNode
        Dim xEl As XmlElement = XMLUtility.AddRoot(xDoc, XML_ROOT_EL)

        'Add information data
        xNode = XMLUtility.AddNode(xDoc, xEl, XML_ELEM_APPLICATION)

        XMLUtility.AddNode(xDoc, xNode, XML_ELEM_CATEGORY_NAME, catName)
        XMLUtility.AddNode(xDoc, xNode, XML_ELEM_TEMPLATE_NAME, aptName)
        XMLUtility.AddNode(xDoc, xNode, XML_ELEM_SKIN_NAME, skcName)

        'Add units of measure
        xNode = XMLUtility.AddNode(xDoc, xEl, XML_ELEM_UNIT_OF_MEAUSURE)
        ' The measure system is stored as its integer value, which RetrieveExpressInfo later
        ' returns as text.
        XMLUtility.AddNode(xDoc, xNode, XML_ELEM_CURRENT_UNIT, CType(Me._skinDataProvider.UnitsOfMeasure, Integer).ToString())

        'Add variables data
        xNodeVars = XMLUtility.AddNode(xDoc, xEl, XML_ELEM_VARIABLES)
        ' Only variables whose current value text differs from the text captured when they were
        ' created are written, and OriginalValue gives the value in SI, so the file does not
        ' depend on the unit chosen on screen.
        For Each var As ItemSkinVariable In _skinVars
            If var.IsChanged Then
                xNodeVariable = XMLUtility.AddNode(xDoc, xNodeVars, XML_ELEM_VARIABLE)
                XMLUtility.AddNode(xDoc, xNodeVariable, XML_ELEM_VARIABLE_ID, var.ID)
                XMLUtility.AddNode(xDoc, xNodeVariable, XML_ELEM_VARIABLE_VALUE, var.OriginalValue.ToString())
            End If
        Next

        xDoc.Save(addFilename)

    End Sub

#Region "Code Privato"
    ''' <summary>
    ''' For each network item that is both permanent and internally connected, copies its value to
    ''' every target, each treated as an IDeviceCP; an invalid source value resets the target to
    ''' invalid instead. Nothing happens when the application has no network profile.
    ''' </summary>
    Private Sub _updateValues()
        Dim net As INetworkProfile
        Dim dev As IDeviceCP


        If Not _app.NetworkProfile Is Nothing Then
            net = _app.NetworkProfile
            For Each item As INetworkItem In net.NetworkItems
                'Just for static items we update value (it it's a static structure, it fails)
                If CType(item, IApplicationItem).IsPermanent AndAlso CType(item, JALBERIO.Common.Items.IConnectionItem).InternalConnected Then
                    For Each mTarget As JALBERIO.Common.Items.ITarget In CType(item, JALBERIO.Common.Items.ISource).Targets
                        dev = CType(mTarget, IDeviceCP)
                        If Not CType(item, IItem).Value.IsInvalid Then
                            CType(dev, IItem).Value = CType(item, IItem).Value
                        Else
                            CType(dev, IItem).ResetToInvalid()
                        End If
                    Next
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' Pairs by position: the n-th compiled table goes to the n-th area that has control logic,
    ''' whether that area is a ControlApplicationArea or a SlaveArea wrapping one. With two device
    ''' applications and the areas Header, Control, Slave, tableArray(0) goes to Control and
    ''' tableArray(1) to the Slave's logic, while Header does not advance i. A Nothing table keeps
    ''' the area's old table but still uses up its slot, and there must not be more control areas
    ''' than device applications.
    ''' </summary>
    Private Sub _compileTables()
        'Compiling Config Tables And replacing in all Control logics

        Dim tableArray() As CDBApplicationTable
        Dim i As Integer
        Dim ctrlAppArea As ControlApplicationArea
        Dim headerArea As HeaderArea = Nothing
        Dim tableHeader As CDBHeaderTable = Nothing

        'Compiling all Important values for all tables.
        i = 0
        ' The array is sized from the device application count; with none, ReDim to -1 gives an
        ' empty array.
        ReDim tableArray(_app.DeviceApplications.Count - 1)
        For Each devApp As IDeviceApplication In _app.DeviceApplications
            tableArray(i) = ApplicationCompiler.CompileCPValues(CType(devApp.Profile, IDeviceProfile))
            i += 1
        Next

        'Replacing with correct table in all control logic
        i = 0
        For Each area As CDBArea In _app.CDBAreas
            ctrlAppArea = Nothing
            If TypeOf area Is ControlApplicationArea Then
                ctrlAppArea = CType(area, ControlApplicationArea)
            ElseIf TypeOf area Is SlaveArea Then
                ctrlAppArea = CType(area, SlaveArea).ControlLogic
            End If
            If Not ctrlAppArea Is Nothing Then
                If Not tableArray(i) Is Nothing Then
                    ctrlAppArea.ReplaceTable(tableArray(i))
                End If
                i += 1
            End If
        Next
        ctrlAppArea = Nothing

        'Calculating and Updating Checksum on Header

        ' dbs 236472, 14 Dec 2011, check if app is new cdb format before change hearder checksum
        If _app.CDBAppFormat = eCDBApplicationFormat.NewCDB Then
            ' New-format applications must contain a HeaderArea with a CDBHeaderTable, because the
            ' first of each is used below.
            For Each area As CDBArea In _app.CDBAreas
                If TypeOf area Is HeaderArea Then
                    headerArea = CType(area, HeaderArea)
                    Exit For
                End If
            Next

            For Each table As CDBTable In headerArea.Tables
                If TypeOf table Is CDBHeaderTable Then
                    tableHeader = CType(table, CDBHeaderTable)
                    Exit For
                End If
            Next

            ' Computed over all areas after the tables were replaced, so it covers the compiled
            ' data.
            Dim uwCheckSum As UShort

            ' dbs 236079, 14 Dec 2011, use new checksum calculation
            uwCheckSum = JALBERIO.FX.Compilers.ApplicationCompiler.CalculateChecksum(_app.CDBAppFormat, _app.CDBAreas)

            tableHeader.UpdateChecksum(uwCheckSum)
        End If

    End Sub

    ''' <summary>Generates an Application manager starting with the path of the folders of the Types, Devices and Objects .</summary>
    ''' <param name="paths">Array of strings containing at their indices the paths of Types, Objects and Devices .</param>    
    ''' <remarks>
    ''' </remarks>
    Private Function _buildApplicationManager(ByVal paths As String()) As ApplicationManager
        ' The constructor takes types, devices, objects, which is not the order of the index
        ' constants. The manager is also stored in _AppMngr, so callers that assign the result
        ' repeat that store.
        _AppMngr = New ApplicationManager(paths(TYPES_PATH_INDEX), paths(DEVICES_PATH_INDEX), paths(OBJECTS_PATH_INDEX))
        Return _AppMngr
    End Function

    ''' <summary>
    ''' Appends fixed folder names to dbPath; only the first three entries are read elsewhere.
    ''' </summary>
    Private Function pInitPaths(ByVal dbPath As String) As String()
        Dim sPath(MC_TABLE_TYPES_PATH_INDEX) As String

        sPath(TYPES_PATH_INDEX) = dbPath & "\Types"
        sPath(OBJECTS_PATH_INDEX) = dbPath & "\Objects"
        sPath(DEVICES_PATH_INDEX) = dbPath & "\Devices"
        sPath(OEM_TABLE_TYPES_PATH_INDEX) = dbPath & " \Types"
        sPath(MC_TABLE_TYPES_PATH_INDEX) = dbPath & " \Types"

        Return sPath

    End Function

    ''' <summary>
    ''' Reads back what SaveExpressFile writes and returns category, template, skin name and the
    ''' measure-system number as text, in that order, which differs from the order the names are
    ''' read. Each element must exist and contain text, or the call fails with a
    ''' NullReferenceException.
    ''' </summary>
    Public Function RetrieveExpressInfo(ByVal doc As XmlDocument) As String()
        Dim vars(3) As String
        Dim xNode As XmlNode
        Dim xEl As XmlElement = doc.DocumentElement

        xNode = xEl.SelectSingleNode(XML_ELEM_APPLICATION)

        Dim aptName As String
        Dim catName As String = xNode.SelectSingleNode(XML_ELEM_CATEGORY_NAME).FirstChild.Value
        Dim skcName As String = xNode.SelectSingleNode(XML_ELEM_SKIN_NAME).FirstChild.Value
        aptName = xNode.SelectSingleNode(XML_ELEM_TEMPLATE_NAME).FirstChild.Value
        Dim iMeasSys As String
        ' A relative XPath, UnitOfMeausure/CurrentUnit, evaluated from the root element.
        Dim strUnitToXPATH As String = String.Format("{0}{1}{2}", XML_ELEM_UNIT_OF_MEAUSURE, "/", XML_ELEM_CURRENT_UNIT)
        iMeasSys = xEl.SelectSingleNode(strUnitToXPATH).FirstChild.Value


        vars(0) = catName
        vars(1) = aptName
        vars(2) = skcName
        vars(3) = iMeasSys

        Return vars

    End Function

#End Region
End Class
