/*
 * Installer component that acts on two events. After installation it imports catalog add-ons
 * shipped in a CatalogAddOns folder beside the assembly into a types catalog under Program Files.
 * After uninstallation it deletes the user's CommGalvoZoExpress application data folder. Each
 * add-on is a subfolder holding a files.lst, and each is passed to NetworkManager.ImportCatalog.
 * Import failures and a missing add-ons folder only raise warning boxes, so installation still
 * completes.
 */
using System;
using System.ComponentModel;
using System.Configuration.Install;

namespace CommGalvoZoExpress
{
	/// <summary>
	/// RunInstaller(true) lets the installation tooling find and run this class's install and
	/// uninstall actions.
	/// </summary>
	[RunInstaller(true)]
	public class CustomInstaller : Installer
	{
		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.IContainer components = null;

		public CustomInstaller()
		{
			// This call is required by the Designer.
			InitializeComponent();
			// Both handlers are attached here so they exist before the installer framework raises
			// its events.
			AfterUninstall += new System.Configuration.Install.InstallEventHandler(CustomInstaller_AfterUninstall);
			AfterInstall += new InstallEventHandler(CustomInstaller_AfterInstall);
		}
		private void CustomInstaller_AfterInstall(object sender, System.Configuration.Install.InstallEventArgs e)
		{
			// load assembly
			System.Reflection.Assembly asm = System.Reflection.Assembly.GetExecutingAssembly();
			// Add-ons are located relative to the installed assembly's own folder, not the current
			// working directory.
			System.IO.FileInfo fInfo = new System.IO.FileInfo(asm.Location);
			string strCurDir = fInfo.Directory.FullName;
			// The catalog target is fixed relative to Program Files and does not come from the
			// user settings.
			string strFilesFolder = (string)Environment.GetFolderPath(Environment.SpecialFolder.ProgramFiles);
			string targetCatalogPath = System.IO.Path.Combine(strFilesFolder, @"JALBERIO\LON\Types");
			string strAddOnsFolder = System.IO.Path.Combine(strCurDir, "CatalogAddOns");
			if (strAddOnsFolder != null)
			{
				if (System.IO.Directory.Exists(strAddOnsFolder))
				{
					// One NetworkManager serves every import and is disposed once all subfolders
					// have been processed.
					NetworkManager networkMgr = new NetworkManager("mainGUI");
					networkMgr.CatalogPath = targetCatalogPath;
					string[] addOnsDir = System.IO.Directory.GetDirectories(strAddOnsFolder);
					foreach (string addOnDir in addOnsDir)
					{
						// Only subfolders containing files.lst count as add-ons; any other
						// subfolder is skipped without a message.
						string listOfFiles = System.IO.Path.Combine(addOnDir,"files.lst");
						if(System.IO.File.Exists(listOfFiles))
						{
							// A false return from ImportCatalog triggers a warning naming the list
							// file, and the loop then moves on to the next add-on.
							if(!networkMgr.ImportCatalog(listOfFiles))
								System.Windows.Forms.MessageBox.Show(string.Format("Failed to import catalog ADD-ON {0}",listOfFiles),"Error",System.Windows.Forms.MessageBoxButtons.OK,System.Windows.Forms.MessageBoxIcon.Warning);
						}
					}
					networkMgr.Dispose();
				}
				else
				{
					System.Windows.Forms.MessageBox.Show("The directory for the catalog Add-ons doesn't exist","Error",System.Windows.Forms.MessageBoxButtons.OK,System.Windows.Forms.MessageBoxIcon.Warning);
				}
			}
			else
			{
				System.Windows.Forms.MessageBox.Show("The addOnsPath and/or catalogPath have not been specified in the setup project", "Error", System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Warning);
			}
		}

		private void CustomInstaller_AfterUninstall(object sender, System.Configuration.Install.InstallEventArgs e)
		{
			pRemoveAppDataDir();
		}
		/// <summary>
		/// This is the same per-user folder where Engine writes its service pin files, so
		/// uninstalling clears those files too.
		/// </summary>
		private void pRemoveAppDataDir()
		{
			string appDataDir = Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData);
			string exploreDevDir = System.IO.Path.Combine(appDataDir, "CommGalvoZoExpress");
			if (System.IO.Directory.Exists(exploreDevDir))
			{
				System.IO.DirectoryInfo dInfo = new System.IO.DirectoryInfo(exploreDevDir);
				// File attributes are reset first because a recursive Directory.Delete fails on
				// read-only files.
				pSetAttribute(dInfo, System.IO.FileAttributes.Normal);
				System.IO.Directory.Delete(exploreDevDir, true);
			}
		}

		/// <summary>
		/// Recurses depth-first and changes only file attributes; the directories' own attributes
		/// stay as they are.
		/// </summary>
		private void pSetAttribute(System.IO.DirectoryInfo oDirInfo, System.IO.FileAttributes eFileAttrib)
		{
			foreach (System.IO.DirectoryInfo subDir in oDirInfo.GetDirectories())
			{
				pSetAttribute(subDir, eFileAttrib);
			}

			foreach (System.IO.FileInfo file in oDirInfo.GetFiles())
			{
				file.Attributes = eFileAttrib;
			}
		}
		/// <summary> 
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing && components != null )
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}

		#region Component Designer generated code
		/// <summary> 
		/// Required method for Designer support - do not modify 
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			components = new System.ComponentModel.Container();
		}
		#endregion
	}
}
