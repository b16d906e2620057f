/*
 * Wraps the engine's connection manager with WinForms dialogs for editing the connection settings,
 * opening a connection and confirming disconnection. UISessionManager(mns) must be called before
 * any Show method except ShowConnectionFormClosing, because those methods read the session's
 * NetworkInterfaceSettings. A settings dialog closed with OK pushes the settings to the engine. A
 * connection dialog that is not aborted logs a message and starts a network scan through
 * UINetworkManager. The Ethernet adapter list is read once, in the constructor, and reused for
 * every connection dialog.
 */
using System.Windows.Forms;
using JALBERIO.Utilities.DesignByContract;
using JALBERIO.FXCommProBacNet.Engine.Connection;
using JALBERIO.FXCommProBacNet.Engine;
using JALBERIO.FXCommProBacNet.UI.Application.Forms;
using JALBERIO.FXCommProBacNet.UI.Application.Network;
using JALBERIO.FXCommProBacNet.UI.Application.Session;
using JALBERIO.CommPro.Connection;
using System.Collections.Generic;

namespace JALBERIO.FXCommProBacNet.UI.Application.Connection
{
	public class UIConnectionManager
	{
		private System.Resources.ResourceManager _resourcesManager;
		private IConnectionManager _connectionManager;
		private IEngineManager _engineManager;
		private UINetworkManager _UINetworkManager;
		private UISessionManager _UISessionManager;
		private IList<IEthernetNetworkInterface> _networkAdapterInfoList;
		private MainForm _owner;
		/// <summary>
		/// eM must be non-null, since its ConnectionManager is read before the checks run; the
		/// adapter list fetched here is never refreshed.
		/// </summary>
		public UIConnectionManager(IEngineManager eM, UINetworkManager mN, MainForm owner)
		{
			_resourcesManager = BACnetResourcesManager.Instance();
			_engineManager = eM;
			_connectionManager = eM.ConnectionManager;
			_UINetworkManager = mN;
			_owner = owner;
			Check.Ensure(_UINetworkManager != null);
			Check.Ensure(_connectionManager != null);
			_networkAdapterInfoList = _connectionManager.GetInstalledEthernetNetworkInterface();
			InitUI();
		}
		/// <summary>
		/// Always returns true, whether the settings dialog is cancelled or the connection dialog
		/// is aborted; the connection dialog opens only after OK, and its result is discarded.
		/// </summary>
		public bool ShowConnectionForms()
		{
			bool functionReturnValue = true;
			ConnectionSettingForm frmConnectionConfig = new ConnectionSettingForm(_connectionManager, _UISessionManager.NetworkInterfaceSettings);
			frmConnectionConfig.Owner = _owner;
			System.Windows.Forms.DialogResult Reply = DialogResult.OK;
			Reply = frmConnectionConfig.ShowDialog();
			if (Reply == DialogResult.OK)
			{
				// Settings are applied to the engine before the connection dialog opens, so that
				// dialog works with the edited values.
				_UISessionManager.NetworkInterfaceSettings.Update(_engineManager);
				ShowConnectionForm();
			}
			return functionReturnValue;
		}
		public bool ShowConnectionSettingsForm()
		{
			bool functionReturnValue = true;
			ConnectionSettingForm frmConnectionConfig = new ConnectionSettingForm(_connectionManager, _UISessionManager.NetworkInterfaceSettings);
			frmConnectionConfig.Owner = _owner;
			System.Windows.Forms.DialogResult Reply = DialogResult.OK;
			Reply = frmConnectionConfig.ShowDialog();
			if (Reply == DialogResult.OK)
			{
				_UISessionManager.NetworkInterfaceSettings.Update(_engineManager);
			}
			return functionReturnValue;
		}
		/// <summary>
		/// Returns false only when the user aborted; the using block disposes the form whichever
		/// way it closes.
		/// </summary>
		public bool ShowConnectionForm()
		{
			bool functionReturnValue = true;
			//------------------
			//Connection Dialog
			//------------------
			using (ConnectionForm frmConnect = new ConnectionForm(_engineManager, _networkAdapterInfoList, _UISessionManager.NetworkInterfaceSettings))
			{
				frmConnect.Owner = _owner;
				//Opens Connection Form
				frmConnect.ShowDialog();
				//Makes sure that the ABORT button wasn't selected
				if (!frmConnect.AbortSelected)
				{
					_owner.AddMessageToLogger("Open BACnet Connection");
					_UINetworkManager.ScanNetwork();
				}
				else
				{
					functionReturnValue = false;
				}
			}
			return functionReturnValue;
		}
		/// <summary>
		/// Returns true only on Yes, which also closes the engine connection; No and Cancel both
		/// leave the connection open and return false.
		/// </summary>
		public bool ShowConnectionFormClosing()
		{
			bool functionReturnValue = false;
			//   We ask to the user if really this must be disconnected
			string strMessage = _resourcesManager.GetString("KEY_CONNECTION_CLOSING");
			string strCaption = _resourcesManager.GetString("KEY_CONNECTION_FORM_CLOSE_CAPTION");
			DialogResult Ret = MessageBox.Show(strMessage, strCaption, MessageBoxButtons.YesNoCancel, MessageBoxIcon.Question);
			if (Ret == DialogResult.Yes)
			{
				functionReturnValue = true;
				_connectionManager.Close();
			}
			return functionReturnValue;
		}
		public bool IsConnected()
		{
			return _connectionManager.IsConnected();
		}
		public void UISessionManager(UISessionManager mns)
		{
			_UISessionManager = mns;
		}
		protected void InitUI()
		{
		}
	}
}
