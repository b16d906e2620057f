Option Explicit On 
Option Strict Off

Imports System.Reflection
Imports System.Threading
Imports System.ComponentModel
Imports DevComponents.DotNetBar
Imports JALBERIO.Catalogue.CatalogueManager
Imports System.Configuration
Imports System.IO
Imports System.Xml

Public Class FrmMain
    Inherits System.Windows.Forms.Form

    Public Sub New()
        MyBase.New()

        ' Visual styles are enabled before InitializeComponent creates the controls.
        System.Windows.Forms.Application.EnableVisualStyles()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#Region " Friend constant "

    Const FRM_MAIN_TEXT As String = "FX Builder Express"

    Const TEMPLATE_TITLE As String = "Export a template application"
    Const TEMPLATE_FILTER As String = "Save application file (*.apd)|*.apd"

    Const EXPRESS_SAVE_TITLE As String = "Save an express project"
    Const EXPRESS_SAVE_FILTER As String = "Save Express file (*.add)|*.add"

    Const EXPRESS_OPEN_TITLE As String = "Open an express project"
    Const EXPRESS_OPEN_FILTER As String = "Open Express file (*.add)|*.add"

    Const EXPRESS_EXP_SUMMARY_TITLE As String = "Save summary file"
    Const EXPRESS_EXP_SUMMARY_FILTER As String = "Save summary file (*.txt)|*.txt"

    Friend Const EXPRESS_LOAD_APD_TITLE As String = "Open a Fx-Builder application"
    Friend Const EXPRESS_LOAD_APD_FILTER As String = "Open application file (*.apd)|*.apd"
    Friend Const EXPRESS_LOAD_SKC_TITLE As String = "Open a Skin studio file "
    Friend Const EXPRESS_LOAD_SKC_FILTER As String = "Open skin studio file (*.skc)|*.skc"

#End Region
#Region " Private constants "
    Private Const MAIN_MENU As String = "mainmenu"

    Private Const TLBAR_APPLICATION As String = "toolbarApplication"
    Private Const BTN_APPLICATION As String = "btnApplication"
    Private Const APPLICATION_BTN_SELECT As String = "btnSelect"
    Private Const APPLICATION_BTN_LOAD As String = "btnLoad"
    Private Const APPLICATION_BTN_EXPORT As String = "btnExport"
    Private Const APPLICATION_BTN_DOCUMENTATION As String = "btnDocumentation"
    Private Const APPLICATION_BTN_EXIT As String = "btnExit"

    Private Const TLBAR_PROJECT As String = "toolbarProject"
    Private Const BTN_PROJECT As String = "btnProject"
    Private Const PROJECT_BTN_OPEN As String = "btnOpen"
    Private Const PROJECT_BTN_SAVE As String = "btnSave"
    Private Const PROJECT_BTN_EXPORT_SUMMARY As String = "btnExportSummary"

    Private Const TLBAR_PACKAGE As String = "toolbarPackage"
    Private Const BTN_PACKAGE As String = "btnPackage"
    Private Const PACKAGE_BTN_INSTALL As String = "btnAppPackage"

    Private Const SETTINGS_BTN_UNIT As String = "btnUnit"

    Private Const HELP_BTN_ABOUT As String = "btnAbout"

    Private Const TLBAR_CONSISTENCY As String = "toolbarConsistency"
	Private Const CONSISTENCY_BTN_FORCE As String = "btnForceConsistency"

#End Region
#Region " private members "

    '''<summary>
    '''Main server database path read from settings
    '''</summary>
    '''<remarks>
    '''</remarks>
    Dim _sMainDBPath As String

    '''<summary>
    '''Standard application database path read from settings
    '''</summary>
    '''<remarks>
    '''</remarks>
    Dim _sStdAppDBPath As String

    '''<summary>
    '''Saved Unit Of Measure
    '''</summary>
    '''<remarks>
    '''</remarks>
    Dim _iSavedUnitOfMeasure As Int32

    '''<summary>
    '''Constant used to retrieve configuration from *.config file
    '''</summary>
    Const KEY_MAIN_DB As String = "FXFrameworkDB"
    Const KEY_STD_APP_DB As String = "StdApplicationDB"
    Const KEY_UNIT As String = "UnitOfMeasure"

    '''<summary>
    '''Engine to manage the *.add file contents
    '''</summary>
    '''<remarks>
    '''</remarks>
    Private moServer As ExpressServer.Server

    '''<summary>
    '''The current selected standard application folder
    '''</summary>
    '''<remarks>
    '''</remarks>
    Dim msCatName As String


    '''<summary>
    '''The current selected standard application
    '''</summary>
    '''<remarks>
    '''</remarks>
    Private msStdAppName As String

    '''<summary>
    '''Full path of the *.apd file automatically generated
    '''</summary>
    '''<remarks>
    '''</remarks>
    Private msApdFileName As String

    '''<summary>
    '''Used to know if library application is used to generate the *.apd file
    '''</summary>
    '''<remarks>
    '''</remarks>
    Private mbIsStdApp As Boolean

    '''<summary>
    '''The current selected skin
    '''</summary>
    '''<remarks>
    '''</remarks>
    Private msSkinName As String

    '''<summary>
    '''The number os Summary tabs of the current application
    '''</summary>
    '''<remarks>
    '''</remarks>
    Private miNumOfSumTabs As Integer

    Private moThread As Thread

#End Region
#Region " Entry Point "
	'Main method
	<STAThread()> Shared Sub Main()
		System.Windows.Forms.Application.Run(My.Forms.FrmMain)
	End Sub

#End Region
#Region " Event handler "
    ''' <summary>
    ''' Order matters: the settings give the database path the server needs, the layout disables the
    ''' menus, and the saved unit is applied before any skin is loaded.
    ''' </summary>
    Private Sub FrmMain_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
		'Main form load


        'Read settings
        _readSettings()

        'Server initialization
        moServer = New ExpressServer.Server(_sMainDBPath)
        AddHandler moServer.ApplicationLoaded, AddressOf _applicationLoadedHandler

        'Perform modification on form
        _layoutForm()

        'Initialize the unit of measure combo with saved value.
        moSkinMngr.Unit = _iSavedUnitOfMeasure

    End Sub

    ''' <summary>
    ''' Handle form closing saving changes on *.config file
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' </remarks>
    Private Sub FrmMain_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing
		'Handle main form closing
        If moSkinMngr.Unit <> _iSavedUnitOfMeasure Then
			' The config file is rewritten only when the unit differs from the one read at
			' startup. _SaveSettings takes the value from moSkinMngr itself.
			_iSavedUnitOfMeasure = moSkinMngr.Unit
			_SaveSettings()
		End If
    End Sub

    ''' <summary>
    ''' Handle menu and toolbar click
    ''' </summary>
    ''' <param name="sender"></param>
    ''' <param name="e"></param>
    ''' <remarks>
    ''' </remarks>
    Private Sub NetBarManager_ItemClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles NetBarManager.ItemClick
		' Items are dispatched by Name, so the button constants must match the item names in the
		' bar definition. Items that match no case do nothing.
		Dim oBtn As BaseItem = CType(sender, BaseItem)
        Dim sBtnName As String = oBtn.Name

        Select Case sBtnName
            Case APPLICATION_BTN_SELECT 'Launch application selector form
                _launchApplicationSelector()
            Case APPLICATION_BTN_LOAD 'Load *.apd file choosen from the user
                _loadApplicationFile()
            Case APPLICATION_BTN_EXPORT 'Save *.apd file choosen from the user
                _saveApplicationFile()
            Case APPLICATION_BTN_DOCUMENTATION
                _showDocumentation()
            Case APPLICATION_BTN_EXIT 'Close main form
                Me.Close()
            Case PROJECT_BTN_OPEN 'Open *.add file choosen from the user
                _openExpressFile()
            Case PROJECT_BTN_SAVE 'Save *.add file choosen from the user
                _saveExpressFile()
            Case PROJECT_BTN_EXPORT_SUMMARY
                _exportSummaryTabs()
            Case PACKAGE_BTN_INSTALL 'Install a standard application pachage
                _installStdApp()
			Case SETTINGS_BTN_UNIT 'Choose unit of measure
				_chooseUnitOfMeasure()
			Case HELP_BTN_ABOUT
				Dim oFrm As New FrmAbout
				oFrm.ShowDialog()
			Case CONSISTENCY_BTN_FORCE
				_forceConsistency()
		End Select
    End Sub
#End Region
#Region " Private Methods "

    Private Sub _launchApplicationSelector()
        'Show modal dialog to select a standard application
        Dim oForm As New UIApplSelector(_sStdAppDBPath)
        oForm.Launch()

        'If user click on apply load skin file in the skin manager
        'and show user interface buttons
        If oForm.Result = DialogResult.OK Then

            mbIsStdApp = True
            msCatName = oForm.CategoryName
            msStdAppName = oForm.TemplateName
            msSkinName = oForm.SkinName

            ' Lets the closed dialog repaint before the long load runs under the wait cursor.
            System.Windows.Forms.Application.DoEvents()
            Me.Cursor = Cursors.WaitCursor

            _loadExpressProject(oForm.GetStdAppFilename(msCatName, msStdAppName), oForm.GetSkinFilename(msCatName, msStdAppName, msSkinName))
        End If
    End Sub

    Private Sub _loadExpressProject(ByVal appFileName As String, ByVal skinFileName As String)
        Dim sAppGuid As String = ""    'Contains application guid
        Dim sMsgBox As String
        Dim sSkinAndAppGuid As String = ""    'Contains application guid inside skin
        Dim sNoGuidMsg As String = "Skin doesn't contains GUID, re-compile it with skin studio"
        sMsgBox = "Skin and Application GUID doesn't match, skin can't be open"

        Try
            'Load an application selected by the user
            moServer.LoadApplication(appFileName)
            sAppGuid = moServer.CurrentApplication.ApplicationGUID

        Catch ex As JALBERIO.Common.Exceptions.ExpressException

            ' Old application format. The caller set the wait cursor, so it is restored here, and
            ' the skin is never loaded.
            MsgBox(ex.Message, MsgBoxStyle.Information, "Old application format")
            Me.Cursor = Cursors.Default
            Exit Sub

        Catch ex As Exception

            ' Any other error is reported, the cursor is restored and the skin is never loaded.
            MsgBox(ex.Message, MsgBoxStyle.Critical, "Unknown error")
            Me.Cursor = Cursors.Default
            Exit Sub

        End Try

        'Load a skin file into the skin manager
        _loadSkin(skinFileName)

        'Try to take the GUID from the open skin as soon as enough fast
        If Me.moSkinMngr.Skin.ApplicationId IsNot Nothing Then
            sSkinAndAppGuid = Me.moSkinMngr.Skin.ApplicationId
        End If

        Me.Cursor = Cursors.Default

        'Check if the GUID contained in the application file and skin match.
        'is exists
        If sSkinAndAppGuid = "" And mbIsStdApp = True Then
            MsgBox(sNoGuidMsg, MsgBoxStyle.Exclamation, "GUID check")
            moSkinMngr.Show()
            'if not
        ElseIf sSkinAndAppGuid.Contains(sAppGuid) Then
            moSkinMngr.Show()
        Else
            MsgBox(sMsgBox, MsgBoxStyle.Critical, "GUID check")
            Me.moSkinMngr.Stop()
        End If


        ' Runs whatever the GUID outcome, including after the skin was stopped.
        _enableUI(True)
    End Sub

	''' <summary>
	''' implement the skin loading process.
	''' </summary>
	''' <param name="skinFilename"></param>
	''' <remarks>
	'''  it initializes the SkinManager control
	''' </remarks>
	Private Sub _loadSkin(ByVal skinFilename As String)

		' set the skin filename
		moSkinMngr.SkinFile = skinFilename

		moSkinMngr.PollingInterval = 0

		' set the data provider
		moSkinMngr.Provider = moServer.DataProvider

		' If StartTest or the tab count fails, the count becomes 0, which keeps summary export
		' disabled. The error is shown only for catalogue applications.
		Try
			' initialize the SkinManager
			moSkinMngr.StartTest()

			' retreive the number of summary tabs.
			miNumOfSumTabs = moSkinMngr.GetSummaryTabs.Count
		Catch ex As Exception
			If mbIsStdApp Then
				MsgBox(ex.Message)
			End If
			miNumOfSumTabs = 0
		End Try

	End Sub
	
	Private Sub _loadApplicationFile()

		Dim oForm As New FrmLoad
		Dim iIndex As Integer

		If oForm.ShowDialog = DialogResult.OK Then
			' A loaded .apd is not a catalogue application, so project save and documentation stay
			' disabled and the missing-GUID warning is skipped.
			mbIsStdApp = False
			' Saves the application file.
			msApdFileName = oForm.ApdFilePath
			' Sets the name for the application.
			iIndex = oForm.ApdFilePath.LastIndexOf(Path.DirectorySeparatorChar) + 1
			' Keeps the file name without its extension. Example: for "C:\apps\Boiler.apd", iIndex
			' is 8 and the length passed is 10, longer than "Boiler", so Strings.Right returns all
			' of "Boiler". If the path has no separator, iIndex is 0.
			msStdAppName = Strings.Right(Path.GetFileNameWithoutExtension(msApdFileName), msApdFileName.Length - iIndex)
			' Launch the application.
			_loadExpressProject(msApdFileName, oForm.SkcFilePath)
		End If

	End Sub

    Private Sub _saveApplicationFile()
        Dim oForm As New ApplSelector(_sStdAppDBPath)
        Dim sApplFile As String
        Dim eMsgBoxStyle As MsgBoxStyle
        Dim sMsgBox As String
        Dim sCap As String
        sCap = FRM_MAIN_TEXT
        sMsgBox = "The changes done have made the application inconsistent, force consitency to proceed."
        eMsgBoxStyle = MsgBoxStyle.Information
        'Check if the current project is consistent
        If moSkinMngr.CheckConsistence Then

            If ExpressFileDialog.Launch(eFileDialogType.eSave, TEMPLATE_TITLE, TEMPLATE_FILTER) Then
                'Make *.apd file asking user file path name

                System.Windows.Forms.Application.DoEvents()
                Me.Cursor = Cursors.WaitCursor

                'Engine compile XML application file
                moServer.CompileApplication()

                ' The template source depends on where the application came from: a catalogue
                ' application is re-resolved from its category and name, while a loaded one reuses
                ' its .apd path.
                If mbIsStdApp Then
                    sApplFile = oForm.GetStdAppFilename(msCatName, msStdAppName)
                Else
                    sApplFile = msApdFileName
                End If

                'Engine make *.apd file, at this point SkinManager
                'xml is correct!
                moServer.SaveApplication(sApplFile, ExpressFileDialog.FileName)

                Me.Cursor = Cursors.Default

            End If
        Else
            MsgBox(sMsgBox, eMsgBoxStyle, sCap)
        End If

    End Sub

    Private Sub _saveExpressFile()
        'Save an *.add file containing SkinManager XML and values of application
        If ExpressFileDialog.Launch(eFileDialogType.eSave, EXPRESS_SAVE_TITLE, EXPRESS_SAVE_FILTER) Then

            ' Stores the category, application and skin names. _openExpressFile reads them back as
            ' items 0 to 2, with the unit as item 3, so a project refers to catalogue entries
            ' rather than to an .apd path.
            moServer.SaveExpressFile(ExpressFileDialog.FileName, msCatName, msStdAppName, msSkinName)

        End If

    End Sub

    Private Sub _openExpressFile()

        'Open an *.add file and set the standard folder and application name
        Dim oDom As New System.Xml.XmlDocument
        Dim oExpDoc As System.Xml.XmlElement
        Dim oApplication As JALBERIO.Common.Express.IExpressApplication

        Dim sExpInfo(3) As String
        Dim oForm As New ApplSelector(_sStdAppDBPath)

        If ExpressFileDialog.Launch(eFileDialogType.eOpen, EXPRESS_OPEN_TITLE, EXPRESS_OPEN_FILTER) Then
            ' Opened projects are always treated as catalogue applications, and no GUID check is
            ' made on this path.
            mbIsStdApp = True
            oDom.Load(ExpressFileDialog.FileName)
            oExpDoc = oDom.DocumentElement
            'get cat and std application names from express file
            sExpInfo = moServer.RetrieveExpressInfo(oDom)
            msCatName = sExpInfo(0)
            msStdAppName = sExpInfo(1)
            msSkinName = sExpInfo(2)

            Dim strUnit As String = sExpInfo(3)

            ' The application is loaded first, then its variables from the same document.
            oApplication = moServer.LoadApplication(oForm.GetStdAppFilename(msCatName, msStdAppName))
            moServer.LoadVariables(oExpDoc)

            ' The unit is set before the skin loads, so the skin starts in the project's unit.
            ' CInt throws if the stored unit is not numeric.
            moSkinMngr.Unit = CInt(strUnit)

            _loadSkin(oForm.GetSkinFilename(msCatName, msStdAppName, msSkinName))
            _enableUI(True)
        End If

    End Sub

    Private Sub _showDocumentation()
        Dim oFrmAppl As New ApplSelector(_sStdAppDBPath)
        ' Uses the catalogue names, which is why documentation is enabled only for catalogue
        ' applications.
        Dim oFrmTemp As New ApplTemplate(oFrmAppl.GetStdAppFilename(msCatName, msStdAppName))
        oFrmTemp.LaunchSpec()
    End Sub

	Private Sub _exportSummaryTabs()
		If ExpressFileDialog.Launch(eFileDialogType.eSave, EXPRESS_EXP_SUMMARY_TITLE, EXPRESS_EXP_SUMMARY_FILTER) Then
			moSkinMngr.ExportSummaryTabs(ExpressFileDialog.FileName)
		End If
	End Sub

	Private Sub _chooseUnitOfMeasure()
		Dim eSavedUnitOfMeasure As JALBERIO.Common.Units.MeasurementSystem
		Dim eMsgBoxStyle As MsgBoxStyle
		Dim eUnit As JALBERIO.Common.Units.MeasurementSystem
		Dim sMsgBox, sCap As String
		sCap = FRM_MAIN_TEXT
		sMsgBox = "The change of unit of measure will cause the enviroment to restart."
		eMsgBoxStyle = CType(MsgBoxStyle.Information + MsgBoxStyle.OkCancel + MsgBoxStyle.DefaultButton2, MsgBoxStyle)

		'Saves the unit of measure in use.
		eSavedUnitOfMeasure = moSkinMngr.Unit

		'Opens the form to change the unit of measure from cmm to inches and back.
		Dim oFrm As New FrmUnit(moSkinMngr.Unit)
		If oFrm.ShowDialog = DialogResult.OK Then

			'Gets the new unit of measurement.
			eUnit = oFrm.UnitOfMeasure

			' Case 1:  if there is no skin file opened then apply the new unit directly.
			If moSkinMngr.SkinFile Is Nothing Then
				moSkinMngr.Unit = eUnit
				' Case 2: a file is already open so check if the unit has changed and then restart.
			ElseIf eSavedUnitOfMeasure <> oFrm.UnitOfMeasure Then
				With moSkinMngr
					.Unit = eUnit
					moServer.DataProvider.UnitsOfMeasure = eUnit
					.Reload()
				End With
			End If

		End If

	End Sub

	Private Sub _applicationLoadedHandler()
		If Me.InvokeRequired Then
		End If
	End Sub

    'Open selector form to choose between added standard application
    Private Sub _installStdApp()
        Dim ssUpdate As CatalogueUpdater = New CatalogueUpdater

        System.Windows.Forms.Application.DoEvents()
        Me.Cursor = Cursors.WaitCursor
        'Adds the external package application to the catalog folder

        ssUpdate.AddPackage()

        Me.Cursor = Cursors.Default

    End Sub

    Private Sub _forceConsistency()
        Dim eMsgBoxStyle As MsgBoxStyle
        eMsgBoxStyle = MsgBoxStyle.Information
        ' Forcing runs only when the skin reports it is inconsistent.
        If moSkinMngr.CheckConsistence = False Then
            Me.Cursor = Cursors.WaitCursor
            moSkinMngr.ForceConsistency()
            Me.Cursor = Cursors.Default
        Else
            MsgBox("No action needed, the application is consistent.", eMsgBoxStyle, "BuilderExpress")
        End If
    End Sub

    ''' <summary>
    ''' Both database paths are resolved relative to the executable's folder.
    ''' </summary>
    Private Sub _readSettings()
        Dim sAssemblyPath As String

        'Get the main dll path
        sAssemblyPath = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)

        'Read settings
        '***Main server database***
        _sMainDBPath = Path.Combine(sAssemblyPath, ConfigurationManager.AppSettings.Get(KEY_MAIN_DB))

        '***Std application database***
        _sStdAppDBPath = Path.Combine(sAssemblyPath, ConfigurationManager.AppSettings.Get(KEY_STD_APP_DB))

        '***Saved unit of measure***
        _iSavedUnitOfMeasure = CInt(ConfigurationManager.AppSettings.Get(KEY_UNIT))

    End Sub

    ''' <summary>
    ''' Save on the config file the new user settings
    ''' </summary>
    ''' <remarks>
    ''' </remarks>
    Private Sub _SaveSettings()
        Dim oDom As XmlDocument = New XmlDocument
        Dim sAssemblyPath As String
        Dim sConfigFile As String
        Dim oAddNode As XmlNode

        sAssemblyPath = Path.GetDirectoryName(System.Reflection.Assembly.GetExecutingAssembly.Location)

        ' Rebuilds the running config path. Example: assembly name "App" in "C:\Tools" gives
        ' "C:\Tools\App.exe.config". This assumes the executable keeps the .exe extension and the
        ' assembly's name.
        sConfigFile = String.Format("{0}{1}{2}", Path.Combine(sAssemblyPath, System.Reflection.Assembly.GetExecutingAssembly.GetName.Name), ".exe", ".config")
        oDom.Load(sConfigFile)

        oAddNode = oDom.DocumentElement.SelectSingleNode("appSettings")
        For Each oChildNode As XmlNode In oAddNode.ChildNodes
            ' Comment nodes have no attributes, so they are skipped before "key" is read.
            If oChildNode.NodeType <> System.Xml.XmlNodeType.Comment AndAlso _
                    oChildNode.Attributes.GetNamedItem("key").Value = KEY_UNIT Then
                ' Stored as the integer enum value so that CInt in _readSettings can read it back.
                ' Only an existing entry is updated; if the key is absent, nothing is written.
                oChildNode.Attributes.GetNamedItem("value").Value = CType(moSkinMngr.Unit, Integer).ToString
            End If
        Next
        oDom.Save(sConfigFile)
    End Sub

    Private Sub _layoutForm()
        ' set the minimum size and location of the form.
        With Me
            .MinimumSize = New Size(933, 477)
        End With
        ' initialize the SkinManager
        With moSkinMngr
            .BringToFront()
            .Dock = DockStyle.Fill
            .Location = New Point(2, 54)
            .Size = New Size(614, 390)
            .TextColor = Color.DimGray
        End With

        ' initialize the logo
        With picLogo
            ' Both controls fill the form. The logo is brought to front last, so it covers the
            ' skin manager until _enableUI(True) hides it.
            .BringToFront()
            .Dock = DockStyle.Fill
            .SizeMode = PictureBoxSizeMode.StretchImage
        End With

        _enableUI(False)

    End Sub

    Private Sub _enableUI(ByVal enabled As Boolean)

        ' Main bars
        Dim oAppBtn As ButtonItem = DirectCast(Me.NetBarManager.Bars(MAIN_MENU).Items(BTN_APPLICATION), ButtonItem)
        Dim oProjBtn As ButtonItem = DirectCast(Me.NetBarManager.Bars(MAIN_MENU).Items(BTN_PROJECT), ButtonItem)
        Dim oPackBtn As ButtonItem = DirectCast(Me.NetBarManager.Bars(MAIN_MENU).Items(BTN_PACKAGE), ButtonItem)


        ' Menu
        Dim oMnuAppExport As ButtonItem = DirectCast(oAppBtn.SubItems(APPLICATION_BTN_EXPORT), ButtonItem)
		Dim oMnuDoc As ButtonItem = DirectCast(oAppBtn.SubItems(APPLICATION_BTN_DOCUMENTATION), ButtonItem)
        Dim oMnuProjSave As ButtonItem = DirectCast(oProjBtn.SubItems(PROJECT_BTN_SAVE), ButtonItem)
        Dim oMnuProjExportSum As ButtonItem = DirectCast(oProjBtn.SubItems(PROJECT_BTN_EXPORT_SUMMARY), ButtonItem)
        Dim oMnuInstallStdApp As ButtonItem = DirectCast(oPackBtn.SubItems(PACKAGE_BTN_INSTALL), ButtonItem)

        ' Consistency
		Dim oBtnForce As ButtonItem = DirectCast(Me.NetBarManager.Bars(TLBAR_CONSISTENCY).Items(CONSISTENCY_BTN_FORCE), ButtonItem)

		If enabled Then

			' Project
			oMnuProjSave.Enabled = enabled And mbIsStdApp
			' Summary export is offered only when the skin has summary tabs; a failed skin load
			' leaves the count at 0.
			oMnuProjExportSum.Enabled = (miNumOfSumTabs > 0)

			' Application
			oMnuAppExport.Enabled = True
			oBtnForce.Enabled = True

			' Package
			oMnuInstallStdApp.Enabled = False
			oMnuDoc.Enabled = enabled And mbIsStdApp

			Dim x, y As Integer
			Me.Size = MinimumSize
			' "/" is floating division and Option Strict Off rounds on assignment. Example: a
			' 1920x1040 working area and a 933x477 form give x = 493.5, rounded to 494, and y =
			' 281.5, rounded to 282.
			x = (Screen.PrimaryScreen.WorkingArea.Width - Me.Width) / 2
			y = (Screen.PrimaryScreen.WorkingArea.Height - Me.Height) / 2
			Me.Location = New Point(x, y)

            Me.Text = FRM_MAIN_TEXT & " - " & msStdAppName
            picLogo.Hide()

		Else
			' Project
            oMnuProjSave.Enabled = enabled
            oMnuProjExportSum.Enabled = enabled

			' Application
            oMnuAppExport.Enabled = enabled
            oBtnForce.Enabled = enabled

			' Package
            oMnuInstallStdApp.Enabled = True
            oMnuDoc.Enabled = enabled


			' With no application loaded, the form covers the whole working area from its top-left
			' corner.
			Me.Size = Screen.PrimaryScreen.WorkingArea.Size
			Dim x As Integer = 0
			Dim y As Integer = 0
			Me.Location = New Point(x, y)

            Me.Text = FRM_MAIN_TEXT
			picLogo.Show()

		End If
	End Sub

#End Region

End Class
