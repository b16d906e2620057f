using JALBERIO.FxCommProBACnet.Driver.BACnetServices;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.Common.Application.CommPro;
using JALBERIO.Common.Application;

namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure
{
	// Summary:
	//     ControllerProcedureParams defines the procedure parameters of the commpro application.

	internal class ControllerProcedureParams : ProcedureParams
	{
		// Summary:
		//     Gets the IController controller.

		public IController Controller
		{
			get
			{
				return _controller;
			}
		}
		public ControllerProcedureParams(IController c)
		{
			_controller = c;
		}
		/// <summary>
		/// The procedure's unique id is the controller's device id, so procedures on the same
		/// controller share it.
		/// </summary>
		public override int UniqueID()
		{
			return _controller.DeviceId;
		}
		/// <summary>
		/// Set only by the constructor; a null controller makes UniqueID throw.
		/// </summary>
		IController _controller;
	}
}
