namespace JALBERIO.CommPro.Compatibility
{
    /// <summary>
    /// Contains the definitions of the methods and properties supported 
    /// by the compatibility maker component. This class creates an instance of the
    /// derived classes.
    /// </summary>
    public class CompatibilityMaker
    {
        /// <summary>
        /// Gets an instance of the compatibility manager object.
        /// </summary>
        public IAppCompatibilityManager GetAppCompatibilityManager()
        {
            // Every call returns the same shared manager instance, not a new one.
            return AppCompatibilityManager.Instance;
        }
    }
}
