using System.Collections;
using System.IO;

using JALBERIO.Catalogue;

namespace JALBERIO.Catalogue.FS
{
	/// <summary>
	/// Summary description for Categories.
	/// </summary>
	class Categories : ICategories, IEnumerable
	{
		ICategory[] categories;

		/// <summary>
		/// Every folder directly under root becomes a category, Temp included if it is left over.
		/// </summary>
		public Categories(string root, Catalogue.SkinCollection skins)		//ahs to taking skins as a parameter to build all applications
		{
			// Building categories fills the shared skin collection as a side effect, once, when
			// the catalogue is constructed.
			string[] directories = System.IO.Directory.GetDirectories(root);
			categories = new ICategory[directories.Length];
			for(int i = 0; i < categories.Length; i++)
				categories[i] = new Category(directories[i], skins);
		}

		public ICategory this[int index]
		{
			get { return categories[index]; }
		}

		public int Count { get { return categories.Length; } }

		public IEnumerator GetEnumerator()
		{
			return categories.GetEnumerator();
		}
	}
}
