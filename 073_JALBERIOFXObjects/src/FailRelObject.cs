using System;
using System.Drawing;

using JALBERIO.FX;

using JALBERIO.Common.Utilities;

using JALBERIO.Common.Items;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Devices;

namespace JALBERIO.FX.Objects
{
	/// <summary>
	/// Fail release hardware object.
	/// </summary>
	[Serializable]
	public class FailRelObject : HWObject
	{
		/// <summary>
		/// Parameterless constructor
		/// </summary>
		public FailRelObject() : base()
		{
		}

		/// <summary>
		/// Constructs a new hardware object
		/// </summary>
		/// <param name="name">Name of the hardware object</param>
		/// <param name="description">Hardware object description. It is used for application specific purposes</param>
		/// <param name="swID">ID which is unique to the application that this object belongs to</param>
		/// <param name="category">Category assigned to the hardware object</param>
		/// <param name="fwId">Firmware ID</param>
		public FailRelObject(string name, string description, string swID, string category, short fwId) : base(name, description, swID, category, fwId)
		{
		}

		/// <summary>
		/// Constructs a new hardware object
		/// </summary>
		/// <param name="name">Name of the hardware object</param>
		/// <param name="description">Hardware object description. It is used for application specific purposes</param>
		/// <param name="icon"></param>
		/// <param name="swId">ID which is unique to the application that this object belongs to</param>
		/// <param name="category">Category assigned to the hardware object</param>
		/// <param name="fwId">Firmware ID</param>
		public FailRelObject(string name, string description, Icon icon, string swId, string category, short fwId) : base(name, description, icon, swId, category, fwId)
		{
		}

		/// <summary>
		/// Constructs a new prototype hardware object
		/// </summary>
		/// <param name="name">Name of the hardware object</param>
		/// <param name="description">Hardware object description. It is used for application specific purposes</param>
		/// <param name="icon"></param>
		/// <param name="swId">ID which is unique to the application that this object belongs to</param>
		/// <param name="category">Category assigned to the hardware object</param>
		/// <param name="fwDim">Firmware dimension info</param>
		/// <param name="fwId">Firmware ID</param>
		public FailRelObject(string name, string description, Icon icon, string swId, string category, IFwDimension fwDim, short fwId) : base(name, description, icon, swId, category, fwDim, fwId)
		{
		}

		/// <summary>
		/// Defines direction of the hardware element
		/// </summary>
		public override eDirection Direction	{	get	{	return eDirection.Output;	}	}

		/// <summary>
		/// Defines type of supported signal
		/// </summary>
		public override eChannelType SupportedSignal	{	get	{	return eChannelType.DigitalType;	}	}

		/// <summary>
		/// Retrieves array containing all channel numbers defined for the object
		/// </summary>
		public override short[] ChannelNumbers
		{
			// Fixed to channel 9 regardless of attributes, so this object always has exactly one
			// channel and its setup and channel names carry no index suffix.
			get	{	return new short[]{9};	}
		}
	}
}
