using System;

namespace JALBERIO.FX.GatewayConverter
{
	/// <summary>
	/// Represents an object item. I.E. an input, output or attribute
	/// </summary>
	internal class ObjectItem
	{
		// Constructor
		internal ObjectItem(string strName, int nIndex)
		{
			// IsDisplayable stays false with this constructor.
			m_strName = strName;
			m_nIndex = nIndex;
		}

		// Constructor
		internal ObjectItem(string strName, int nIndex, bool bIsDisplayable)
		{
			m_strName = strName;
			m_nIndex = nIndex;
			m_bIsDisplayable = bIsDisplayable;
		}

		/// <summary>
		/// Indicates whether this item is configurable from the graphical user interface (GUI)
		/// </summary>
		internal bool IsDisplayable
		{
			get { return m_bIsDisplayable; }
		}

		/// <summary>
		/// Gets the name of the object item
		/// </summary>
		internal string Name
		{
			get { return m_strName; }
		}

		/// <summary>
		/// Gets the unique id of this item
		/// </summary>
		internal int Index
		{
			get { return m_nIndex; }
		}

		/// <summary>
		/// Gets the value indicating whether this object item has a value source pin attached
		/// </summary>
		internal bool IsConnected
		{
			get { return m_bIsConnected; }
		}

		/// <summary>
		/// Marks this object item as being connected
		/// </summary>
		internal void SetConnected()
		{
			// The flag is one-way. Nothing here clears it again.
			m_bIsConnected = true;
		}

		public override string ToString()
		{
			return m_strName;
		}

		#region Private members
		string m_strName = null;					// For example: "FFD"
		bool m_bIsDisplayable = false;
		/// <summary>
		/// Inputs and outputs are identified by position, while attributes are identified by their
		/// FDS number. Both start at -1 until they are set.
		/// </summary>
		int m_nIndex = -1;							// For an input or output, this is the index. For an attribute, this is the FDS number
		bool m_bIsConnected = false;
		#endregion
	}
}
