/*
 * Plug-in instance for MD devices. It gives the CommGalvoZoPlugIn base an MD-specific application
 * downloader and main form, and takes plug-in info and image paths from the PlugInInfo singleton.
 */
using JALBERIO.PlugIns;
using JALBERIO.PlugIns.LON;
using System.Windows.Forms;

namespace JALBERIO.PlugIns.LON.FXPlugIn.MD
{
    public class PlugIn : CommGalvoZoPlugIn
    {
		public PlugIn()
			: base("MD-Lon") 
		{
			base.uiThreadName = "MD Lon Plug-in ";
		}

		public override void DownloadFileSystem(string downloadFolder)
		{
			MessageBox.Show("TO BE DONE");
		}

		protected override IApplicationDownloader createApplicationDownloader()
		{
			return new MDApplicationDownloader(base.plugInType.AutoUpdateCatalog);
		}

		protected override CommGalvoZoPlugInMainForm createPlugInMainForm()
		{
			return new MDLoomPlugInMainForm(this);
		}

		#region ILonPlugIn Members

		protected override ILonPlugInInfo getPlugInInfo()
		{
			// The PlugInInfo constructor sets theOne; it stays null until that instance has been
			// created.
			return PlugInInfo.theOne;
		}

		#endregion

		#region IPlugEx Members

		public override string getImagePath(ImageType imageType)
		{
			return PlugInInfo.theOne.getImagePath(imageType);
		}

		#endregion
    }
}
