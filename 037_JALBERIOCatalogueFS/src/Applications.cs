using System.Collections;
using System.IO;

using JALBERIO.Catalogue;

namespace JALBERIO.Catalogue.FS
{
	/// <summary>
	/// Summary description for Applications.
	/// </summary>
	class Applications : IApplicationIDs, IEnumerable
	{
		IApplication[] applications;

		/// <summary>
		/// Every folder under the category path becomes an application; the order is what
		/// Directory.GetDirectories returns, which is not guaranteed.
		/// </summary>
		public Applications(ICategory categ, string path, Catalogue.SkinCollection skins)		//ahs to taking skins as a parameter to build all applications
		{
			string[] directories = System.IO.Directory.GetDirectories(path);
			applications = new IApplication[directories.Length];
			for(int i = 0; i < applications.Length; i++)
				applications[i] = new CApplication(categ, directories[i], skins);
		}

		public IApplication this[int index]
		{
			get { return applications[index]; }
		}

		public int Count { get { return applications.Length; } }

		public IEnumerator GetEnumerator()
		{
			return applications.GetEnumerator();
		}
	}
}
