namespace JALBERIO.Common.Displays
{
    /// <summary>
    /// Specify what TFX application can act as a single item's container. 
    /// </summary>
    public interface IApplicationDependentItem
    {
        /// <summary>
        /// Replaces any old TFX parent application reference with the new one passed. This is useful when an item needs to be cloned
        /// and pasted into an application from a different application 
        /// </summary>
        /// <param name="app">The new application that will contain the current instance after the method execution</param>
        void SetApplication(IDisplayApplication app);
    }
}
