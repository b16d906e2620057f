using System;
using JALBERIO.Common.Devices.Gateway;
using JALBERIO.FX.Objects.Items;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.FX.Common;
using JALBERIO.Utilities.DesignByContract;

namespace JALBERIO.FX.Objects.Gateway
{
	/// <summary>
	/// BACnet output class
	/// </summary> 
	[Serializable]
	public class GatewayOutput : Output, IGwObjectItem, IN2ObjectItem
	{
		string						m_strReference;	// n2Reference + Reference
		IN2ProtocolCommand		m_oN2Cmd;			// numeric N2 ProtocolCommand (related to Database)
		IN2InOutMode				m_oIOMode;			// IOMode (related to IOMapping Database)
		string[]						m_arrN2Reference;	// N2 Reference split per commas
		short						m_nBitSet;			// Physical byte mapping reference
		/// <summary>
		/// The binding is not serialized, so after deserialization Binding is null while the copied
		/// N2 fields remain.
		/// </summary>
		[NonSerialized]
		IGatewayDevAttribBinding m_oGwBinding;

		#region Constructors

		/// <summary>
		/// oBinding must not be null, because it is read right away.
		/// </summary>
		public GatewayOutput(string strName, IType oType, IGatewayDevAttribBinding oBinding)
			: base(strName, oType, true)
		{
			m_oGwBinding = oBinding;
			m_strReference = oBinding.Reference;
			m_oN2Cmd = oBinding.N2Cmd;
			m_oIOMode = oBinding.IOMode;
			// The split keeps at most 3 parts: "1,2,3,4" gives "1", "2", "3,4". Fewer than 3 parts
			// makes the number accessors throw.
			m_arrN2Reference = m_strReference.Split(new char[] {','}, 3);
		}

		/// <summary>
		/// Output of a binding of 055's gateway device model (GWPlugInManager).
		/// </summary>
		public GatewayOutput(string strName, IType oType, JALBERIO.FX.Devices.Gateway.GwAttributeBinding oBinding)
			: base(strName, oType, true)
		{
			m_strReference = oBinding.Reference;
			m_oN2Cmd = oBinding.N2Cmd;
			m_oIOMode = oBinding.IOMode;
			m_arrN2Reference = m_strReference.Split(new char[] {','}, 3);
		}

		/// <summary>
		/// Output of a gateway object rebuilt from its XML (GwObjectManager.Build): read mode by ID,
		/// always read with READ_MULTIPLE.
		/// </summary>
		public GatewayOutput(string strName, IType oType, string strReference, string strIOMode)
			: base(strName, oType, true)
		{
			m_strReference = strReference;
			m_oIOMode = JALBERIO.FX.Devices.Gateway.ReadModes.GetInstance().GetItem(strIOMode);
			m_arrN2Reference = m_strReference.Split(new char[] {','}, 3);
			m_oN2Cmd = JALBERIO.FX.Devices.Gateway.N2Commands.GetInstance().GetItem(eProtocolCommand.Read);
		}
		#endregion

		#region Properties
		public string Reference
		{
			get { return m_strReference; }
		}
		/// <summary>
		/// Get and Set the N2 phisical byte mapping reference. It's used just during the simulation.
		/// </summary>
		public short BitSet
		{
			get
			{
				return m_nBitSet;
			}
			set
			{
				m_nBitSet = value;
			}
		}
		public IN2ProtocolCommand N2Cmd
		{
			get { return m_oN2Cmd; }
		}
		public IN2InOutMode IOMode
		{
			get { return m_oIOMode; }
		}
		public eN2ProtocolCommand ProtocolCommand
		{
			get { return (eN2ProtocolCommand)m_oN2Cmd.ToEnum(); }
		}
		public eN2PollMode Mode
		{
			get { return (eN2PollMode)m_oIOMode.ToEnum(); }
		}
         public string AttNumber
		{
			// This is the third comma part of Reference.
			get { return m_arrN2Reference[2]; }
		}
		public string ObjNumber
		{
			get { return m_arrN2Reference[1]; }
		}
		public string RegNumber
		{
			get { return m_arrN2Reference[0]; }
		}
		public IGatewayDevAttribBinding Binding
		{
			get { return m_oGwBinding; }
		}

		#endregion

	}
}
