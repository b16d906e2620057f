/*
 * Pairs one source with the inputs that RemovableObjectManipulator.Reconnect records as needing a
 * connection from it; the list starts empty and the caller fills it.
 */
using System.Collections.Generic;
using JALBERIO.Common.Items;

namespace JALBERIO.FXBuilder.Plugins.Express.Server.Manupulators
{
	public class ReconnectionInfo
	{
		private ISource m_Source;
		private List<ITarget> m_Targets;

		public ReconnectionInfo( ISource oSource )
		{
			m_Source = oSource;
			m_Targets = new List<ITarget>();
		}

		public List<ITarget> Targets
		{
			get
			{
				return (m_Targets);
			}
		}

		public ISource Source
		{
			get
			{
				return (m_Source);
			}
		}
	}
}
