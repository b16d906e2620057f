/*
 * Language support of a display model: the capabilities for system texts, the supported languages
 * with lookup by id, and the maximum number of languages.
 */
using System.Collections.Generic;

using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.Displays.Languages
{
    public interface ILanguagesInfo
    {
        IList<ICapability> SupportedCapabilities
        {
            get;
        }

        ObservableSet<ILanguage> SupportedLanguages
        {
            get;
        }

        ILanguage GetLanguage(string languageId);

        int MaxLanguages
        {
            get;
        }
    }
}
