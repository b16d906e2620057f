using System;

namespace JALBERIO.Common.Objects
{
	/// <summary>
	/// Flags enum; values combine with bitwise OR.
	/// </summary>
	[Flags]
	public enum eAppObjectType
	{
		Unknown = 0x0,
		Native = 0x1,
		DeviceDependent = 0x2,
		HwObject = 0x4,
        /// <summary>
        /// 2 | 4 = 6, i.e. DeviceDependent combined with HwObject.
        /// </summary>
        DeviceDependentHwObject = 2 | HwObject,

        // Members the callers use under these names.
        NotSet = 8,
        AOT_Template = 16,
	}
}
