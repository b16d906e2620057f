/*
 * Maps image names to embedded resource names and loads bitmaps lazily from SourceAssembly through
 * a ResourceManager. The first FromName call for a name replaces the stored resource name with the
 * loaded bitmap, made transparent on white, so later calls return that same Bitmap. SourceAssembly
 * must be set before any lookup. The resource manager is created on first need from
 * ResourceAssemblyName, or from the assembly's simple name when that is unset.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Reflection;
using System.Resources;

namespace JALBERIO.Skin.Core
{
	public class SkinImageFactory
	{
		private Hashtable mTable = new Hashtable();
		private ResourceManager mResManager;
		private Assembly mAssembly;
		private string mAssemblyName;

		public void Add (string name, string fileName)
		{
			if (name == null || name.Length == 0)
			{
				throw new ArgumentNullException("name cannot be null or zero length string.");
			}
			if (fileName == null || fileName.Length == 0)
			{
				throw new ArgumentNullException("fileName cannot be null or zero length string.");
			}
			// A name can be added only once, until Clear empties the table.
			if (mTable.ContainsKey(name))
			{
				throw new ArgumentException("name already added to SkinImageFactory.");
			}

			mTable.Add(name, fileName);
		}

		public Bitmap FromName (string name)
		{
			if (mAssembly == null)
			{
				throw new InvalidOperationException("Please assign a valid assembly to SkinImageFactory before using this method.");
			}
			if (!mTable.ContainsKey(name))
			{
				throw new ArgumentException(name + " not found inside SkinImageFactory.");
			}

			object defVal = mTable[name];

			if (defVal.GetType() == typeof(Bitmap))
			{
				return (Bitmap)defVal;
			}

			if (mResManager == null)
			{
				CreateResourceManager();
			}

			Bitmap image = (Bitmap)mResManager.GetObject((string)defVal);
			if (image != null)
			{
				image.MakeTransparent(Color.White);
				mTable[name] = image;
				return image;
			}

			throw new ArgumentException(string.Format("{0} has not a valid associated resource, cannot create bitmap from internal embedded resources.", name));
		}

		/// <summary>
		/// Works like FromName but neither stores nor makes transparent the loaded bitmap, and
		/// returns null when the resource yields nothing; a name that FromName already loaded
		/// returns that stored transparent bitmap.
		/// </summary>
		public Bitmap GetHeaderImage(string name)
		{
			if (mAssembly == null)
			{
				throw new InvalidOperationException("Please assign a valid assembly to SkinImageFactory before using this method.");
			}
			
			object defVal = mTable[name];

			if (defVal.GetType() == typeof(Bitmap))
			{
				return (Bitmap)defVal;
			}

			if (mResManager == null)
			{
				CreateResourceManager();
			}

			Bitmap image = (Bitmap)mResManager.GetObject((string)defVal);
			if (image != null)
			{              
				return image;
			}

			return null;
		}

		/// <summary>
		/// A ResourceAssemblyName set earlier is kept; otherwise the assembly's simple name becomes
		/// the resource base name.
		/// </summary>
		private void CreateResourceManager ()
		{
			if (mAssemblyName == null)
			{
				mAssemblyName = mAssembly.GetName().Name;
			}
			mResManager = new System.Resources.ResourceManager(mAssemblyName, mAssembly);
		}

		public Assembly SourceAssembly
		{
			get {return mAssembly;}
			set {mAssembly = value;}
		}

		/// <summary>
		/// Drops all names and stored bitmaps and forces a new resource manager;
		/// ResourceAssemblyName is cleared as well, but SourceAssembly is kept.
		/// </summary>
		public void Clear()
		{
			mTable=null;
			mTable=new Hashtable();
			mResManager = null;
			mAssemblyName = null;
		}

		public string ResourceAssemblyName
		{
			get {return mAssemblyName;}
			set {mAssemblyName = value;}
		}
	}

}
