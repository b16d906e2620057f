/*
 * Lists software ports and finds one by channel, direction and channel type.
 */
using System;
using System.Collections.Generic;
using JALBERIO.Common.Items;
using JALBERIO.Common.Drawing;
using JALBERIO.Common.Devices;

namespace JALBERIO.FX.Applications.Ports
{
    /// <summary>
    /// Manages the ports collections
    /// </summary>
    [Serializable]
    public class Ports : List<SWPort>
	{
		/// <summary>
		/// Scans in list order and returns the first match, or null if none matches.
		/// </summary>
		public SWPort Exist(short ch, eDirection dir, eChannelType portType)
		{
			foreach (SWPort port in this)
			{
                if ((port.NumChannel == ch) &&
					(port.Direction == dir) &&
					(port.Type == portType)) return port;
			}
			return null;
		}
	}
}
