using System;
using System.Collections.Generic;
using JALBERIO.FX.Displays.Interfaces.Buttons;
using JALBERIO.FX.Displays.Interfaces.Events;
using JALBERIO.FX.Displays.Interfaces.Folders;
using JALBERIO.FX.Displays.Interfaces.Leds;
using JALBERIO.FX.Displays.Interfaces.Trends;
using JALBERIO.FX.Displays.Interfaces.Schedulers;
using JALBERIO.FX.Displays.Interfaces.Accounts;
using JALBERIO.FX.Displays.Interfaces.Pages;
using JALBERIO.Common.Application.Display;
using JALBERIO.FX.Displays.Interfaces.Languages;
using JALBERIO.Common.UoM;
using JALBERIO.Common.Devices;
using JALBERIO.FX.Displays.Interfaces.Compilers;
using JALBERIO.Common.Collections;
using JALBERIO.Common.Application.Compiler;

namespace JALBERIO.FX.Displays.Interfaces
{
    /// <summary>
    /// Represent the set of information about what a display and its controller can do.
    /// </summary>
    public interface IDisplayApplication : ICloneable
    {
        /// <summary>
        /// Every set member below is owned by the application; Clone is expected to copy them
        /// together.
        /// </summary>
        string Name { get; }

        string MasterLanguage { get; }

        /// <summary>
        /// Schedulers at application level; the compilable view of them is
        /// ICompilableDisplayApplication.SchedulersContainer.
        /// </summary>
        GenericSet<IApplicationScheduler> ApplicationSchedulers { get; }

        GenericSet<IApplicationLogicEvent> ApplicationLogicEvents { get; }

        /// <summary>
        /// Logic events kept apart from ApplicationLogicEvents; they are exposed as a second set of
        /// the same type.
        /// </summary>
        GenericSet<IApplicationLogicEvent> ApplicationLogicEventsNotUI { get; }

        GenericSet<IApplicationTrend> ApplicationTrends { get; }

        GenericSet<IFolder> Folders { get; }

        GenericSet<IApplicationButton> ApplicationButtons { get; }

        GenericSet<IApplicationLed> ApplicationLeds { get; }

        GenericSet<IEnableCondition> EnableConditions { get; }

        GenericSet<IAccount> Accounts { get; }

        /// <summary>
        /// Levels offered for password protection of buttons, folders, points and event
        /// acknowledge.
        /// </summary>
        GenericSet<ILevel> AvailablePasswordLevels { get; }

        /// <summary>
        /// The device model whose limits (buttons, leds, folders, pages, memory) bound every set
        /// here.
        /// </summary>
        IDisplay Display { get; }

        IDisplayControlApplication ControlApplication { get; }

        IApplicationLanguages Languages { get; }

        /// <summary>
        /// Returns whether this set of physical buttons is acceptable as a combination on this
        /// display.
        /// </summary>
        bool CheckButtonsCombination(GenericSet<IButton> buttonsList);

        /// <summary>
        /// Same check, made for an existing application button, so that button's own buttons can be
        /// taken into account.
        /// </summary>
        bool CheckButtonsCombination(IApplicationButton appButton, GenericSet<IButton> buttonsList);

        /// <summary>
        /// Source of the builders used to create folders, pages, buttons, leds, accounts and
        /// conditions for this application.
        /// </summary>
        IBuildersPool BuildersPool { get; }

        /// <summary>
        /// Units-of-measure systems chosen for the application; Primary is expected to be one of
        /// them.
        /// </summary>
        GenericSet<MeasureSystem> SelectedUoMSystems { get; set; }

        MeasureSystem Primary { get; set; }

        /// <summary>
        /// Specifies the type of the Domain that is associated to this Display Application.
        /// </summary>
        FXDisplayMode ApplicationType { get; }

        /// <summary>
        /// SaveTemplate and LoadTemplate move application content to and from a template file.
        /// </summary>
        void SaveTemplate(IDisplayApplicationTemplate template);

        void LoadTemplate(IDisplayApplicationTemplate template);

        /// <summary>
        /// Returns flags saying which profiles show items of the given capability; NoProfiles means
        /// none.
        /// </summary>
        ProfileTypes GetVisibleProfiles(DisplayCapability capability);

        /// <summary>
        /// Checks the consistency of the application. 
        /// </summary>
        /// <param name="errorCode">The error code.</param>
        IListEnumerable<IFolder> CheckFoldersConsistency(FoldersErrors errorCode);

        /// <summary>
        /// Gets informations about statistics available for this display application.
        /// </summary>
        /// <param name="type">Type of the statistic.</param>
        IEnumerable<IStatisticInfo> GetStatisticInfos(StatisticType type);

		/// <summary>
		/// Accepts compiler.
		/// </summary>
		/// <param name="compiler">The compiler.</param>
		void AcceptCompiler(IDisplaysCompiler compiler);

        /// <summary>
        /// Method that counts menu items that need to be exported
        /// </summary>
        /// <returns>int count - the count of menu items to be exported</returns>
        int CountMenuItems();
    }
}
