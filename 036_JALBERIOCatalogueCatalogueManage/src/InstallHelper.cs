/*
 * Installer run as a setup custom action during installation, marked by RunInstaller. Install
 * reads the targetdir, packagePath and dbPath parameters and resolves the last two under the
 * target directory. It then adds each matching package file in that directory to the catalogue at
 * the database path. If a parameter or the directory is missing, it shows a warning instead.
 */
using System;
using System.Collections;
using System.Configuration;
using System.Configuration.Install;
using System.Windows.Forms;
using System.ComponentModel;
using System.IO;
using JALBERIO.Catalogue.FS;
using JALBERIO.Catalogue;

namespace JALBERIO.Catalogue.CatalogueManager
{		
	[RunInstaller(true)]
	public class InstallHelper : System.Configuration.Install.Installer
	{
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		
		public InstallHelper()
		{
			// This call is required by the Designer.
			InitializeComponent();
		}
		
		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if( components != null )
					components.Dispose();
			}
			base.Dispose( disposing );
		}
		public override void Install (IDictionary stateSaver)
		{
			// The base call runs any nested installers before the packages are imported.
			base.Install (stateSaver);

			string targetDir = Context.Parameters["targetdir"];
			string importPath =Context.Parameters["packagePath"];
			string dbPath=Context.Parameters["dbPath"];

			if((importPath!=null)&&(dbPath!=null))
			{
				string dbDir=Path.Combine(targetDir,dbPath);
				string packageDirPath=Path.Combine(targetDir,importPath);
				if(Directory.Exists(packageDirPath))
				{
					ICatalogue catalogue=new JALBERIO.Catalogue.FS.Catalogue(dbDir);
					foreach (string file in Directory.GetFiles(packageDirPath)) 
					{
						// This is a plain, case-sensitive suffix test without a dot, so "abccn2o"
						// also matches. GetFiles lists only the top level, so subfolders are
						// ignored.
						if(file.EndsWith("cn2o")||file.EndsWith("dbe"))
							catalogue.Add(file);
					}
				}
				else
				{
					MessageBox.Show("The directory for the packages to install doesn't exist","Error",MessageBoxButtons.OK,MessageBoxIcon.Warning);
				}
			}
			else
			{
				MessageBox.Show("The target directory has not been specified in the setup project","Error",MessageBoxButtons.OK,MessageBoxIcon.Warning);
			}
		}		

		private void InitializeComponent ()
		{
			components = new System.ComponentModel.Container();
		}
	}
}
