using JALBERIO.Common.Displays;

namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// This interface is exposed by the controls able to handle collections of buttons
    /// organized in a tree view element.
    /// </summary>
    public interface IButtonExplorer : ITreeExplorer<IDisplayApplication, ApplicationButtonEventArgs>, IEditor, System.ComponentModel.ISupportInitialize
    {
        /// <summary>
        /// This method is used to suspend tree internal eventhandlers.
        /// </summary>
        void SuspendEventHandlers();

        /// <summary>
        /// This method is used to resume events after selection programmatically.
        /// </summary>
        void ResumeEventHandlers();
    }
}
