/*
 * Wraps an array of skins the caller has already chosen, such as compatible-skin results, for
 * index access, Count and enumeration; lookup by serial always returns null.
 */
using System.Collections;
using JALBERIO.Catalogue;

namespace JALBERIO.Catalogue.FS
{
	/// <summary>
	/// Summary description for SkinsList.
	/// </summary>
	class SkinsList : ISkins, IEnumerable
	{
		
		ISkin[] skins;

		public SkinsList(ISkin[] suitableSkins)
		{
			skins = suitableSkins;
		}

		public ISkin this[int index]
		{
			get { return skins[index]; }
		}

		ISkin ISkins.this[string serial]
		{
			get { return null; }
		}

		public int Count
		{
			get { return skins.Length; }
		}

		public IEnumerator GetEnumerator()
		{
			return skins.GetEnumerator();
		}

	}
}
