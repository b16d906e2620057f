using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;

using JALBERIO.Common.Utilities;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.Common.Devices;

using JALBERIO.FX;
using JALBERIO.FX.Common;
using JALBERIO.FX.Objects.Items;

using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.FX.Objects
{
	/// <summary>
	/// Object used to represent hardware object element of an C3 application model.
	/// </summary>
	[Serializable]
	public class HWObject : NativeObject, IHwObject
	{
		/// <summary>
		/// Analog input object firmware ID
		/// </summary>
		private const short AN_INP_ID				=	1000;
		/// <summary>
		/// Analog output object firmware ID
		/// </summary>
		private const short AN_OUT_ID				=	1001;
		/// <summary>
		/// Analog input extended object firmware ID
		/// </summary>
		private const short AN_INPX_ID			=	2000;
		/// <summary>
		/// Analog output extended object firmware ID
		/// </summary>
		private const short AN_OUTX_ID			=	2001;
		/// <summary>
		/// Digital output object firmware ID
		/// </summary>
		private const short DATO_ID				=	1002;
		/// <summary>
		/// Digital output extended object firmware ID
		/// </summary>
		private const short DATX_ID				=	2002;
		/// <summary>
		/// Digital input object firmware ID
		/// </summary>
		private const short DIG_INP_ID			=	1003;
		/// <summary>
		/// Digital input extended object firmware ID
		/// </summary>
		private const short DIG_INPX_ID			=	2003;
		/// <summary>
		/// Fan object firmware ID
		/// </summary>
		private const short FAN_CMD_ID			=	1004;
		/// <summary>
		/// LED object firmware ID
		/// </summary>
		private const short LED_ID				=	1005;
		/// <summary>
		/// Occupancy input object firmware ID
		/// </summary>
		private const short OCC_INP_ID			=	1006;
		/// <summary>
		/// Occupancy input extended object firmware ID
		/// </summary>
		private const short OCC_INPX_ID			=	2006;
		/// <summary>
		/// On-off output object firmware ID
		/// </summary>
		private const short ON_OFF_OUT_ID			=	1007;
		/// <summary>
		/// On-off output extended object firmware ID
		/// </summary>
		private const short ON_OFF_OUTX_ID		=	2007;
		/// <summary>
		/// Is occupied object firmware ID
		/// </summary>
		private const short PATO_ID				=	1009;
		/// <summary>
		/// Pulsed accumulator extended object firmware ID
		/// </summary>
		private const short PATOX_ID				=	2009;
		/// <summary>
		/// Temporary occupancy object firmware ID
		/// </summary>
		private const short TEMP_OCC_ID			=	1010;
		/// <summary>
		/// Hermetic compressor object firmware ID
		/// </summary>
		private const short HERM_COMP_ID			=	1011;
		/// <summary>
		/// Dumper is on object firmware ID
		/// </summary>
		private const short DAMPER_PATO_ID		=	1012;
		/// <summary>
		/// Damper is on extended object firmware ID
		/// </summary>
		private const short DAMPER_PATOX_ID		=	2012;
		/// <summary>
		/// Fail release object firmware ID
		/// </summary>
		private const short FAIL_REL_OUT_ID		=	1013;
		/// <summary>
		/// Impulse counter object firmware ID
		/// </summary>
		private const short IMP_COUNTER_ID		=	1017;

		/// <summary>
		/// Inputs category name
		/// </summary>
		private const string CATEGORY_INPUTS			=	"Inputs";
		/// <summary>
		/// Outputs category name
		/// </summary>
		private const string CATEGORY_OUTPUTS			=	"Outputs";

		/// <summary>
		/// Parameterless constructor
		/// </summary>
		public HWObject() : base()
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
		public HWObject(string name, string description, string swID, string category, short fwId) : base(name, description, swID, category, fwId)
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
		public HWObject(string name, string description, Icon icon, string swId, string category, short fwId) : base(name, description, icon, swId, category, fwId)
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
		public HWObject(string name, string description, Icon icon, string swId, string category, IFwDimension fwDim, short fwId) : base(name, description, icon, swId, category, fwDim, fwId)
		{
		}

		#region IHwObject Members

		/// <summary>
		/// Retrieves an array containing all setup attributes defined for the object
		/// </summary>
		public IAttribute[] SetupAttribute
		{
			get
			{
				// One slot per channel, so the array length always equals ChannelNumbers.Length;
				// slot i-1 holds the attribute for channel i.
				IAttribute[] oSetupColl = new IAttribute[ChannelNumbers.Length];

				for (int i = 1; i <= ChannelNumbers.Length; i++)
				{
					string sItemName = pGetSetupItemName(i);

					// GetItemByName result is stored as is, so a profile without the named
					// attribute leaves that slot null rather than shortening the array.
					IAttribute oItem = Profile.Attributes.GetItemByName(sItemName);
					oSetupColl[i - 1] = oItem;
				}

				return oSetupColl;
			}
		}

		/// <summary>
		/// Retrieves an array containing all channel attributes defined for the object
		/// </summary>
		public IAttribute[] ChannelAttribute 
		{
			get
			{
				// Same layout as SetupAttribute: one entry per channel, null where the profile has
				// no matching "Channel" attribute.
				IAttribute[] oSetupColl = new IAttribute[ChannelNumbers.Length];

				for (int i = 1; i <= ChannelNumbers.Length; i++)
				{
					string sItemName = pGetChannelItemName(i);

					IAttribute oItem = Profile.Attributes.GetItemByName(sItemName);
					oSetupColl[i - 1] = oItem;
				}

				return oSetupColl;
			}
		}

		/// <summary>
		/// Defines direction of the hardware element
		/// </summary>
		public virtual eDirection Direction
		{
			// Direction comes only from the category string; any category other than "Inputs" or
			// "Outputs" yields eDirection.None.
			get	{	return this.pGetDirection(this.Category);	}
		}

		/// <summary>
		/// Defines type of supported signal
		/// </summary>
		public virtual eChannelType SupportedSignal
		{
			get
			{
				eChannelType eSignalType = eChannelType.Unknown;

				// Every firmware ID listed in this class must appear here; an unlisted ID throws,
				// and every caller that builds setup names or channel setups goes through this
				// getter.
				switch (this.FwID)
				{
					case AN_INP_ID:
					case AN_OUT_ID:
					case FAN_CMD_ID:
					case AN_INPX_ID:
					case AN_OUTX_ID:
						eSignalType = eChannelType.AnalogType;
						break;


					case DATO_ID:
					case DIG_INP_ID:
					case LED_ID:
					case OCC_INP_ID:
					case ON_OFF_OUT_ID:
					case PATO_ID:
					case TEMP_OCC_ID:
					case HERM_COMP_ID:
					case DAMPER_PATO_ID:
					case FAIL_REL_OUT_ID:
					case IMP_COUNTER_ID:				
					case DATX_ID:
					case DIG_INPX_ID:
					case OCC_INPX_ID:
					case ON_OFF_OUTX_ID:
					case PATOX_ID:
					case DAMPER_PATOX_ID:
						eSignalType = eChannelType.DigitalType;
						break;
				
					default:
						// Throwing here also breaks MappedChannels and both attribute arrays for
						// that object.
						throw new Exception("HWObject_SupportedSignal: HWObject is not recognized");
				}

				return eSignalType;
			}
		}

		/// <summary>
		/// Retrieves a collection of wured channel setup collection
		/// </summary>
		public virtual JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannelSetup> MappedChannels
		{
			get
			{
				List<IChannelSetup> oSetupColl = new List<IChannelSetup>();

				// Index is 1 based to match the numbering used by the setup and channel item
				// names, e.g. the second channel looks up "Setup2" and "Channel2".
				int nIndex = 1;

				foreach (short nChannelNumber in this.ChannelNumbers)
				{
					string sSetupItemName	= pGetSetupItemName(nIndex);
					string sChannelItemName	= pGetChannelItemName(nIndex);

					IAttribute	oSetup			= this.Profile.Attributes.GetItemByName(sSetupItemName);
					IInput		oSetupInput		= this.Profile.Inputs == null ? null : this.Profile.Inputs.GetItemByName(sSetupItemName);
					IInput		oChannelInput	= this.Profile.Inputs == null ? null : this.Profile.Inputs.GetItemByName(sChannelItemName);

					IValue oSetupValue = null;

					// A missing setup attribute is allowed; the channel setup is then built with a
					// null setup value.
					if (oSetup != null)
						oSetupValue = oSetup.Value;

					ChannelSetup oChannelSetup = new ChannelSetup(nChannelNumber, oSetupValue, this.Direction, this.SupportedSignal, oSetupInput, oChannelInput);
					oSetupColl.Add(oChannelSetup);

					nIndex++;
				}

				return new ReadOnlyList<IChannelSetup>(oSetupColl);
			}
		}

		/// <summary>
		/// Retrieves array containing all channel numbers defined for the object
		/// </summary>
		public virtual short[] ChannelNumbers
		{
			get
			{
				// Only HWAttribute items flagged as channels contribute; the order of the result
				// follows the order of Attributes, which is also the order the 1 based index
				// refers to.
				List<short> oList = new List<short>(this.Attributes.Count + 1);

				foreach (IAttribute oCurr in this.Attributes)
				{
					if (oCurr is HWAttribute)
					{
						HWAttribute oItem = (HWAttribute) oCurr;
						if (oItem.IsChannel)
							oList.Add((short) oItem.Value.ToSingle());
					}
				}

				return oList.ToArray();
			}
		}

		#endregion

		#region Internal Object

		/// <summary>
		/// Retrieves channel setup attribute name, if available, for specified channel number (1 based)
		/// </summary>
		/// <param name="nChannelIndex">Index of the channel</param>
		private string pGetSetupItemName(int nChannelIndex)
		{
			// Fallback base name used when no profile attribute carries the device-dependent tag
			// for this direction and signal type.
			string sItemName = "Setup";
			string sDeviceDependent = "";

			// Evaluating SupportedSignal here throws for an unrecognized firmware ID, so name
			// lookup requires a known ID.
			if ((this.Direction == eDirection.Output) && (this.SupportedSignal == eChannelType.AnalogType))
				sDeviceDependent = "AOSetup";
			else if ((this.Direction == eDirection.Input) && (this.SupportedSignal == eChannelType.AnalogType))
				sDeviceDependent = "AISetup";
			else if ((this.Direction == eDirection.Output) && (this.SupportedSignal == eChannelType.DigitalType))
				sDeviceDependent = "DOSetup";
			else if ((this.Direction == eDirection.Input) && (this.SupportedSignal == eChannelType.DigitalType))
				sDeviceDependent = "DISetup";

			// The first HWAttribute whose DeviceDependent tag matches wins; its name becomes the
			// base name.
			foreach (IAttribute oCurr in this.Profile.Attributes)
			{
				HWAttribute oAttr = oCurr as HWAttribute;
				if ((oAttr != null) && (oAttr.DeviceDependent == sDeviceDependent))
				{
					sItemName = oAttr.Name;
					break;
				}
			}

			// With zero or one channel the base name is returned without a suffix; with two or
			// more the 1 based index is appended, e.g. "AISetup" becomes "AISetup2".
			if (this.ChannelNumbers.Length < 2)
				return sItemName;

			sItemName += nChannelIndex.ToString();
			return sItemName;
		}

		/// <summary>
		/// Retrieves channel attribute name, if available, for specified channel number (1 based)
		/// </summary>
		/// <param name="nChannelIndex">Index of the channel</param>
		private string pGetChannelItemName(int nChannelIndex)
		{
			string sItemName = "Channel";

			// Same suffix rule as the setup name: "Channel" for a single channel, "Channel1",
			// "Channel2" and so on otherwise.
			if (this.ChannelNumbers.Length < 2)
				return sItemName;

			sItemName += nChannelIndex.ToString();
			return sItemName;
		}

		private eDirection pGetDirection(string category)
		{
			if (category == CATEGORY_INPUTS)	
				return eDirection.Input;
			else if (category == CATEGORY_OUTPUTS)
				return eDirection.Output;
			else
				return eDirection.Undefined;
		}

		#endregion

		#region Nested classes
		/// <summary>
		/// Immutable snapshot of one wired channel: its number, setup value, kind and the profile
		/// inputs for setup and channel.
		/// </summary>
		private class ChannelSetup: IChannelSetup
		{
			private short				m_nChannelNumber;
			private IValue				m_oSetup;
			private eChannelSetupType	m_eSetupType;
			private IInput				m_oInputSetup;
			private IInput				m_oInputChannel;

			public ChannelSetup(short nChannelNumber, IValue oSetup, eDirection oDirection, eChannelType eChannelType, IInput oInputSetup, IInput oInputChannel)
			{
				m_nChannelNumber	= nChannelNumber;
				m_oSetup			= oSetup;

				m_oInputSetup	= oInputSetup;
				m_oInputChannel	= oInputChannel;

				// For eDirection.None, or a signal type other than analog or digital, no case
				// matches and the setup type keeps its default enum value.
				switch (oDirection)
				{
					case eDirection.Input: 
					{
						switch (eChannelType)
						{
							case eChannelType.AnalogType:
								m_eSetupType = eChannelSetupType.AnalogInput;
								break;

							case eChannelType.DigitalType:
								m_eSetupType = eChannelSetupType.DigitalInput;
								break;
						}
						break;
					}

					case eDirection.Output:
					{
						switch (eChannelType)
						{
							case eChannelType.AnalogType:
								m_eSetupType = eChannelSetupType.AnalogOutput;
								break;

							case eChannelType.DigitalType:
								m_eSetupType = eChannelSetupType.DigitalOutput;
								break;
						}
						break;
					}
				}
			}

			public eChannelSetupType ChannelType				{	get	{	return m_eSetupType;		}	}
			public short ChannelNumber							{	get	{	return m_nChannelNumber;	}	}
			public IValue Setup									{	get	{	return m_oSetup;			}	}
			public IInput SetupInput							{	get	{	return m_oInputSetup;		}	}
			public IInput ChannelInput							{	get	{	return m_oInputChannel;		}	}
		}
		#endregion
	}
}
