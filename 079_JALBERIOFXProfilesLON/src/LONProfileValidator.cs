/*
 * Checks a LON profile against the limits of its device and records the result as a bit set, plus
 * one flag and one message per limit. The constructor runs pValidate once. pValidate counts only
 * items on the network, totals their type lengths and self-documentation file sizes, counts COV
 * and heartbeat items, and compares each total with the ILONDeviceCaps limits. IsValid,
 * GetErrorCode and GetErrorMessage only read that stored state, so a profile changed after
 * construction needs a new validator.
 */
using System;
using System.Text;

using JALBERIO.Common.Items;
using JALBERIO.Common.Network.LON;

namespace JALBERIO.FX.Profiles.LON
{
	public class LONProfileValidator : ILONProfileValidator
	{
		/// <summary>
		/// Each limit has its own bit, from 0x0001 to 0x0100, and each failed check adds its bit
		/// once, so the sum equals a bitwise OR. For example, too many NVs plus too much CP storage
		/// gives 0x0041.
		/// </summary>
		public static readonly int MAX_NUM_NV		= 0x0001;
		public static readonly int MAX_NV_STORAGE	= 0x0002;
		public static readonly int MAX_NV_FILESIZE	= 0x0004;
		public static readonly int MAX_COV_NVO		= 0x0008;
		public static readonly int MAX_RX_HBT_NVI	= 0x0010;

		public static readonly int MAX_NUM_CP		= 0x0020;
		public static readonly int MAX_CP_STORAGE	= 0x0040;
		public static readonly int MAX_CP_FILESIZE	= 0x0080;
		public static readonly int MAX_COV_CP		= 0x0100;



		
		/// <summary>
		/// Kept as a field, unlike the other counts, because CanAddCovNVO reads it after
		/// validation.
		/// </summary>
		uint m_nNumCovNVOs = 0;
		ILONProfile m_oLONProfile;
		int m_ErrorCode = 0;

		bool m_bMaxNumNV			= true;
		bool m_bMaxNVStorage		= true;
		bool m_bMaxNVFileSize		= true;
		bool m_bMaxCovNVOs			= true;
		bool m_nMaxRxHbtNVIs		= true;

		/// <summary>
		/// Three of these messages, for NV count, CP count and COV CP count, get the actual and
		/// maximum values appended when their check fails; the others stay plain.
		/// </summary>
		string m_strMsgMaxNumNV		= "Exceeded NV count";
		string m_strMsgMaxNVStorage = "Exceeded NV Storage";
		string m_strMsgMaxNVFileSize = "Exceeded NV SISD Storage";
		string m_strMsgMaxCovNVOs	= "Exceeded \"Change of Value\" NVOs count";
		string m_strMsgMaxRxHbtNVIs = "Exceeded Receive Heart Beat NVIs count";

		bool m_bMaxNumCP			= true;
		bool m_bMaxCPStorage        = true;
		bool m_bMaxCPFileSize   	= true;
		bool m_bMaxCovCPs			= true;

		string m_strMsgMaxNumCP		= "Exceeded CP count";
		string m_strMsgMaxCPStorage = "Exceeded CP Storage";
		string m_strMsgMaxCPFileSize = "Exceeded CP SISD Storage";
		string m_strMsgMaxCovCPs	= "Exceeded \"Change of Value\" CPs count";

		public LONProfileValidator( ILONProfile oLONProfile )
		{
			m_oLONProfile = oLONProfile;
			pValidate();
		}
		
		/// <summary>
		/// Virtual and called from the base constructor, so an override runs before any derived
		/// constructor body.
		/// </summary>
		protected virtual void pValidate()
		{
			uint nNVStorage		= 0;
			uint nCPStorage		= 0;
			uint nNVFileSize	= 0;
			uint nCPFileSize	= 0;
			uint nNumCovCPs   	= 0;
			uint nNumRxHbtNVIs	= 0;
			int iNVs = 0;
			int iCPs = 0;


			ILONDeviceCaps oDeviceCaps = m_oLONProfile.DeviceCapabilities;

			// sisd file size includes sisd file header = 6 bytes, device self doco string = n bytes
			nNVFileSize = 6 + Convert.ToUInt32( m_oLONProfile.DeviceSelfDoc.Length );
			// CP header file size asserted to be = 8
			nCPFileSize = 8;

			foreach( ILONNetworkNV oNV in m_oLONProfile.NVItems )
			{
				// Use Variables explicitly ignoring internal items as NV Caps should NOT contain any 
				if( oNV.OnTheNetwork )
				{
					iNVs++;
					// Worked example: a device self-doc of 10 characters starts the SISD size at
					// 16. One on-network NV with self-doc "abc" and a 7-character name then adds
					// 3+7+2+1 = 13, giving 29.
					nNVStorage += Convert.ToUInt32( oNV.Type.Length );
					// SID len = self doc len + name len + 2 type bytes + terminator
					nNVFileSize += Convert.ToUInt32( oNV.SelfDocumentation.Length + oNV.Name.Length + 2 + 1 );

					if( oNV.Direction == eDirection.Input && oNV.HasHeartBeat )
						nNumRxHbtNVIs++;
					if( oNV.Direction == eDirection.Output && oNV.HasCOV )
						m_nNumCovNVOs ++ ;
				}				
			}
			foreach( ILONNetworkCP oCP in m_oLONProfile.CPItems )
			{
				// Use Variables explicitly ignoring internal items as NV Caps should NOT contain any 
				if( oCP.OnTheNetwork )
				{
					iCPs++;
					nCPStorage += Convert.ToUInt32( oCP.Type.Length );
					// Each CP adds its self-doc length plus one to the 8-byte header. For example,
					// self-docs of 4 and 0 characters give 8+5+1 = 14.
					nCPFileSize += Convert.ToUInt32( oCP.SelfDocumentation.Length ) + 1;
					
					if( Utility.IsCOV(oCP) )
						nNumCovCPs ++ ;
				}
			}

			// Note we do not use the Utility Functions asserting to avoid reflection
			// while counting items for the Network configuration
			if( iNVs > oDeviceCaps.MaxNVCount )
			{
				m_bMaxNumNV = false;
				m_ErrorCode += MAX_NUM_NV;
				m_strMsgMaxNumNV += " (actual number of NVs is " + iNVs + " while the maximum allowed is " + oDeviceCaps.MaxNVCount + ")";
			}

			// A check fails only when a total is strictly greater than its limit, so a total equal
			// to the limit passes.
			if( iCPs > oDeviceCaps.MaxCPCount )
			{
				m_bMaxNumCP = false;
				m_ErrorCode += MAX_NUM_CP;
				m_strMsgMaxNumCP += " (actual number of CPs is " + iCPs + " while the maximum allowed is " + oDeviceCaps.MaxCPCount + ")";
			}

			if( nCPStorage > oDeviceCaps.MaxCPStorage )
			{
				m_bMaxCPStorage = false;
				m_ErrorCode += MAX_CP_STORAGE;
			}

			if( nCPFileSize > oDeviceCaps.MaxCPFile2Size )
			{
				m_bMaxCPFileSize = false;
				m_ErrorCode += MAX_CP_FILESIZE;
			}

			if( nNumCovCPs > oDeviceCaps.MaxCOVCPs )
			{
				 m_bMaxCovCPs = false;
				 m_ErrorCode += MAX_COV_CP;
				 m_strMsgMaxCovCPs += " (actual number of \"Change of Value\" CPs is " + nNumCovCPs + " while the maximum allowed is " + oDeviceCaps.MaxCOVCPs + ")";
			}


			if( nNVStorage > oDeviceCaps.MaxNVStorage )
			{
				m_bMaxNVStorage = false;
				m_ErrorCode += MAX_NV_STORAGE;
			}
			
			if( nNVFileSize > oDeviceCaps.MaxSISDFileSize )
			{
				m_bMaxNVFileSize = false;
				m_ErrorCode += MAX_NV_FILESIZE;
			}

			if( nNumRxHbtNVIs > oDeviceCaps.MaxRxHbtNVs )
			{
				m_nMaxRxHbtNVIs = false;
				m_ErrorCode += MAX_RX_HBT_NVI;
			}

			
			if( m_nNumCovNVOs > oDeviceCaps.MaxCovNVOs )
			{
				m_bMaxCovNVOs = false;
				m_ErrorCode += MAX_COV_NVO;
			}

		}

		/// <summary>
		/// Tells whether one more COV output NV would still fit, using the count taken at
		/// construction. With MaxCovNVOs at 10, a count of 9 gives true and a count of 10 gives
		/// false.
		/// </summary>
		public bool CanAddCovNVO()
		{
			ILONDeviceCaps oDeviceCaps = m_oLONProfile.DeviceCapabilities;
			return ( (m_nNumCovNVOs + 1) <= oDeviceCaps.MaxCovNVOs ) ;
		}

		/// <summary>
		/// Zero means no base check failed; derived validators add their own conditions on top.
		/// </summary>
		public virtual bool IsValid()
		{
			return (m_ErrorCode==0);
		}

		public virtual int GetErrorCode()
		{
			return m_ErrorCode;
		}

		/// <summary>
		/// Lines come in a fixed order, NV checks then CP checks, each ending with a newline. A
		/// fully valid profile gives an empty string.
		/// </summary>
		public virtual string GetErrorMessage()
		{
			StringBuilder oSB = new StringBuilder();

			if( !m_bMaxNumNV )
				oSB.AppendLine( m_strMsgMaxNumNV );
			
			if( !m_bMaxNVStorage )
				oSB.AppendLine( m_strMsgMaxNVStorage );

			if( !m_bMaxNVFileSize )
				oSB.AppendLine( m_strMsgMaxNVFileSize );

			if( !m_bMaxCovNVOs )
				oSB.AppendLine( m_strMsgMaxCovNVOs );

			if( !m_nMaxRxHbtNVIs )
				oSB.AppendLine( m_strMsgMaxRxHbtNVIs );

			if( !m_bMaxNumCP )
				oSB.AppendLine( m_strMsgMaxNumCP );

			if( !m_bMaxCPStorage )
				oSB.AppendLine( m_strMsgMaxCPStorage );

			if( !m_bMaxCPFileSize )
				oSB.AppendLine( m_strMsgMaxCPFileSize );

			if( !m_bMaxCovCPs )
				oSB.AppendLine( m_strMsgMaxCovCPs );
			
			return oSB.ToString();
		}


		#region Properties

		public bool IsValidMaxRxHbtNVIs
		{
			get{ return m_nMaxRxHbtNVIs;}
		}

		public bool IsValidMaxNVFileSize
		{
			get { return m_bMaxNVFileSize; }
		}

		public bool IsValidMaxNVStorage
		{
			get { return m_bMaxNVStorage; }
		}

		public bool IsValidMaxNumNV
		{
			get { return m_bMaxNumNV; }
		}

		public bool IsValidMaxCovNVOs
		{
			get { return m_bMaxCovNVOs; }
		}

		public bool IsValidMaxCovCPs
		{
			get { return m_bMaxCovCPs; }
		}

		public bool IsValidMaxCPFileSize
		{
			get { return m_bMaxCPFileSize; }
		}

		public bool IsValidMaxCPStorage
		{
			get { return m_bMaxCPStorage; }
		}

		public bool IsValidMaxNumCP
		{
			get { return m_bMaxNumCP; }
		}

		#endregion

	}

}
