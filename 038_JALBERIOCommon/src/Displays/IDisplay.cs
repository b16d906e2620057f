using System.Collections.Generic;

using JALBERIO.Common.Displays.Buttons;
using JALBERIO.Common.Displays.Compilers;
using JALBERIO.Common.Displays.Leds;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.Displays.Accounts;
using JALBERIO.Common.Displays.Pages;
using JALBERIO.Common.Displays.Folders;
using JALBERIO.Common.Displays.Events;
using JALBERIO.Common.Displays.Languages;
using JALBERIO.Common.Displays.Schedulers;
using JALBERIO.Common.Displays.Templates;
using JALBERIO.Common.Displays.Trends;

namespace JALBERIO.Common.Displays
{
    /// <summary>
    /// Represents a specific display model. This interface contains all display characteristics and settings.
    /// </summary>
    public interface IDisplay : ICompilableDisplay
    {
        /// <summary>
        /// The display name, it identifies the display type.
        /// </summary>
        string Name { get; }

        /// <summary>
        /// The total buffer size that the display wants to use for the application.
        /// </summary>
        int MemorySize { get; }

        /// <summary>
        /// Upper limit on string length for this display, separate from the per-item limits in the
        /// info interfaces.
        /// </summary>
        int MaxStringLength { get; }

        /// <summary>
        /// The buffer effectively usable after the difference between the real available buffer and 10.2% the buffer itself.
        /// </summary>
        int UsableMemorySize { get; }

        /// <summary>
        /// The display has or doesn't have the buzzer.
        /// </summary>
        bool HasBuzzer { get; }

        /// <summary>
        /// A <see cref="JALBERIO.Common.Displays.IVisualArea"/> contains the visual information about the display.
        /// </summary>
        IVisualArea VisualArea { get; }

        /// <summary>
        /// Display physical category.
        /// </summary>
        DisplayCategoryEnum Category { get; }

        /// <summary>
        /// Display physical family.
        /// </summary>
        DisplayFamily Family { get; }

        /// <summary>
        /// Questo flag permette di definire se un pulsante puo' essere associato ad una pagina oppure no; in sistemi quali lo SLD 
        /// le pagine non possono avre alcun pulsante associato.
        /// </summary>
        bool AllowsMultipleButtons { get; }

        /// <summary>
        /// This and the following Allows/Has/Supports flags are per-display switches; the matching
        /// *Info objects give the limits behind each feature.
        /// </summary>
        bool AllowsInactiveButtons { get; }

        bool AllowsPageToLedAssociation { get; }

        bool AllowsFunctionLinks { get; }

        bool HasButtons { get; }

        IButtonsInfo ButtonsInfo { get; }

        bool HasLeds { get; }

        ILedsInfo LedsInfo { get; }

        bool SupportsPasswords { get; }

        IAccountsInfo AccountsInfo { get; }

        IFoldersInfo FoldersInfo { get; }

        IPagesInfo PagesInfo { get; }

        bool SupportsEnablingConditions { get; }

        bool SupportsMenus { get; }

        IEnableConditionsInfo EnableConditionInfo { get; }

        IPointsInfo PointsInfo { get; }

        ICharactersInfo CharactersInfo { get; }

        bool SupportsEvents { get; }

        bool SupportsTrends { get; }
 
        bool SupportsSchedulers { get; }
        
        IEventsInfo EventsInfo { get; }

        ITrendsInfo TrendsInfo { get; }

        ILanguagesInfo LanguagesInfo { get; }

        /// <summary>
        /// Gets all template for a display
        /// </summary>
        IEnumerable<IDisplayApplicationTemplate> GetAvailableTemplates();

        /// <summary>
        /// Gets template for a display  from a specific path
        /// </summary>
        /// <param name="path">The path where to look for the templates</param>
        /// <returns>The list of templates retrieved</returns>
        IEnumerable<IDisplayApplicationTemplate> GetAvailableTemplates( string path );

        /// <summary>
        /// Gets the displayable items defined for this display
        /// </summary>
        /// <returns>The list of Displayable items</returns>
        IEnumerable<IDisplayItem> AvailableDisplayableItems { get; }

        /// <summary>
        /// Whether the display supports automatic fitting.
        /// </summary>
        bool AllowsAutomatingFitting { get; }

        /// <summary>
        /// Checks if a specific capability is supported
        /// </summary>
        /// <param name="capability">The capability to check</param>
        /// <returns>true if the display supports the capability</returns>
        bool SupportsCapability(DisplayCapability capability);
    }
}
