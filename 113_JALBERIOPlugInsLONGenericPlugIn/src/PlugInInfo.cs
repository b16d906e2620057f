/*
 * Describes the generic plug-in to the host: one info object per application domain that accepts
 * any device, lists no program IDs, supports neither application download nor variable profiles,
 * and launches a PlugIn by NID. It also reports the assembly's version and folder and loads images
 * embedded under a "res." prefix.
 */
using System;
using System.IO;
using JALBERIO.Network.LON;
using System.Windows.Forms;
using JALBERIO.Network;
using System.Reflection;
using System.Drawing;
using JALBERIO.PlugIns.LON.FXPlugIn;
using JALBERIO.PlugIns;

namespace JALBERIO.PlugIns.LON.GenericPlugIn
{
    /// <summary>
    /// Generic plug-in
    /// </summary>
    public class PlugInInfo : CommGalvoZoPlugInInfo, ILonPlugInInfo
    {
        /// <summary>
        /// Set by the constructor; stays null until the first PlugInInfo is built.
        /// </summary>
        internal static PlugInInfo theOne = null;
        #region IPlugInInfo Members

        public string getShortDescription()
        {
            return "Generic loom plug-in";
        }

        /// <summary>
        /// CodeBase is a URI, so it is converted to a local file path before taking its directory;
        /// images are looked up beside the assembly.
        /// </summary>
        protected override string getPlugInImageRootPath()
        {
            //search on plug-ins directory.
            string location = new Uri(System.Reflection.Assembly.GetExecutingAssembly().CodeBase).LocalPath;
            string pathAssembly = Path.GetDirectoryName(location);
            return pathAssembly;
        }

        public int nMaxActiveInstances { get { return 20; } }

        public string version
        {
            get
            {
                System.Reflection.Assembly assembly = System.Reflection.Assembly.GetExecutingAssembly();
                // FullName reads like "Name, Version=a.b.c.d, Culture=..., PublicKeyToken=...", so
                // the second comma field is the version; " Version=a.b.c.d" becomes "Version
                // a.b.c.d" after the replace and trim.
                string[] info = assembly.FullName.Split(",".ToCharArray());
                string version = info[1].Replace("=", " ");
                return version.Trim();
            }
        }

        #endregion ends IPlugInInfo Members

        readonly string[] _supportedProgramID = new string[] { };
        public PlugInInfo()
        {
            // A second construction throws, so callers go through theOne rather than creating
            // another.
            if (theOne != null)
                throw new Exception("Only one instance per application domain is allowed");
            theOne = this;
        }

        ~PlugInInfo()
        {
        }

        /// <summary>
        /// Launch directly by NID a plug-in.
        /// </summary>
        public override ILonPlugIn launchByNID(string neuronID)
        {
            ILonPlugIn plugIn = new PlugIn();
            // If attaching to the given NID fails, the new plug-in is disposed and null is
            // returned.
            if (!plugIn.attachToNID(neuronID))
            {
                ((IDisposable)plugIn).Dispose();
                plugIn = null;
                return null;
            }
            else
            {
                return plugIn;
            }
        }

        public override bool canSearchByNID { get { return true; } }
        public override string[] supportedApplicationExtensions { get { return new string[] { }; } }

        /// <summary>
        /// To be reimplemented by derived class.
        /// </summary>
        protected override bool canWeHandleThisDevice(ILonNetworkDevice device)
        {
            // Accepts every device regardless of type.
            return true;
        }
        
        /// <summary>
        /// To be reimplemented by derived class.
        /// </summary>
        public override bool ApplicationDownloadSupported { get { return false; } }
        /// <summary>
        /// To be reimplemented by derived class.
        /// </summary>
        public override bool VariableProfileSupported { get { return false; } }
        protected override string[] supportedProgramID { get { return _supportedProgramID; } }

        internal static Image getEmbeddedImage(string imageFileName)
        {
            Image img;
            // Any exception while opening or decoding the resource shows a message box and yields
            // null instead of propagating.
            try
            {
                Assembly assembly = System.Reflection.Assembly.GetExecutingAssembly();
                Stream stream = assembly.GetManifestResourceStream("res." + imageFileName);
                img = new Bitmap(stream);
            }
            catch
            {
                MessageBox.Show("Error accessing embedded resources " + imageFileName);
                img = null;
            }
            return img;
        }
    }
}
