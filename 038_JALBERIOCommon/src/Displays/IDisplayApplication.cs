using System;
using System.Collections.Generic;

using JALBERIO.Common.Application.Display;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Displays.Accounts;
using JALBERIO.Common.Displays.Buttons;
using JALBERIO.Common.Displays.Compilers;
using JALBERIO.Common.Displays.Events;
using JALBERIO.Common.Displays.Leds;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.Displays.Languages;
using JALBERIO.Common.Displays.Pages;
using JALBERIO.Common.Displays.Folders;
using JALBERIO.Common.Displays.Schedulers;
using JALBERIO.Common.Displays.Templates;
using JALBERIO.Common.Displays.Trends;

using JALBERIO.Common.UoM;
using JALBERIO.Common.Types;

using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.Displays
{
    /// <summary>
    /// Represents a displya application
    /// </summary>
    public interface IDisplayApplication : ICloneable
    {
        /// <summary>
        /// Gets the displayte use for this application
        /// </summary>
        string DisplayName
        {
            get;
        }

        /// <summary>
        /// Gets the name of the application (the name file with no extension). 
        /// </summary>
        string Name
        {
            get;
        }

        /// <summary>
        /// Language ID of the master language; see IApplicationLanguages.GetMasterLanguage.
        /// </summary>
        string MasterLanguage { get; }

        /// <summary>
        /// Controller application this display application belongs to.
        /// </summary>
        IDisplayControlApplication ControlApplication
        {
            get;
        }

        /// <summary>
        /// The container of the application schedulers
        /// </summary>
        ObservableSet<IApplicationScheduler> ApplicationSchedulers
        {
            get;
        }

        /// <summary>
        /// The container of the application logic events
        /// </summary>
        ObservableSet<IApplicationLogicEvent> ApplicationLogicEvents
        {
            get;
        }
        /// <summary>
        /// The container of the application logic events that have no data points on display 
        /// </summary>
        ObservableSet<IApplicationLogicEvent> ApplicationLogicEventsNotUI
        {
            get;
        }
        

        /// <summary>
        /// The container of the application trends
        /// </summary>
        ObservableSet<IApplicationTrend> ApplicationTrends
        {
            get;
        }

        /// <summary>
        /// The container of the application folders
        /// </summary>
        ObservableSet<IFolder> Folders
        {
            get;
        }

        /// <summary>
        /// The container of the application buttons
        /// </summary>
        ObservableSet<IApplicationButton> ApplicationButtons
        {
            get;
        }

        /// <summary>
        /// The container of the application leds
        /// </summary>
        ObservableSet<IApplicationLed> ApplicationLeds
        {
            get;
        }

        /// <summary>
        /// The container of the application enable conditions
        /// </summary>
        ObservableSet<IEnableCondition> EnableConditions 
        {
            get;
        }

        /// <summary>
        /// The container of the application enable accounts
        /// </summary>
        ObservableSet<IAccount> Accounts
        {
            get;
        }

        /// <summary>
        /// The container of the available password levels
        /// </summary>
        ObservableSet<ILevel> AvailablePasswordLevels
        {
            get;
        }

        /// <summary>
        /// Gets the display target of the application
        /// </summary>
        IDisplay Display
        {
            get;
        }

        /// <summary>
        /// All languages of the application; exactly one of them is the master.
        /// </summary>
        IApplicationLanguages Languages
        {
            get;
        }

        /// <summary>
        /// Checks if the supplied buttons list is unique in the application. This means that
        /// all the buttons are put into the buttons application container and if this allows
        /// you to check if there's another sequence of buttons of the same size on the application
        /// and if so returns false. Returns true otherwise, also if the list of buttons to check is
        /// an empty <see cref="JALBERIO.Utilities.Collections.Generics.ObservableSet{T}.Empty"/>.
        /// </summary>
        /// <param name="buttonsList">The list of buttons to check</param>
        /// <returns>true if the list is unique in the application, false otherwise</returns>
        bool CheckButtonsCombination(ObservableSet<IButton> buttonsList);

        /// <summary>
        /// Same as the other possessing overload but when querying for a specific application button. This mean that the button
        /// closest to the application button passed is been replaced in the query before performing the query itself.
        /// </summary>
        /// <param name="appButton">The application button closest to the ones of the list passed as parameter</param>
        /// <param name="buttonsList">The list of buttons to check</param>
        /// <returns>true if the list is unique in the application, false otherwise</returns>
        bool CheckButtonsCombination(IApplicationButton appButton, ObservableSet<IButton> buttonsList);

        /// <summary>
        /// Source of the builders used to create items for this application.
        /// </summary>
        IBuildersPool BuildersPool
        {
            get;
        }

        /// <summary>
        /// Settable set of unit-of-measure systems the application uses; Primary selects one of
        /// them.
        /// </summary>
        ObservableSet<eMeasureSystem> SelectedUoMSystems { get; set; }

        eMeasureSystem Primary { get; set; }

        /// <summary>
        /// Firmware display mode fixed at creation, given to the factory as eFXDisplayMode.
        /// </summary>
        eFXDisplayMode ApplicationType { get; }

        /// <summary>
        /// Saves the application as a template
        /// </summary>
        /// <param name="template">the template to use when saving</param>
        void SaveTemplate(IDisplayApplicationTemplate template);

        /// <summary>
        /// Loads a template loading its elements into the current application
        /// </summary>
        /// <param name="template">The template to use when loading</param>
        void LoadTemplate(IDisplayApplicationTemplate template);

        /// <summary>
        /// Gets the profiles where a specific capability of a display is visible
        /// </summary>
        /// <param name="capability">the target capability</param>
        /// <returns>The profiles where the capability is visible</returns>
        ProfileTypes GetVisibleProfiles(DisplayCapability capability);

        /// <summary>
        /// Returns the folders that fail the check named by errorCode, such as folders with no
        /// page.
        /// </summary>
        JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IFolder> CheckFoldersConsistency(FoldersErrors errorCode);

        /// <summary>
        /// The type argument selects application statistics or memory statistics.
        /// </summary>
        IEnumerable<IStatisticInfo> GetStatisticInfos(StatisticType type);

        /// <summary>
        /// Visitor-style entry point that hands this application to a compiler.
        /// </summary>
        void AcceptCompiler(IDisplaysCompiler compiler);

        int CountMenuItems();

        /// <summary>
        /// Result is a DisplayUsages bit set; None means the key is not referenced.
        /// </summary>
        DisplayUsages CheckItemUsage(string itemKey);
    }
}
