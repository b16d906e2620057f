/*
 * An IFormEditor that adds a settable HasBypass flag.
 */
namespace JALBERIO.Common.Types.UI
{
    public interface IFormScheduler : IFormEditor
    {
        #region Properties
        bool HasBypass { get; set; }
        #endregion
    }
}
