/*
 * Models a gateway data point as a typed attribute bound to a comma-separated reference, an N2
 * command and an IO mode. Its first three parts give the register, object and attribute numbers.
 * Either constructor splits the reference once, and the number accessors then read those parts by
 * position.
 */
using System;
using JALBERIO.Common.Items;
using JALBERIO.FX.Devices.Gateway;
using JALBERIO.FX.Common;
using JALBERIO.FX.Devices;
using JALBERIO.Common.Types;

namespace JALBERIO.FX.Objects.Gateway
{
	public class GatewayAttribute : Attribute, JALBERIO.Common.Items.IN2ObjectItem
	{
		private string m_strReference ;
		private string[] m_arrN2reference ;
		private N2Command m_oN2Cmd ;
		private IOMode m_oIOMode ;
		private short m_nBitSet;

		public GatewayAttribute( string strName, JALBERIO.Common.Types.Type oSnvtType,
									string strReference, string strN2CmdID, string strValue ) :
			base(strName, oSnvtType, true, (FWInfo)null)
		{
			m_strReference = strReference ;
			// Split with a limit of 3, so "1,2,3,4" gives "1", "2", "3,4"; the number getters
			// expect at least three parts.
			m_arrN2reference = m_strReference.Split( new char[] { ',' }, 3 ) ;
			m_oN2Cmd = N2Commands.GetInstance().GetItem( strN2CmdID ) ;
			// This constructor takes write mode item 0 and parses strValue into the initial value;
			// the binding constructor leaves Value unset.
			m_oIOMode = ((IOModes)WriteModes.GetInstance()).GetItem( 0 ) ;
			Value = (Value)((AbstractType)oSnvtType).CreateValue( strValue ) ;
		}

		public GatewayAttribute( string strName,
								JALBERIO.Common.Types.Type oSnvtType,
								GwAttributeBinding oBinding ) :
			base( strName, oSnvtType, true, (FWInfo)null)
		{
			m_strReference = oBinding.Reference ;
			m_arrN2reference = m_strReference.Split( new char[] { ',' }, 3 ) ;
			m_oN2Cmd = oBinding.N2Cmd ;
			m_oIOMode = oBinding.IOMode ;
		}

		public string Reference
		{
			get { return m_strReference; }
		}

		public short BitSet
		{
			get { return m_nBitSet; }
			set { m_nBitSet = value; }
		}

		public N2Command N2Cmd
		{
			get{ return m_oN2Cmd ; }
		}

		public IOMode IOMode
		{
			get{ return m_oIOMode ; }
		}

		public JALBERIO.Common.Items.eProtocolCommand ProtocolCommand
		{
			// Casts the command's enum form to the shared protocol command enum.
			get { return (JALBERIO.Common.Items.eProtocolCommand)m_oN2Cmd.ToEnum(); }
		}

		public JALBERIO.Common.Items.eMode Mode
		{
			get { return JALBERIO.Common.Items.eMode.READ; } 		
			
		}

		public string AttNumber
		{
			get { return m_arrN2reference[2]; }
		}

		public string ObjNumber
		{
			get { return m_arrN2reference[1]; }
		}

		public string RegNumber
		{
			get { return m_arrN2reference[0]; }
		}
	}
}
