using System;
using JALBERIO.Common.Devices.Gateway;
using JALBERIO.Common.Items;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Types;
using JALBERIO.FX.Common;
using JALBERIO.FX.Objects.Items;
using JALBERIO.Utilities.DesignByContract;

namespace JALBERIO.FX.Objects.Gateway
{
	/// <summary>
	/// BACnet input class
	/// </summary>
	[Serializable]
	public class GatewayInput: Input, IGwObjectItem, IN2ObjectItem
	{
		string						m_strReference;	// n2Reference + BACnetReference
		IN2ProtocolCommand		m_oN2Cmd;			// numeric N2 ProtocolCommand (related to Database)
		IN2InOutMode				m_oIOMode;			// IOMode (related to IOMapping Database)
		string						m_strLinkRef;		// Link reference
		string[]						m_arrN2Reference;	// N2 Reference split per commas
		short						m_nBitSet;			// Physical byte mapping reference
		/// <summary>
		/// The binding is not serialized, so after deserialization Binding is null while the copied
		/// N2 fields remain.
		/// </summary>
		[NonSerialized]
		IGatewayDevAttribBinding m_oGwBinding;
		bool						m_bIsConnected;		// connection flag of an input rebuilt from XML

		#region Constructors

		/// <summary>
		/// FWInfo is always size 3, so IsExtended is true. A null binding leaves every N2 field
		/// null, and the number and mode accessors then fail.
		/// </summary>
		public GatewayInput(string strName, string strSNVTCompatibilityList, IGatewayDevAttribBinding oBinding)
			: base(strName, true, strSNVTCompatibilityList, false, new FWInfo(eFwDBType.EepromOrBackup, (byte)3, 0), false)
		{
			if (oBinding != null)
			{
				m_oGwBinding = oBinding;
				m_oN2Cmd = oBinding.N2Cmd;
				m_oIOMode = oBinding.IOMode;
				m_strReference = oBinding.Reference;
				// The split keeps at most 3 parts: "1,2,3,4" gives "1", "2", "3,4". With fewer
				// than 3 parts, AttNumber and ObjNumber throw an index error.
				m_arrN2Reference = m_strReference.Split(new char[] { ',' }, 3);					
			}
		}

		/// <summary>
		/// Input of a binding of 055's gateway device model (GWPlugInManager).
		/// </summary>
		public GatewayInput(string strName, string strSNVTCompatibilityList, JALBERIO.FX.Devices.Gateway.GwAttributeBinding oBinding)
			: this(strName, strSNVTCompatibilityList, (IGatewayDevAttribBinding)null)
		{
			m_oN2Cmd = oBinding.N2Cmd;
			m_oIOMode = oBinding.IOMode;
			m_strReference = oBinding.Reference;
			m_arrN2Reference = m_strReference.Split(new char[] { ',' }, 3);
		}

		/// <summary>
		/// Input of a gateway object rebuilt from its XML (GwObjectManager.Build): the command and
		/// mode are looked up by ID; an empty ID or reference leaves them unset. The compatibility list
		/// comes from the XML afterwards (UpdateCompatibilityList).
		/// </summary>
		public GatewayInput(string strName, string strReference, string strN2CmdID, string strIOModeID, bool bIsConnected)
			: this(strName, null, (IGatewayDevAttribBinding)null)
		{
			if (strN2CmdID != "")
				m_oN2Cmd = JALBERIO.FX.Devices.Gateway.N2Commands.GetInstance().GetItem(strN2CmdID);
			if (strIOModeID != "")
				m_oIOMode = JALBERIO.FX.Devices.Gateway.WriteModes.GetInstance().GetItem(strIOModeID);
			if (strReference != "")
			{
				m_strReference = strReference;
				m_arrN2Reference = m_strReference.Split(new char[] { ',' }, 3);
			}
			m_bIsConnected = bIsConnected;
		}
		#endregion

		#region PUBLIC Properties

		/// <summary>
		/// Connected in the application, or marked connected in the XML it was rebuilt from.
		/// </summary>
		public new bool IsConnected
		{
			get { return m_bIsConnected || base.IsConnected; }
		}

		/// <summary>
		/// Get string definition of the N2 mapping bit reference
		/// </summary>
		public string Reference
		{
			get { return m_strReference; }
		}  
		public string LinkReference
		{
			get { return m_strLinkRef; }
			set
			{
				m_strLinkRef = value;
				// The hex text is decoded into the start of the raw FW buffer.
				JALBERIO.Utilities.Converters.BaseConverter.HexToByte(value).CopyTo(FWInfo.Raw, 0);
			}
		}
		/// <summary>
		/// Get and Set the N2 phisical byte mapping reference. It's used just during the simulation.
		/// </summary>
		public short BitSet
		{
			get {
				return m_nBitSet;
			}
			set {
						
				m_nBitSet = value;
			}
		}

		public IN2InOutMode IOMode
		{
			get { return m_oIOMode; }
		}
		public IN2ProtocolCommand N2Cmd
		{
			get { return m_oN2Cmd; }
		}
		public eN2ProtocolCommand ProtocolCommand
		{
			get { return (eN2ProtocolCommand)m_oN2Cmd.ToEnum(); }
		}
		public eN2PollMode Mode
		{
			get { return (eN2PollMode)m_oIOMode.ToEnum(); }
		}
		/// <summary>
		/// This is the third comma part of Reference; ObjNumber is the second and RegNumber the
		/// first.
		/// </summary>
		public string AttNumber
		{
			get { return m_arrN2Reference[2]; }
		}
		public string ObjNumber
		{
			get { return m_arrN2Reference[1]; }
		}
		public string RegNumber
		{
			get
			{
				return m_arrN2Reference[0];
			}
		}
		public IGatewayDevAttribBinding Binding
		{
			get { return m_oGwBinding; }
		}
		#endregion
	}
}
