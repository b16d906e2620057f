using System;
using System.Windows.Forms;
using DevComponents.DotNetBar;
using JALBERIO.Common.CommProxy;
using JALBERIO.FXCommProN2.Client;
using JALBERIO.FxCommProN2.Server.Interfaces;
using JALBERIO.UI.Editors;
using JALBERIO.Common.LicenseManager;
using System.Resources;
using JALBERIO.UI.Plugging;

using JALBERIO.FXCommProN2.Skin;
using JALBERIO.Common.Interfaces.UI;
using JALBERIO.Common.Interfaces.Common.UI;
using JALBERIO.Common.Interfaces.UI.Plugging;
using JALBERIO.Common.Utilities;
using JALBERIO.Common.UI.Controls;
using JALBERIO.Common.Interfaces.Common.Editors;
using System.Network.N2;
using JALBERIO.Common.Parameters;
using System.Network.N2.Point;
using JALBERIO.Common.Items;
using System.Network.N2.N30A;
using System.Network.N2.N30A.mapping;
using System.Network.N2.MinIP;
using JALBERIO.Common.Serialization;
namespace JALBERIO.FXCommProN2.UI
{
    /// <summary>
    /// Callback signature used to run a download-apps item click through Invoke on the UI thread.
    /// </summary>
    public delegate void DwnldAppsItemClickCallBack(object sender, EventArgs e);

    /// <summary>
    /// Callback signature used to enable or disable the network button from another thread through
    /// Invoke.
    /// </summary>
    public delegate void EnableNetworkButtonCallback(bool enable);
}
