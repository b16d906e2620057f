/*
 * Loads value-converter plug-ins from DLLs on disk and keeps one instance per reference string in
 * a static table shared by the whole process. Load finds the DLL through ProbeAssembly and reads
 * its EntryPoint attribute to pick the class. It then creates that class, hands it the item that
 * Provider returns for the reference, and stores it. GetConverter, GetConverterFromName and
 * Contains then read that table. Set Provider before Load, since Load only looks up an item when a
 * provider is present.
 */
using System;
using System.IO;
using System.Reflection;
using JALBERIO.Common.Items;
using System.Collections;
using System.Configuration;
using JALBERIO.Common.Items.Providers;

namespace JALBERIO.Skin.Core
{
	public class CustomEnumsFactory
	{
		const string CONVERTERS_FOLDER = "valueConvertersFolder";
		/// <summary>
		/// Maps a reference to its ValueConverterBase; it is filled only by Load and emptied only
		/// by Clear.
		/// </summary>
		static Hashtable mTable = new Hashtable();

		public static void Load(string converterName, string reference )
		{
			if (converterName == null || converterName == string.Empty)
			{
				throw new ArgumentNullException("converterName cannot be null or empty.");
			}

			if (reference == null || reference == string.Empty)
			{
				throw new ArgumentNullException("reference cannot be null or empty.");
			}

			// The table is keyed by reference, not by converterName, so loading the same converter
			// under two references probes the DLL twice and stores two separate instances; a
			// repeated reference returns early and the first instance is kept.
			if (mTable.ContainsKey(reference))
				return;

			Assembly assembly = ProbeAssembly(converterName);

			if (assembly == null)
			{
				throw new TypeLoadException(string.Format("Skin requires a {0} value converter, but can't find any assembly that implements it.", converterName));
			}

			// Checking EntryPoint attribute to figure out how to instantiate it.
			EntryPointAttribute entryPointAttribute = null;
			// Only the first EntryPoint attribute is used; its Name is the full type name looked
			// up in the assembly.
			object[] obj = assembly.GetCustomAttributes(typeof(EntryPointAttribute), false);
			if (obj.Length != 0)
			{
				entryPointAttribute = (EntryPointAttribute)obj[0];
			}

			if (entryPointAttribute == null)
			{
				throw new TypeLoadException(string.Format("{0} misses attribute EntryPoint can't detect entry point class.", assembly.FullName));
			}

			Type type = assembly.GetType(entryPointAttribute.Name);

			ValueConverterBase o = (System.Activator.CreateInstance( assembly.GetType(entryPointAttribute.Name) )) as ValueConverterBase;

			IItem item = null;
			// Without a provider the converter is initialised with a null item.
			if( mProvider != null )
			{
				item = mProvider.RetrieveItem( reference );
			}

			o.Initialize( converterName, item, Provider );
			
			mTable.Add(reference, o);
		}

		public static ValueConverterBase GetConverter(string reference )
		{
			return mTable[ reference ] as ValueConverterBase;
		}

		public static ValueConverterBase GetConverterFromName( string converterName )
		{
			// Returns the first match in Hashtable enumeration order, which is not defined, so
			// when several references share one converter name any of their instances may come
			// back.
			foreach( ValueConverterBase converter in mTable.Values )
			{
				if( converter.Name == converterName )
				{
					return converter;
				}
			}
			return null;
		}

		public static void Clear()
		{
			mTable.Clear();
		}

		private static IDataProvider mProvider;
		public static IDataProvider Provider
		{
			get{ return mProvider; }
			set{ mProvider = value; }
		}

		public static bool Contains(string reference )
		{
			return mTable.ContainsKey(reference);
		}


		private static Assembly ProbeAssembly( string converterName )
		{
			// Tries three locations in order, loads the first DLL that exists and skips the later
			// stages. For converterName "Temp" and base folder C:\App, stage 0 checks
			// C:\App\Temp.dll.
			string appPath = AppDomain.CurrentDomain.BaseDirectory;
			int stage = 0;
			while( stage < 3 )
			{
				string dllPath = null, converterFolder = null;
				switch( stage )
				{
					#region Probe the converter dlls from the appPath folder 
					case 0:
						{
							dllPath = Path.Combine( appPath, converterName ) + ".dll";
							break;
						}
					#endregion
					#region Probe the converter dlls from the folder mentioned in the "valueConvertersFolder" key. 
					case 1:
						{
							// A relative folder from appSettings is taken under the base
							// directory; an absolute one wins, because Path.Combine returns the
							// second path when it is rooted. With valueConvertersFolder set to
							// "Conv", stage 1 checks C:\App\Conv\Temp.dll.
							converterFolder = ConfigurationManager.AppSettings[ CONVERTERS_FOLDER ];
							if( converterFolder != null )
							{
								converterFolder = Path.Combine( converterFolder, converterName ) + ".dll";

								dllPath = Path.Combine( appPath, converterFolder );
							}
							break;
						}
					#endregion
					#region Probe the converter dlls from the folder mentioned in the Converter Name
					case 2:
						{
							// Here the appSettings key is the converter name itself, so each
							// converter can point at its own folder.
							converterFolder = ConfigurationManager.AppSettings[ converterName ];
							if( converterFolder != null )
							{
								converterFolder = Path.Combine( converterFolder, converterName ) + ".dll";

								dllPath = Path.Combine( appPath, converterFolder );
							}
							break;
						}
					#endregion
				}

				if( dllPath != null )
				{
					if( File.Exists( dllPath ) )
					{
						Assembly assembly = Assembly.LoadFile( dllPath );
						return assembly;
					}
				}
				stage++;
			}
			return null;
		}
	}
}
