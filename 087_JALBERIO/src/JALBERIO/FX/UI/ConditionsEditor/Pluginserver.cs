using System.Windows.Forms;
using System.Xml;
using JALBERIO.Common.Conditions;
using JALBERIO.Common.Network;
using JALBERIO.FX.Application.Data;
using JALBERIO.FX.Profiles;
using JALBERIO.FX.Types;

namespace JALBERIO.FX.UI.ConditionsEditor
{
    /// <summary>
    /// The conditions editor as the host starts it (009 PluginLauncher): the database path first,
    /// then the application profile and the condition area in; the edited area comes back when the
    /// editor is closed with Ok.
    /// </summary>
    public class Pluginserver
    {
        private string m_strDBPath;

        public void Initialize(string dbPath)
        {
            m_strDBPath = dbPath;
        }

        /// <summary>
        /// applicationProfileStream is the ApplicationProfile element of the host's application XML
        /// (one ApPoint per point, with its ItemKey). An empty conditionListStream starts an empty area.
        /// On Cancel conditionListStream is left as it was.
        /// </summary>
        public void LaunchPlugIn(string applicationProfileStream, ref string conditionListStream)
        {
            JALBERIO.Common.DBConnections db = new JALBERIO.Common.DBConnections(m_strDBPath);
            XmlDocument profileDoc = new XmlDocument();
            profileDoc.XmlResolver = null;
            profileDoc.LoadXml(applicationProfileStream);
            INetworkProfile profile = new ApxNewNetworkProfileBuilder(TypeBuilderEx.GetInstance(db.SNVTFile)).Build(profileDoc.DocumentElement);

            IConditionContainer conditionArea;
            if (string.IsNullOrEmpty(conditionListStream))
            {
                conditionArea = new ConditionFactory().CreateConditionContainer();
            }
            else
            {
                XmlDocument conditionsDoc = new XmlDocument();
                conditionsDoc.XmlResolver = null;
                conditionsDoc.LoadXml(conditionListStream);
                conditionArea = new ConditionAreaBuilder().Build(conditionsDoc.DocumentElement, profile);
            }

            ConditionsManager manager = new ConditionsManager();
            manager.Init(conditionArea, profile);
            using (MainForm form = new MainForm(manager, m_strDBPath))
            {
                if (form.ShowDialog() == DialogResult.OK)
                    conditionListStream = manager.GetConditionAreaStream();
            }
        }
    }
}
