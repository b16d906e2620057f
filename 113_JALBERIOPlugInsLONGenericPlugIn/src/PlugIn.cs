/*
 * Plug-in entry class for the generic device: it names the plug-in, supplies the main form and no
 * application downloader, and hands out the shared PlugInInfo instance.
 */
using JALBERIO.PlugIns.LON.FXPlugIn;
using JALBERIO.Network.LON;

namespace JALBERIO.PlugIns.LON.GenericPlugIn
{
    public class PlugIn : CommGalvoZoPlugIn
    {
        public PlugIn() : base("Gen-Lon")
        {
            uiThreadName = "Generic Lon Plug-in ";
        }

        protected override IApplicationDownloader createApplicationDownloader()
        {
            return null;
        }

        protected override CommGalvoZoPlugInMainForm createPlugInMainForm()
        {
            return new GenericPlugInMainForm(this);
        }

        /// <summary>
        /// Creates the info object lazily, since its constructor stores itself in theOne;
        /// getImagePath relies on theOne already being set.
        /// </summary>
        protected override ILonPlugInInfo getPlugInInfo()
        {
            if (PlugInInfo.theOne == null)
            {
                new PlugInInfo();
            }
            return PlugInInfo.theOne;
        }

        public override string getImagePath(ImageType imageType)
        {
            return PlugInInfo.theOne.getImagePath(imageType);
        }
    }
}
