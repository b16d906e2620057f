/*
 * Reports the languages and capabilities a display supports and how many languages it allows.
 */
using JALBERIO.Common.Collections;
namespace JALBERIO.FX.Displays.Interfaces.Languages
{
    public interface ILanguagesInfo
    {
        System.Collections.Generic.IList<ICapability> SupportedCapabilities { get; }

        GenericSet<ILanguage> SupportedLanguages { get; }

        /// <summary>
        /// The argument matches ILanguage.Id.
        /// </summary>
        ILanguage GetLanguage (string languageId);
        
        int MaxLanguages { get; }

    }
}
