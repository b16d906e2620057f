using System.Collections.Generic;
using JALBERIO.FX.Displays.Interfaces.Accounts;
using JALBERIO.FX.Displays.Interfaces.Buttons;
using JALBERIO.FX.Displays.Interfaces.Events;
using JALBERIO.FX.Displays.Interfaces.Folders;
using JALBERIO.FX.Displays.Interfaces.Languages;
using JALBERIO.FX.Displays.Interfaces.Leds;
using JALBERIO.FX.Displays.Interfaces.Pages;
using JALBERIO.FX.Displays.Interfaces.Points;
using JALBERIO.FX.Displays.Interfaces.Trends;

namespace JALBERIO.FX.Displays.Interfaces
{
    /// <summary>
    /// Represents a model of a display (T1, T2 or T3 device). It contains logic about the device capabilities such as number of available buttons etc.
    /// </summary>
    public interface IDisplay : ICompilableDisplay
    {
        /// <summary>
        /// Gets the name of the display.
        /// </summary>
        string Name { get; }

        /// <summary>
        /// Gets the total memory size of a particular display in bytes.
        /// </summary>
        int MemorySize { get; }

        /// <summary>
        /// Gets the max string length in bytes for this particular display.
        /// </summary>
        int MaxStringLength { get; }

        /// <summary>
        /// Gets the usable memory size of a particular display in bytes.
        /// </summary>
        int UsableMemorySize { get; }

        /// <summary>
        /// Gets a value indicating whether this display has a buzzer installed.
        /// </summary>
        bool HasBuzzer { get; }

        /// <summary>
        /// Gets the visible area of this display.
        /// </summary>
        IVisualArea VisualArea { get; }

        /// <summary>
        /// Gets the category of this display. (Matrix, Graphic or Segment)
        /// </summary>
        DisplayCategoryEnum Category { get; }

        /// <summary>
        /// Gets the family of this display (MUI, LCD, SevenSegment or GUI).
        /// </summary>
        DisplayFamily Family { get; }
        
        /// <summary>
        /// Gets a value indicating whether this instance allows multiple buttons pressed.
        /// </summary>
        bool AllowsMultipleButtons { get; }

        /// <summary>
        /// Gets a value indicating whether this instance allows inactive buttons.
        /// </summary>
        bool AllowsInactiveButtons { get; }

        /// <summary>
        /// Gets a value indicating whether this instance allows page to LED association.
        /// </summary>
        /// <value>
        /// 	<c>true</c> if this instance allows page to LED association; otherwise, <c>false</c>.
        /// </value>
        bool AllowsPageToLedAssociation { get; }

        /// <summary>
        /// Gets a value indicating whether this instance allows function links.
        /// </summary>
        /// <value>
        /// 	<c>true</c> if this instance allows function links; otherwise, <c>false</c>.
        /// </value>
        bool AllowsFunctionLinks { get; }

        /// <summary>
        /// Gets a value indicating whether this instance has buttons.
        /// </summary>
        /// <value>
        /// 	<c>true</c> if this instance has buttons; otherwise, <c>false</c>.
        /// </value>
        bool HasButtons { get; }

        /// <summary>
        /// Gets the buttons info.
        /// </summary>
        /// <value>The buttons info.</value>
        IButtonsInfo ButtonsInfo { get; }

        /// <summary>
        /// Gets a value indicating whether this instance has leds.
        /// </summary>
        /// <value>
        /// 	<c>true</c> if this instance has leds; otherwise, <c>false</c>.
        /// </value>
        bool HasLeds { get; }

        /// <summary>
        /// Gets the leds info.
        /// </summary>
        /// <value>The leds info.</value>
        ILedsInfo LedsInfo { get; }

        /// <summary>
        /// Gets a value indicating whether this instance supports passwords.
        /// </summary>
        /// <value>
        /// 	<c>true</c> if this instance supports passwords; otherwise, <c>false</c>.
        /// </value>
        bool SupportsPasswords { get; }

        /// <summary>
        /// Gets information about supported accounts, if any. Can be null.
        /// </summary>
        IAccountsInfo AccountsInfo { get; }

        /// <summary>
        /// Gets the folders info.
        /// </summary>
        /// <value>The folders info.</value>
        IFoldersInfo FoldersInfo { get; }

        /// <summary>
        /// Gets the pages info.
        /// </summary>
        /// <value>The pages info.</value>
        IPagesInfo PagesInfo { get; }

        /// <summary>
        /// Gets a value indicating whether this instance supports enabling conditions.
        /// </summary>
        /// <value>
        /// 	<c>true</c> if this instance supports enabling conditions; otherwise, <c>false</c>.
        /// </value>
        bool SupportsEnablingConditions { get; }

        /// <summary>
        /// Gets a value indicating whether this instance supports menus.
        /// </summary>
        /// <value>
        /// 	<c>true</c> if this instance supports menus; otherwise, <c>false</c>.
        /// </value>
        bool SupportsMenus { get; }

        /// <summary>
        /// Gets the enable condition info.
        /// </summary>
        /// <value>The enable condition info.</value>
        IEnableConditionsInfo EnableConditionInfo { get; }

        /// <summary>
        /// Gets the points info.
        /// </summary>
        /// <value>The points info.</value>
        IPointsInfo PointsInfo { get; }

        /// <summary>
        /// Gets the characters info.
        /// </summary>
        /// <value>The characters info.</value>
        ICharactersInfo CharactersInfo { get; }

        /// <summary>
        /// Gets a value indicating whether this instance supports events.
        /// </summary>
        /// <value>
        /// 	<c>true</c> if this instance supports events; otherwise, <c>false</c>.
        /// </value>
        bool SupportsEvents { get; }

        /// <summary>
        /// Gets a value indicating whether this instance supports trends.
        /// </summary>
        /// <value>
        /// 	<c>true</c> if this instance supports trends; otherwise, <c>false</c>.
        /// </value>
        bool SupportsTrends { get; }

        /// <summary>
        /// Gets a value indicating whether this instance supports schedulers.
        /// </summary>
        /// <value>
        /// 	<c>true</c> if this instance supports schedulers; otherwise, <c>false</c>.
        /// </value>
        bool SupportsSchedulers { get; }

        /// <summary>
        /// Gets the events info.
        /// </summary>
        /// <value>The events info.</value>
        IEventsInfo EventsInfo { get; }

        /// <summary>
        /// Gets the trends info.
        /// </summary>
        /// <value>The trends info.</value>
        ITrendsInfo TrendsInfo { get; }

        /// <summary>
        /// Gets the languages info.
        /// </summary>
        /// <value>The languages info.</value>
        ILanguagesInfo LanguagesInfo { get; }

        /// <summary>
        /// Returns an enumerable of all the templates available for this device.
        /// </summary>
        /// <returns>A set containing all the templates that can be used for this instance (of type IDisplay). </returns>
        IEnumerable<IDisplayApplicationTemplate> GetAvailableTemplates();

        /// <summary>
        /// Returns an enumerable of all the templates in the given path.
        /// </summary>
        /// <param name="path">The path to look into.</param>
        /// <returns>A set containing all the templates that can be used for this instance (of type IDisplay) in the given path. </returns>
        IEnumerable<IDisplayApplicationTemplate> GetAvailableTemplates(string path);

        /// <summary>
        /// Represents the set of available items on a display. 
        /// </summary>
        IEnumerable<IDisplayItem> AvailableDisplayableItems { get; }

        /// <summary>
        /// Gets a value indicating whether this instance allows automating fitting.
        /// </summary>
        /// <value>
        /// 	<c>true</c> if this instance allows automating fitting; otherwise, <c>false</c>.
        /// </value>
        bool AllowsAutomatingFitting { get; }

        /// <summary>
        /// Returns a value that indicates if this device supports a particular capability
        /// </summary>
        bool SupportsCapability(DisplayCapability capability);
    }
}
