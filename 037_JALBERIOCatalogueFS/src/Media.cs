using System;
using System.IO;
using System.Xml;

using JALBERIO.Catalogue;

namespace JALBERIO.Catalogue.FS
{
	/// <summary>
	/// Summary description for Medias.
	/// </summary>
	class Medias: IMedias, System.Collections.IEnumerable
	{

		const string NODE_SKIN_BINDING = "binding";
		const string ATTR_PID = "programID";
		const string ATTR_APPID = "applID";

		static readonly string[] IMG_TYPES = { ".jpg", ".jpeg", ".png", ".gif", ".bmp", ".bitmap" };

		const string DEV_DEP_UOM_TABLE_FILENAME = "DevDepUoMTable.xml";
		const string DEV_IND_UOM_TABLE_FILENAME = "DevIndUoMTable.xml";

		string path;
		ISkin skin;

		IMedia[] medias;

		bool bOmogeneous ;

		public Medias(ISkin parentSkin, string path, Catalogue.SkinCollection skins)
		{
			this.path = path;
			// Slots are fixed: 0 skin, 1 device-dependent table, 2 device-independent table, 3
			// documentation, 4 pdf, 5 image; slots 1 to 5 stay null when nothing is found.
			medias = new IMedia[6];

			//populate Skin IMedia
			string skc = findSkinFile(path);
			medias[0] = new Media(skc, EMediaSubType.SKIN_COMPILED);

			//populate Development (dependets) UoMTable
			string devDepUoM = findDevDepUoMTable(path);
			if(devDepUoM != null)
				medias[1] = new Media(devDepUoM, EMediaSubType.DEV_DEP_UOM);

			//populate Development (independent) UoMTable
			string devIndUoM = findDevIndUoMTable(path);
			if(devIndUoM != null)
				medias[2] = new Media(devIndUoM, EMediaSubType.DEV_IND_UOM);

			//populate Html 
			string doc = findDocumentation(path, "doc");
			if(doc != null)
				medias[3] = new Media(doc, EMediaSubType.WORD_DOCUMENTATION);

			//populate Pdf
			string pdf = findDocumentation(path, "pdf");
			if(pdf != null)
				medias[4] = new Media(pdf, EMediaSubType.PDF_DOCUMENTATION);

			//populate image
			string image = FindImage(path, System.IO.Path.GetFileName(path));
			if(image != null)
				medias[5] = new Media(image, EMediaSubType.IMAGE);

			// This collection holds typed slots, so the indexer maps each subtype to its own slot.
			this.bOmogeneous = false;

			//populate app-skin
			this.skin = parentSkin;
			// A null collection skips binding registration, which lets a Medias be built without
			// touching the shared map.
			if (skins != null)
				this.parseManifest(System.IO.Path.Combine(path, "manifest.mf"), skins);
		}

		/// <summary>
		/// Wraps exactly one media, which the indexer returns whatever subtype is asked for.
		/// </summary>
		private Medias(IMedia[] medias)
		{
			// omogeneous collection
			this.bOmogeneous = true;
			this.medias = medias;
		}

		public string findSkinFile(string path)
		{
			string[] files = Directory.GetFiles (path, "*.skc");
			return files[0];
		}

		/// <summary>
		/// Finds the Development (device dependent) Unit of Measurement Table.
		/// </summary>
		/// <param name="path">The path to search from.</param>
		/// <returns>The first found DevDepUoM or null if not found.</returns>
		private string findDevDepUoMTable(string path)
		{
			// Looks in the skin folder first, then falls back to the application folder two levels
			// up, so a table inside the skin overrides the shared one.
			string[] files = Directory.GetFiles (path, DEV_DEP_UOM_TABLE_FILENAME);
			if(files != null && files.Length>0)
				return files[0];

			files = Directory.GetFiles (findApplicationPath(path), DEV_DEP_UOM_TABLE_FILENAME);
			if(files != null && files.Length>0)
				return files[0];

			return null;
		}

		/// <summary>
		/// Finds the Development (device independent) Unit of Measurement Table.
		/// </summary>
		/// <param name="path">The path to search from.</param>
		/// <returns>The first found DevIndUoM or null if not found.</returns>
		private string findDevIndUoMTable(string path)
		{
			string[] files = Directory.GetFiles (path, DEV_IND_UOM_TABLE_FILENAME);
			if(files != null && files.Length>0)
				return files[0];

			files = Directory.GetFiles (findApplicationPath(path), DEV_IND_UOM_TABLE_FILENAME);
			if(files != null && files.Length>0)
				return files[0];

			return null;
		}

		/// <summary>
		/// Finds the documenatation.
		/// </summary>
		/// <param name="path">The path to search from.</param>
		/// <param name="ext">The extension (usually doc or pdf).</param>
		/// <returns>The first documentation found or null if not found.</returns>
		private string findDocumentation(string path, string ext)
		{
			// With "doc", "*.doc" may also match longer extensions such as ".docx", because
			// Windows matches three-character extension patterns that way.
			string[] files = Directory.GetFiles (path, "*."+ext);
			if(files != null && files.Length>0)
				return files[0];

			files = Directory.GetFiles (findApplicationPath(path), "*."+ext);
			if(files != null && files.Length>0)
				return files[0];

			return null;
		}

		/// <summary>
		/// Finds an image given its name.
		/// </summary>
		/// <param name="path">The path.</param>
		/// <param name="filename">The filename without the extension.</param>
		/// <returns></returns>
		public static string FindImage(string path, string filename)
		{
			// The extensions are tried in array order, so with both name.jpg and name.png present,
			// the jpg is returned.
			for(int i=0; i<IMG_TYPES.Length; i++)
			{
				string ret = System.IO.Path.Combine(path,filename + IMG_TYPES[i]);
				if(System.IO.File.Exists(ret))
					return ret;
			}

			return null;
		}

		/// <summary>
		/// Finds the application path given a subdirectory.
		/// </summary>
		/// <param name="path">A given path.</param>
		/// <returns>The path of the parent application folder </returns>
		private static string findApplicationPath(string path)
		{
			// Returns the relative form without resolving it; for skin folder App\Skins\S it
			// points at App.
			return System.IO.Path.Combine(path,"../..");
		}

		/// <summary>
		/// Adds an entry to the skins object based on what is in the manifest file given.
		/// </summary>
		/// <param name="manifest">The manifest file.</param>
		/// <param name="skins">The skins map.</param>
		private void parseManifest(string manifest, Catalogue.SkinCollection skins)
		{
			// A missing manifest adds no bindings, and the skin is then never returned by the
			// catalogue indexer.
			if(System.IO.File.Exists(manifest))
			{
				// The reader is not closed if Read or Add throws, so the file stays open.
				System.IO.Stream fs = new System.IO.FileStream(manifest, System.IO.FileMode.Open);
				XmlTextReader reader = new XmlTextReader(fs);
				reader.XmlResolver = null;
				while (reader.Read())
				{
					// Matches the binding name on start tags only, since a closing tag carries no
					// attributes.
					if(reader.NodeType != XmlNodeType.Element)
						continue;
					switch(reader.LocalName.ToLower())
					{
						case(NODE_SKIN_BINDING):
							string pid = reader.GetAttribute(ATTR_PID);
							string apid = reader.GetAttribute(ATTR_APPID);
							// A missing attribute stores a null ID; such a key matches only a null
							// query.
							skins.Add(pid, apid, this.skin);
							break;
							
					}
				}
				reader.Close();
			}
		}

		#region IMedias Members

		public IMedias this[EMediaSubType subType]
		{
			get 
			{
				IMedia m;
				if(bOmogeneous)
				{
					// Collection holds a single media
					m = medias[0];	// should never return null
				}
				else
				{
					// Image, in slot 5, is not reachable here and falls through to the default
					// null.
					switch(subType)
					{
						case EMediaSubType.SKIN_COMPILED:
							m = medias[0];
							break;
						case EMediaSubType.DEV_DEP_UOM:
							m = medias[1];
							break;
						case EMediaSubType.DEV_IND_UOM:
							m = medias[2];
							break;
						case EMediaSubType.WORD_DOCUMENTATION:
							m = medias[3];
							break;
						case EMediaSubType.PDF_DOCUMENTATION:
							m = medias[4];
							break;
						default:
							// no media of this type
							return null;
					}
				}


				if(m == null)
					return null;

				return new Medias(new IMedia[] { m } );
			}
		}

		IMedia IMedias.this[int index]
		{
			// Entries may be null, because slots with nothing found stay unset.
			get { return medias[index]; }
		}

		public int Count
		{
			// Gives the six slots of the full collection, empty ones included, or 1 for a
			// single-media wrapper.
			get { return medias.Length; }
		}

		public System.Collections.IEnumerator GetEnumerator()
		{
			//NOT SUPPORTED
			return null;
		}

		#endregion

	}

	/// <summary>
	/// Summary description for Media.
	/// </summary>
	class Media : IMedia
	{
		string fullPath;
		EMediaSubType subType;

		public Media(string fullPath, EMediaSubType subType)
		{
			this.fullPath = fullPath;
			this.subType = subType;
		}

		public EMediaSubType SubType
		{
			get { return subType; }
		}


		public string FullPath
		{
			get { return fullPath; }
		}

		public string FileExtension
		{
			get { return null; }
		}

		public System.IO.Stream GetMedia()
		{
			// The caller owns the stream and must close it to release the file.
			return new StreamReader(fullPath).BaseStream;
		}

	}

}
