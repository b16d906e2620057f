/*
 * A LON network CP with a list of linked NVs and an AlwaysCreate flag.
 */
using System.Collections.Generic;

using JALBERIO.Common.Types;

namespace JALBERIO.Common.Network.LON
{
    public interface ILONTuningCP : ILONNetworkCP
    {
	    IList<ILONNetworkNV> LinkedItems 
		{get ;}

        bool AlwaysCreate { get; set;}
    }
}
