/*
 * Language preference status linked to one language through AssociatedLanguage.
 */
namespace JALBERIO.FX.Displays.Interfaces.Points
{
    public interface ILanguagePreferenceStatus : IEnumStatus
    {
        string AssociatedLanguage { get; set; }
    }
}
