/*
 * Indexes a profile's functional blocks by numeric key so system items can be attached to their
 * block. A null profile yields an empty index, and for a repeated key the first block seen is
 * kept.
 */
using System;
using System.Collections.Generic;
using JALBERIO.Common.Network.LON;

namespace JALBERIO.FX.Profiles.LON 
{
	public class FunctBlockFinder
	{
		Dictionary<long,ILONFunctionalBlock> m_oDictFunctionalBlocks = new Dictionary<long,ILONFunctionalBlock>();

		public FunctBlockFinder( ILONProfile oProfile )
		{
			if ( oProfile != null )
			{
				foreach( ILONFunctionalBlock oFunctBlock in oProfile.FunctionalBlocks )
				{
					if (!m_oDictFunctionalBlocks.ContainsKey( oFunctBlock.Key ) )
					{
						m_oDictFunctionalBlocks.Add( oFunctBlock.Key , oFunctBlock );
					}
				}
			}
		}

		public ILONFunctionalBlock GetFromKey(string strKey)
		{
			ILONFunctionalBlock item = null;
			// A blank or negative key means no block and gives null. Any other text must parse as
			// a long, or long.Parse throws.
			if( strKey.Trim() == "" )
				return null;
						
			long nKey = long.Parse( strKey );
			if( nKey < 0 )
				return null;
			
			long nFunctBlockKey = long.Parse( strKey );
			m_oDictFunctionalBlocks.TryGetValue( nFunctBlockKey , out item);
			return item;
		} 
	}
}
