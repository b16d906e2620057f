/*
 * Compiles a gateway object by picking a compiler from the gateway device's type and delegating to
 * it. N2Open objects go to a new N2GatewayCompiler, and BACnet gateway objects are rejected with
 * NotSupportedException.
 */
using System;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Devices.Gateway;
using JALBERIO.FX.Common.Database;

namespace JALBERIO.FX.Compilers.Objetcs
{
    public class GatewayObjectCompiler : ObjectCompiler
    {
        public GatewayObjectCompiler()
        {
        }

        #region ObjectCompiler implementation

        public override JALBERIO.FX.Common.Database.DBTable.ByteArray Compile(IAppObject obj)
        {
            ObjectCompiler objCompiler = null;
            IGwObject gwObj = obj as IGwObject;

            // A new N2GatewayCompiler is created on each call; no compiler is kept between
            // objects.
            switch (gwObj.GatewayDevice.GatewayType)
            {
                case eGwDeviceType.N2Open:
                    objCompiler = new N2GatewayCompiler();
                    break;
                case eGwDeviceType.BACnet:
                    throw new NotSupportedException("BACnet gateway objects are not supported.");
            }
            return objCompiler.Compile(obj);
        }


        #endregion
    }
}
