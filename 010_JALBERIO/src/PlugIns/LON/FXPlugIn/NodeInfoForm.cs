using System;
using System.ComponentModel;
using System.Windows.Forms;
using JALBERIO.Network.LON;

namespace JALBERIO.PlugIns.LON.FXPlugIn
{
	/// <summary>
	/// This class shows a table view of print able info retrieved from a networkDeviceEngine.
	/// </summary>
	public partial class NodeInfoForm : System.Windows.Forms.Form
	{
		private JALBERIO.PlugIns.LON.Common.NetworkDeviceInfoRetriever infoRetriever;

		/// <summary>
		/// Constructor.
		/// </summary>
		public NodeInfoForm(ILonNetworkDeviceEngine dev)
		{
			// Required for Windows Form Designer support
			InitializeComponent();
			infoRetriever = new JALBERIO.PlugIns.LON.Common.NetworkDeviceInfoRetriever(dev);
			// The first query to the device runs here, on the calling thread, before the form is
			// shown.
			RefreshFromNetwork();
		}

		public void RefreshFromNetwork()
		{
			infoRetriever.UpdateFromNetwork();
			// The list is cleared only after the update returns, so if the update throws, the
			// previous rows stay.
			nodeInfoLV.Items.Clear();
			string[,] infos = infoRetriever.GetPrintableDeviceInfoDetails();
			for (int i = 0; i < infos.GetLength(0); i++)
			{
				// Column 0 holds the label and column 1 the value; items without a value are left
				// out.
				if ((infos[i, 1] != null)&&(infos[i, 1] != ""))
				{
					ListViewItem item = new ListViewItem(new string[]{infos[i, 0], infos[i, 1]});
					nodeInfoLV.Items.Add(item);  
				}
			}
		}
		
		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		/// <summary>
		/// Reloads the device info from the network.
		/// </summary>
		private void refreshBt_Click(object sender, System.EventArgs e)
		{
			RefreshFromNetwork();
		}
	}
}
