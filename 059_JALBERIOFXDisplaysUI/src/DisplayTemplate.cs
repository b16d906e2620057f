using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Templates;
using JALBERIO.UI.Controls;
using JALBERIO.UI.Forms;

namespace JALBERIO.FX.Displays.UI
{
    /// <summary>
    /// This class represents a template to be used when creating and viewing 
    /// a DisplayApplication
    /// </summary>
    internal class DisplayTemplate : ITemplate
    {
        /// <summary>
        /// The wrapped template is held for the life of this object; every property except IconId
        /// reads through to it, so changes to it show up here.
        /// </summary>
        private IDisplayApplicationTemplate m_appTemplate;

        /// <summary>
        /// Initializes a new instance of the DisplayTemplate class.
        /// </summary>
        /// <param name="appTemplate"></param>
        public DisplayTemplate(IDisplayApplicationTemplate appTemplate)
        {
            m_appTemplate = appTemplate;
        }

        public string Description
        {
            get { return m_appTemplate.Description; }
        }

        public int IconId
        {
            // Every display template shows the same icon, whatever the wrapped template holds.
            get { return 0; }
        }

        public string Name
        {
            get { return m_appTemplate.Name; }
        }

        public string SourceFile
        {
            get { return m_appTemplate.SourceFile; }
        }
    }
}
