/*
 * Holds the editable model of one display's application and enforces the display's limits on it.
 * The model covers folders with pages and points, buttons, LEDs, enabling conditions, accounts and
 * password levels, logic events, trends, schedulers, languages and units of measure. Most rules
 * run in handlers hooked to the ObservableSet collections in the constructor: Adding handlers
 * cancel insertions that break a display limit or a uniqueness rule, while Added and Removed
 * handlers assign IDs, register menu texts, keep per-type point counters and create or drop the
 * alarms and accounts system folders. Queries walk the folder, page and point tree to report item
 * usage, active page counts and statistics, and the synchronization methods prune or update points
 * when items or measure systems change. ApplicationType must be set before SetControlApplication,
 * and a compiler accepted, before Name, memory statistics, ReplaceDisplayApplication and Clone can
 * work.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Text;
using System.Xml;
using System.Drawing;
using JALBERIO.Common.Application.Display;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Items;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Buttons;
using JALBERIO.Common.Displays.Events;
using JALBERIO.Common.Displays.Folders;
using JALBERIO.Common.Displays.Languages;
using JALBERIO.Common.Displays.Leds;
using JALBERIO.Common.Displays.Pages;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.Displays.Accounts;
using JALBERIO.Common.Displays.Schedulers;
using JALBERIO.Common.Displays.Trends;
using JALBERIO.Common.Displays.Compilers;
using JALBERIO.Common.UoM;
using JALBERIO.Common.Macro;
using JALBERIO.Common.Displays.Templates;

using JALBERIO.FX.Displays.Events;
using JALBERIO.FX.Displays.Folders;
using JALBERIO.FX.Displays.Leds;
using JALBERIO.FX.Displays.Pages;
using JALBERIO.FX.Displays.Points;
using JALBERIO.FX.Displays.Accounts;
using JALBERIO.FX.Displays.Schedulers;
using JALBERIO.FX.Displays.Trends;
using JALBERIO.FX.Displays.Buttons;
using JALBERIO.FX.Displays.Languages;

using JALBERIO.FX.Profiles.Displays;

using JALBERIO.Utilities.Cloning;
using JALBERIO.Utilities.Collections;

using JALBERIO.Common.Application.ConfiguarableMethod;

namespace JALBERIO.FX.Displays
{
    using JALBERIO.Utilities.Collections.Generics;

    [Serializable()]
    public class DisplayApplication : IDisplayApplication, ICloneable, ICompilableDisplayApplication, ICFMSynchronizable, ICFMUnitOfMeasureSynchronizable
    {
        /// <summary>
        /// Builds the language set around the master language. Its description comes from the
        /// display's language catalogue and falls back to the language ID itself when the catalogue
        /// has no entry for it. Each collection then gets the handlers that enforce its rules.
        /// </summary>
        internal DisplayApplication(Display d, string masterLanguage)
        {
            _languageIndex = 1;
            m_oDisplayWrapper.Object = d;
            string masterDescription = masterLanguage;
            ILanguage masterLang = d.LanguagesInfo.GetLanguage(masterLanguage);
            if (masterLang != null)
            {
                masterDescription = masterLang.Description;
            }
            _languages = new ApplicationLanguageSet(this, masterLanguage, masterDescription);
            _appButtons = new ObservableSet<IApplicationButton>();
            _appButtons.Adding += _appButtons_Adding;
            _appButtons.Removing += _appButtons_Removing;
            _appLeds = new ObservableSet<IApplicationLed>();
            _appFolders = new ObservableSet<IFolder>();
            _appFolders.Added += _appFolders_Added;
            _appFolders.Adding += _appFolders_Adding;
            _appFolders.Removing += _appFolders_Removing;
            _appFolders.Removed += _appFolders_Removed;
            _accounts = new ObservableSet<IAccount>();
            _accounts.Adding += _accounts_Adding;
            _accounts.Added += _accounts_Added;
            _accounts.Removed += _accounts_Removed;
            _availableLevels = new ObservableSet<ILevel>();
            // Level 0 is seeded as the first available level; neither _resetPasswordLevels nor
            // _accounts_Removed ever retires level 0, so it stays in the list.
            _availableLevels.Add(m_oDisplayWrapper.Object.AccountsInfo.GetLevel(0));
            _enablingConditions = new ObservableSet<IEnableCondition>();
            _enablingConditions.Adding += _enCondition_Adding;
            _selectedUoMSystems = new ObservableSet<eMeasureSystem>();
            // US is the initial primary system; Secondary keeps the enum's default value until
            // Primary is assigned while another system is selected.
            _primaryUoMSystem = eMeasureSystem.US;
            _applicationLogicEvents = new ObservableSet<IApplicationLogicEvent>();
            _applicationLogicEventsNotUI = new ObservableSet<IApplicationLogicEvent>();
            _schedulerContainer = new SchedulerContainer();
            ((SchedulerContainer) _schedulerContainer).ActiveSchedulersChanged += _appSchedulers_Changed;
            _applicationTrends = new ObservableSet<IApplicationTrend>();
        }

        #region Public Properties

        /// <summary>
        /// ModifyDisplaySettings uses this value to pick the display profile, so it has to be set
        /// before SetControlApplication; only eFX203 gets the full capability narrowing there.
        /// </summary>
        public eFXDisplayMode ApplicationType { get { return _appType; } set { _appType = value; } }

        /// <summary>
        /// Example: a display named "X" with firmware "2.1" gives "X v2.1".
        /// </summary>
        public string DisplayName { get { return m_oDisplayWrapper.Object.Name + " v" + m_oDisplayWrapper.Object.FirmwareVersion; } }

        /// <summary>
        /// Builds "Display (&lt;DisplayName&gt;) - &lt;control application name&gt; (&lt;device
        /// name&gt;)", taking the device from the first device application. It needs a control
        /// application that is a DisplayControlApplication with at least one device application.
        /// </summary>
        public string Name
        {
            get
            {
                StringBuilder sb = new StringBuilder();
                sb.Append("Display ");
                sb.Append("(");
                sb.Append(DisplayName);
                sb.Append(")");
                sb.Append(" - ");
                sb.Append((m_oDisplayControlAppWrapper.Object as DisplayControlApplication).Name);
                sb.Append(" (");
                sb.Append(m_oDisplayControlAppWrapper.Object.DeviceApplications[0].Device.Name);
                sb.Append(")");
                return sb.ToString();
            }
        }

        /// <summary>
        /// Created on first read and kept in the wrapper. The alarms-folder and accounts-folder
        /// handlers read the wrapper directly rather than this property, so the pool must already
        /// have been created by a read here before those handlers fire.
        /// </summary>
        public IBuildersPool BuildersPool
        {
            get
            {
                if (m_oBuilderPoolsWrapper.Object == null)
                {
                    m_oBuilderPoolsWrapper.Object = new BuildersPool(this);
                }
                return m_oBuilderPoolsWrapper.Object;
            }
        }

        public IApplicationLanguages Languages { get { return _languages; } }

        public ObservableSet<IAccount> Accounts { get { return _accounts; } }

        /// <summary>
        /// Returns null, not an empty set, when no scheduler container is set.
        /// </summary>
        public ObservableSet<IApplicationScheduler> ApplicationSchedulers
        {
            get
            {
                if (_schedulerContainer != null)
                {
                    return _schedulerContainer.ApplicationSchedulers;
                }
                return null;
            }
        }

        public ObservableSet<IApplicationLogicEvent> ApplicationLogicEvents
        {
            get { return _applicationLogicEvents; }
            set { _applicationLogicEvents = value; }
        }

        public ObservableSet<IApplicationLogicEvent> ApplicationLogicEventsNotUI
        {
            get { return _applicationLogicEventsNotUI; }
            set { _applicationLogicEventsNotUI = value; }
        }

        public ObservableSet<IApplicationTrend> ApplicationTrends
        {
            get { return _applicationTrends; }
            set { _applicationTrends = value; }
        }

        public ObservableSet<ILevel> AvailablePasswordLevels
        {
            get { return _availableLevels; }
            set { _availableLevels = value; }
        }

        public ObservableSet<IFolder> Folders { get { return _appFolders; } }

        public string MasterLanguage { get { return _languages.GetMasterLanguage().LanguageID; } }

        public ObservableSet<IApplicationButton> ApplicationButtons
        {
            get { return _appButtons; }
            set { _appButtons = value; }
        }

        public ObservableSet<IApplicationLed> ApplicationLeds
        {
            get { return _appLeds; }
            set { _appLeds = value; }
        }

        public ObservableSet<IEnableCondition> EnableConditions { get { return _enablingConditions; } }

        public IDisplay Display { get { return m_oDisplayWrapper.Object; } }

        public IDisplayControlApplication ControlApplication { get { return m_oDisplayControlAppWrapper.Object; } }

        /// <summary>
        /// Returns true when the proposed physical buttons cannot form a new application button,
        /// and false when they can. Three checks run in order: more buttons than the display allows
        /// on one multiple press, two different buttons sharing a Group, or a combination equal by
        /// CompareTo to one already in appButtonsList. Example: with a maximum of 2, three buttons
        /// return true at the first check; two buttons with different Ids in the same Group return
        /// true at the second.
        /// </summary>
        internal bool CheckButtonsCombination(ObservableSet<IApplicationButton> appButtonsList, ObservableSet<IButton> buttonsList)
        {
            // Verifico che non ci sono più tasti selezionati del massimo consentito
            if (buttonsList.Count > m_oDisplayWrapper.Object.ButtonsInfo.MaxItemsOnMultipleButton)
            {
                return true;
            }
            // Verifico che non ci sono tasti ripetuti nella stessa configurazione
            foreach (IButton b in buttonsList)
            {
                // Looks for another button, with a different Id, in the same Group as b; any match
                // rejects the whole list.
                IButton button = buttonsList.Find(phBtn => phBtn.Id != b.Id && phBtn.Group == b.Group);
                if (button != null)
                {
                    return true;
                }
            }
            // An empty list passes every check and returns false, because no candidate is built to
            // compare.
            if (buttonsList.Count > 0)
            {
                // A candidate application button is built only so CompareTo can compare it with
                // the existing ones; it is not added to any set.
                ApplicationButtonBuilder btnBuilder = new ApplicationButtonBuilder(m_oDisplayWrapper.Object);
                IApplicationButton newAppButton = btnBuilder.CreateApplicationButton(buttonsList);
                // Verifica che non esista già quella configurazione di tasti
                foreach (ApplicationButton appButtons in appButtonsList)
                {
                    if (appButtons.CompareTo(newAppButton) == 0)
                    {
                        return true;
                    }
                }
            }
            return false;
        }

        /// <summary>
        /// Checks against every button of the application; _appButtons_Adding calls this overload
        /// to veto insertions.
        /// </summary>
        public bool CheckButtonsCombination(ObservableSet<IButton> buttonsList)
        {
            return CheckButtonsCombination(_appButtons, buttonsList);
        }

        /// <summary>
        /// Used when an existing button is edited: that button, and any button equal to it by
        /// CompareTo, is left out of the comparison set, so its unchanged combination does not
        /// count as a duplicate of itself.
        /// </summary>
        public bool CheckButtonsCombination(IApplicationButton appButton, ObservableSet<IButton> bList)
        {
            ObservableSet<IApplicationButton> appButtonsList = new ObservableSet<IApplicationButton>();
            foreach (IApplicationButton b in _appButtons)
            {
                if (((IComparable) b).CompareTo(appButton) != 0)
                {
                    appButtonsList.Add(b);
                }
            }
            return CheckButtonsCombination(appButtonsList, bList);
        }

        public ObservableSet<eMeasureSystem> SelectedUoMSystems
        {
            get { return _selectedUoMSystems; }
            set { _selectedUoMSystems = value; }
        }

        /// <summary>
        /// Setting the primary system also sets the secondary to the first selected system that
        /// differs from it. If SelectedUoMSystems holds no other system, the previous secondary is
        /// kept. Example: with {US, SI} selected, Primary = SI gives Secondary = US. Changing the
        /// selection afterwards does not update the secondary, so the selection should be set
        /// first.
        /// </summary>
        public eMeasureSystem Primary
        {
            get { return _primaryUoMSystem; }
            set { _primaryUoMSystem = value;
                foreach (eMeasureSystem mSys in _selectedUoMSystems)
                {
                    if (mSys != _primaryUoMSystem)
                    {
                        _secondaryUoMSystem = mSys;
                        break;
                    }
                }
            }
        }

        /// <summary>
        /// Writes this application's content through TemplateManager to the template's source file,
        /// together with its name and description.
        /// </summary>
        public void SaveTemplate(IDisplayApplicationTemplate template)
        {
            TemplateManager tm = new TemplateManager(this, null);
            tm.Save(template.SourceFile, template.Name, template.Description);
        }

        /// <summary>
        /// Builds a fresh application from the template file, using this instance as the basis,
        /// then copies its content into this instance through ReplaceDisplayApplication, so
        /// references already held to this object keep working.
        /// </summary>
        public void LoadTemplate(IDisplayApplicationTemplate template)
        {
            DisplayApplicationBuilder appBuilder = new DisplayApplicationBuilder();
            IDisplayApplication newApp = appBuilder.Build(this, template.SourceFile);
            ReplaceDisplayApplication(newApp as DisplayApplication);
        }

        /// <summary>
        /// Decides which profile kinds may be offered for a capability, based on the item
        /// categories of enum and numeric type present in the control application. The Logic and
        /// Numeric flags combine, and capabilities not handled by the switch give None. Example:
        /// for Schedulers with only PermanentInput items, logicVisible is false and numericVisible
        /// true, so the result is Numeric.
        /// </summary>
        public ProfileTypes GetVisibleProfiles(DisplayCapability capability)
        {
            // ContainsItem is reached through the concrete DisplayControlApplication, so the
            // control application has to be of that type.
            DisplayControlApplication control = m_oDisplayControlAppWrapper.Object as DisplayControlApplication;
            bool logicVisible = false;
            bool numericVisible = false;

            switch (capability)
            {
                case DisplayCapability.Schedulers:
                    logicVisible = control.ContainsItem(ItemCategory.VolatileInput, ItemType.EnumAndNumeric) ||
                                    control.ContainsItem(ItemCategory.VolatileOutput, ItemType.EnumAndNumeric);
                    numericVisible = control.ContainsItem(ItemCategory.PermanentInput, ItemType.EnumAndNumeric);
                    break;
                case DisplayCapability.eEnablingConditions:
                    logicVisible = control.ContainsItem(ItemCategory.VolatileOutput, ItemType.EnumAndNumeric);
                    numericVisible = control.ContainsItem(ItemCategory.PermanentInput, ItemType.EnumAndNumeric);
                    break;
                // Folders and Buttons accept the same categories: volatile inputs, volatile
                // outputs or object outputs for logic, and device-permanent, permanent or
                // device-volatile inputs for numeric.
                case DisplayCapability.eFolders:
                    logicVisible = control.ContainsItem(ItemCategory.VolatileInput, ItemType.EnumAndNumeric) ||
                                   control.ContainsItem(ItemCategory.VolatileOutput, ItemType.EnumAndNumeric) ||
                                   control.ContainsItem(ItemCategory.ObjectOutput, ItemType.EnumAndNumeric);
                    numericVisible = control.ContainsItem(ItemCategory.DevicePermanentInput, ItemType.EnumAndNumeric) ||
                                     control.ContainsItem(ItemCategory.PermanentInput, ItemType.EnumAndNumeric) ||
                                     control.ContainsItem(ItemCategory.DeviceVolatileInput, ItemType.EnumAndNumeric);
                    break;
                case DisplayCapability.Buttons:
                    logicVisible = control.ContainsItem(ItemCategory.VolatileInput, ItemType.EnumAndNumeric) ||
                                   control.ContainsItem(ItemCategory.VolatileOutput, ItemType.EnumAndNumeric) ||
                                   control.ContainsItem(ItemCategory.ObjectOutput, ItemType.EnumAndNumeric);
                    numericVisible = control.ContainsItem(ItemCategory.DevicePermanentInput, ItemType.EnumAndNumeric) ||
                                     control.ContainsItem(ItemCategory.PermanentInput, ItemType.EnumAndNumeric) ||
                                     control.ContainsItem(ItemCategory.DeviceVolatileInput, ItemType.EnumAndNumeric);
                    break;
            }

            ProfileTypes profiles = ProfileTypes.None;
            if (logicVisible)
            {
                profiles |= ProfileTypes.Logic;
            }
            if (numericVisible)
            {
                profiles |= ProfileTypes.Numeric;
            }
            return profiles;
        }

        /// <summary>
        /// Dispatches to the page-count or point-count check; any other error code yields an empty
        /// list rather than null.
        /// </summary>
        public IReadOnlyList<IFolder> CheckFoldersConsistency(FoldersErrors errorCode)
        {
            if (errorCode == FoldersErrors.eAtLeastOnePage)
            {
                return CheckFolderPageCount();
            }
            else if (errorCode == FoldersErrors.eAtLeastOnePointPerPage)
            {
                return CheckPagePointsCount();
            }
            else
            {
                return new ReadOnlyList<IFolder>();
            }
        }

        /// <summary>
        /// Returns null for any StatisticType other than Application or Memory, so callers need to
        /// handle null.
        /// </summary>
        public IEnumerable<IStatisticInfo> GetStatisticInfos(StatisticType type)
        {
            List<IStatisticInfo> returned = null;
            switch (type)
            {
                case StatisticType.Application:
                    returned = _getApplicationStatistics();
                    break;

                case StatisticType.Memory:
                    returned = _getMemoryStatistics();
                    break;

                default: break;
            }
            return returned;
        }

        #endregion Public Properties

        #region Public Functions

        /// <summary>
        /// Stores the compiler that memory statistics, ReplaceDisplayApplication and Clone use; the
        /// last two call SetupApplication on it directly, so it has to be set before they run.
        /// </summary>
        public void AcceptCompiler(IDisplaysCompiler compiler)
        {
            m_oDisplayCompilerWrapper.Object = compiler;
        }

        /// <summary>
        /// Counts folders shown in the menu that are not virtual. The count is 0 whenever the
        /// display does not support menus, whatever the folders' own settings are.
        /// </summary>
        public int CountMenuItems()
        {
            int returned = 0;

            if (m_oDisplayWrapper.Object.SupportsMenus)
            {
                foreach (IFolder folder in _appFolders)
                {
                    if (folder.IsVisibleInMenu && !folder.IsVirtual)
                    {
                        returned++;
                    }
                }
            }

            return returned;
        }

        /// <summary>
        /// Returns the flags for every place that refers to the item key: page points, enabling
        /// conditions, LED conditions, button press and release tasks, logic events, schedulers and
        /// trends. Each break only leaves the innermost loop once its flag is set, because further
        /// matches there cannot change the result. Example: a key used by one page point and one
        /// button release task gives Page | Button; an unused key gives None.
        /// </summary>
        public DisplayUsages CheckItemUsage(string itemKey)
        {
            DisplayUsages returned = DisplayUsages.None;
            //controllo che non sia usata dalle pagine della app
            foreach (IFolder folder in _appFolders)
            {
                foreach (IPage page in folder.Pages)
                {
                    foreach (IPoint point in page.Points)
                    {
                        // The as-cast skips points whose data point is not application-related.
                        IApplicationRelatedItem dataPoint = point.DataPoint as IApplicationRelatedItem;
                        if (dataPoint != null)
                        {
                            if (dataPoint.ItemKey == itemKey)
                            {
                                returned |= DisplayUsages.Page;
                                break;
                            }
                        }
                    }
                }
            }
            //controllo che non sia usata dai condizionatori di abilitazione
            foreach (IEnableCondition en in _enablingConditions)
            {
                if (en.RelatedApplicationItem != null && en.RelatedApplicationItem.ItemKey == itemKey)
                {
                    returned |= DisplayUsages.EnCond;
                    break;
                }
            }
            //controllo che non sia usata dei leds
            foreach (IApplicationLed led in _appLeds)
            {
                foreach (ILedCondition cond in led.LedConditions)
                {
                    IApplicationRelatedItem i = cond.Source as IApplicationRelatedItem;
                    if (i != null)
                    {
                        if (i.ItemKey == itemKey)
                        {
                            returned |= DisplayUsages.Led;
                            break;
                        }
                    }
                }
            }
            //controllo che non sia usata dai bottoni
            foreach (IApplicationButton btn in _appButtons)
            {
                foreach (IApplicationTask task in btn.TaskOnPress)
                {
                    IApplicationRelatedItem i = task.Target as IApplicationRelatedItem;
                    if (i != null)
                    {
                        if (i.ItemKey == itemKey)
                        {
                            returned |= DisplayUsages.Button;
                            break;
                        }
                    }
                }
                foreach (IApplicationTask task in btn.TaskOnRelease)
                {
                    IApplicationRelatedItem i = task.Target as IApplicationRelatedItem;
                    if (i != null)
                    {
                        if (i.ItemKey == itemKey)
                        {
                            returned |= DisplayUsages.Button;
                            break;
                        }
                    }
                }
            }
            //controllo che non sia usata dagli eventi
            foreach (IApplicationLogicEvent evt in _applicationLogicEvents)
            {
                // Events match on the EventKey of their related event, and schedulers and trends
                // on the Key of their referenced or trended item; the other cases compare ItemKey.
                if (evt.RelatedEvent != null && evt.RelatedEvent.EventKey == itemKey)
                {
                    returned |= DisplayUsages.Event;
                    break;
                }
            }
            //controllo che non sia usata dagli scheduler
            foreach (IApplicationScheduler sched in _schedulerContainer.ApplicationSchedulers)
            {
                if (sched.ReferencedItem != null && sched.ReferencedItem.Key == itemKey)
                {
                    returned |= DisplayUsages.Scheduler;
                    break;
                }
            }
            //controllo che non sia usata dalle traccie trend
            foreach (IApplicationTrend trend in _applicationTrends)
            {
                if (trend.RelatedTrend != null && trend.RelatedTrend.TrendedItem.Key == itemKey)
                {
                    returned |= DisplayUsages.Trend;
                    break;
                }
            }

            return returned;
        }

        /// <summary>
        /// The setter subscribes _appSchedulers_Changed on the new container. The value has to be a
        /// SchedulerContainer, or the cast throws InvalidCastException.
        /// </summary>
        public ICompilableSchedulerContainer SchedulersContainer
        {
            get { return _schedulerContainer; }
            set { _schedulerContainer = value;
                ((SchedulerContainer) _schedulerContainer).ActiveSchedulersChanged += _appSchedulers_Changed;
            }
        }
        #region ICFM Synchronizer functions

        /// <summary>
        /// Get a readonly reference to display's language preference object
        /// </summary>
        public ILanguagePreferenceDataPoint GetLanguagePreference()
        {
            // Returns the first language-preference data point found by walking folders, then
            // pages, then points in collection order, or null when there is none.
            ILanguagePreferenceDataPoint returned = null;
            foreach (IFolder folder in _appFolders)
            {
                foreach (IPage page in folder.Pages)
                {
                    foreach (IPoint point in page.Points)
                    {
                        if (point.DataPoint is ILanguagePreferenceDataPoint)
                        {
                            returned = point.DataPoint as ILanguagePreferenceDataPoint;
                            return returned;
                        }
                    }
                }
            }
            return returned;
        }

        /// <summary>
        /// Finds the first preference point whose referenced item is in the measure-system category
        /// and selects the status that matches the new system: index 0 for US, index 1 for SI. The
        /// method returns after that first point, so at most one point is changed. For any other
        /// system value the statuses are left unchanged, but the search still stops at that point.
        /// </summary>
        public void SynchronizeOnUomMeasureChanging(eMeasureSystem uom)
        {
            foreach (IFolder folder in _appFolders)
            {
                foreach (IPage page in folder.Pages)
                {
                    foreach (IPoint point in page.Points)
                    {
                        if (point.Type.Id == PointTypeEnum.Preference)
                        {
                            // The direct cast expects every point of type Preference to carry an
                            // IPreferenceDataPoint.
                            IPreferenceDataPoint p = (IPreferenceDataPoint)point.DataPoint;
                            if (p.ReferencedItem.CategoryId == DisplayItemCategory.eMeasureSystem)
                            {
                                switch (uom)
                                {
                                    case eMeasureSystem.US:
                                        p.RenamedStatuses[0].IsSelected = true;
                                        p.RenamedStatuses[1].IsSelected = false;
                                        break;
                                    case eMeasureSystem.SI:
                                        p.RenamedStatuses[0].IsSelected = false;
                                        p.RenamedStatuses[1].IsSelected = true;
                                        break;
                                    default:
                                        break;
                                }
                                return;
                            }
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Records the folder, page and point of each match, so that points and pages are removed
        /// after the nested loops end and not while Points and Pages are being enumerated.
        /// </summary>
        public struct InfopointCompleteAddress
        {
            public IFolder Folder;
            public IPage Page;
            public IPoint Point;
        }

        /// <summary>
        /// Removes every page point whose data point refers to the extracted item's key, then
        /// removes each affected page that is left with no points. It works in three passes:
        /// collect the addresses while calling PackPoints on each match, remove the points, then
        /// check the affected pages. A page with no matching point is not removed, even if it was
        /// already empty.
        /// </summary>
        public void SynchronizeOnItemExtraction(IApplicationItem oItem)
        {
            List<InfopointCompleteAddress> infopointsToDelete = new List<InfopointCompleteAddress>();

            foreach (IFolder folder in _appFolders)
            {
                foreach (IPage page in folder.Pages)
                {
                    foreach (IPoint point in page.Points)
                    {
                        if (point.DataPoint is IApplicationRelatedItem)
                        {
                            IApplicationRelatedItem applicationRelatedItem = (IApplicationRelatedItem)point.DataPoint;
                            if (applicationRelatedItem.ItemKey == oItem.Key)
                            {
                                InfopointCompleteAddress a = new InfopointCompleteAddress();
                                a.Folder = folder;
                                a.Page = page;
                                a.Point = point;
                                infopointsToDelete.Add(a);
                                (page as Page).PackPoints(point);
                            }
                        }
                    }
                }
            }

            foreach (InfopointCompleteAddress a in infopointsToDelete)
            {
                a.Page.Points.Remove(a.Point);
            }

            // This pass runs only after all matching points are gone, so a page that held several
            // matches is judged once it is fully pruned.
            foreach (InfopointCompleteAddress a in infopointsToDelete)
            {
                if (a.Page.Points.Count == 0)
                {
                    a.Folder.Pages.Remove(a.Page);
                }
            }
        }

        /// <summary>
        /// Only outputs marked UI-visible are pruned; other outputs of the element are left alone.
        /// </summary>
        public void SynchronizeOnObjectExtraction(IApplicationElement oElement)
        {
            foreach (IObjectItem objItem in oElement.Outputs)
            {
                if (objItem.IsUIVisible)
                {
                    SynchronizeOnItemExtraction(objItem);
                }
            }
        }
        #endregion ICFM Synchronizer functions

        #endregion Public Functions

        #region Internal Properties

        internal IDisplaysCompiler Compiler { get { return m_oDisplayCompilerWrapper.Object; } }

        /// <summary>
        /// Totals the active pages the display will show. The first pass takes the menu visibility
        /// of the error folder and of the installer folder as two gates; a gate is false when its
        /// folder is absent. Alarms folders add one page per scheduler kind that has an active
        /// scheduler. Error, variables, inputs, outputs, default and setpoint folders count only
        /// when the error gate is open, and installer, internal-parameter and user-mode folders
        /// only when the installer gate is open. Any other folder type always counts.
        /// </summary>
        public int CountActivePages()
        {
            int total = 0;
            bool filter = false;
            bool filterInst = false;

            foreach (IFolder appFolder in _appFolders)
            {
                // If several folders have the same type, the last one in collection order sets the
                // gate.
                if (appFolder.Type.Id == FolderTypeEnum.eError)
                {
                    filter = appFolder.IsVisibleInMenu;
                }
                if (appFolder.Type.Id == FolderTypeEnum.eInstaller)
                {
                    filterInst = appFolder.IsVisibleInMenu;
                }
            }

            foreach (IFolder appFolder in _appFolders)
            {
                switch (appFolder.Type.Id)
                {
                    case FolderTypeEnum.eAlarms:
                        if (appFolder.IsVisibleInMenu)
                        {
                            int activeSchedulersCount1 = 0;
                            int activeSchedulersCount2 = 0;
                            int activeSchedulersCount3 = 0;
                            foreach (IApplicationScheduler scheduler in this.ApplicationSchedulers)
                            {
                                if (scheduler.IsActive)
                                {
                                    if (scheduler.Type.Id == PointTypeEnum.OnOffScheduler) activeSchedulersCount1++;
                                    if (scheduler.Type.Id == PointTypeEnum.ExceptionDay) activeSchedulersCount2++;
                                    if (scheduler.Type.Id == PointTypeEnum.WeekScheduler) activeSchedulersCount3++;
                                }
                            }
                            // Example: two active on/off schedulers, no active exception day and
                            // one active week scheduler add 1 + 0 + 1 = 2 pages, however many
                            // schedulers there are of each kind.
                            total += (activeSchedulersCount1 > 0 ? 1 : 0) +
                                (activeSchedulersCount2 > 0 ? 1 : 0) +
                                (activeSchedulersCount3 > 0 ? 1 : 0);
                        }
                        break;

                    case FolderTypeEnum.eError:
                    case FolderTypeEnum.eVariables:
                    case FolderTypeEnum.eInputs:
                    case FolderTypeEnum.eOutputs:
                    case FolderTypeEnum.eDefault:
                    case FolderTypeEnum.eSetpoints:
                        total += CountActivePagesInFolder(appFolder, filter);
                        break;

                    case FolderTypeEnum.eInstaller:
                    case FolderTypeEnum.eInternalParameters:
                    case FolderTypeEnum.eUserMode:
                        total += CountActivePagesInFolder(appFolder, filterInst);
                        break;

                    default:
                        total += CountActivePagesInFolder(appFolder, true);
                        break;
                }
            }

            return total;
        }

        /// <summary>
        /// Counts pages with IsActive set, and returns 0 without looking at the pages when filter
        /// is false.
        /// </summary>
        private int CountActivePagesInFolder(IFolder folder, bool filter)
        {
            int returned = 0;
            if (filter)
            {
                foreach (IPage appPage in folder.Pages)
                {
                    if (appPage.IsActive)
                    {
                        returned++;
                    }
                }
            }
            return returned;
        }

        /// <summary>
        /// Moves the content of another instance into this one so that this object stays the owner.
        /// Collections are taken over by reference. The language set, accounts, folders and
        /// enabling conditions are re-parented with SetApplication; buttons and LEDs are taken over
        /// without that step. Logic events, trends and schedulers are not copied: builders working
        /// on this instance rebuild them after the languages, accounts and folders are in place.
        /// The compiler is then bound to this instance, so one has to be accepted already.
        /// </summary>
        internal void ReplaceDisplayApplication(DisplayApplication app)
        {
            _languageIndex = app._languageIndex;
            _nextUserTextID = app._nextUserTextID;
            // The current language set is cleared before the incoming one replaces it.
            _languages.Clear();
            _languages = app._languages;
            ((IApplicationDependentItem) _languages).SetApplication(this);
            _accounts = app._accounts;
            _replaceInnerApplication(_accounts);
            _appButtons = app._appButtons;
            _appFolders = app._appFolders;
            _replaceInnerApplication(_appFolders);
            _appLeds = app._appLeds;
            _applicationLogicEvents = new ObservableSet<IApplicationLogicEvent>();
            EventsBuilder eventBuilder = new EventsBuilder(this);
            eventBuilder.BuildEvents();
            _applicationTrends = new ObservableSet<IApplicationTrend>();
            TrendsBuilder trendBuilder = new TrendsBuilder(this);
            trendBuilder.BuildTrends();
            // Assigning through the property rather than the field subscribes
            // _appSchedulers_Changed on the new container.
            SchedulersContainer = new SchedulerContainer();
            SchedulerBuilder schedulerBuilder = new SchedulerBuilder(this);
            schedulerBuilder.BuildSchedulers();
            _appType = app._appType;
            _availableLevels = app._availableLevels;
            m_oDisplayControlAppWrapper.Object = app.m_oDisplayControlAppWrapper.Object;
            m_oDisplayWrapper.Object = app.m_oDisplayWrapper.Object;
            _enablingConditions = app._enablingConditions;
            _replaceInnerApplication(_enablingConditions);
            _floatPointsCounter = app._floatPointsCounter;
            m_oDisplayCompilerWrapper.Object.SetupApplication(this);
            _logicPointsCounter = app._logicPointsCounter;
            _N1PointsCounter = app._N1PointsCounter;
            _N2PointsCounter = app._N2PointsCounter;
            _N4PointsCounter = app._N4PointsCounter;
            _nextFolderID = app._nextFolderID;
            _nextUserTextID = app._nextUserTextID;
            _primaryUoMSystem = app._primaryUoMSystem;
            _secondaryUoMSystem = app._secondaryUoMSystem;
            _selectedUoMSystems = app._selectedUoMSystems;
        }

        /// <summary>
        /// Every element has to implement IApplicationDependentItem; the foreach casts each one and
        /// throws InvalidCastException otherwise.
        /// </summary>
        private void _replaceInnerApplication(IEnumerable items)
        {
            foreach (IApplicationDependentItem item in items)
            {
                item.SetApplication(this);
            }
        }

        /// <summary>
        /// Changed only as a side effect of setting Primary, or by ReplaceDisplayApplication.
        /// </summary>
        internal eMeasureSystem Secondary { get { return _secondaryUoMSystem; } }

        /// <summary>
        /// Considers only generic folders and returns one more than the largest index
        /// Display.GetNextIndex reports for their names, or 1 when there is no generic folder.
        /// Example: indexes 3 and 5 give 6. Gaps below the maximum are not reused.
        /// </summary>
        internal int NextFoldersIndex
        {
            get
            {
                int maxIndex = 0;
                foreach (IFolder appFolder in _appFolders)
                {
                    if (appFolder.Type.Id == FolderTypeEnum.eGeneric)
                    {
                        int folderIndex = JALBERIO.FX.Displays.Display.GetNextIndex(appFolder.Name);
                        if (folderIndex > maxIndex)
                        {
                            maxIndex = folderIndex;
                        }
                    }
                }
                return maxIndex + 1;
            }
        }

        /// <summary>
        /// Applies the same max-plus-one rule to the page names of one folder; a folder without
        /// pages gives 1.
        /// </summary>
        internal int GetNextPageIndex(IFolder folder)
        {
            int maxIndex = 0;
            foreach (IPage page in folder.Pages)
            {
                int pageIndex = JALBERIO.FX.Displays.Display.GetNextIndex(page.Name);
                if (pageIndex > maxIndex)
                {
                    maxIndex = pageIndex;
                }
            }
            return maxIndex + 1;
        }

        /// <summary>
        /// Applies the same max-plus-one rule to the enabling condition names; with no conditions
        /// it returns 1.
        /// </summary>
        internal int NextEnableConditionIndex
        {
            get
            {
                int maxIndex = 0;
                foreach (IEnableCondition ec in _enablingConditions)
                {
                    int ecIndex = JALBERIO.FX.Displays.Display.GetNextIndex(ec.Name);
                    if (ecIndex > maxIndex)
                    {
                        maxIndex = ecIndex;
                    }
                }
                return maxIndex + 1;
            }
        }
        /// <summary>
        /// Applies the same max-plus-one rule to the account names; with no accounts it returns 1.
        /// </summary>
        internal int NextAccountsIndex
        {
            get
            {
                int maxIndex = 0;
                foreach (IAccount acc in _accounts)
                {
                    int accIndex = JALBERIO.FX.Displays.Display.GetNextIndex(acc.Name);
                    if (accIndex > maxIndex)
                    {
                        maxIndex = accIndex;
                    }
                }
                return maxIndex + 1;
            }
        }
        /// <summary>
        /// A stored counter that the constructor starts at 1; it is not derived from the languages
        /// present.
        /// </summary>
        internal int NextLanguageIndex { get { return _languageIndex; } set { _languageIndex = value; } }

        /// <summary>
        /// True while the counter for the point's type is below the display's maximum for that
        /// type. Example: with MaxLogicPoints 10, 9 logic points give true and 10 give false. Types
        /// other than logic, float, N1, N2 and N4 are not limited here and return true.
        /// </summary>
        internal bool PointCanBeAdded(IPointType type)
        {
            IPointsInfo pointsInfo = m_oDisplayWrapper.Object.PointsInfo;

            bool returned = true;
            switch (type.Id)
            {
                case PointTypeEnum.eLogic:
                    returned = _logicPointsCounter < pointsInfo.MaxLogicPoints;
                    break;

                case PointTypeEnum.Float:
                    returned = _floatPointsCounter < pointsInfo.MaxFloatPoints;
                    break;

                case PointTypeEnum.N1:
                    returned = _N1PointsCounter < pointsInfo.MaxN1Points;
                    break;

                case PointTypeEnum.N2:
                    returned = _N2PointsCounter < pointsInfo.MaxN2Points;
                    break;

                case PointTypeEnum.N4:
                    returned = _N4PointsCounter < pointsInfo.MaxN4Points;
                    break;

                default:
                    break;
            }

            return returned;
        }

        /// <summary>
        /// Has to be paired with DecCounter for every point added and removed, or PointCanBeAdded
        /// and the statistics no longer match the real point counts. Types outside the five counted
        /// ones are ignored.
        /// </summary>
        internal void IncCounter(IPointType type)
        {
            switch (type.Id)
            {
                case PointTypeEnum.eLogic:
                    _logicPointsCounter++;
                    break;

                case PointTypeEnum.Float:
                    _floatPointsCounter++;
                    break;

                case PointTypeEnum.N1:
                    _N1PointsCounter++;
                    break;

                case PointTypeEnum.N2:
                    _N2PointsCounter++;
                    break;

                case PointTypeEnum.N4:
                    _N4PointsCounter++;
                    break;

                default:
                    break;
            }
        }

        /// <summary>
        /// _appFolders_Removed calls this for each point of a removed folder. No lower bound is
        /// applied to the counters.
        /// </summary>
        internal void DecCounter(IPointType type)
        {
            switch (type.Id)
            {
                case PointTypeEnum.eLogic:
                    _logicPointsCounter--;
                    break;

                case PointTypeEnum.Float:
                    _floatPointsCounter--;
                    break;

                case PointTypeEnum.N1:
                    _N1PointsCounter--;
                    break;

                case PointTypeEnum.N2:
                    _N2PointsCounter--;
                    break;

                case PointTypeEnum.N4:
                    _N4PointsCounter--;
                    break;

                default:
                    break;
            }
        }

        /// <summary>
        /// These setters overwrite the counters directly, without checking them against the display
        /// maximums.
        /// </summary>
        internal int CountN1Points { get { return _N1PointsCounter; } set { _N1PointsCounter = value; } }

        internal int CountN2Points { get { return _N2PointsCounter; } set { _N2PointsCounter = value; } }

        internal int CountN4Points { get { return _N4PointsCounter; } set { _N4PointsCounter = value; } }

        internal int CountFloatPoints { get { return _floatPointsCounter; } set { _floatPointsCounter = value; } }

        internal int CountEnumPoints { get { return _logicPointsCounter; } set { _logicPointsCounter = value; } }

        /// <summary>
        /// Sets the value GetFreeUserTextID hands out next.
        /// </summary>
        internal void SetNextUserTextID(int id)
        {
            _nextUserTextID = id;
        }

        /// <summary>
        /// Sets the number GetFreeFolderID uses next.
        /// </summary>
        internal void SetNextFolderID(int id)
        {
            _nextFolderID = id;
        }

        /// <summary>
        /// Resolves the ID through GetDisplayLinkableItem and returns null when the result is not a
        /// target.
        /// </summary>
        internal IApplicationTarget GetTarget(String id)
        {
            IApplicationTarget returned = null;

            returned = GetDisplayLinkableItem(id) as IApplicationTarget;
            return returned;
        }

        /// <summary>
        /// Resolves the ID through GetDisplayLinkableItem and returns null when the result is not a
        /// source.
        /// </summary>
        internal IApplicationSource GetSource(String id)
        {
            IApplicationSource returned = null;
            returned = GetDisplayLinkableItem(id) as IApplicationSource;
            return returned;
        }

        /// <summary>
        /// Looks the key up in the control application, which has to be a
        /// DisplayControlApplication.
        /// </summary>
        internal IApplicationItem GetApplicationItem(String id)
        {
            return (m_oDisplayControlAppWrapper.Object as DisplayControlApplication).GetItemFromKey(id);
        }

        /// <summary>
        /// Matches on Folder.ID, so every folder in the set has to be a Folder; returns null when
        /// no folder matches.
        /// </summary>
        internal IFolder GetApplicationFolder(String id)
        {
            IFolder returned = _appFolders.Find(f => ((Folder) f).ID == id);
            return returned;
        }

        /// <summary>
        /// Replaces the language set without calling SetApplication on it, which
        /// ReplaceDisplayApplication does.
        /// </summary>
        internal void SetLanguages(ApplicationLanguageSet languages)
        {
            _languages = languages;
        }

        /// <summary>
        /// Stores the control application, then narrows the display's settings to what its device
        /// supports; ApplicationType has to be set already because the profile lookup uses it.
        /// </summary>
        internal void SetControlApplication(IDisplayControlApplication ctrApp)
        {
            m_oDisplayControlAppWrapper.Object = ctrApp;
            ModifyDisplaySettings(ctrApp);
        }

        /// <summary>
        /// Hands out IDs of the form "F" plus a counter and then advances the counter: with the
        /// initial value of 1 the first call returns "F1" and the next "F2". GetDisplayLinkableItem
        /// relies on this "F" prefix to tell folder paths from item keys.
        /// </summary>
        internal String GetFreeFolderID()
        {
            string returned = "F" + _nextFolderID;
            _nextFolderID++;
            return returned;
        }

        /// <summary>
        /// Returns the current value and then increments it, so the first call returns 1 and the
        /// next 2.
        /// </summary>
        internal int GetFreeUserTextID()
        {
            int returned = _nextUserTextID++;
            return returned;
        }

        /// <summary>
        /// Lists the folders that have no pages; alarms folders are skipped.
        /// </summary>
        internal IReadOnlyList<IFolder> CheckFolderPageCount()
        {
            IList<IFolder> list = new List<IFolder>();
            foreach (IFolder folder in _appFolders)
            {
                if (folder.Type.Id == FolderTypeEnum.eAlarms)
                {
                    continue;
                }
                if (folder.Pages.Count == 0)
                {
                    list.Add(folder);
                }
            }
            return new ReadOnlyList<IFolder>(list);
        }

        /// <summary>
        /// Lists folders that have at least one page without points. A folder is added once for
        /// each such page, so it can appear more than once.
        /// </summary>
        internal IReadOnlyList<IFolder> CheckPagePointsCount()
        {
            IList<IFolder> list = new List<IFolder>();
            foreach (IFolder folder in _appFolders)
            {
                if (folder.Pages.Count == 0)
                {
                    continue;
                }
                foreach (IPage page in folder.Pages)
                {
                    if (page.Points.Count == 0)
                    {
                        list.Add(folder);
                    }
                }
            }
            return new ReadOnlyList<IFolder>(list);
        }
        #endregion Internal Properties

        #region Private Methods

        /// <summary>
        /// Keeps the alarms system folder in step with the schedulers. The folder builder removes
        /// the folder when no scheduler is active, and creates and adds it when at least one is
        /// active and the folder is missing. The builder is fetched from the pool wrapper on every
        /// call, before either check, so the pool has to exist before any scheduler change fires
        /// this.
        /// </summary>
        private void _appSchedulers_Changed(object sender, EventArgs e)
        {
            FolderBuilder fb = (FolderBuilder) m_oBuilderPoolsWrapper.Object.GetBuilder<IFolderBuilder>();
            IFolder folder = _appFolders.Find(f => f.Type.Id == FolderTypeEnum.eAlarms);
            if (_schedulerContainer.CountActiveSchedulers() == 0)
            {
                if (folder != null)
                {
                    fb.RemoveSystemFolder(FolderTypeEnum.eAlarms);
                }
            }
            else
            {
                if (folder == null)
                {
                    folder = fb.CreateSystemFolder(FolderTypeEnum.eAlarms);
                    // The folder is added through _appFolders, so the MaxFolders check and the ID
                    // assignment in the folder handlers apply to it too.
                    _appFolders.Add(folder);
                }
            }
        }
        #region Eventi ObservableSet

        /// <summary>
        /// Cancels the insertion once the set already holds MaxFolders folders: with a maximum of
        /// 20, the 21st add is refused.
        /// </summary>
        private void _appFolders_Adding(object sender, EventArgs e)
        {
            NotifyCollectionEventArgs args = e as NotifyCollectionEventArgs;
            IFoldersInfo fInfo = m_oDisplayWrapper.Object.FoldersInfo;
            if (_appFolders.Count >= fInfo.MaxFolders)
            {
                args.Cancel = true;
            }
        }

        /// <summary>
        /// Runs once a folder is in the set. The folder gets a fresh ID from GetFreeFolderID. If it
        /// is visible in the menu, its menu name is stored as a user text and the returned index is
        /// kept on the folder. In a generic folder, every point gets its labels set through its
        /// page, and each page is cast to Page.
        /// </summary>
        private void _appFolders_Added(object sender, NotifyCollectionEventArgs args)
        {
            Folder underInsertion = args.Item as Folder;
            underInsertion.ID = GetFreeFolderID();
            if (underInsertion.IsVisibleInMenu)
            {
                int nextIndex = _languages.AddTextAndGetIndex(underInsertion.MenuName, this);
                underInsertion.SetMenuNameUTId(nextIndex);
            }
            if (underInsertion.Type.Id == FolderTypeEnum.eGeneric)
            {
                foreach (Page page in underInsertion.Pages)
                {
                    foreach (IPoint point in page.Points)
                    {
                        page.SetPointLabels(point);
                    }
                }
            }
        }

        /// <summary>
        /// Vetoes removal of folders whose type is marked as not removable. An enabling condition
        /// linked to the folder has its RelatedFolder cleared; Find returns only the first such
        /// condition.
        /// </summary>
        private void _appFolders_Removing(object sender, NotifyCollectionEventArgs args)
        {
            IFolder underRemoval = args.Item as IFolder;

            if (!underRemoval.Type.CanBeRemoved)
            {
                args.Cancel = true;
            }

            IEnableCondition enablingCond = _enablingConditions.Find(cond => cond.RelatedFolder == underRemoval);
            if (enablingCond != null)
            {
                enablingCond.RelatedFolder = null;
            }
        }

        /// <summary>
        /// Undoes what insertion set up. The menu-name user text is removed and its index reset to
        /// 0, and the LED conditions and button tasks that refer to each page are dropped. Each
        /// point has its labels cleared and its type counter decremented, so PointCanBeAdded sees
        /// the freed capacity.
        /// </summary>
        private void _appFolders_Removed(object sender, NotifyCollectionEventArgs args)
        {
            Folder f = args.Item as Folder;

            _languages.RemoveTextByIndex(f.MenuNameUTId, "");
            f.SetMenuNameUTId(0);

            foreach (Page innerPage in f.Pages)
            {
                f.RemoveLedConditionOnPage(innerPage);
                f.RemoveButtonTasksOnPage(innerPage);
                foreach (IPoint point in innerPage.Points)
                {
                    innerPage.ClearPointLabels(point);
                    DecCounter(point.Type);
                }
            }
        }

        /// <summary>
        /// Copies the renamed menu name into the master language's user text at the folder's menu
        /// index; other languages are not touched, and the sender has to be a Folder.
        /// </summary>
        internal void _appFolder_MenuNameChanged(object sender, EventArgs e)
        {
            Folder f = sender as Folder;
            _languages.GetMasterLanguage()[f.MenuNameUTId].Text = f.MenuName;
        }

        /// <summary>
        /// Vetoes removal of buttons whose CanBeRemoved is false.
        /// </summary>
        private void _appButtons_Removing(object sender, NotifyCollectionEventArgs args)
        {
            IApplicationButton underRemoval = args.Item as IApplicationButton;
            if (!underRemoval.CanBeRemoved)
            {
                args.Cancel = true;
            }
        }

        /// <summary>
        /// Refuses a button whose physical combination is invalid or already used, checked against
        /// the whole button set.
        /// </summary>
        private void _appButtons_Adding(object sender, NotifyCollectionEventArgs args)
        {
            IApplicationButton btnUnderInsertion = args.Item as IApplicationButton;
            if (CheckButtonsCombination(btnUnderInsertion.Buttons))
            {
                args.Cancel = true;
            }
        }

        /// <summary>
        /// Refuses a condition when the set already holds the maximum number of conditions, or when
        /// the condition has more states than allowed. Example: with a state maximum of 4, a
        /// condition with 4 states is accepted and one with 5 is refused.
        /// </summary>
        private void _enCondition_Adding(object sender, NotifyCollectionEventArgs args)
        {
            IEnableCondition _enCond = args.Item as IEnableCondition;
            if (_enablingConditions.Count >= m_oDisplayWrapper.Object.EnableConditionInfo.MaxEnablingConditions ||
                _enCond.States.Count > m_oDisplayWrapper.Object.EnableConditionInfo.MaxEnablingConditionStates)
            {
                args.Cancel = true;
            }
        }

        /// <summary>
        /// Refuses an account once the set already holds MaxAccounts accounts.
        /// </summary>
        private void _accounts_Adding(object sender, EventArgs e)
        {
            NotifyCollectionEventArgs args = (NotifyCollectionEventArgs)e;
            if (_accounts.Count >= m_oDisplayWrapper.Object.AccountsInfo.MaxAccounts)
            {
                args.Cancel = true;
            }
        }

        /// <summary>
        /// Makes the account's level available if it is not yet, appending it at the end of the
        /// list. It also creates the accounts system folder if it is missing, but only when the
        /// application already has at least one folder.
        /// </summary>
        private void _accounts_Added(object sender, NotifyCollectionEventArgs args)
        {
            Account acc = args.Item as Account;
            if (!_availableLevels.Contains(acc.Level))
            {
                _availableLevels.Add(acc.Level);
            }
            /*If there is no accounts folder yet, it is created*/
            if (_appFolders != null && _appFolders.Count > 0)
            {
                IFolder accFolder = _appFolders.Find(folder => folder.Type.Id == FolderTypeEnum.eAccount);
                if (accFolder == null)
                {
                    FolderBuilder fb = (FolderBuilder)m_oBuilderPoolsWrapper.Object.GetBuilder<IFolderBuilder>();
                    accFolder = fb.CreateSystemFolder(FolderTypeEnum.eAccount);
                    _appFolders.Add(accFolder);
                }
            }
        }

        /// <summary>
        /// Handles an account moving to another level; args.Item carries the old level's Id as an
        /// int. When the new level is not yet available, it is inserted in ascending Id order, and
        /// the old level is then reset, which drops it if no account uses it any more. Example:
        /// with available Ids 0, 2, 5 and a new level 3, the first Id above 3 is at index 2, so the
        /// list becomes 0, 2, 3, 5. When the new level is already available, nothing happens, not
        /// even to the old level.
        /// </summary>
        internal void acc_PasswordLevelChanged(object sender, NotifyCollectionEventArgs args)
        {
            IAccount acc = sender as IAccount;
            int oldevel = (int)args.Item;
            if (!_availableLevels.Contains(acc.Level))
            {
                int insPos = _availableLevels.FindIndex(lev => lev.Id > acc.Level.Id);
                // No available level has a higher Id, so the new level goes at the end.
                if (insPos < 0)
                {
                    insPos = _availableLevels.Count;
                }
                _availableLevels.Insert(insPos, acc.Level);
                this._resetPasswordLevels(m_oDisplayWrapper.Object.AccountsInfo.GetLevel(oldevel));
            }
        }

        /// <summary>
        /// Resets the removed account's level when it is above 0 and still available, which drops
        /// it if no remaining account uses it. When the last account is removed, the accounts
        /// system folder is removed too; this reads the builder pool wrapper directly, so the pool
        /// has to exist already.
        /// </summary>
        private void _accounts_Removed(object sender, NotifyCollectionEventArgs args)
        {
            Account acc = args.Item as Account;

            //ripristino il livello password se non è più usato da altri accounts
            if (acc.Level.Id > 0)
            {
                if (_availableLevels.Contains(acc.Level))
                {
                    this._resetPasswordLevels(acc.Level);
                }
            }
            //se non ci saranno più accounts nel display la cartella accounts verrà rimossa
            if (_accounts.Count == 0)
            {
                FolderBuilder fb = (FolderBuilder)m_oBuilderPoolsWrapper.Object.GetBuilder<IFolderBuilder>();
                fb.RemoveSystemFolder(FolderTypeEnum.eAccount);
            }
        }

        /// <summary>
        /// Refuses a trend once the set already holds MaxTrends trends.
        /// </summary>
        public void _applicationTrends_Adding(object sender, EventArgs e)
        {
            NotifyCollectionEventArgs args = (NotifyCollectionEventArgs)e;

            if (_applicationTrends.Count >= m_oDisplayWrapper.Object.TrendsInfo.MaxTrends)
            {
                args.Cancel = true;
            }
        }

        #endregion Eventi ObservableSet

        #region Statistiche
        /// <summary>
        /// Compiles the application and reports each size as half the character count of the text
        /// it measures. Entry "A" covers the whole compiled output against the display memory, and
        /// "B" the HEADER node of the XML log. Entries "C0", "C1" and so on cover each TABLES/Table
        /// element, named by its Type attribute, with its Area children as "D" details. Example:
        /// 2048 compiled characters are reported as 1024. Without a compiler the list is empty.
        /// </summary>
        private List<IStatisticInfo> _getMemoryStatistics()
        {
            List<IStatisticInfo> returned = new List<IStatisticInfo>();
            StatisticInfo info = null;

            if (m_oDisplayCompilerWrapper.Object != null)
            {
                string compiled = m_oDisplayCompilerWrapper.Object.Compile(true); 
                info = new StatisticInfo("A", "Memory Used", compiled.Length / 2, Display.MemorySize);
                returned.Add(info);

                StringBuilder sb = m_oDisplayCompilerWrapper.Object.GetLog(eLogFormat.Xml);

                XmlDocument document = new XmlDocument();
                // With no resolver set, LoadXml does not fetch any external resource the log text
                // refers to.
                document.XmlResolver = null;
                document.LoadXml(sb.ToString());

                XmlNode root = document.DocumentElement;
                // SelectSingleNode returns null when there is no HEADER, so the log is expected to
                // contain one.
                XmlNode header = root.SelectSingleNode("HEADER");
                info = new StatisticInfo("B", " - Header", header.InnerText.Length / 2);
                returned.Add(info);
                XmlNodeList tables = root.SelectNodes("TABLES/Table");
                for (int i = 0; i < tables.Count; i++)
                {
                    XmlElement row = (XmlElement)tables[i];
                    info = new StatisticInfo("C" + i, "    - " + row.GetAttribute("Type"), row.InnerText.Length / 2);

                    XmlNodeList areas = row.SelectNodes("Area");
                    if(areas.Count > 0)
                    {
                        for(int j = 0; j < areas.Count; j++)
                        {
                            XmlElement subRow = (XmlElement)areas[j];
                            IStatisticInfo subInfo = new StatisticInfo("D" + j, subRow.GetAttribute("Type"), subRow.InnerText.Length / 2);
                            info.AddDetail(subInfo);
                        }
                    }
                    returned.Add(info);
                }
            }
            return returned;
        }

        /// <summary>
        /// Reports current usage against the display maximums: folders, pages against a fixed 255,
        /// the point counters by type, languages, and user texts with no maximum. Enabling
        /// conditions, menu items, accounts, events and trends are added only where the display
        /// supports them. The list is sorted with StatisticInfo's own comparison before it is
        /// returned.
        /// </summary>
        private List<IStatisticInfo> _getApplicationStatistics()
        {
            List<IStatisticInfo> returned = new List<IStatisticInfo>();
            IStatisticInfo info = null;

            info = new StatisticInfo("Folders", "Folders", Folders.Count, Display.FoldersInfo.MaxFolders);
            returned.Add(info);
            if (Display.SupportsCapability(DisplayCapability.eEnablingConditions))
            {
                info = new StatisticInfo("Enabling Conditions", "Enabling Conditions", EnableConditions.Count, Display.EnableConditionInfo.MaxEnablingConditions);
                returned.Add(info);
            }
            if (Display.SupportsCapability(DisplayCapability.eMenu))
            {
                info = new StatisticInfo("Folders", "Menu Items", CountMenuItems(), Display.FoldersInfo.MaxMenuItems);
                returned.Add(info);
            }

            // CountActivePages applies the menu-visibility gates, so pages of gated-off folders
            // are not counted here.
            info = new StatisticInfo("Pages", "Pages", CountActivePages(), 255);
            returned.Add(info);

            info = new StatisticInfo("Points", "Numeric 1 byte values (ex. SNVT_21)", _N1PointsCounter, Display.PointsInfo.MaxN1Points);
            returned.Add(info);
            info = new StatisticInfo("Points", "Numeric 2 bytes values (ex. SNVT_105)", _N2PointsCounter, Display.PointsInfo.MaxN2Points);
            returned.Add(info);
            info = new StatisticInfo("Points", "Logic values (ex. SNVT_22)", _logicPointsCounter, Display.PointsInfo.MaxLogicPoints);
            returned.Add(info);
            info = new StatisticInfo("Points", "Floating values (ex. SNVT_51)", _floatPointsCounter, Display.PointsInfo.MaxFloatPoints);
            returned.Add(info);

            if (Display.SupportsCapability(DisplayCapability.Accounts))
            {
                info = new StatisticInfo("Accounts", "Accounts", Accounts.Count, Display.AccountsInfo.MaxAccounts);
                returned.Add(info);
            }
            if (Display.SupportsCapability(DisplayCapability.Events))
            {
                info = new StatisticInfo("Events", "Events", ApplicationLogicEvents.Count, Display.EventsInfo.MaxEvents);
                returned.Add(info);
            }
            if (Display.SupportsCapability(DisplayCapability.Trends))
            {
                info = new StatisticInfo("Trends", "Trends", ApplicationTrends.Count, Display.TrendsInfo.MaxTrends);
                returned.Add(info);
            }

            info = new StatisticInfo("Languages", "Languages", Languages.Count, Display.LanguagesInfo.MaxLanguages);
            returned.Add(info);
            info = new StatisticInfo("Languages", "User Texts", Languages.GetMasterLanguage().UserTexts.Count);
            returned.Add(info);

            returned.Sort();
            return returned;
        }
        #endregion Statistiche

        #region Aggiornamento del profilo

        /// <summary>
        /// Narrows the display's capabilities to what the control application's master or
        /// stand-alone device supports. It uses the display profile that the device returns for
        /// this application type, display name and firmware. Nothing changes when the control
        /// application or the profile is null.
        /// </summary>
        private void ModifyDisplaySettings(IDisplayControlApplication ctrlApp)
        {
            if (ctrlApp == null)
            {
                return;
            }

            // Find returns the first device application that is master or stand-alone.
            IDisplayDeviceApplication dda = ctrlApp.DeviceApplications.Find(da => da.IsMasterOrStandAloneApplication);
            IDisplayTemplate profile = dda.Device.GetDisplay(ApplicationType, m_oDisplayWrapper.Object.Name, m_oDisplayWrapper.Object.FirmwareVersion);

            if (profile != null)
            {
                // Only eFX203 gets the full narrowing below; the other branch only caps memory,
                // for example display memory 65536 with device EE size 32768 gives 32768.
                if (ApplicationType == eFXDisplayMode.eFX203)
                {
                    m_oDisplayWrapper.Object.DBVersion = profile.DBVersion;
                    //la memoria utilizzabile è il minimo tra la memoria del display selezionato e l'EE utilizzabile nel dispositivo
                    m_oDisplayWrapper.Object.MemorySize = Math.Min(m_oDisplayWrapper.Object.MemorySize, profile.EESize);
                    // A feature stays on only if both the device and the display support it, so
                    // these lines can turn features off but never on.
                    m_oDisplayWrapper.Object.SupportsEvents = dda.Device.SupportsEvents && m_oDisplayWrapper.Object.SupportsEvents;
                    m_oDisplayWrapper.Object.SupportsTrends = dda.Device.SupportsTrends && m_oDisplayWrapper.Object.SupportsTrends;
                    // A scheduler kind counts as supported only when its bit is set in the
                    // device's SupportedSchedulers flags; an unsupported kind has its point type
                    // removed from the display's point model so it is no longer offered.
                    bool netSchedulers = (dda.Device.SupportedSchedulers & eSchedulersSupportings.OnOff) == eSchedulersSupportings.OnOff;
                    bool driveSchedulers = (dda.Device.SupportedSchedulers & eSchedulersSupportings.WeekOccupancy) == eSchedulersSupportings.WeekOccupancy;
                    bool durationSchedulers = (dda.Device.SupportedSchedulers & eSchedulersSupportings.Calendar) == eSchedulersSupportings.Calendar;
                    //elimino dal modello dei punti gli scheduler non supportati dal dispositivo
                    PointsInfo pointsInfo = m_oDisplayWrapper.Object.PointsInfo as PointsInfo;
                    if (!netSchedulers)
                    {
                        PointType type = pointsInfo.GetPointType(PointTypeEnum.OnOffScheduler) as PointType;
                        if (type != null)
                        {
                            pointsInfo.SupportedPointTypes.Remove(type);
                        }
                    }
                    if (!driveSchedulers)
                    {
                        PointType type = pointsInfo.GetPointType(PointTypeEnum.WeekScheduler) as PointType;
                        if (type != null)
                        {
                            pointsInfo.SupportedPointTypes.Remove(type);
                        }
                    }
                    if (!durationSchedulers)
                    {
                        PointType type = pointsInfo.GetPointType(PointTypeEnum.ExceptionDay) as PointType;
                        if (type != null)
                        {
                            pointsInfo.SupportedPointTypes.Remove(type);
                        }
                    }
                    // Schedulers stay supported only if the display already supported them and at
                    // least one kind is still supported.
                    m_oDisplayWrapper.Object.SupportsSchedulers = (netSchedulers || driveSchedulers || durationSchedulers) && m_oDisplayWrapper.Object.SupportsSchedulers;
                    //elimino dal modello delle pagine la pagina storico eventi se non suportato dal dispositivo.
                    if (m_oDisplayWrapper.Object.SupportsEvents)
                    {
                        if (!profile.IsEventHistorySupported)
                        {
                            PagesInfo pageInfo = m_oDisplayWrapper.Object.PagesInfo as PagesInfo;
                            PageType pageType = pageInfo.GetPageType(PageTypeEnum.eEvents) as PageType;
                            if (pageType != null)
                            {
                                pageInfo.SupportedPageTypes.Remove(pageType);
                            }
                        }
                        // Event and trend limits become the smaller of the display and device
                        // limits; for example, a display allowing 200 events on a device allowing
                        // 100 ends up with 100.
                        int eventSupported = Math.Min(m_oDisplayWrapper.Object.EventsInfo.MaxEvents, dda.Device.MaxNumEvents);
                        (m_oDisplayWrapper.Object.EventsInfo as EventsInfo).MaxEvents = eventSupported;
                    }

                    if (m_oDisplayWrapper.Object.SupportsTrends)
                    {
                        int trendSupported = Math.Min(m_oDisplayWrapper.Object.TrendsInfo.MaxTrends, dda.Device.MaxNumTrends);
                        (m_oDisplayWrapper.Object.TrendsInfo as TrendsInfo).MaxTrends = trendSupported;
                    }

                    m_oDisplayWrapper.Object.UpdateModemFolderSupport(profile.IsModemSupported);
                }
                else
                {
                    //la memoria utilizzabile è il minimo tra la memoria del display selezionato e l'EE utilizzabile nel dispositivo
                    m_oDisplayWrapper.Object.MemorySize = Math.Min(m_oDisplayWrapper.Object.MemorySize, profile.EESize);
                }
            }
        }

        /// <summary>
        /// IDs starting with "F" are read as "&lt;folderID&gt;/&lt;pageID&gt;" and resolve to the
        /// page, or to null when the folder or the page is missing; such paths have to contain the
        /// '/' page part. Any other ID is treated as an item key in the control application. It
        /// resolves to a data point built by the points builder, or to null when no item has that
        /// key.
        /// </summary>
        private object GetDisplayLinkableItem(string id)
        {
            object returned = null;

            if (id.StartsWith("F"))
            {
                string[] keys = id.Split(new char[] { '/' });
                IFolder folder = _appFolders.Find(f => (f as Folder).ID == keys[0]);
                IPage page = null;
                if (folder != null)
                {
                    page = folder.Pages.Find(p => (p as Page).ID == keys[1]);
                }
                returned = page;
            }
            else
            {
                DisplayControlApplication ctrlApp = (DisplayControlApplication) m_oDisplayControlAppWrapper.Object;
                IApplicationItem item = ctrlApp.GetItemFromKey(id);
                if (item != null)
                {
                    IPointsBuilder pointBuilder = BuildersPool.GetBuilder<IPointsBuilder>();
                    returned = pointBuilder.CreateDataPoint(item);
                }
            }

            return returned;
        }

        #endregion Aggiornamento del profilo

        /// <summary>
        /// Retires a password level that no account uses any more. Every folder, control,
        /// preference or system point, password-protectable button, acknowledge-protected event and
        /// scheduler at that level is moved back to level 0, and the level is removed from the
        /// available list. Level 0 itself is never retired, and nothing happens while an account
        /// still has a level with the same Id.
        /// </summary>
        private void _resetPasswordLevels(ILevel iLevel)
        {
            if (iLevel.Id == 0)
            {
                return;
            }
            IAccount account = _accounts.Find(acount => acount.Level.Id == iLevel.Id);
            if (account == null)
            {
                ILevel pwLevel = m_oDisplayWrapper.Object.AccountsInfo.GetLevel(0);
                foreach (IFolder folder in _appFolders)
                {
                    if (folder.PasswordLevel.Id == iLevel.Id)
                    {
                        folder.PasswordLevel = pwLevel;
                    }
                    foreach (IPage page in folder.Pages)
                    {
                        foreach (IPoint point in page.Points)
                        {
                            switch (point.Type.Id)
                            {
                                case PointTypeEnum.eLogic:
                                case PointTypeEnum.N1:
                                case PointTypeEnum.N2:
                                case PointTypeEnum.Float:
                                case PointTypeEnum.N4:
                                    // Levels are compared by Id. The as-casts expect each data
                                    // point's class to match its point type.
                                    ControlDataPoint cp = point.DataPoint as ControlDataPoint;
                                    if (cp.PasswordLevel.Id == iLevel.Id)
                                    {
                                        cp.PasswordLevel = pwLevel;
                                    }
                                    break;
                                case PointTypeEnum.Preference:
                                    PreferenceDataPoint pp = point.DataPoint as PreferenceDataPoint;
                                    if (pp.PasswordLevel.Id == iLevel.Id)
                                    {
                                        pp.PasswordLevel = pwLevel;
                                    }
                                    break;
                                case PointTypeEnum.System:
                                    SystemDataPoint sp = point.DataPoint as SystemDataPoint;
                                    if (sp.PasswordLevel.Id == iLevel.Id)
                                    {
                                        sp.PasswordLevel = pwLevel;
                                    }
                                    break;
                            }
                        }
                    }
                }
                foreach (IApplicationButton button in _appButtons)
                {
                    if (button.AllowsPasswordProtection && button.PasswordLevel.Id == iLevel.Id)
                    {
                        button.PasswordLevel = pwLevel;
                    }
                }
                foreach (IApplicationLogicEvent evt in _applicationLogicEvents)
                {
                    if (evt.AllowsAcknowledgePassword && evt.PasswordLevel.Id == iLevel.Id)
                    {
                        evt.PasswordLevel = pwLevel;
                    }
                }
                this._resetSchedulersPasswords(_schedulerContainer.ApplicationSchedulers, iLevel, pwLevel);
                _availableLevels.Remove(iLevel);
            }
        }

        /// <summary>
        /// Edit and view levels are checked separately, so either or both can be moved to the
        /// default level.
        /// </summary>
        private void _resetSchedulersPasswords(ObservableSet<IApplicationScheduler> schedulers, ILevel iLevel, ILevel defaultLevel)
        {
            foreach (IApplicationScheduler scheduler in schedulers)
            {
                if (scheduler.EditPasswordLevel.Id == iLevel.Id)
                {
                    scheduler.EditPasswordLevel = defaultLevel;
                }
                if (scheduler.ViewPasswordLevel.Id == iLevel.Id)
                {
                    scheduler.ViewPasswordLevel = defaultLevel;
                }
            }
        }

        #endregion Private Methods

        #region Clone

        /// <summary>
        /// Clones through CloningUtility, then calls SetupApplication on the clone's compiler with
        /// the clone, so the compiler works on the clone; a compiler has to be accepted before
        /// cloning.
        /// </summary>
        object ICloneable.Clone()
        {
            DisplayApplication returned = (DisplayApplication) CloningUtility.Clone<IDisplayApplication>(this);
            returned.m_oDisplayCompilerWrapper.Object.SetupApplication(returned);
            return returned;
        }

        #endregion Clone

        #region data fields

        #region campi strutturali

        /// <summary>
        /// The display, control application, builder pool and compiler are held in
        /// CloneByRefWrapper fields. readonly fixes the wrapper itself, while its Object is
        /// reassigned, for example in ReplaceDisplayApplication.
        /// </summary>
        private readonly CloneByRefWrapper<Display> m_oDisplayWrapper = new CloneByRefWrapper<Display>();

        private readonly CloneByRefWrapper<IDisplayControlApplication> m_oDisplayControlAppWrapper = new CloneByRefWrapper<IDisplayControlApplication>();

        private readonly CloneByRefWrapper<IBuildersPool> m_oBuilderPoolsWrapper = new CloneByRefWrapper<IBuildersPool>();

        private readonly CloneByRefWrapper<JALBERIO.Common.Displays.Compilers.IDisplaysCompiler> m_oDisplayCompilerWrapper = new CloneByRefWrapper<JALBERIO.Common.Displays.Compilers.IDisplaysCompiler>();

        private ObservableSet<IAccount> _accounts;
        /// <summary>
        /// Password levels in use: acc_PasswordLevelChanged inserts in ascending Id order, while
        /// _accounts_Added appends at the end.
        /// </summary>
        private ObservableSet<ILevel> _availableLevels;
        private ObservableSet<IFolder> _appFolders;
        private ObservableSet<IApplicationButton> _appButtons;
        private ObservableSet<IApplicationLed> _appLeds;
        private ObservableSet<IEnableCondition> _enablingConditions;
        private ObservableSet<IApplicationLogicEvent> _applicationLogicEvents;
        private ObservableSet<IApplicationLogicEvent> _applicationLogicEventsNotUI;
        private ObservableSet<IApplicationTrend> _applicationTrends;
        /// <summary>
        /// Reassigned through SchedulersContainer so the alarms-folder handler is subscribed on
        /// each new container.
        /// </summary>
        private ICompilableSchedulerContainer _schedulerContainer;
        private ApplicationLanguageSet _languages;
        private ObservableSet<eMeasureSystem> _selectedUoMSystems;
        private eMeasureSystem _primaryUoMSystem;
        private eMeasureSystem _secondaryUoMSystem;
        private eFXDisplayMode _appType;

        #endregion Campi strutturali

        #region Campi contatori

        private int _languageIndex;
        /// <summary>
        /// Per-type point counts, kept by IncCounter and DecCounter and checked by PointCanBeAdded.
        /// </summary>
        private int _N1PointsCounter;
        private int _N2PointsCounter;
        private int _N4PointsCounter;
        private int _floatPointsCounter;
        private int _logicPointsCounter;
        /// <summary>
        /// Both start at 1, so the first folder ID is "F1" and the first user text ID is 1.
        /// </summary>
        private int _nextFolderID = 1;
        private int _nextUserTextID = 1;

        #endregion Campi contatori

        #endregion data fields
    }
}
