using System.Runtime.InteropServices;

using JALBERIO.FxCommProBACnet.Driver.BACnetServices;
using JALBERIO.FXCommProBacNet.Engine;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel.Controllers;

namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure
{
    /// <summary>
    /// Read Property Value
    /// </summary>
    class ReadPropertySingle
    {
        /// <summary>
        /// Read A Property When It can  be a Slave Controller or an Standard Controller
        /// </summary>
        /// <param name="service"></param>
        /// <param name="controller"></param>
        /// <param name="pValue"></param>
        /// <returns></returns>
        public static int ReadProperty(IObjectAccessService service, IController controller, ref IPropertyData pValue)
        {
            // -1 is returned only if neither branch assigns, and -1000 marks a native SEHException
            // from the service, so callers can tell both from service codes.
            int result = -1;
            try
            {
                if (controller is ISlaveController)
                {
		            result = ReadPropertyDirect(service, controller as ISlaveController, ref pValue);
	            }
	            else
	            {
		            result = ReadPropertyStandard(service, controller, ref pValue);
	            }
            }
            catch (SEHException)
            {
                result = -1000;
            }
            return result;
        }

        // Read a property with a timeout
        public static int ReadProperty(IObjectAccessService service, IController controller, ref IPropertyData pValue, int timeout)
        {
            int result = -1;
            try
            {
                if (controller is ISlaveController)
                {
                    result = ReadPropertyDirect(service, controller as ISlaveController, ref pValue, timeout);
                }
                else
                {
                    result = ReadPropertyStandard(service, controller, ref pValue, timeout);
                }
            }
            catch (SEHException)
            {
                result = -1000;
            }
            return result;
        }

        /// <summary>
        /// Reaches the slave through its direct address parameters rather than its device id.
        /// </summary>
        protected static int ReadPropertyDirect(IObjectAccessService service, ISlaveController slaveController, ref IPropertyData pValue)
	    {
            //Read Property using ROUTED MODE (VIA FX/FC Controller)
            return service.ReadProperty(slaveController.DirectAddressPars, ref pValue);
	    }

	    protected static int ReadPropertyStandard(IObjectAccessService service, IController controller, ref IPropertyData pValue)
	    {
		    //Read Property using STAND ALONE MODE (Individual Controller)
		    return service.ReadProperty(controller.DeviceId, ref pValue);
	    }

        // Read a property with a timeout
        protected static int ReadPropertyDirect(IObjectAccessService service, ISlaveController slaveController, ref IPropertyData pValue, int timeout)
        {
            //Read Property using ROUTED MODE (VIA FX/FC Controller)
            return service.ReadProperty(slaveController.DirectAddressPars, ref pValue, timeout);
        }

        protected static int ReadPropertyStandard(IObjectAccessService service, IController controller, ref IPropertyData pValue, int timeout)
        {
            //Read Property using STAND ALONE MODE (Individual Controller)
            return service.ReadProperty(controller.DeviceId, ref pValue, timeout);
        }

    }
}
