/*
 * Sends a single-property write to the object access service and returns the service's code
 * unchanged. Slave controllers are written through their direct address parameters, and every
 * other controller through its device id.
 */
using System;
using JALBERIO.BACnet.Core;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FxCommProBACnet.Driver.BACnetServices;

namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure
{
	internal class WritePropertySingle
	{
		#region [ constructor ]

		/// <summary>
		/// Constructor
		/// </summary>
		public WritePropertySingle()
		{
		}

		#endregion
		#region [ Class ]

		public static Int32 WriteProperty(IObjectAccessService service, IController controller, IPropertyData pValue)
		{
			// Both branches overwrite this value, so -1 comes back only if the service itself
			// returns it.
			Int32 returnValue = -1;
			if (controller is ISlaveController)
			{
				returnValue = WritePropertyDirect(service, controller as ISlaveController, pValue);
			}
			else
			{
				returnValue = WritePropertyStandard(service, controller, pValue);
			}
			return returnValue;
		}

		protected static Int32 WritePropertyDirect(IObjectAccessService service, ISlaveController slaveController, IPropertyData pValue)
		{
			return service.WriteProperty(slaveController.DirectAddressPars, pValue);
		}

		protected static Int32 WritePropertyStandard(IObjectAccessService service, IController controller, IPropertyData pValue)
		{
			return service.WriteProperty(controller.DeviceId, pValue);
		}

		#endregion
	}
}
