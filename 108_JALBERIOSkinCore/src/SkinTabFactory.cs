/*
 * Loads tab plug-in DLLs and creates SkinTabBase instances from them. Load probes for the DLL,
 * reads its EntryPoint attribute and caches the resolved Type under the assembly name in a static
 * table. CreateTab later instantiates that type and calls Initialize, falling back to a
 * PlaceholderSkinTab when the name is null or was never loaded. Load must therefore run for a name
 * before CreateTab can return its real tab.
 */
using System;
using System.IO;
using System.Reflection;
using JALBERIO.Common.Items;
using System.Collections;
using System.Configuration;

namespace JALBERIO.Skin.Core
{
	public class SkinTabFactory
	{
		const string EXTENSION_FOLDER = "extensionsFolder";
		static Hashtable mLoadedTypes = new Hashtable();

		public static void Load(string assemblyName)
		{
			if( assemblyName == null || assemblyName == string.Empty )
			{
				throw new ArgumentNullException( "assemblyName cannot be null or empty." );
			}

			// A name already in the table returns at once; a failed Load stores nothing, so the
			// next call probes again.
			if( mLoadedTypes.ContainsKey( assemblyName ) )
				return;

			Assembly assembly = ProbeAssembly( assemblyName );

			if( assembly == null )
			{
				throw new TypeLoadException( string.Format( "Tab requires {0} external plug-in, but can't find any assembly that implements it.",assemblyName ) );
			}

			// Checking EntryPoint attribute to figure out how to instantiate it.
			EntryPointAttribute entryPointAttribute = null;
			object[] obj = assembly.GetCustomAttributes( typeof( EntryPointAttribute ), false );
			if( obj.Length != 0 )
			{
				entryPointAttribute = (EntryPointAttribute)obj[ 0 ];
			}

			if( entryPointAttribute == null )
			{
				throw new TypeLoadException( string.Format( "{0} misses attribute EntryPoint can't detect entry point class.", assembly.FullName ) );
			}

			// Only a type found in the assembly is cached; a missing one throws with the type
			// name, assembly name and full assembly name in the message.
			Type type = assembly.GetType( entryPointAttribute.Name );

			if( type != null )
			{
				mLoadedTypes.Add( assemblyName, type );
			}
			else
			{
				throw new TypeLoadException( string.Format( "Can't load type {0} on {1} in {2}",entryPointAttribute.Name, assemblyName, assembly.FullName ) );
			}
		}

		public static SkinTabBase CreateTab( string assemblyName, SkinBase skin, Tab tab )
		{
			if( assemblyName == null )
			{
				return CreatePlaceholder( skin, tab );
			}

			Type type = (Type)mLoadedTypes[ assemblyName ];
			if( type == null )
			{
				return CreatePlaceholder( skin, tab );
			}
			// The type is created through its public parameterless constructor, and it must derive
			// from SkinTabBase.
			SkinTabBase skinTab = System.Activator.CreateInstance( type ) as SkinTabBase;
			skinTab.Initialize( skin, tab );
			return skinTab;
		}

		public static SkinTabBase CreatePlaceholder( SkinBase skin, Tab tab )
		{
			SkinTabBase skinTab = new PlaceholderSkinTab();
			skinTab.Initialize( skin, tab );
			return skinTab;
		}

		private static Assembly ProbeAssembly( string extensionName )
		{
			// The search has three stages: the base directory, then the folder in the
			// extensionsFolder setting, then a folder stored under the extension's own name; the
			// first existing DLL is loaded. For "Charts" with extensionsFolder "Ext" under C:\App,
			// stage 1 checks C:\App\Ext\Charts.dll.
			string appPath = AppDomain.CurrentDomain.BaseDirectory;
			int stage = 0;
			while( stage < 3 )
			{
				string dllPath = null, extensionFolder = null;
				switch( stage )
				{
					#region Probe the extension dlls from the appPath folder 
					case 0:
					{
						dllPath = Path.Combine( appPath, extensionName ) + ".dll";
						break;
					}
					#endregion
					#region Probe the extension dlls from the folder mentioned in the "extensionsFolder" key. 
					case 1:
					{
						extensionFolder = ConfigurationManager.AppSettings[ EXTENSION_FOLDER ];
						if( extensionFolder != null )
						{
							extensionFolder = Path.Combine( extensionFolder, extensionName ) + ".dll";
							dllPath = Path.Combine( appPath, extensionFolder );
						}
						break;
					}
					#endregion
					#region Probe the extension dlls from the folder mentioned in the Extension Name
					case 2:
					{
						// Relative folders land under the base directory; a rooted one replaces
						// it, because Path.Combine keeps the second path when it is rooted.
						extensionFolder = ConfigurationManager.AppSettings[ extensionName ];
						if( extensionFolder != null )
						{
							extensionFolder = Path.Combine( extensionFolder, extensionName ) + ".dll";

							dllPath = Path.Combine( appPath, extensionFolder );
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
