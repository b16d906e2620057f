/*
 * Builds an application's skins from each subdirectory of its Skins folder and keeps them in one
 * array for index lookup, Count and enumeration. Without that folder the array is empty, so Count
 * is zero rather than a null reference.
 */
using System.Collections;
using System.Diagnostics;
using System.IO;
using JALBERIO.Catalogue;

namespace JALBERIO.Catalogue.FS
{
	/// <summary>
	/// Summary description for Skins.
	/// </summary>
	class Skins : ISkins, IEnumerable
	{
		const string STR_FOLDER_SKINS = "Skins";

		ISkin[] _skins;

		public Skins(ICategory categ, string path, Catalogue.SkinCollection skins)
		{
			string dir = System.IO.Path.Combine(path, STR_FOLDER_SKINS);
			if(Directory.Exists(dir))
			{
				ArrayList skinsList = new ArrayList();
				string[] directories = Directory.GetDirectories(dir);
				for(int i = 0; i < directories.Length; i++)
				{
					try
					{
						// A directory whose Skin constructor throws is traced and skipped, so one
						// bad skin leaves the rest loaded; the application name passed has any
						// ORD# prefix removed.
						ISkin s = new Skin(categ, directories[i], skins, CApplication.GetAppNameFromPath(path));
						skinsList.Add(s);
					}
					catch
					{
						Trace.WriteLine("Invalid skin directory.. skipping");
					}
				}
				_skins = (ISkin[])skinsList.ToArray(typeof(ISkin));
			}
			else
			{
				this._skins = new ISkin[0];
			}
		}

		public ISkin this[int index]
		{
			get
			{
				return this._skins[index];
			}
		}

		ISkin ISkins.this[string serial]
		{
			get { return null; }
		}

		public int Count
		{
			get 
			{
				return this._skins.Length;
			}
		}

		public IEnumerator GetEnumerator()
		{
			return this._skins.GetEnumerator();
		}
	}

}
