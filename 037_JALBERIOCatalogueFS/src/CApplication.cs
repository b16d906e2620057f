using System;
using System.Drawing;
using System.IO;

using JALBERIO.Catalogue;

namespace JALBERIO.Catalogue.FS
{
	/// <summary>
	/// Summary description for Application.
	/// </summary>
	class CApplication : IApplication
	{
		/// <summary>The application name</summary>
		string name;
		/// <summary> Skins for the application </summary>
		Skins _skins;
		/// <summary> Path of the application </summary>
		string path;

		const string APPL_IMG_FILE_EXT = ".bmp";
		const string APPL_ICO_FILE_EXT = ".ico";
		const string STR_ORDERING = "ORD#";

		/// <summary>
		/// Building the application also builds its skins, which register their bindings in the
		/// shared collection.
		/// </summary>
		public CApplication(ICategory categ, string path, Catalogue.SkinCollection skins)
		{
			this.path = path;
			name = CApplication.GetAppNameFromPath(path);
			_skins = new Skins(categ, path, skins);
            
		}

		/// <summary>
		/// removes the ordering integer from the directory structure for appended applications
		/// </summary>
		/// <param name="path">The path to the app folder</param>
		public static string GetAppNameFromPath(string path)
		{
			string appname = System.IO.Path.GetFileName(path);
			// Cuts the first seven characters: the four-character marker plus three more, for
			// example "ORD#001Calc" gives "Calc".
			if(appname.StartsWith(STR_ORDERING))
				appname = appname.Substring(7);
			return appname;
		}

		public string ApplicationID
		{
			get { return name; }
		}

		public ISkins Skins
		{
			get { return this._skins; }
		}

		public Image Image
		{
			get 
			{
				// The image is looked up by the full folder name, ordering marker included, not by
				// the cut name.
				string s = Medias.FindImage(path, System.IO.Path.GetFileName(path));
				if(s != null)
				{
					// The Bitmap keeps the file open until it is disposed.
					return new Bitmap(s);
				}
				return null;
			}
		}

		public Image Icon
		{
			get
			{
				string s = System.IO.Path.Combine(path, System.IO.Path.GetFileName(path) + APPL_ICO_FILE_EXT);
				if(System.IO.File.Exists(s))
				{
					return new Bitmap(s);
				}
				return null;
			}
		}

	}
}
