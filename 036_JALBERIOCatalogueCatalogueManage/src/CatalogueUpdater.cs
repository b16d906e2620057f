/*
 * Reads four application settings and opens a file-based catalogue in a directory relative to the
 * executable. AddPackage lets the user pick a package file, filtered by the configured extension
 * and description, and adds it to that catalogue while a wait window is shown. It then reports
 * success or failure in a message box. Extension and AppTitle expose two of the settings.
 */
using System;
using System.Windows.Forms;
using System.IO;
using System.Configuration;
using JALBERIO.Catalogue.FS;
using JALBERIO.Catalogue;

namespace JALBERIO.Catalogue.CatalogueManager
{
	public class CatalogueUpdater
	{
		#region Constants
		private const string SETTING_PACKAGE_EXTENSION = "PackageExtension";
		private const string SETTING_APPL_TITLE="PackageImportDescription";
		private const string SETTING_DB_ROOT="CatalogueDir";
		private const string SETTING_DESCRIPTION="PackageDescription";

		//Constant Strings
		private const string STR_ADD_RESULT_TEXT = "Database successfully updated";
		private const string STR_ADD_RESULT_CAPTION = "Database successfully updated";
		private const string STR_ADD_FAILED_TEXT = "Database update failed!.\r\nIn order to update a Skin you should not have it opened in the same session!";  
		private const string STR_ADD_FAILED_CAPTION = "Database update failed!";             
		#endregion

		#region Variables
		private ICatalogue catalogue;
		private string packageExt;
		private string appTitle;
		private string catalogueDir;
		private string description;
		#endregion

		public CatalogueUpdater()
		{
			AppSettingsReader reader = new AppSettingsReader();
			// Each key must exist in the application's configuration, because AppSettingsReader
			// throws for a missing key and the constructor then fails.
			packageExt=(string)reader.GetValue(SETTING_PACKAGE_EXTENSION,typeof(string));
			appTitle=(string)reader.GetValue(SETTING_APPL_TITLE,typeof(string));
			description=(string)reader.GetValue(SETTING_DESCRIPTION,typeof(string));
			catalogueDir=(string)reader.GetValue(SETTING_DB_ROOT,typeof(string));

			//The path to the Catalogue database is relative to the path of the exe.
			catalogueDir=Path.Combine(Application.StartupPath,catalogueDir);
			catalogue=new JALBERIO.Catalogue.FS.Catalogue(catalogueDir);
		}

		public void AddPackage()
		{
			OpenFileDialog openFileDialog=new OpenFileDialog();
			openFileDialog.AddExtension=true;
			openFileDialog.CheckFileExists=true;
			openFileDialog.CheckPathExists=true;
			openFileDialog.DefaultExt=packageExt;
			// The extension is placed right after "*", so it needs its leading dot. For
			// description D and extension ".x", the filter is "D (.x)|*.x|All files (*.*)|*.*",
			// and FilterIndex 1 (1-based) selects the first pair.
			openFileDialog.Filter=string.Format("{0} ({1})|*{1}|All files (*.*)|*.*",description,packageExt);
			openFileDialog.FilterIndex=1;
			openFileDialog.Title=appTitle;
			if(openFileDialog.ShowDialog()==DialogResult.OK)
			{
				string file=openFileDialog.FileName;
				try
				{
					PleaseWait p=new PleaseWait();
					p.Show();
					catalogue.Add(file);
					p.Close();
					MessageBox.Show(STR_ADD_RESULT_TEXT,STR_ADD_RESULT_CAPTION, MessageBoxButtons.OK, MessageBoxIcon.Information);
				}
				catch(Exception)
				{
					MessageBox.Show(STR_ADD_FAILED_TEXT,STR_ADD_FAILED_CAPTION, MessageBoxButtons.OK, MessageBoxIcon.Error);	
				}
			}
		}

		public string Extension
		{
			get
			{
				return packageExt;
			}
		}
		public string AppTitle
		{
			get
			{
				return appTitle;
			}
		}
	}
}
