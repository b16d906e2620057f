using System;
using System.Collections;
using System.IO;
using System.Xml;
using System.Windows.Forms;

using JALBERIO.Catalogue.Packager;

namespace JALBERIO.Catalogue.FS
{
	/// <summary>
	/// Summary description for Catalogue.
	/// </summary>
	public class Catalogue: ICatalogue
	{
		/// <summary>
		/// The watcher filters on this name, so only writes to the install log raise
		/// CatalogueUpdated.
		/// </summary>
		private const string logFileName = "InstallLog.txt";
		private const string ORDERING_STR = "ORD#";

		private Updated _Updated;

		private string root;
		private Categories categories;
		private SkinCollection skins;
		private FileSystemWatcher dirWatcher;

		public event Updated CatalogueUpdated 
		{
			add { _Updated += value; }
			remove { _Updated -= value; }
		}

		public Catalogue(string root)
		{
			this.root = root; 
			skins = new SkinCollection();
			categories = new Categories(root, skins);

			// The watcher looks only at the root folder and only at last-write changes to the log;
			// a single write can raise Changed more than once, so listeners may be called
			// repeatedly.
			dirWatcher = new FileSystemWatcher(); 
			dirWatcher.Path = root; 
			dirWatcher.Filter = logFileName; 
			dirWatcher.NotifyFilter = NotifyFilters.LastWrite;

			// Add event handlers.
			dirWatcher.Changed += new FileSystemEventHandler(OnChanged);

			// Begin watching.
			dirWatcher.EnableRaisingEvents = true;

		}

		/// <summary>
		/// Runs on a watcher thread, not the UI thread, so handlers that touch controls must
		/// marshal back themselves.
		/// </summary>
		private void OnChanged(object source, FileSystemEventArgs e) 
		{ 
			if (_Updated != null)
				_Updated();
		} 

		/// <summary>
		/// A null programID or applicationID matches every key, so both null returns every bound
		/// skin.
		/// </summary>
		public ISkins this[string programID, string applicationID]
		{
			get
			{
				ISkin[] skins = this.skins.getCompatibleSkins(programID, applicationID);
				return new SkinsList(skins);
			}
		}

		public ICategories Categories
		{
			get { return this.categories; }
		}

		public void Remove(string serial)
		{
		}

		public void Update(Stream package)
		{
			// do nothing
		}

		void ICatalogue.Update(string package)
		{
			// do nothing... should be never called
		}


		public string Version
		{	// should never be called!
			get { return null; }
		}


		/// <summary>
		/// Extracts the media archive content into the catalogue.
		/// </summary>
		/// <param name="package">The path to the file.</param>
		public void Add(string package)
		{
			// Steps run in a fixed order: the manifest is extracted and read before any folders
			// exist, because its category, application and skin name decide where every other file
			// goes.
			IUnpackager unpackager = new Unpackager(package);
			string tmpLoc = this.root + @"\Temp";
			System.IO.Directory.CreateDirectory(tmpLoc);
			unpackager.Extract("manifest.mf", tmpLoc + @"\manifest.xml");

			// The stream must be closed before the Temp folder is deleted, or the recursive delete
			// fails on the open file.
			System.IO.Stream fs = new System.IO.FileStream(tmpLoc + @"\manifest.xml",FileMode.Open, System.IO.FileAccess.Read,FileShare.None);

			string appVersion, appAuthor, appCulture, appCategory, appName, skinSerial, skinName, skinDescr, skinRevision;
			ParseXMLStream(fs, out appVersion, out appAuthor, out appCulture, out appCategory, out appName, out skinSerial, out skinName, out skinDescr, out skinRevision);

			fs.Close();
			// A null category, application or skin name from a manifest lacking that element still
			// builds a path, for example "cat_" with nothing after it.
			CreateDirStructure(unpackager, appCategory, appName, skinSerial, skinName, skinDescr);

			unpackager.Close();
			// Temp lies under root and is removed on every successful install; an exception
			// earlier leaves it and the unpackager open.
			System.IO.Directory.Delete(tmpLoc,true);

			// Appending to the log is the last step and it triggers CatalogueUpdated, so listeners
			// only hear about installs that got this far.
			StreamWriter ws = new StreamWriter(this.root + @"\" + logFileName, true);
			ws.WriteLine(DateTime.Now.ToString() + " - '" + package + "' package installation succesfully completed");
			ws.Close();

		}

		void ICatalogue.Add(Stream package)
		{
			//NotSupported, not used
		}

		public EProtocol SelectedProtocol
		{	// do nothing
			get { return EProtocol.Unknown; }
			set { }
		}

		/// <summary>
		/// Summary description for SkinCollection.
		/// </summary>
		public class SkinCollection
		{
			private Hashtable skins;

			public SkinCollection()
			{
				skins = new Hashtable();
			}

			/// <summary>
			/// Hashtable.Add throws on a duplicate key; Key does not override Equals or
			/// GetHashCode, so two bindings with the same IDs are still separate keys and both are
			/// kept.
			/// </summary>
			public void Add(string programID, string applID, ISkin skin)
			{
				skins.Add(new Key(programID, applID), skin);
			}

			public ISkin[] getCompatibleSkins(string programID, string applID)
			{

				ArrayList list = new ArrayList();
				// Hashtable order is unspecified, so the returned skins come in no guaranteed
				// order.
				foreach(Key k in skins.Keys)
				{
					if(programID == null || programID == k.programID)
						if(applID == null || applID == k.applID)
							list.Add(skins[k]);
				}
				return (ISkin[])list.ToArray(typeof(ISkin));
			}
		}


		/// <summary>
		/// Summary description for skinKey.
		/// </summary>
		public class Key
		{
			public string programID;
			public string applID;
			
			public Key(string programID, string applID)
			{
				this.applID = applID;
				this.programID = programID;
			}
		}

		public ISkins Skins
		{
			get { return new SkinsList(skins.getCompatibleSkins(null,null)); }
		}

		/// <summary>
		/// Wrapper for the xml-stream parsing done for manifest files. Parses the manifest.xml file for unpacking categories
		/// </summary>
		/// <param name="stream">The XML stream.</param>
		/// <param name="version">The Catalog version.</param>
		/// <param name="author">The author of the catalog.</param>
		/// <param name="culture">The culture information of this package.</param>
		/// <param name="appCategory">The application category.</param>
		/// <param name="appName">The application name.</param>
		/// <param name="skinSerial">The skin serial.</param>
		/// <param name="skinName">The skin name.</param>
		/// <param name="skinDescr">The skin description.</param>
		/// <param name="skinRevision">The skin revision.</param>
		private void ParseXMLStream(Stream stream, out string version, out string author, out string culture, 
				out string appCategory, out string appName, out string skinSerial, out string skinName, out string skinDescr
				, out string skinRevision)
		{
		
			version			= null;
			author			= null;
			culture			= null;
			appCategory		= null;
			appName			= null;
			skinSerial		= null;
			skinName		= null;
			skinDescr		= null;
			skinRevision	= null;
			XmlDocument xdoc = new XmlDocument();
			// A null resolver stops the document from fetching external DTDs or entities.
			xdoc.XmlResolver = null;
			xdoc.Load(stream);

			// Every element in the document is visited in document order, so if a name appears
			// twice, the last one wins.
			XmlNodeList nodelist = xdoc.GetElementsByTagName("*");
			foreach (XmlNode node in nodelist)
			{
				switch(node.Name.ToLower())
				{
					case("version"): 
						version = node.InnerText; 
						break;
					case("author"):
						author = node.InnerText;
						break;
					case("culture"):
						culture = node.InnerText;
						break;
					case("appcategory"):
						appCategory = node.InnerText;
						break;
					case("application"):
						appName = node.InnerText;
						break;
					// Only the direct children of a skin element are read; a serial, name,
					// description or revision elsewhere is ignored.
					case("skin"):
						XmlNodeList children = node.ChildNodes;
						foreach (XmlNode child in children)
						{
							switch(child.Name.ToLower())
							{
								case("serial"):
									skinSerial = child.InnerText;
									break;
								case("name"):
									skinName = child.InnerText;
									break;
								case("description"):
									skinDescr = child.InnerText;
									break;
								case("revision"):
									skinRevision = child.InnerText;
									break;
							}
						}
						break;
				}
			}

		}

		/// <summary>
		/// Creates the directory structure for unpacking the catalogue.
		/// </summary>
		/// <param name="appCategory">The app category.</param>
		/// <param name="appName">The app name.</param>
		/// <param name="skinSerial">The skin serial.</param>
		/// <param name="skinName">The skin name.</param>
		/// <param name="skinDescr">The skin description.</param>
		private void CreateDirStructure(IUnpackager unpackager, string appCategory, string appName, string skinSerial, string skinName, string skinDescr)
		{
			// Each built path is checked against its parent, so a manifest value such as one
			// holding "..\" throws IOException instead of writing outside root.
			string catPath = EnsureWithin(this.root, this.root + @"\cat_" + appCategory);
			if(!System.IO.Directory.Exists(catPath ))
				System.IO.Directory.CreateDirectory(catPath);
			//create an application category directory in the root folder
		
			string appPath = EnsureWithin(catPath, catPath + @"\" + appName);
			// The pattern "*" + appName also matches folders that only end with the name, for
			// example "ORD#001Calc" for "Calc".
			string[] dirs = System.IO.Directory.GetDirectories(catPath,"*" + appName);
			if(dirs.Length == 0)
			{		//looks for directory corresponding to the same application
				System.IO.Directory.CreateDirectory(appPath); 
				//if not exists, creates the corresponding application directory in the category folder
			}
			else
			{	//look for specific directory that contains the ordering int
				// If matches exist but none holds the ordering marker, appPath stays the plain
				// category\appName path, and that folder may not exist yet.
				foreach(string dir in dirs)
				{	
					if(dir.IndexOf(ORDERING_STR) > -1)
					{
						appPath = dir;
						break;
					}
				}
			}

			string skinPath = appPath + @"\Skins";
			if(!System.IO.Directory.Exists(skinPath ))
				System.IO.Directory.CreateDirectory(skinPath);
			//create the Skins directory in the app folder

			string skinRevPath = EnsureWithin(skinPath, skinPath + @"\" + skinName);
			if(!System.IO.Directory.Exists(skinRevPath ))
				System.IO.Directory.CreateDirectory(skinRevPath);
			//create the skin revision + serial directory

			//code to unzip the catalogue content (the skin) to the created directory structure
			String[] files = unpackager.FilePaths;

			foreach(String path in files)
			{
				String lowerPath = path.ToLower();
				try
				{
					// The manifest is copied into the skin folder, where Medias later reads its
					// binding elements.
					if(lowerPath.EndsWith("manifest.mf"))//just extract the manifest
						unpackager.Extract(path, EnsureWithin(skinRevPath, skinRevPath + @"\" + path));
					else if(lowerPath.IndexOf("skin/") == -1)
						unpackager.Extract(path, EnsureWithin(appPath, appPath + @"\" + path));
					else
					{
						// Removes the first five characters and assumes the path starts with the
						// prefix; "Skin/logo.png" becomes "logo.png".
						string filename = path.Remove(0, 5);	// pruning 'Skin/'
						unpackager.Extract(path, EnsureWithin(skinRevPath, skinRevPath + @"\" + filename));
					}
				}
				catch(FileNotFoundException fe)
				{
					MessageBox.Show(fe.Message, "Unable to extract file", MessageBoxButtons.OK, MessageBoxIcon.Hand);
				}
				catch(IOException ie)
				{
					MessageBox.Show(ie.Message, "Unable to extract file while it is in use", MessageBoxButtons.OK, MessageBoxIcon.Hand); 
				}
			}
		}

		/// <summary>
		/// Returns the candidate path if it resolves to a location inside the base directory.
		/// </summary>
		private static string EnsureWithin(string baseDir, string candidate)
		{
			// A trailing separator is added so that "C:\root" does not accept "C:\root2\x" as
			// being inside.
			string basePath = System.IO.Path.GetFullPath(baseDir).TrimEnd(System.IO.Path.DirectorySeparatorChar, System.IO.Path.AltDirectorySeparatorChar) + System.IO.Path.DirectorySeparatorChar;
			string fullPath = System.IO.Path.GetFullPath(candidate);
			if(!fullPath.StartsWith(basePath, StringComparison.OrdinalIgnoreCase))
				throw new IOException("The path '" + candidate + "' lies outside of '" + baseDir + "'.");
			// The check applies to the resolved path, but the caller gets the unresolved candidate
			// back.
			return candidate;
		}
	}
}
