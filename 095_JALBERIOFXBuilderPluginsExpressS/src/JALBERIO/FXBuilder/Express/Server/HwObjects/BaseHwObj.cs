using System;
using System.Collections.Generic;

using JALBERIO.Common.Items;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Devices.IOMs;

using JALBERIO.Common.Types;
using JALBERIO.Utilities;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Utilities.Generics;
using JALBERIO.BACnet.Core;
using JALBERIO.FXBuilder.Plugins.Express.Server;

namespace JALBERIO.FXBuilder.Express.Server.HwObjects
{
	/// <summary>
	/// Base class for building hw objects
	/// </summary>
	public abstract class BaseHwObj
	{
		#region Protected Memebers
		/// <summary>
		/// Wraps a hardware input/output object and keeps the channel, setup and placement state
		/// used while channels are assigned.
		/// </summary>
		protected IHwObject m_wrappedObject;
		#endregion

		#region Private Memebers

		private eObjectLocalization m_Localization;
		private int m_ExternalIndex;
		private int m_IomObjectIndex;
		private int m_mappedChannelIndex;
        private eObjectType m_ObjType;
        private eObjectType m_IOMDestinationChannel;
		private string m_Device;
        private bool m_IsIOMFixed;
        private bool m_IsDeviceFixed;
        private IIOMObjectTemplate m_IOMEquivalentObject;
        protected ChannelsDeployer m_ChannelDeployer;

        protected int m_deployPrecedenceWeight;
		#endregion

        #region Public Classes

        /// <summary>
        /// This class implements the IComparer interface for BaseHwObj obj,
        /// used for sorting the list during the objects deployment.
        /// </summary>
        public class HwObjectDeployComparer : IComparer<BaseHwObj>
        {
            /// <summary>
            /// Implementation of the IComparer interface
            /// </summary>
            public int Compare(BaseHwObj x, BaseHwObj y)
            {
                // A lower weight sorts first, so it is deployed earlier.
                return x.m_deployPrecedenceWeight.CompareTo(y.m_deployPrecedenceWeight);
            }
        }
        #endregion

		#region Ctor
		public BaseHwObj(ChannelsDeployer oChDeployer, eObjectLocalization oLocalization, string sDevice, IHwObject oWrappedObject, int mappedChannelIndex, eObjectType oType)
		{
            m_ChannelDeployer = oChDeployer;
            m_Device = sDevice;
			m_Localization = oLocalization;
			m_wrappedObject = oWrappedObject;
			m_mappedChannelIndex = mappedChannelIndex;
			m_ObjType = oType;
			m_ExternalIndex = -1;
            
            // An AI is aimed at the universal input channel kind by default; every other type
            // keeps its own type.
            m_IOMDestinationChannel = oType;
            if (oType == eObjectType.AI)
                m_IOMDestinationChannel = eObjectType.UI_AI;

        }
        #endregion

        #region Overrides

        private string Id
        {
            get
            {
                // The identity is the wrapped key plus the channel index, so two wrappers of the
                // same object on different channels are not equal.
                return m_wrappedObject.Key + "|" + m_mappedChannelIndex;
            }
        }

        public override bool Equals(object obj)
        {
			string sId = "";
            BaseHwObj oBaseHwObj = obj as BaseHwObj;
            // A non-BaseHwObj compares against an empty id, so it is unequal unless Id itself is
            // empty.
            if (oBaseHwObj != null)
				sId = oBaseHwObj.Id;
			return Id.Equals(sId);
        }
        public override int GetHashCode()
        {
            // The hash uses the same Id as Equals, so the two stay consistent when used in sets
            // and dictionaries.
            return Id.GetHashCode();
        }

        public override string ToString()
        {
            return (m_wrappedObject.UserName + " => " + // Name:
                        "Localization:" + this.m_Localization + // Localization:
                        ((m_ExternalIndex >= 0)?"_" + this.m_ExternalIndex :"") + "|" + // _ExternalIndex:
                        "Type:" + ((m_Localization == eObjectLocalization.Device) ? this.m_ObjType : this.m_IOMDestinationChannel) + "|" + // Type:
                        "Channel:" + this.GetChannel(MappedChannelIndex)  + "|" + // Channel:
                        "OrderWeight:" + this.m_deployPrecedenceWeight); // OrderWeight:
        }

        #endregion
        public virtual void SetDeployWeight(int value)
        {
            m_deployPrecedenceWeight = value;
        }

        #region Public Properties
        public IHwObject WrappedObject
        {
            get
            {
                return m_wrappedObject;
            }
        }
        
        public string Device
        {
            get { return m_Device; }
        }

		public eObjectType ObjectType
		{
			get { return m_ObjType; }
		}

        public eChannelDirection Direction
        {
            get {

                eChannelDirection oRet = eChannelDirection.Input;
                // Only AO and DO are outputs; every other type counts as an input.
                if ( (m_ObjType == eObjectType.AO) || (m_ObjType == eObjectType.DO))
                    oRet = eChannelDirection.Output;

                return oRet;
            }
        }

        public eChannelType ChannelType
        {
            get
            {
                eChannelType oRet = eChannelType.Software;
                switch (m_ObjType)
                {
                    case eObjectType.AI:
                        // Only a local AI counts as a hardware data channel; an AI on an IOM stays
                        // a software channel.
                        if (m_Localization ==eObjectLocalization.Device)
                            oRet = eChannelType.Analog;
                        break;
                    case eObjectType.DI:
                        oRet = eChannelType.Digital;
                        break;
                    case eObjectType.AO:
                        oRet = eChannelType.Analog;
                        break;
                    case eObjectType.DO:
                        oRet = eChannelType.Digital;
                        break;
                }
                return oRet;
            }
        }

        /// <summary>
        /// The SWID associated with the wrapped object
        /// </summary>
        public string SwId
        {
            get { return m_wrappedObject.SwID; }
        }
        
        /// <summary>
        /// The IOMs object of the iom associated with the wrapped sw id
        /// </summary>
        /// <remarks>
        /// During the construction of the object, the IOM object is associated
        /// </remarks>
        public IIOMObjectTemplate IOMEquivalentObject
        {
            get { return m_IOMEquivalentObject; }
            set { m_IOMEquivalentObject = value; }
        }
        /// <summary>
        /// The output channel associated with the object, before 
        /// allocate a local channel.
        /// </summary>
        /// <remarks>
        /// During the construction of object the IOMDestinationChannel will be
        /// set. This property is about the *working precedence* influenced by a lower level
        /// destination channel (such that Dual destination channel iom objects eg. UI-AI)
        /// </remarks>
        public eObjectType IOMPhysicalDestinationChannel
        {
            get
            {
                eObjectType oRet = m_IOMDestinationChannel;
                // Channel kinds that share a physical input are folded together, e.g. UI_AI and
                // UI_DI both give UI, and DI_IC gives DI.
                switch (m_IOMDestinationChannel)
                {
                    case eObjectType.DI:
                    case eObjectType.DI_IC:
                        oRet = eObjectType.DI;
                        break;
                    case eObjectType.UI_AI:
                    case eObjectType.UI_DI:
                        oRet = eObjectType.UI;
                        break;
                }
                return oRet;
            }
        }
        public eObjectType IOMDestinationChannel
        {
            get
            {
                return m_IOMDestinationChannel;
            }
            set
            {
                m_IOMDestinationChannel = value;
            }
        }

		public int MappedChannelIndex
		{
			get { return m_mappedChannelIndex; }
        }    

		#region IsIOMFixed
		/// <summary>
		///  The object channel has been wired to an iom physical channel
		/// </summary>
        public bool IsIOMFixed
        {
            get { return m_IsIOMFixed; }
            set { m_IsIOMFixed = value; }
        }
		#endregion

		#region IsDeviceFixed
		/// <summary>
		///  The object channel has been wired to an device physical channel
		/// </summary>
        public bool IsDeviceFixed
        { 
			get { return m_IsDeviceFixed; }
			set { m_IsDeviceFixed = value; }
		}
		#endregion

		/// <summary>
		/// The object localization at the start of wire assembler
		/// </summary>
		public eObjectLocalization Localization
		{
			get { return m_Localization; }
		}

        /// <summary>
        /// Attach the object to the IOM or the application
        /// </summary>
        public void SetLocalization(eObjectLocalization value, JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> channels)
        {
            // The channel list is not used; only the localization changes.
            m_Localization = value;
        }

		/// <summary>
		/// Once the destination channel has been fixed
		/// the local index will be assigned from index generator
		/// </summary>
		public int ExternalIndex
		{
			get { return m_ExternalIndex; }
			set { m_ExternalIndex = value; }
		}

		/// <summary>
        /// The index into the IOM for IOM targeted objects
        /// </summary>
        public int IomObjectIndex
        {
            get { return m_IomObjectIndex; }
            set { m_IomObjectIndex = value; }
        }

		public string Name
		{
			get { return m_wrappedObject.UserName; }
		}
		#endregion

        /// <summary>
        /// Using channel setups to access specific atributes,
        /// IOs specify if the attributes are permanent i.e read only and
        /// the value comes from outside
        /// </summary>
        /// <param name="index">The Setup and channel index is the same</param>
        public IEnumValue GetSetup(int index)
        {
            return pGetSetup(index);
        }

        public void SetSetup(int index, int value)
        {
            IChannelSetup oChSet = m_wrappedObject.MappedChannels[index];
            // When the setup is not driven by an input, the value goes to the setup attribute
            // alone.
            if (oChSet.SetupInput == null)
            {
                //The setup has NOT or cannot associated with any permanent IO, 
                //the value is provided outside ( from user or other plug-in)
                pSetSetupAttribute(index, value);
            }
            else
            {
                IApplicationItem oAppItem = ((IConnectionItem)oChSet.SetupInput).ApplicationProfileTerminalItem;
                // A permanent terminal item gets the value too, or its type default when the value
                // is out of range, so the item and the attribute stay in step.
                if ((oAppItem != null) && oAppItem.IsPermanent)
                {
                    //The setup has associated with some permanent IO           
                    if (!Converter.OutOfRange(oAppItem.Type, value))
                        oAppItem.Value = oAppItem.Type.CreateValue(value);
                    else
                        oAppItem.Value = oAppItem.Type.GetDefault();

                    pSetSetupAttribute(index, value);
                }
                else
                {
                    //The setup has NOT any permanent IO,
                    //the value is provided outside ( from user or other plug-in)
                    pSetSetupAttribute(index, value);
                }
            }
        }

        public int GetChannel(int index)
        {
            return pGetChannel(index);
        }

        public virtual void SetChannel(int index, int value)
        {
            // The scanning channels are fetched first so that the old or new channel can be marked
            // in use or free.
            var oSlaveChannels = m_ChannelDeployer.GetScanningChannels(this);
            // A value of zero or less frees the channel that is assigned now and changes no
            // attribute.
            if (value <= 0)
            {
                int iOldChannel = GetChannel(index);
                pUseChannel(oSlaveChannels, iOldChannel, false);
                return;
            }
            IChannelSetup oChSet = m_wrappedObject.MappedChannels[index];
            if (oChSet.ChannelInput == null)
            {
                //The channel has NOT or cannot associated with any permanent IO, 
                //the value is provided outside ( from user or other plug-in)
                pSetChannelAttribute(index, value);
            }
            else
            {
                IApplicationItem oAppItem = ((IConnectionItem)oChSet.ChannelInput).ApplicationProfileTerminalItem;
                if ((oAppItem != null) && oAppItem.IsPermanent)
                {
                    // The channel has associated with some permanent IO           
                    if (!Converter.OutOfRange(oAppItem.Type, value))
                        oAppItem.Value = oAppItem.Type.CreateValue(value);
                    else
                        oAppItem.Value = oAppItem.Type.GetDefault();

                    pSetChannelAttribute(index, value);
                }
                else
                {
                    //The channel has NOT any permanent IO, 
                    //the value is provided outside ( from user or other plug-in)
                    pSetChannelAttribute(index, value);
                }
            }
            
            // The new channel is marked in use only after the attributes are written; the previous
            // channel is not freed here.
            pUseChannel(oSlaveChannels, value, true);
        }

        /// <summary>
        /// Set the channel value to the channel attribute
        /// </summary>
        /// <param name="index"></param>
        /// <param name="value"></param>
        private void pSetChannelAttribute(int index, int value)
        {
            IAttribute oAttribute = m_wrappedObject.ChannelAttribute[index];
            IType oType = oAttribute.Type;
            // An out-of-range value stores the type default instead of failing.
            if (!Converter.OutOfRange(oType, value))
                oAttribute.Value = oType.CreateValue(value);
            else
                oAttribute.Value = oType.GetDefault();
        }

        /// <summary>
        /// Set the setup value to the setup attribute
        /// </summary>
        private void pSetSetupAttribute(int index, int value)
        {
            IAttribute oAttribute = m_wrappedObject.SetupAttribute[index];
            IType oType = oAttribute.Type;

            if (!Converter.OutOfRange(oType, value))
                oAttribute.Value = oType.CreateValue(value);
            else
                oAttribute.Value = oType.GetDefault();
        }

        private void pResetChannelType(JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> selectedChannels)
        {
            TypeBuilder oTypeBuilder = TypeBuilder.GetInstance();

            // The channel attribute type is rebuilt as an enumeration of the given channels, with
            // the description as name and the channel number as value.
            IAttribute oCpAtt = m_wrappedObject.ChannelAttribute[m_mappedChannelIndex];
            if (oCpAtt != null)
            {
                List<INameValueCouple<int, string>> oCpEnumeration = new List<INameValueCouple<int, string>>();
                foreach (IChannel oCh in selectedChannels)
                {
                    oCpEnumeration.Add(new NameValueCouple<int, string>(oCh.Description, oCh.ChannelNumber));
                }

                {
                    IEnumType oCpType = oTypeBuilder.BuildEnumType(oCpEnumeration);
                    oCpAtt.Type = oCpType;
                }
            }
        }

        private void pResetSetupType(JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> selectedChannels)
        {
            // Type reset only for SetupAttribute
            if (m_wrappedObject.SetupAttribute.Length > 0  && m_wrappedObject.SetupAttribute[0] != null)
            {
                int chNum = this.GetChannel(MappedChannelIndex);
                IChannel oCh = selectedChannels.Find(ch => ch.ChannelNumber == chNum);
                // When the current channel is not in the list, the first one is used, so the list
                // must not be empty.
                if (oCh == null)
                    oCh = selectedChannels[0];
                
                // Only hardware data channels get a setup enumeration, built from the analog
                // external device types they support.
                if (oCh.ChannelType == eChannelType.Analog)
                {
                    TypeBuilder oTypeBuilder = TypeBuilder.GetInstance();

                    List<INameValueCouple<int, string>> oStEnumeration = new List<INameValueCouple<int, string>>();
                    foreach (IExternalDeviceType oExtDevType in oCh.SupportedExternalDeviceTypes)
                    {
                        IAnalogExternalDeviceType oAnalogExtDev = oExtDevType as IAnalogExternalDeviceType;
                        if (oAnalogExtDev != null)
                        {
                            oStEnumeration.Add(new NameValueCouple<int, string>(oAnalogExtDev.Description, oAnalogExtDev.FwId));
                        }
                    }

                    {
                        IEnumType oStType = oTypeBuilder.BuildEnumType(oStEnumeration);
                        m_wrappedObject.SetupAttribute[MappedChannelIndex].Type = oStType;
                    }
                }
            }
        }

        /// <summary>
        /// Marks the channel with the given number as in use or as free
        /// </summary>
        /// <param name="channels"></param>
        /// <param name="chNumber"></param>
        /// <param name="inUse"></param>
        private void pUseChannel(JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> channels, int chNumber, bool inUse)
        {
            IChannel current = channels.Find(ch => ch.ChannelNumber == chNumber);
            // An unknown channel number is ignored.
            if (current != null)
                current.InUse = inUse;
        }

        protected IEnumValue pGetSetup(int index)
        {
            IChannelSetup oChSet = m_wrappedObject.MappedChannels[index];

            IEnumValue oSetup = (oChSet.Setup as IEnumValue);
            if (oChSet.SetupInput != null)
            {
                IApplicationItem oAppItem = ((IConnectionItem)oChSet.SetupInput).ApplicationProfileTerminalItem;
                if ((oAppItem != null) && oAppItem.IsPermanent)
                {
                    // A permanent terminal item takes precedence over the stored setup.
                    oSetup = oAppItem.Value as IEnumValue;
                }
            }
            return oSetup;
        }

        private int pGetChannel(int index)
        {
            IChannelSetup oChSet = m_wrappedObject.MappedChannels[index];

            int iChannel = oChSet.ChannelNumber;
            if (oChSet.ChannelInput != null)
            {
                IApplicationItem oAppItem = ((IConnectionItem)oChSet.ChannelInput).ApplicationProfileTerminalItem;
                if ((oAppItem != null) && oAppItem.IsPermanent)
                {
                    // The item value is read as a float and rounded to the nearest integer, e.g.
                    // 3.6 gives 4.
                    iChannel = Convert.ToInt32(oAppItem.Value.ToSingle());
                }
            }
            return iChannel;
        }

        protected abstract JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> pGetValidChannels(JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> channels);
	}

    /// <summary>
    /// Objects like, are common to both IOM and 400 controller
    /// </summary>
    public class AI : BaseHwObj
    {
        #region private Members

        private JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IState> m_IntersectionMap;
        #endregion

        #region Ctor
        public AI(ChannelsDeployer oChDeployer, eObjectLocalization oLocalization, string sDevice, IHwObject oWrappedObject)
            : base(oChDeployer, oLocalization, sDevice, oWrappedObject, 0/*1stChannel*/, eObjectType.AI)
        {
            // The match ignores case; only this SwId gets the fan setup states as its intersection
            // map, and for all others the map stays null.
            if (oWrappedObject.SwID.Equals("O_FANCMD_ID", StringComparison.InvariantCultureIgnoreCase))
            {
                IEnumType oFanSetup = oChDeployer.GetFanSetupType();
                m_IntersectionMap = new ReadOnlyList<IState>(oFanSetup.States);
            }
        }

        /// <summary>
        /// This is used by excel export
        /// </summary>
        public string Unit
        {
            get
            {
                IUnitDependentAttribute oUnit = null;
                foreach (IAttribute loop in m_wrappedObject.Attributes)
                {
                    // The first attribute of kind Value supplies the unit; if there is none, oUnit
                    // stays null and the access below throws.
                    if(loop.AttributeType == eAttributeType.UnitDependent)
                    {
                        oUnit = (IUnitDependentAttribute)loop;
                        break;
                    }
                }
                return ((INumericValue)oUnit.Value).Unit.Label;
            }
        }

        public JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IState> IntersectionMap
        {
            get
            {
                return m_IntersectionMap;
            }
        }
        #endregion
        protected override JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> pGetValidChannels(JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> channels)
        {
            JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> oRet = null;
            if (channels != null)
            {
                eChannelType chType = eChannelType.Analog;

                // An AI placed on an IOM is matched to software input channels, otherwise to
                // hardware data inputs.
                if (this.Localization == eObjectLocalization.IOM)
                    chType = eChannelType.Software;

                // A null channel list gives null, not an empty list.
                oRet = channels.FindAll(ch => ((ch.ChannelDirection == eChannelDirection.Input) 
                    && (ch.ChannelType == chType)));
            }
            return oRet;
        }
    }

    /// <summary>
	/// Analog output hardware object i.e AO_1, AO_2
	/// </summary>
	public class AO : BaseHwObj
    {
        #region Ctor
        public AO(ChannelsDeployer oChDeployer, eObjectLocalization oLocalization, string sDevice, IHwObject oWrappedObject)
            : base(oChDeployer, oLocalization, sDevice, oWrappedObject, 0, eObjectType.AO)
        {
        }
        #endregion
        protected override JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> pGetValidChannels(JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> channels)
        {
            JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IChannel> oRet = null;
            if (channels != null)
            {
                // AO only accepts hardware data output channels, whatever its localization.
                oRet = channels.FindAll(ch => ((ch.ChannelDirection == eChannelDirection.Output)
                    && (ch.ChannelType == eChannelType.Analog)));
            }
            return oRet;
        }
    }
}
