namespace JALBERIO.FX.Displays.UI.Controls
{
    /// <summary>
    /// This interface is used to organize default behaviours in user controls used to edit <see cref="Interfaces.IDisplayApplication"/>.
    /// </summary>
    /// <remarks>
    /// This interface is used to manage the show/hide status of the containers of the load content.
    /// </remarks>
    public interface IContentReplace
    {
        /// <summary>
        /// This method works the same as <see cref="UserControl.Hide"/>  method, and is added
        /// to manage commands differences.
        /// </summary>
        void ShowBanner();

        /// <summary>
        /// The method is used to restore load content view. Used if an <see cref="IEditor"/> 
        /// has invoked the <see cref="ShowBanner"/>.
        /// </summary>
        void HideBanner();
    }
}
