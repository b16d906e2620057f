namespace JALBERIO.FXBuilder.Plugins.Express.Server
{
    /// <summary>
    /// Expose methods and properties to orchestrate workflow actions that do not need to be syncronized with a remote skin,
    /// indeed all needed ocmponents and resources are locally available 
    /// </summary>
    public interface IContextActionView
    {
        /// <summary>
        /// Show and hide are separate calls, so every Show should be matched by a Hide, including
        /// on failure paths.
        /// </summary>
        void ShowWaitDialog();
        void HideWaitDialog();
    }
}
