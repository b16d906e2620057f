Imports System.Diagnostics
Imports System.Xml
Imports JALBERIO.Common.Express
Imports JALBERIO.Common.Items
Imports JALBERIO.FX.Applications
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The tasks of FX Builder Express, each started from its menu item in FrmMain, over a
''' copy of the shipped catalogue (the AHU template and its Standard skin).
''' </summary>
Public Class FrmMainTests
    Implements IDisposable

    ''' <summary>
    ''' The settings are read once per process, so every test uses this folder, filled afresh.
    ''' </summary>
    Private Shared ReadOnly mDir As String = Path.Combine(Path.GetTempPath(), "ExpressTests")
    ''' <summary>
    ''' The catalogue copy inside the scratch folder. The static constructor registers this path
    ''' with ExpressWindow, and the test constructor refills it for each test.
    ''' </summary>
    Private Shared ReadOnly mCatalogue As String = Path.Combine(mDir, "StdApplicationDB")

    ''' <summary>
    ''' Runs once for the class, before the first test. It registers the catalogue path, then
    ''' rewrites the dialog's LastFolder entry only when both the settings file and that node exist.
    ''' Otherwise the settings file is left untouched.
    ''' </summary>
    Shared Sub New()
        ExpressWindow.UseCatalogue(mCatalogue)
        ' Mono's file dialogs open in the last folder one showed (kept in ~/.mono/mwf_config): this
        ' one, not a large folder the dialog would take long to list.
        Dim mwf As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.Personal), Path.Combine(".mono", "mwf_config"))
        ' On a machine that has never shown a Mono file dialog there is no settings file, and the
        ' dialogs open wherever Mono chooses.
        If File.Exists(mwf) Then
            Dim doc As New XmlDocument()
            doc.Load(mwf)
            Dim lastFolder As XmlNode = doc.SelectSingleNode("/MWFConfig/FileDialog/value[@name='LastFolder']")
            If lastFolder IsNot Nothing Then
                lastFolder.InnerText = mDir
                doc.Save(mwf)
            End If
        End If
    End Sub

    ''' <summary>
    ''' xUnit builds a new instance for each test, so every test starts from an untouched copy of
    ''' the shipped catalogue.
    ''' </summary>
    Public Sub New()
        ' Removes what an earlier test or an aborted run left behind, such as installed packages,
        ' saved projects or exports. Copy relies on this, because File.Copy without overwrite
        ' throws when a target file already exists.
        If Directory.Exists(mDir) Then Directory.Delete(mDir, True)
        Copy(Path.Combine(ExpressWindow.Bin, "StdApplicationDB"), mCatalogue)
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' Runs after each test and deletes the scratch folder together with every file the test
        ' wrote into it.
        Directory.Delete(mDir, True)
    End Sub

    ''' <summary>
    ''' Copies recursively. The files of the current level go first, then each subfolder is copied
    ''' under the same name inside target, to any depth.
    ''' </summary>
    Private Shared Sub Copy(ByVal source As String, ByVal target As String)
        Directory.CreateDirectory(target)
        For Each f As String In Directory.GetFiles(source)
            File.Copy(f, Path.Combine(target, Path.GetFileName(f)))
        Next
        For Each d As String In Directory.GetDirectories(source)
            Copy(d, Path.Combine(target, Path.GetFileName(d)))
        Next
    End Sub

    ''' <summary>
    ''' Opens a window and picks the AHU template of the AirHandling category through the Select
    ''' item. The selector answer is set before the click that shows the dialog. The caller owns the
    ''' returned window and disposes it.
    ''' </summary>
    Private Shared Function SelectAHU() As ExpressWindow
        Dim window As New ExpressWindow()
        ExpressWindow.AnswerSelector("AirHandling", "AHU")
        window.Click("btnSelect")
        Return window
    End Function

    <Fact()>
    Public Sub StartShowsTheMenusWithOnlyPackageEnabled()
        Using window As New ExpressWindow()
            Assert.Equal("FX Builder Express", window.Form.Text)
            ' The main menu bar must hold exactly these five top items, in this order.
            Assert.Equal(New String() {"btnApplication", "btnProject", "btnPackage", "btnSettings", "btnHelp"},
                         window.Bars.Bars("mainmenu").Items.Cast(Of DevComponents.DotNetBar.BaseItem)().Select(Function(i) i.Name).ToArray())
            ' With no template loaded, these items stay disabled, while the package item and
            ' Select remain usable.
            For Each name As String In New String() {"btnExport", "btnDocumentation", "btnSave", "btnExportSummary", "btnForceConsistency"}
                Assert.False(window.Item(name).Enabled, name)
            Next
            Assert.True(window.Item("btnAppPackage").Enabled)
            Assert.True(window.Item("btnSelect").Enabled)
        End Using
    End Sub

    <Fact()>
    Public Sub SelectLoadsTheTemplateAndShowsItsVariablesInTheSkinTabs()
        Using window As ExpressWindow = SelectAHU()
            Assert.Equal("FX Builder Express - AHU", window.Form.Text)
            ' The skin's tabs in display order. Value reads a variable by tab caption and variable
            ' name.
            Assert.Equal(New String() {"Comfort", "Mode", "Fan", "Summary"}, window.TabNames())
            Assert.Equal(21.0F, window.Value("Comfort", "Setpoint"))
            Assert.Equal("Heat", window.Value("Mode", "HvacMode").ToString())
            For Each name As String In New String() {"btnExport", "btnDocumentation", "btnSave", "btnExportSummary", "btnForceConsistency"}
                Assert.True(window.Item(name).Enabled, name)
            Next
            ' Once an application is loaded, packages can no longer be installed from this window.
            Assert.False(window.Item("btnAppPackage").Enabled)
        End Using
    End Sub

    <Fact()>
    Public Sub LoadOpensAnApplicationFileWithItsSkin()
        ' A template file copied outside the catalogue under an .apd name serves as an application
        ' file. The title then shows its name without the extension, "Plant".
        Dim apd As String = Path.Combine(mDir, "Plant.apd")
        File.Copy(Path.Combine(mCatalogue, "cat_AirHandling", "AHU", "AHU.apt"), apd)
        Dim skc As String = Path.Combine(mCatalogue, "cat_AirHandling", "AHU", "Skins", "Standard", "Standard.skc")
        Using window As New ExpressWindow()
            AnswerLoad(apd, skc)
            ' The handler registered by AnswerLoad fills in and confirms the load form when this
            ' click opens it.
            window.Click("btnLoad")

            Assert.Equal("FX Builder Express - Plant", window.Form.Text)
            Assert.Equal(21.0F, window.Value("Comfort", "Setpoint"))
            ' A file outside the catalogue has no project or documentation.
            Assert.True(window.Item("btnExport").Enabled)
            Assert.False(window.Item("btnSave").Enabled)
            Assert.False(window.Item("btnDocumentation").Enabled)
        End Using
    End Sub

    <Fact()>
    Public Sub LoadRefusesAnOldApplicationAndASkinOfAnotherApplication()
        Dim samples As String = Path.Combine(ExpressWindow.Bin, "Data", "Samples")
        Dim skc As String = Path.Combine(mCatalogue, "cat_AirHandling", "AHU", "Skins", "Standard", "Standard.skc")
        Using window As New ExpressWindow()
            ' An application saved before 4.0 is sent back to the FX Builder.
            Dim told As List(Of String) = ExpressWindow.AnswerMessage()
            AnswerLoad(Path.Combine(samples, "AHUSampleV3.apd"), skc)
            window.Click("btnLoad")
            ' Assert.Single also fails unless exactly one message was shown.
            Assert.Contains("Application is in old format, convert it with Fx-Builder.", Assert.Single(told))
            ' The refused load leaves no skin open and keeps export disabled.
            Assert.Null(window.Skins.Skin)
            Assert.False(window.Item("btnExport").Enabled)

            ' The AHU skin was made for the AHU template, whose points differ from the sample's.
            told = ExpressWindow.AnswerMessage()
            AnswerLoad(Path.Combine(samples, "AHUSample.apd"), skc)
            window.Click("btnLoad")
            Assert.Equal(New String() {"Skin and Application GUID doesn't match, skin can't be open"}, told)
            ' The mismatched skin creates no tabs at all.
            Assert.Empty(ExpressWindow.Controls(window.Skins).OfType(Of JALBERIO.Skin.Core.UI.Controls.SkinTab)())
        End Using
    End Sub

    ''' <summary>
    ''' Registers a handler for the load form. Each AnswerFile is set just before the search button
    ''' whose dialog consumes it: the application file first, then the skin. OK then closes the
    ''' form. Swapping the order would hand each dialog the wrong file.
    ''' </summary>
    Private Shared Sub AnswerLoad(ByVal apd As String, ByVal skc As String)
        ExpressWindow.Answer(Function(f) TypeOf f Is FXBuilderExpress.FrmLoad,
                             Sub(f)
                                 ExpressWindow.AnswerFile(apd)
                                 ExpressWindow.Controls(f).OfType(Of Button)().First(Function(b) b.Name = "btnApdFileSearch").PerformClick()
                                 ExpressWindow.AnswerFile(skc)
                                 ExpressWindow.Controls(f).OfType(Of Button)().First(Function(b) b.Name = "btnSkcFileSearch").PerformClick()
                                 ExpressWindow.Controls(f).OfType(Of Button)().First(Function(b) b.Name = "btnOK").PerformClick()
                             End Sub)
    End Sub

    <Fact()>
    Public Sub ExportCompilesAndWritesTheApplicationWithTheChangedValue()
        Dim target As String = Path.Combine(mDir, "Plant.apd")
        Using window As ExpressWindow = SelectAHU()
            ' 45 °C is above the setpoint's 30 °C limit: the box that tells so is left by Escape (Cancel's key).
            Dim told As New List(Of String)
            ' Mono's message box is matched by its type name. Its text is recorded, and a key-down
            ' message (0x100) for Escape is posted to close it without clicking a button.
            ExpressWindow.Answer(Function(f) f.GetType().Name = "MessageBoxForm",
                                 Sub(f)
                                     told.Add(f.Text)
                                     ExpressWindow.Post(f, &H100, Keys.Escape, 0)
                                 End Sub)
            ' Typing 45 brings up exactly one refusal box, which is recorded in told.
            window.TypeValue("45")
            Assert.Equal(New String() {"Write failed"}, told)
            ' A value within the limit is accepted and read back as 23.5.
            window.TypeValue("23.5")
            Assert.Equal(23.5F, window.Value("Comfort", "Setpoint"))
            ' The answer for the save dialog opened by Export.
            ExpressWindow.AnswerFile(target)
            window.Click("btnExport")
        End Using

        Dim data As String = Path.Combine(ExpressWindow.Bin, "Data")
        ' Reads the exported file back through the application manager, using the program's own
        ' type, device and object data. The check therefore covers what was written to disk, not
        ' what the window shows.
        Dim app As IExpressApplication = New ApplicationManager(Path.Combine(data, "Types"), Path.Combine(data, "Devices"), Path.Combine(data, "Objects")).LoadExpressApplication(target)
        Dim setpoint As IApplicationItem = app.NetworkProfile.NetworkItems.Cast(Of IApplicationItem)().First(Function(i) i.Name = "nciSetpoint")
        Assert.Equal("23.5", setpoint.Value.ToString())
    End Sub

    <Fact()>
    Public Sub ExportRefusesAnInconsistentApplicationUntilConsistencyIsForced()
        Dim project As String = Path.Combine(mDir, "Hot.add")
        ' A hand-written project whose only variable holds 35. Its element names follow those the
        ' program writes, as the save test below reads them. Opening it gives an inconsistent
        ' application.
        File.WriteAllText(project, "<ExpressProject><Application><CategoryName>AirHandling</CategoryName><Name>AHU</Name><SkinName>Standard</SkinName></Application>" &
                          "<UnitOfMeausure><CurrentUnit>0</CurrentUnit></UnitOfMeausure><Variables><Variable><ID>nciSetpoint</ID><Value>35</Value></Variable></Variables></ExpressProject>")
        Using window As New ExpressWindow()
            ExpressWindow.AnswerFile(project)
            window.Click("btnOpen")
            Assert.Equal(35.0F, window.Value("Comfort", "Setpoint"))

            Dim refused As List(Of String) = ExpressWindow.AnswerMessage()
            ' Export is refused with a single message while the value is out of range.
            window.Click("btnExport")
            Assert.Equal(New String() {"The changes done have made the application inconsistent, force consitency to proceed."}, refused)

            ' 35 °C is above the setpoint's 30 °C limit: forcing writes the limit.
            window.Click("btnForceConsistency")
            Assert.Equal(30.0F, window.Value("Comfort", "Setpoint"))
            ' A second forcing finds nothing left to change and says so.
            Dim consistent As List(Of String) = ExpressWindow.AnswerMessage()
            window.Click("btnForceConsistency")
            Assert.Equal(New String() {"No action needed, the application is consistent."}, consistent)
        End Using
    End Sub

    <Fact()>
    Public Sub DocumentationOpensTheTemplatesSpecification()
        Using window As ExpressWindow = SelectAHU()
            ' AHU.pdf is found; Mono has no viewer to hand it to, which the user is told.
            Dim told As List(Of String) = ExpressWindow.AnswerMessage()
            window.Click("btnDocumentation")
            Assert.Equal(New String() {"Unknown error, documentation can't be loaded "}, told)
        End Using
    End Sub

    <Fact()>
    Public Sub ProjectSaveKeepsTheChangedVariableAndOpenRestoresIt()
        Dim project As String = Path.Combine(mDir, "Plant.add")
        Using window As ExpressWindow = SelectAHU()
            ' The value is set directly through the window helper rather than typed in.
            window.Value("Comfort", "Setpoint") = 23.5F
            ExpressWindow.AnswerFile(project)
            window.Click("btnSave")
        End Using
        Dim doc As New XmlDocument()
        doc.Load(project)
        ' The project records the category, template name, skin name and current unit, read as
        ' text from the fixed element paths.
        Assert.Equal(New String() {"AirHandling", "AHU", "Standard", "0"},
                     New String() {"Application/CategoryName", "Application/Name", "Application/SkinName", "UnitOfMeausure/CurrentUnit"}.Select(Function(x) doc.DocumentElement.SelectSingleNode(x).InnerText).ToArray())
        ' Only the changed variable is kept.
        Assert.Equal(New String() {"nciSetpoint=23.5"}, doc.SelectNodes("/ExpressProject/Variables/Variable").Cast(Of XmlNode)().Select(Function(v) v("ID").InnerText & "=" & v("Value").InnerText).ToArray())

        ' A fresh window, so the restored value can only come from the saved file.
        Using window As New ExpressWindow()
            ExpressWindow.AnswerFile(project)
            window.Click("btnOpen")
            Assert.Equal("FX Builder Express - AHU", window.Form.Text)
            Assert.Equal(23.5F, window.Value("Comfort", "Setpoint"))
            ' Save stays available because the project refers to a catalogue template.
            Assert.True(window.Item("btnSave").Enabled)
        End Using
    End Sub

    <Fact()>
    Public Sub ExportSummaryWritesTheSummaryTab()
        Dim summary As String = Path.Combine(mDir, "AHU.txt")
        Using window As ExpressWindow = SelectAHU()
            ExpressWindow.AnswerFile(summary)
            window.Click("btnExportSummary")
        End Using
        ' The expected lines are a title, a group heading, then one line per variable holding its
        ' name, value with unit, and a trailing tab, followed by a final empty line.
        ' 21.0F.ToString("0.0") applies the current culture's decimal separator, as the program's
        ' output does.
        Assert.Equal(New String() {"AHU settings", "Setpoint and mode", "Comfort setpoint" & vbTab & 21.0F.ToString("0.0") & " °C" & vbTab, "HVAC mode" & vbTab & "Heat" & vbTab, ""}, File.ReadAllLines(summary))
    End Sub

    <Fact()>
    Public Sub PackageAddsTheApplicationToTheCatalogueAndTheSelectorListsIt()
        Using window As New ExpressWindow()
            ' Picked from a small folder: Mono's dialog opens the next time where this one ended.
            Dim package As String = Path.Combine(mDir, "AHURooftop.dbe")
            ' The package is copied into the scratch folder so the dialog picks it from there.
            File.Copy(Path.Combine(ExpressWindow.Bin, "Packages", "AHURooftop.dbe"), package)
            ExpressWindow.AnswerFile(package)
            Dim told As List(Of String) = ExpressWindow.AnswerMessage()
            window.Click("btnAppPackage")
            Assert.Equal(New String() {"Database successfully updated"}, told)
            ' Installing unpacks the package's application into a new cat_Rooftop category of the
            ' catalogue copy.
            Assert.True(File.Exists(Path.Combine(mCatalogue, "cat_Rooftop", "AHU", "Skins", "Standard", "Standard.skc")))
            Assert.Contains("AHURooftop.dbe' package installation succesfully completed", File.ReadAllText(Path.Combine(mCatalogue, "InstallLog.txt")))

            ' The new category can be selected in the same session, without restarting the window.
            ExpressWindow.AnswerSelector("Rooftop", "AHU")
            window.Click("btnSelect")
            Assert.Equal(New String() {"Comfort", "Mode", "Fan", "Summary"}, window.TabNames())
        End Using
    End Sub

    <Fact()>
    Public Sub UnitSwitchConvertsTheValuesShownAndIsSavedOnClose()
        ' The unit choice is stored in the program's config file beside the binaries, outside the
        ' scratch folder. Its text is therefore kept here and written back in Finally, even when
        ' an assertion fails.
        Dim config As String = Path.Combine(ExpressWindow.Bin, "FXBuilderExpress.exe.config")
        Dim original As String = File.ReadAllText(config)
        Try
            Using window As ExpressWindow = SelectAHU()
                ExpressWindow.Answer(Function(f) TypeOf f Is FXBuilderExpress.FrmUnit,
                                     Sub(f)
                                         ' Picks the US units option before confirming the unit
                                         ' form.
                                         CType(ExpressWindow.Controls(f).First(Function(c) c.Name = "rdUS"), RadioButton).Checked = True
                                         ExpressWindow.Controls(f).OfType(Of Button)().First(Function(b) b.Name = "btnOK").PerformClick()
                                     End Sub)
                window.Click("btnUnit")
                ' 21 °C is shown as 69.8 °F.
                Assert.Equal(69.8, CDbl(window.Value("Comfort", "Setpoint")), 1)
            End Using
            Dim doc As New XmlDocument()
            doc.Load(config)
            ' The value is read only after the window is disposed, which shows the choice is
            ' stored when the window closes.
            Assert.Equal("1", doc.SelectSingleNode("/configuration/appSettings/add[@key='UnitOfMeasure']/@value").Value)
        Finally
            File.WriteAllText(config, original)
        End Try
    End Sub

    <Fact()>
    Public Sub AboutShowsTheProgramsVersion()
        Using window As New ExpressWindow()
            Dim shown As String = Nothing
            ' The label's text is captured before OK closes the About form.
            ExpressWindow.Answer(Function(f) TypeOf f Is FXBuilderExpress.FrmAbout,
                                 Sub(f)
                                     shown = ExpressWindow.Controls(f).First(Function(c) c.Name = "lblVersion").Text
                                     ExpressWindow.Controls(f).OfType(Of Button)().First(Function(b) b.Name = "btnOK").PerformClick()
                                 End Sub)
            window.Click("btnAbout")
            Dim version As Version = GetType(FXBuilderExpress.FrmMain).Assembly.GetName().Version
            ' The label shows Major.Minor.Build, without the revision number.
            Assert.Equal(String.Format("Version: {0}.{1}.{2}", version.Major, version.Minor, version.Build), shown)
        End Using
    End Sub

    <Fact()>
    Public Sub TheSetupRunsTheInstaller()
        ' The setup's custom action, played by the example host as a process, with the installation folder; the
        ' installer's CatalogueUpdater (traced) reads the program's settings from FXBuilderExpress.exe.config.
        Dim host As New ProcessStartInfo("mono", String.Format("--trace=M:JALBERIO.Catalogue.CatalogueManager.CatalogueUpdater:.ctor ""{0}"" ""{1}"" ""/targetdir={2}""",
            GetType(InstallerHost.Program).Assembly.Location, GetType(FXBuilderExpress.ExpressInstaller).Assembly.Location, mDir))
        ' UseShellExecute must be False for standard output to be redirected.
        host.UseShellExecute = False
        host.RedirectStandardOutput = True
        Using run As Process = Process.Start(host)
            ' Reading all output before WaitForExit keeps the child process from blocking on a
            ' full pipe.
            Dim output As String = run.StandardOutput.ReadToEnd()
            run.WaitForExit()
            Assert.Equal(0, run.ExitCode)
            ' Mono's --trace prints LEAVE when the traced constructor returns, so this shows the
            ' updater was constructed without throwing.
            Assert.Contains("LEAVE: JALBERIO.Catalogue.CatalogueManager.CatalogueUpdater:.ctor", output)
            Assert.Contains(Environment.NewLine & "1 installer(s) installed and committed." & Environment.NewLine, output)
        End Using
    End Sub

    <Fact()>
    Public Sub TheFanTabShowsTheSwitchThroughTheValueConverterPlugIn()
        Dim target As String = Path.Combine(mDir, "Plant.apd")
        Using window As ExpressWindow = SelectAHU()
            ' switch2enu_on_off (116, found beside the program) turns the SNVT_switch into Off/On.
            Assert.Equal("Off", window.Value("Fan", "Fan").ToString())
            ' The value's own enum type is used to parse "On", so the test does not name the
            ' converter's type.
            window.Value("Fan", "Fan") = [Enum].Parse(window.Value("Fan", "Fan").GetType(), "On")
            Assert.Equal("On", window.Value("Fan", "Fan").ToString())
            ExpressWindow.AnswerFile(target)
            window.Click("btnExport")
        End Using

        Dim data As String = Path.Combine(ExpressWindow.Bin, "Data")
        Dim app As IExpressApplication = New ApplicationManager(Path.Combine(data, "Types"), Path.Combine(data, "Devices"), Path.Combine(data, "Objects")).LoadExpressApplication(target)
        ' The switch is a structure: field 0 holds the level and field 1 the state.
        Dim fan As IStructItem = CType(app.NetworkProfile.NetworkItems.Cast(Of IApplicationItem)().First(Function(i) i.Name = "nciFanSwitch"), IStructItem)
        ' On is level 100 with state 1.
        Assert.Equal(100.0, CType(fan.Fields(0).Value, JALBERIO.Common.Types.INumericValue).ToNumeric())
        Assert.Equal(1, CType(fan.Fields(1).Value, JALBERIO.Common.Types.IEnumValue).ToState().Value)
    End Sub

End Class
