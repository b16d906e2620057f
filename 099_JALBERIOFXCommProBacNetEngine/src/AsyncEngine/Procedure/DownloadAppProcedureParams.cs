/*
 * Adds to the controller parameters the application to download, a database-download flag and an
 * error code. FxController exposes the same controller as an IFxController.
 */
using JALBERIO.FxCommProBACnet.Driver.BACnetServices;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.Common.Application.CommPro;
using JALBERIO.Common.Application;

namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure
{
	internal class DownloadAppProcedureParams : ControllerProcedureParams
	{
		public ICommProApplicationBACnet CommProBACnetApplication
		{
			get
			{
				return _icommProApp;
			}
			set
			{
				_icommProApp = value;
			}
		}
		public bool EnableApplicationDatabaseDownload
		{
			get
			{
				return _enableApplicationDatabaseDownload;
			}
			set
			{
				_enableApplicationDatabaseDownload = value;
			}
		}
		public int ErrorCode
		{
			get
			{
				return _errorCode;
			}
			set
			{
				_errorCode = value;
			}
		}
		public DownloadAppProcedureParams(IController c)
			: base(c)
		{
		}
		/// <summary>
		/// The "as" cast returns null when the controller does not implement IFxController.
		/// </summary>
		public virtual IFxController FxController()
		{
			return ((Controller as IFxController));
		}
		/// <summary>
		/// Same value as the base, the controller's DeviceId.
		/// </summary>
		public override int UniqueID()
		{
			return base.UniqueID();
		}
		ICommProApplicationBACnet _icommProApp = null;
		/// <summary>
		/// Starts at 0 and keeps its value until a caller sets it.
		/// </summary>
		int _errorCode = 0;
		bool _enableApplicationDatabaseDownload;
	}
}
