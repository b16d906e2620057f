/*
 * Supplies a fixed, in-memory ICatalogue whose getters build fresh objects on each access instead
 * of reading packages. Categories yields five named categories. Add, Remove and Update do nothing,
 * and Skins, Version and the two-key indexer return null. Each Skins holds three Skin objects
 * whose Serial and Name embed their hash code. Each Skin's Medias holds one compiled-skin entry,
 * which the Medias indexer narrows by subtype into a one-item set.
 */
using System;
using System.Collections;
using System.IO;

namespace JALBERIO.Catalogue.Dummy
{
	public class Catalogue : ICatalogue
	{
		public ISkins this[string programID, string applicationID]
		{
			get { return null; }
		}

		#region ICatalogue Members

		public event Updated CatalogueUpdated;
		/// <summary>
		/// A new Categories, with new Category objects, is built on every read, so two reads never
		/// return the same instance.
		/// </summary>
		public ICategories Categories
		{
			get { 
				return new Categories();
			}
		}

		public  void Remove(string serial)
		{
		}

		public  void Update(Stream package)
		{
		}

		void ICatalogue.Update(string package)
		{
		}

		public string Version
		{
			get { return null; }
		}

		public  void Add(string package)
		{
		}

		void ICatalogue.Add(Stream package)
		{
		}

		public EProtocol SelectedProtocol
		{
			// Always reports LON. The setter discards the value, so an assignment has no visible
			// effect.
			get { return EProtocol.LON; }
			set { }
		}

		public ISkins Skins
		{
			get { return null; }
		}

		#endregion
	}

	internal class Categories : ICategories
	{
		private ICategory[]		categories = null;
		public Categories()
		{
			categories = new ICategory[5]{	new Category("Boiler"), 
											new Category("Fan Coil"),
											new Category("Chiller"),
											new Category("Air Handling Unit"),
											new Category("Compressor")};
		}

		#region ICategories Members

		public ICategory this[int index]
		{
			get { return categories[index]; }
		}
		public int Count
		{
			get { return categories.Length; }
		}

		#endregion

		#region IEnumerable Members

		public IEnumerator GetEnumerator()
		{
			return categories.GetEnumerator();
		}

		#endregion
	}

	internal class ApplicationIDs : IApplicationIDs
	{
		/// <summary>
		/// Static and seeded with 12, so all instances draw from one shared sequence and the series
		/// of sizes repeats from run to run.
		/// </summary>
		static Random rnd = new Random(12);
		IApplication[] applicationsIDs = null;
		public ApplicationIDs()
		{
			
			// Next(7) yields 0 through 6, so an instance may be empty. For example, a draw of 0
			// gives Count 0 and an enumerator with no items.
			int size = rnd.Next(7);
			applicationsIDs = new IApplication[size];
			for(int i = 0; i < applicationsIDs.Length; i++)
				applicationsIDs[i] = new CApplicationID();
		}

		#region IApplicationIDs Members

		public IApplication this[int index]
		{
			get { return applicationsIDs[index]; }
		}
		public int Count
		{
			get { return applicationsIDs.Length; }
		}

		#endregion

		#region IEnumerable Members

		public IEnumerator GetEnumerator()
		{
			return applicationsIDs.GetEnumerator();
		}

		#endregion
	}

	internal class CApplicationID : IApplication
	{

		public CApplicationID()
		{
		}

		#region IApplication Members

		public string ApplicationID
		{
			// Built from the object's hash code, so the ID stays stable for one instance while
			// separate instances usually get different text.
			get { return "ApplicationID " + GetHashCode(); }
		}


		public ISkins Skins
		{
			// Each read creates a new Skins, so the three skins and their serials usually differ
			// from one call to the next.
			get { return new Skins();}
		}

		public System.Drawing.Image Image
		{
			get { return null; }
		}

		public System.Drawing.Image Icon
		{
			get { return null; }
		}

		#endregion
	}

	internal class Skins : ISkins
	{
		ISkin[] skins = null;
		public Skins()
		{
			skins = new ISkin[3] {new Skin(), new Skin(), new Skin()};
		}

		#region ISkins Members

		public ISkin this[int index]
		{
			get { return skins[index]; }
		}

		/// <summary>
		/// Lookup by serial always returns null. Only positional access reaches the three skins.
		/// </summary>
		ISkin JALBERIO.Catalogue.ISkins.this[string serial]
		{
			get { return null; }
		}

		public int Count
		{
			get { return skins.Length; }
		}

		#endregion

		#region IEnumerable Members

		public IEnumerator GetEnumerator()
		{
			return skins.GetEnumerator();
		}

		#endregion
	}

	internal class Skin : ISkin
	{
		public Skin()
		{
		}

		#region ISkin Members

		public IProfiles Profiles
		{
			get { return null; }
		}

		public IApplicationIDs AppIDs
		{
			get {return null;}
		}

		public string Description
		{
			get { return "Descr";}
		}

		public IMedias Medias
		{
			get { return new Medias() ;}
		}

		public System.Drawing.Image Image
		{
			get { return null;}
		}

		public System.Drawing.Image Icon
		{
			get { return null; }
		}
 
		public string DocumentationFile
		{
			get{ return null; }
		}

		public string Serial
		{
			get { return "Serial " +  GetHashCode(); }
		}

		public string Culture
		{
			get { return null; }
		}

		public string Author
		{
			get { return "Mara Fenwick"; }
		}

		public IDevices Devices
		{
			get { return null; }
		}

		public string Name
		{
			get { return "Skin " + GetHashCode() + " Name" ;}
		}

		public string Revision
		{
			get { return "Revision"; }
		}

		public EProtocol Protocol
		{
			get { return EProtocol.LON ;}
		}

		public ICategory Category
		{
			get { return null; }
		}

		public string Model
		{
			get { return null; }
		}
		#endregion
	}

	internal class Medias : IMedias
	{
		IMedia[] medias = null;
		/// <summary>
		/// True only for the single-item sets made by the private constructor. In those sets, every
		/// subtype resolves to element zero.
		/// </summary>
		bool bOmogeneous = false;
		public Medias()
		{
			// Three slots are allocated and only slot zero is filled. The subtype indexer maps
			// slots 0, 1 and 2 to SKIN_COMPILED, DEV_DEP_UOM and DEV_IND_UOM.
			medias = new IMedia[3];
			medias[0] = new Media(".skc", EMediaSubType.SKIN_COMPILED);
			bOmogeneous = false;

		}
		
		Medias(IMedia[] medias)
		{
			bOmogeneous = true;
			this.medias = medias;
		}

		#region IMedia Members

		public IMedias this[EMediaSubType subType]
		{
			get
			{
				IMedia media = null;
				// Trace: on the public instance, SKIN_COMPILED picks the .skc media and wraps it
				// in a one-element homogeneous Medias. Asking that result for DEV_DEP_UOM still
				// returns the .skc media. On the public instance, DEV_DEP_UOM reaches an empty
				// slot and returns null. GENERIC, the documentation subtypes and IMAGE also return
				// null, through the default case.
				if(bOmogeneous) media = medias[0];
				else
				{
					switch(subType)
					{
						case EMediaSubType.SKIN_COMPILED :
							media = medias[0];
							break;
						case EMediaSubType.DEV_DEP_UOM :
							media = medias[1];
							break;
						case EMediaSubType.DEV_IND_UOM :
							media = medias[2];
							break;
						default : return null;
					}
				}
				if(media == null) return null;
				IMedia[] arMedia = {media};
				return new Medias(arMedia);
			}
		}

		IMedia JALBERIO.Catalogue.IMedias.this[int index]
		{
			get { return medias[index]; }
		}

		public int Count
		{
			get { return medias.Length; }
		}

		#endregion

		#region IEnumerable Members

		public IEnumerator GetEnumerator()
		{
			return null;
		}

		#endregion
	}

	internal class Media : IMedia
	{
		string fullPath = null;
		EMediaSubType subType;
		public Media(string fullPath, EMediaSubType subType)
		{
			this.fullPath = fullPath;
			this.subType = subType;
		}

		#region IMedia Members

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

		public Stream GetMedia()
		{
			// The caller receives the reader's underlying file stream and takes over closing it.
			StreamReader stream = new StreamReader(fullPath);
			return stream.BaseStream;
		}

		#endregion
	}
}
