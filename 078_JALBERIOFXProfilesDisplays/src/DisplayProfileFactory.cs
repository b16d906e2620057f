/*
 * Creates a display control application by handing the application and device application to a
 * fresh builder on each call, and declares two enums.
 */
using System;
using JALBERIO.Common.Application;
using JALBERIO.Common;

namespace JALBERIO.FX.Profiles.Displays
{
    public class DisplayProfileFactory : JALBERIO.Common.Application.Display.IDisplayProfileFactory
    {
        #region IProfileFactory Members

        public JALBERIO.Common.Application.Display.IDisplayControlApplication CreateDisplayControlApplication(IApplication oFxApp, IDeviceApplication oDevApp)
        {
            // A new builder per call, since the builder keeps per-build state in fields.
            DisplayControlApplicationBuilder ctrBuilder = new DisplayControlApplicationBuilder();


            return ctrBuilder.Build(oFxApp, oDevApp);
        }

        #endregion
    }

    

    /// <summary>
    /// Enumerates classes of items we are able to handle
    /// </summary>
    public enum ItemCategory
    {
        VolatileInput = 0,
        PermanentInput = 1,
        VolatileOutput = 2,
        /// <summary>
        /// DisplayDeviceApplication.GetApplicationItems maps only DeviceVolatileInput,
        /// DevicePermanentInput and ObjectOutput to a list; other values give an empty list there.
        /// </summary>
        DeviceVolatileInput = 3,
        DevicePermanentInput = 4,
        ObjectOutput = 5,
    }

    /// <summary>
    /// Kinds of item values
    /// </summary>
    [FlagsAttribute]
    public enum ItemType
    {
        Unknown = 0,
        Enum = 1,
        Numeric = 2,
        /// <summary>
        /// Flags value combining the two kinds: Enum | Numeric is 1 | 2 = 3.
        /// </summary>
        EnumAndNumeric = 3,
    }
}
