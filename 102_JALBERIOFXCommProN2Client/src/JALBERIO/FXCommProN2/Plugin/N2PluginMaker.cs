namespace JALBERIO.FXCommProN2.Plugin
{
    /// <summary>
    /// A plugin makes something that is a subclass of IN2Plugin. If you don't derive from this, 
    /// your make function won't work. Please see the example project .
    /// </summary>
    public abstract class N2PluginMaker
    {
        #region Public Abstract Methods

        /// <summary>
        /// You need to override this to make a plugin for interaction with the driver.
        /// </summary>
        public abstract IN2Plugin Make();

        #endregion
    }
}
