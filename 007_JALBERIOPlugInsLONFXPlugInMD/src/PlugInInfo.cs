/*
 * Describes the MD LON plug-in to the host and decides which devices it can serve. Construction
 * registers the instance as the single theOne, which PlugIn relies on for info and images. A
 * device is accepted only if it answers a ping, reports the expected file count, and reports every
 * file ID in the same order as MDLonConstants.filesInfo. The explicit interface members hand each
 * call straight to the CommGalvoZoPlugInInfo base.
 */
using System;
using JALBERIO.PlugIns;
using System.IO;
using JALBERIO.PlugIns.LON;
using JALBERIO.Network.LON;
using System.Drawing;
using System.Windows.Forms;

namespace JALBERIO.PlugIns.LON.FXPlugIn.MD
{
    public class PlugInInfo: CommGalvoZoPlugInInfo,  ILonPlugInInfo, IPlugInInfo, IDisposable
    {
		internal static PlugInInfo theOne = null;
		private MDDeviceDiscoveryContraints devConstraints = null;

		#region IPlugInInfo Members

		public string getShortDescription()
		{
			return "MD-20 LON plug-in";
		}

		#endregion

		#region ILonPlugInInfo Members
		protected override string getPlugInImageRootPath()
		{
			// CodeBase is a file URI. Taking its LocalPath and then the directory gives the folder
			// that holds this assembly.
			string codebaseDirectory = new Uri(System.Reflection.Assembly.GetExecutingAssembly().CodeBase).LocalPath;
			string result = Path.GetDirectoryName(codebaseDirectory);
			return result;
		}

		public int nMaxActiveInstances
		{
			get { return 20; }
		}

		#endregion


		#region IPlugInInfo Members

		public string version
		{
			get 
			{
				System.Reflection.Assembly assembly = System.Reflection.Assembly.GetExecutingAssembly(); 
				// An assembly full name is comma-separated with the version as its second part.
				// Replacing = and trimming gives text of the form Version followed by the number.
				string[] components = assembly.FullName.Split(",".ToCharArray());
				string version = components[1].Replace("=", " ");
				return version.Trim(); 
			}
		}

		#endregion
		
		/// <summary>
		/// A second construction in the same application domain throws, so theOne keeps pointing at
		/// the first instance.
		/// </summary>
		public PlugInInfo()
		{
			if (theOne != null)
				throw new Exception("Only one instance per application domain is allowed");

			PlugInInfo.theOne = this;
		}

		~PlugInInfo()
		{
		}

		private readonly string[] _supportedProgramID = new string[] {};

		/// <summary>
		/// Creates a new PlugIn and keeps it only if it attaches to the given neuron ID. Otherwise
		/// the plug-in is disposed and null is returned.
		/// </summary>
		public override ILonPlugIn launchByNID(string neuronID)
		{
			ILonPlugIn lonPlugIn = (ILonPlugIn)new PlugIn();

			if (!lonPlugIn.attachToNID(neuronID))
			{
				((IDisposable)lonPlugIn).Dispose();
				lonPlugIn = null;
			}

			return lonPlugIn;
		}

		public override bool canSearchByNID
		{
			get { return true; }
		}

		public override bool AutoUpdateCatalogSupported
		{
			get { return true; }
		}

		public override string[] supportedApplicationExtensions
		{
			get { return new string[] { "apd" }; }
		}

		/// <summary>
		/// Returns false at the first check that fails. For example, a device reporting 8 files
		/// whose file 3 has any ID other than 0xEFFE is rejected.
		/// </summary>
		protected override bool canWeHandleThisDevice(ILonNetworkDevice device)
		{
			bool bResult = device.ping();
			if (!bResult)
				return false;

			// Created on first use and reused for later checks.
			if (devConstraints == null)
				devConstraints = new MDDeviceDiscoveryContraints();

			bResult = device.filesCount == devConstraints.nFiles;
			if (!bResult)
				return false;

			for (int i = 0; i < devConstraints.nFiles; i++)
			{
				bResult = device.getFileID(i) == MDLonConstants.filesInfo[i].fileID;
				if (!bResult)
					return false;
			}
			return true;
		}

		protected override string[] supportedProgramID
		{
			get { return _supportedProgramID; }
		}

		/// <summary>
		/// Loads the resource named res. followed by the file name. On any failure it shows a
		/// message box and returns null, so callers must handle a null image.
		/// </summary>
		internal static Image getEmbeddedImage(string imageFileName)
		{
			try
			{
				System.Reflection.Assembly asm = System.Reflection.Assembly.GetExecutingAssembly();
				Stream stream = asm.GetManifestResourceStream("res." + imageFileName);
				Image image = new Bitmap(stream);
				return image;
			}
			catch
			{
				MessageBox.Show("Error accessing embedded resources " + imageFileName);
			}
			return null;
		}


		#region ILonPlugInInfo Members


		bool ILonPlugInInfo.canHandlePID(string a)
		{
			return base.canHandlePID(a);
		}

		bool ILonPlugInInfo.searchByNID(string a, bool b)
		{
			return base.searchByNID(a, b);
		}

		ILonPlugIn ILonPlugInInfo.launchByPID(string a, string b)
		{
			return  base.launchByPID(a, b);
		}

		bool ILonPlugInInfo.invalidateCachedDevice(string a)
		{
			return base.invalidateCachedDevice(a);
		}

		string ILonPlugInInfo.CatalogPath
		{
			get { return base.CatalogPath; }
			set { base.CatalogPath = value; }
		}

		bool ILonPlugInInfo.AutoUpdateCatalog
		{
			get { return base.AutoUpdateCatalog; }
			set { base.AutoUpdateCatalog = value; }
		}

		#endregion

		#region IPlugInInfo Members

		string IPlugInInfo.getImagePath(ImageType a)
		{
			return base.getImagePath(a);
		}

		void IPlugInInfo.dump()
		{
			base.dump();
		}

		int IPlugInInfo.nActiveInstances
		{
			get { return base.nActiveInstances; }
		}

		#endregion

		#region IDisposable Members

		void IDisposable.Dispose()
		{
			base.Dispose();
		}

		#endregion
	}
}
