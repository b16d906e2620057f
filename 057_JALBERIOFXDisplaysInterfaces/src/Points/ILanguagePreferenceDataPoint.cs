using JALBERIO.Common.Collections;
using JALBERIO.FX.Displays.Interfaces.Languages;

namespace JALBERIO.FX.Displays.Interfaces.Points
{
    /// <summary>
    /// Represents a particular datapoint in a display application that is used for storing the language preference.
    /// </summary>
    public interface ILanguagePreferenceDataPoint : IPreferenceDataPoint
    {
        GenericSet<ILanguagePreferenceStatus> RenamedStatuses { get; set; }

        /// <summary>
        /// RemoveState drops a language's status when the language goes; SetMasterLanguage marks
        /// the master.
        /// </summary>
        void RemoveState(string languageId);

        void SetMasterLanguage(IApplicationLanguage language);
    }
}
