/*
 * Dialog that lists each region of an N2 profile, with how many of its points are on the network
 * beside the region's point limit. The limit comes from the XML profile for the device name and
 * firmware passed to the constructor.
 */
using System;
using System.Collections.Generic;
using System.Windows.Forms;

using JALBERIO.Common.Network.N2;
using JALBERIO.FX.Profiles.N2;

namespace JALBERIO.FX.UI.N2 {
  public partial class SummaryForm : Form {
    private IN2Profile _profile = null;
    private string _deviceName = null;
    private string _firmware = null;

    public SummaryForm(IN2Profile profile, string deviceName, string firmware) {
      InitializeComponent();
      _profile = profile;
      _deviceName = deviceName;
      _firmware = firmware;

    }

    /// <summary>
    /// Runs on Load. qtt is reset for each region and, being a ushort, would wrap past 65535
    /// counted points.
    /// </summary>
    private void OnLoad(object sender, EventArgs e) {
      XmlConfigurationN2Profile profile = XmlConfigurationN2Profile.GetInstance(_deviceName, _firmware);
      ushort qtt = 0;
      ListViewItem item;
      uint limit = 0;

      foreach (IN2Region aux in _profile.Regions) {
        qtt = 0;
        limit = (uint)profile.GetMaxPointIntoRegion(aux.Name);
        foreach (IN2Point p in aux.Points) {
          if (((N2Point)p).OnTheNetwork) {
            qtt++;
          }
        }

        item = new ListViewItem();
        item.Text = aux.Name;
        item.SubItems.Add(Convert.ToString(qtt));
        item.SubItems.Add(Convert.ToString(limit));
        listView.Items.Add(item);

      }
    }

    /// <summary>
    /// Hides the form; the button's DialogResult of Cancel also ends a modal ShowDialog.
    /// </summary>
    private void btnOK_Click(object sender, EventArgs e) {
      this.Hide();
    }
  }
}
