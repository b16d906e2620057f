/*
 * Holds the per-variable settings of a LON network variable on top of LONNetworkItem: the
 * change-of-value and heartbeat flags, the member index, and the self-documentation separator,
 * which starts as ProfileDefined. MemberIndex and FBIndex read and write the same field, so
 * setting either one changes both.
 */
using System;
using JALBERIO.Common.Network.LON;

namespace JALBERIO.FX.Profiles.LON
{
	[Serializable]
	public class LONNetworkNV : LONNetworkItem, ILONNetworkNV
	{
		/// <summary>
		/// Starts at -1, the value that marks an NV with no member index.
		/// </summary>
		private int				m_nFBIndex						= -1;

		private bool			_hasCOV;
		private bool			_hasHeartBeat;
		private eSelfDocumentationSeparator _selfDocumentationSeparator = eSelfDocumentationSeparator.ProfileDefined;



		#region -> Properties ------------------------------------


		public bool HasCOV
		{
			get 
			{
				return _hasCOV;
			}
			set
			{
				_hasCOV = value;
			}
		}


		public bool HasHeartBeat
		{
			get 
			{
				return _hasHeartBeat;
			}
			set
			{
				_hasHeartBeat = value;
			}
		}


		public int MemberIndex
		{
			get
			{
				return m_nFBIndex;
			}
			set
			{
				m_nFBIndex = value;
			}
		}

		/// <summary>
		/// The member index under its older name; -1 while the NV has none.
		/// </summary>
		public int FBIndex
		{
			get { return m_nFBIndex; }
			set { m_nFBIndex = value; }
		}


		public eSelfDocumentationSeparator SelfDocumentationSeparator
		{
			get
			{
				return _selfDocumentationSeparator;
			}
			set
			{
				_selfDocumentationSeparator = value;
			}
		}


		#endregion
	}
}
