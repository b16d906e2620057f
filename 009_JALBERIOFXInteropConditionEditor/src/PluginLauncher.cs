/*
 * Forwards COM calls for initializing and launching the condition editor to one Pluginserver,
 * created with each launcher and used by both methods.
 */
using JALBERIO.FX.UI.ConditionsEditor;


namespace JALBERIO.FX.Interop.ConditionEditor
{
    public class PluginLauncher
    {
        Pluginserver m_Server;

        public PluginLauncher()
        {
            m_Server = new Pluginserver();
        }


        //Public interface to initialize the condition editor.
        [System.Runtime.InteropServices.ComVisible(true)]
        public void Initialize(string DBPathName)
        {

            m_Server.Initialize(DBPathName);
        }
        //Public interface to start the condition editor.
        [System.Runtime.InteropServices.ComVisible(true)]
        public void LaunchPlugIn(string applicationProfileStream, ref string ConditionListStream)
        {

            // Passing ConditionListStream by ref lets any value Pluginserver assigns reach the
            // caller.
            m_Server.LaunchPlugIn(applicationProfileStream, ref ConditionListStream);

        }
    }
}
