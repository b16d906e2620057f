using System.Collections.Generic;

namespace JALBERIO.FX.Displays.Interfaces.Languages
{
    /// <summary>
    /// Represents a language that can be used in an application, with all user texts called by the application.
    /// </summary>
    public interface IApplicationLanguage : IEnumerable<KeyValuePair<int, IUserText>>
    {
        /// <summary>
        /// Exactly one language is expected to be master; its texts are what the others translate.
        /// </summary>
        bool IsMaster { get; }

        string LanguageID { get; }

        string Description { get; set; }

        /// <summary>
        /// Counts user and system texts together.
        /// </summary>
        int CountAllTexts { get; }

        IEnumerable<IUserText> ApplicationUserTexts { get; }

        JALBERIO.Common.Collections.IListEnumerable<IApplicationSystemText> ApplicationSystemTexts { get; }

        /// <summary>
        /// Gets a system text either by list position or by capability and text id.
        /// </summary>
        IApplicationSystemText GetSystemText(int index);

        IApplicationSystemText GetSystemText(int capability, int textId);

        System.Collections.Generic.IDictionary<int, IUserText> UserTexts { get; }

        System.Collections.Generic.IList<IApplicationSystemText> SystemTexts { get; }

        /// <summary>
        /// Indexes user texts by id, like UserTexts.
        /// </summary>
        IUserText this[int id] { get; set; }
    }
}
