/*
 * Holds the local and remote display applications of a device application. Clone returns a new
 * container and clones each display that is set, so the copy shares neither display object with
 * the original.
 */
using System;

using JALBERIO.Common.Displays;
using System.Diagnostics.CodeAnalysis;

namespace JALBERIO.FX.Applications
{
	[Serializable]
	public class DisplaysContainer : IDisplays
	{
		#region Fields (2) 
		private IDisplayApplication m_Remote;
		private IDisplayApplication m_Locale;
		#endregion

		#region Constructor

		public DisplaysContainer() { }

		/// <summary>
		/// Null displays stay null in the copy. Each non-null display must implement ICloneable, or
		/// the cast throws InvalidCastException.
		/// </summary>
		private DisplaysContainer(DisplaysContainer obj)
		{
			if (obj.m_Remote != null)
			{
				m_Remote = (IDisplayApplication)((ICloneable)obj.m_Remote).Clone();
			}
			if (obj.m_Locale != null)
			{
				m_Locale = (IDisplayApplication)((ICloneable)obj.m_Locale).Clone();
			}
		}
		#endregion


		#region Properties (2) 
		public IDisplayApplication Locale
		{
			get { return m_Locale; }
			set { m_Locale = value; }
		}

		public IDisplayApplication Remote
		{
			get { return m_Remote; }
			set { m_Remote = value; }
		}
		#endregion

		#region ICloneable Members

		public object Clone()
		{
			DisplaysContainer oNew = new DisplaysContainer(this);
			return oNew;
		}

		#endregion
	}
}
