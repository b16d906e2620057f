/*
 * Holds the data read for one LON item (name, LON index, type ID, self-documentation text, raw
 * value and owning function-block key) plus the LON indexes of items linked to it. The constructor
 * fixes everything except the linked list, which only grows through AddLinkedNV.
 */
using System.Collections;
using System.Collections.Generic;
using JALBERIO.Common.Items;

namespace JALBERIO.FX.Applications.Data
{
	internal class LONCPInfo
	{
		/// <summary>
		/// IsPermanent always ends up true and Direction always Input, since nothing else assigns
		/// these fields.
		/// </summary>
		internal LONCPInfo(string strName, int nLONINdex, bool bIsSystem,
			string strTypeID, string strSelfDoc, string strRawValue, string strFuncBlockKey)
		{
			// Setting default values
			m_bIsPermanent = true;
			m_eDirection = eDirection.Input;

			// Parameters
			m_strName = strName;
			m_nLONINdex = nLONINdex;
			m_bIsSystem = bIsSystem;
			m_strTypeID = strTypeID;
			m_strSelfDoc = strSelfDoc;
			m_strRawValue = strRawValue;
			m_strFuncBlockKey = strFuncBlockKey;
			m_oLinkedItemList = new List<int>();
		}

		/// <summary>
		/// Indexes are kept in insertion order, and duplicates are not filtered out.
		/// </summary>
		internal void AddLinkedNV(int nLONIndex)
		{
			m_oLinkedItemList.Add(nLONIndex);
		}

		/// <summary>
		/// The enumerator reads the live list, so adding a link while enumerating makes
		/// List&lt;int&gt; throw on the next MoveNext.
		/// </summary>
		internal IEnumerator<int> GetLinkedNVsEnumerator()
		{
			return m_oLinkedItemList.GetEnumerator();
		}

		#region Properties
		internal string Name
		{
			get
			{
				return m_strName;
			}
		}

		internal int LONINdex
		{
			get
			{
				return m_nLONINdex;
			}
		}

		internal bool IsSystem
		{
			get
			{
				return m_bIsSystem;
			}
		}

		internal bool IsPermanent
		{
			get
			{
				return m_bIsPermanent;
			}
		}

		internal eDirection Direction
		{
			get
			{
				return m_eDirection;
			}
		}

		internal string TypeID
		{
			get
			{
				return m_strTypeID;
			}
		}

		internal string SelfDoc
		{
			get
			{
				return m_strSelfDoc;
			}
		}

		internal string RawValue
		{
			get
			{
				return m_strRawValue;
			}
		}

		internal string FuncBlockKey
		{
			get
			{
				return m_strFuncBlockKey;
			}
		}
		#endregion

		#region Private Data Members

		private string m_strName;
		private int m_nLONINdex;
		private bool m_bIsSystem;
		private bool m_bIsPermanent;
		private eDirection m_eDirection;
		private string m_strTypeID;
		private string m_strSelfDoc;
		private string m_strRawValue;
		private string m_strFuncBlockKey;
		private IList<int> m_oLinkedItemList;

		#endregion
	}
}
