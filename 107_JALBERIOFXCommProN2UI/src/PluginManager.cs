/*
 * Builds the plugin list from the LocalSettings.xml file under the application's Config folder.
 * ReadAvailablePlugins turns each Plugin element into a PluginDataInfo and keeps only entries that
 * have a name and whose assembly file exists. The list is held in a static field and read through
 * AvailablePlugins, which returns null until ReadAvailablePlugins has run. Each call builds a new
 * list and replaces the old one.
 */
using System.Collections.Generic;
using System.Windows.Forms;
using System.Xml;
using JALBERIO.UI;
using JALBERIO.CommPro.UI;
using JALBERIO.CommPro;
using System.Reflection;
using JALBERIO.FXCommProN2.Client;
using DevComponents.DotNetBar;
using System.IO;
using System.Drawing;

namespace JALBERIO.FXCommProN2.UI
{
    /// <summary>
    /// Read-only holder for one plugin entry; the icon may be an empty string.
    /// </summary>
    public class PluginDataInfo
    {
        private string _name;
        private string _assembly;
        private string _icon;

        public PluginDataInfo(string name, string assembly, string icon)
        {
            this._name = name;
            this._assembly = assembly;
            this._icon = icon;
        }

        public string Name
        {
            get { return this._name; }
        }

        public string Assembly
        {
            get { return this._assembly; }
        }

        public string Icon
        {
            get { return this._icon; }
        }
    }

    public class PluginManager
    {        
        private const string _kPluginAssemblyNode = "Assembly";
        private const string _kPluginNameNode = "Name";
        private const string _kPluginIconNode = "Icon";
        static private List<PluginDataInfo> _AvailablePlugins;

        static public void ReadAvailablePlugins()
        {
            // Carga el Config File
            XmlDocument configfile = new XmlDocument();
            // With no resolver, loading does not fetch external DTDs or entities referenced by the
            // settings file.
            configfile.XmlResolver = null;
            // If the file is missing or malformed, Load throws before the list is replaced, so any
            // previous list stays in place.
            configfile.Load(Application.StartupPath + "\\Config\\LocalSettings.xml");

            // Matches Plugin elements at any depth, not only at the root.
            XmlNodeList pluginList = configfile.SelectNodes("descendant::Plugin");

            _AvailablePlugins = new List<PluginDataInfo>();
            foreach (XmlNode plugin in pluginList)
            {
                string assemblypath = string.Empty;
                string pluginname = string.Empty;
                string pluginicon = string.Empty;
                // Child element names are matched case-sensitively and unknown children are
                // ignored; if a child appears twice, the later value wins.
                for (int cnt = 0; cnt < plugin.ChildNodes.Count; cnt++)
                {
                    switch (plugin.ChildNodes[cnt].Name)
                    {
                        case _kPluginAssemblyNode: assemblypath = plugin.ChildNodes[cnt].InnerText; break;
                        case _kPluginNameNode: pluginname = plugin.ChildNodes[cnt].InnerText; break;
                        case _kPluginIconNode: pluginicon = plugin.ChildNodes[cnt].InnerText; break;
                        default: break;
                    }
                }
                bool pluginexists = false;
                if (assemblypath != string.Empty)
                {
                    // A relative path is checked against the current directory, not the startup
                    // path; File.Exists returns false instead of throwing for invalid paths.
                    pluginexists = File.Exists (assemblypath);                    
                }
                // The name and an existing assembly are both required, while the icon is optional.
                if (pluginexists && (pluginname != string.Empty))
                {
                    PluginDataInfo pdata = new PluginDataInfo(pluginname, assemblypath, pluginicon);
                    _AvailablePlugins.Add(pdata);
                }
            }
        }

        static public List<PluginDataInfo> AvailablePlugins
        {
            get { return _AvailablePlugins; }
        }
    }
}
