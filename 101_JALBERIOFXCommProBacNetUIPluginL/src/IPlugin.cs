namespace JALBERIO.FXCommProBacNet.UI.PluginLoader
{
    /// <summary>
    /// The plugin raises these callbacks to tell the provider it has closed or failed.
    /// </summary>
    public delegate void PluginCallback();

    /// <summary>
    /// Interfaccia di base per l'implementazione di un plugin. il metodo pubblico che il plugin deve implementare e da punto alla classe controller è il metodo 
    /// show. al suo interno deve venire chiamata su risultato di un evento la chiamata ad uno dei metodi close.
    /// close(out object[] args) chiude il form del plugin e ritorna degli argomenti di output
    /// close() chiude il form 
    /// </summary>
    public interface IPlugin 
    {
        event PluginCallback PluginFailed;
        event PluginCallback PluginClosed;

        /// <summary>
        /// Called on the plugin thread. It must return so the provider can start its message loop.
        /// </summary>
        void Show();
        void Close(out object[] retArgs);
        void Close();
    }
}
