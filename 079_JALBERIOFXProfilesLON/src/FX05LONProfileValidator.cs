/*
 * Extends the device-limit checks of LONProfileValidator with two more conditions taken from a
 * ProfileMapper: every mapped item must be on the network, and no item may have an unsupported
 * data type. Both conditions are read once in the constructor and kept as flags. Each overridden
 * result starts from the base result and then adds to it. The FX05 codes 0x0200 and 0x0400 lie
 * above every base bit, the highest of which is 0x0100, so they stay distinguishable.
 */
using System;
using JALBERIO.Common.Network.LON;
using System.Text;

namespace JALBERIO.FX.Profiles.LON
{
	public class FX05LONProfileValidator : LONProfileValidator
	{
		public static readonly int FX05_NOT_ALL_ONNETWORK = 0x0200;
		public static readonly int FX05_USUPPORTEED_TYPE = 0x0400;

		bool m_bFX05AllPointsOnTheNetwork = true;
		bool m_bFX05AllTypesSupported = true;

		string m_strMsgFX05NotOnTheNetwork	= "All LONMark Items must be \"On the Network\"";		
		string m_strMsgFX05TypesNotSupported = "Some \"Application Points\" have a \"Data Type\" not supported by LONMark standard and must be removed";


		ProfileMapper _mapper;

		
		public FX05LONProfileValidator( ILONProfile oLONProfile, ProfileMapper mapper ) : base( oLONProfile )
		{			
			_mapper = mapper;
			if (!_mapper.AreAllOnTheNetwork())
				m_bFX05AllPointsOnTheNetwork = false;

			if (_mapper.ContainsNotSupportedItems())
				m_bFX05AllTypesSupported = false;

		}

		public override bool IsValid()
		{
			bool baseValid = base.IsValid();

			return ( baseValid && 
					 m_bFX05AllPointsOnTheNetwork && m_bFX05AllTypesSupported );	
		}

		public override int GetErrorCode()
		{
			int baseError = base.GetErrorCode();
			// Example: a base code of 0x0001 with points off the network gives 0x0201. With both
			// FX05 conditions failing as well, it gives 0x0601.
			if( !m_bFX05AllPointsOnTheNetwork ) baseError += FX05_NOT_ALL_ONNETWORK;
			if( !m_bFX05AllTypesSupported ) baseError += FX05_USUPPORTEED_TYPE;
			return baseError;
		}

		public override string GetErrorMessage()
		{
			string baseMsg = base.GetErrorMessage();
			StringBuilder oSB = new StringBuilder( baseMsg );

			if( !m_bFX05AllPointsOnTheNetwork )
				oSB.AppendLine( m_strMsgFX05NotOnTheNetwork );

			if( !m_bFX05AllTypesSupported )
				oSB.AppendLine( m_strMsgFX05TypesNotSupported );

			return oSB.ToString();
		}


		#region Properties

		public bool AreAllPointsOnTheNetworkOnFX05
		{
			get { return m_bFX05AllPointsOnTheNetwork; }
		}

		public bool AreAllTypesSupported
		{
			get { return m_bFX05AllTypesSupported; }
		}
	

		#endregion

	}
}
