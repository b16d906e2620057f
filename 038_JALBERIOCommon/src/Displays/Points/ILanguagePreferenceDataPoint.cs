/*
 * Describes a preference data point with a set of language-tagged renamed statuses. It can remove
 * a state by language ID and set the master language.
 */
using System;

using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Common.Displays.Languages;

namespace JALBERIO.Common.Displays.Points
{
    public interface ILanguagePreferenceDataPoint : IPreferenceDataPoint, IDataPoint, ICloneable
    {
        ObservableSet<ILanguagePreferenceStatus> RenamedStatuses { get; set; }

        void RemoveState(string languageId);
        void SetMasterLanguage(IApplicationLanguage language);
    }
}
