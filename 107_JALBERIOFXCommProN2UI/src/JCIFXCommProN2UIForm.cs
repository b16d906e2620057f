/*
 * Declares two delegate signatures in this namespace: one shaped like a standard event handler
 * taking sender and event arguments, and one taking a single enable flag.
 */
using System;
using System.Windows.Forms;
using DevComponents.DotNetBar;
using JALBERIO.FXCommProN2.Client;
using JALBERIO.FXCommProN2.Server.Interfaces;
using JALBERIO.UI.Editors;
using System.Resources;

using JALBERIO.FXCommProN2.Skin;
using JALBERIO.Common.Utilities;
using JALBERIO.Common.UI.Controls;
using JALBERIO.Common.Items;
namespace JALBERIO.FXCommProN2.UI
{
    public delegate void DwnldAppsItemClickCallBack(object sender, EventArgs e);

    public delegate void EnableNetworkButtonCallback(bool enable);
}
