/*
 * An enum status that also records, as a string, its associated language.
 */
using System;

namespace JALBERIO.Common.Displays.Points
{
    public interface ILanguagePreferenceStatus : IEnumStatus, ICloneable
    {
        string AssociatedLanguage { get; set; }
    }
}
