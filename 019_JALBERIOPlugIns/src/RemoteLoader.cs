using System;
using System.IO;
using System.Reflection;
using System.Diagnostics;

namespace JALBERIO.PlugIns
{
  /// <summary>
  /// RemoteLoader is an helper class used to load plugIns into a separated
  /// AppDamain 
  /// to the remoteLoader.
  /// </summary>
  public class RemoteLoader : MarshalByRefObject
  {
		/// <summary>
		/// in plugins directory there can be more than one plug-ins we want to
		/// load just one and not put all in the same AppDomain.
		/// For this reason we pass via ctor the name of the plugIn and set this
		/// essential information to create a specific plugInObject.
		/// In case of success we returns a remote IPlugInInfo object and we order
		/// the RemoteLoader to create an instance of the plugIn.
		/// </summary>

		private string plugInClassName;		
		private Assembly assembly;
		private Type plugInClassType;
		private IPlugInInfo _plugInManager;
		/// <summary>
		/// override InitializeLifetimeService so to allow infinite lifetime
		/// </summary>
		/// <returns></returns>
		public override Object InitializeLifetimeService()
		{
			// Returning null gives this loader an infinite lease, so it lives as long as its
			// AppDomain and needs no sponsor.
			return null;
		}
		/// <summary>
		/// This method allow the PlugInAppDomain loads a plugIn dll and get the
		/// relative IPlugInInfo object.
		/// The method returns true if all is ok.
		/// </summary>
		/// <param name="plugInDllName"></param>
		/// <returns></returns>
		public bool loadPlugInDll(string plugInDllName)
		{
			// A loader holds one plug-in only; a second load call on the same instance returns
			// false without touching the first.
			if (_plugInManager != null) return false;
			try
			{
				FileInfo fileInfo = new FileInfo(plugInDllName);
				// Strips the extension to get an assembly name, e.g. "C:\p\FooPlugIn.dll" gives
				// "FooPlugIn"; Load then resolves it through the domain's probing paths, not the
				// full path given.
				string shortDllName = fileInfo.Name.Replace(fileInfo.Extension,"");
				string plugInName = getPlugInNameFromDllFileName(plugInDllName);
				//load plugIn dll file into the current AppDomain
				this.assembly = AppDomain.CurrentDomain.Load(shortDllName);
				//iterate through all type of this plugIn and looking for the
				//IPlugInInfo interface implemented..
				Type [] typeArray = assembly.GetExportedTypes();
				for (int i=0;i<typeArray.Length;i++)
				{
					Type theType = typeArray[i];
					string sTypeName = theType.ToString();
					// Keeps only the text after the last dot, so any namespace whose type is named
					// PlugInInfo matches.
					sTypeName = sTypeName.Substring(sTypeName.LastIndexOf(".")+1);
					if (sTypeName.CompareTo("PlugInInfo") == 0)
					{
						//found interface... get plugInObject
						object oPlugInManager = Activator.CreateInstance(theType);
						if (oPlugInManager is IPlugInInfo)
						{
              string sPlugInClass = theType.ToString();
              // The plug-in class is expected in the same namespace as PlugInInfo, e.g.
              // "A.B.PlugInInfo" leads to "A.B.PlugIn".
              sPlugInClass = sPlugInClass.Substring(0,sPlugInClass.LastIndexOf("."));
              plugInClassName = sPlugInClass+ ".PlugIn";                         
              this._plugInManager = (IPlugInInfo) oPlugInManager;
							return true;
						}
						else return false;
					}
				}	//for
			}
      catch (Exception e)
			{
				string message =String.Format("{0} is not a valid plug-in. Error: {1}",plugInDllName,e.Message);
				Trace.WriteLine(message);
				// Any failure is logged and rethrown as a plain Exception carrying only the
				// message, so the original exception type is lost to the caller.
				throw new Exception(message);
			}
			// Reached when no exported type is named PlugInInfo.
			return false;
		}
    /// <summary>
    /// retrieve the plugIn manager
    /// </summary>
    public IPlugInInfo plugInManager
    {
      get
      {
        return _plugInManager;
      }
    }

		/// <summary>
		/// last step to create a PlugIn object
		/// </summary>
		/// <returns></returns>
		public IPlugIn createPlugInInstance()
		{
			IPlugIn plugIn = null;
			if (assembly != null)
			{
				// The resolved type is cached, so later calls skip the scan and create a new
				// instance each time.
				if (plugInClassType == null)
				{
					//iterate through all type of this plugIn and looking for the
					//plugIn class
					Type [] typeArray = assembly.GetExportedTypes();
					for (int i=0;i<typeArray.Length;i++)
					{
						Type theType = typeArray[i];
						// Compares full type names; with no match plugInClassType stays null and
						// the method returns null.
						if (theType.ToString().CompareTo(plugInClassName) == 0)
						{
							plugInClassType = theType;          
						}
					}
				}
			}
			// Also null when loadPlugInDll never succeeded, since assembly is then unset.
			if (plugInClassType != null)
			{
				object oPlugIn = Activator.CreateInstance(plugInClassType);
				if (oPlugIn is IPlugIn)
					plugIn = (IPlugIn) oPlugIn;
			else
			{
				Trace.WriteLine("Error in PlugIn implementation: each plugIn has to implement IPlugIn interface");
			}
			}
			return plugIn;
		}

		#region utility method
		/// <summary>
		/// plug-in dll file name takes the form of X:\directoryProgett\...plugIns\<PLUGINName>PlugIn.dll
		/// so we cut PlugIn.dll and the path (X:\directoryProgett\...).
		/// </summary>
		/// <param name="dllFileName"></param>
		/// <returns>the plugin name</returns>
		internal static string getPlugInNameFromDllFileName(string dllFileName)
		{
			Int32 ind1 = dllFileName.LastIndexOf("\\")+1;			//trova \\
			string plugInName = dllFileName.Substring(ind1);	//<PLUGINName>PlugIn.dll
			// Removes every occurrence, not just a suffix, and is case sensitive, so a file named
			// "Foo.dll" comes back unchanged as "Foo.dll".
			plugInName = plugInName.Replace("PlugIn.dll","");	//removing
			return plugInName;				//<PLUGINName> 
		}
		#endregion
	}
}
