using JALBERIO.Common.Displays;

namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// This interface is exposed by the controls able to handle collections of enabling conditions
    /// organized in a tree.
    /// </summary>
    public interface IEnablingConditionsExplorer : ITreeExplorer<IDisplayApplication, EnableConditionEventArgs>, IEditor, System.ComponentModel.ISupportInitialize
    {
        /// <summary>
        /// Raised when an item has been renamed.
        /// </summary>
        event System.EventHandler<EnableConditionEventArgs> ItemRenamed;

        /// <summary>
        /// Raised when an item is about to be renamed.
        /// </summary>
        event System.EventHandler<EnableConditionEventArgs> ItemRenaming;
    }
}
