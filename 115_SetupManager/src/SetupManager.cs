/*
 * Writes the language chosen during setup into the CultureInfo entry of LocalSettings.xml under
 * the install folder when the install is committed. If the language, the target folder or the file
 * is missing, it does nothing.
 */
using System.Collections;
using System.ComponentModel;
using System.Configuration.Install;
using System.IO;
using System.Xml;


namespace SetupManager
{
	[RunInstaller(true)]
	public class SetupManager : Installer
	{
		private System.ComponentModel.IContainer components;

		protected override void Dispose( bool disposing )
		{
			if(disposing && components != null)
			{
				components.Dispose();
			}
			base.Dispose( disposing );
		}

		private void InitializeComponent()
		{
			this.components = new System.ComponentModel.Container();
		}

		public SetupManager()
		{
			InitializeComponent();
		}


		public override void Commit(IDictionary savedState)
		{
			string language = string.Empty;

			// The base commit runs first, so other installers commit before the settings file is
			// edited.
			base.Commit (savedState);

			//Obtenir l'idioma de la instalación.
			if(Context.Parameters.ContainsKey("BTN_LANGUAGE"))
			{
				language = Context.Parameters["BTN_LANGUAGE"];

				if(Context.Parameters.ContainsKey("TARGETDIR"))
				{
					// For a TARGETDIR of C:\App this gives C:\App\Config\LocalSettings.xml.
					string settingFilePath = Context.Parameters["TARGETDIR"] + "\\Config\\LocalSettings.xml";

						if(File.Exists(settingFilePath))
						{
							XmlDocument doc = new XmlDocument();
							// A null resolver keeps the load from fetching external DTDs or
							// entities.
							doc.XmlResolver = null;
							doc.Load(settingFilePath);

							// Every matching LocalSetting whose Name child reads CultureInfo has
							// only its first Value child replaced.
							XmlNodeList nList = doc.GetElementsByTagName("LocalSetting");

							for(int i = 0; i < nList.Count; i++)
							{
								bool found = false;

								// Buscar el hijo Name = "CultureInfo"
								for(int iName = 0; iName < nList[i].ChildNodes.Count; iName++)
								{
									if(nList[i].ChildNodes[iName].Name == "Name" && nList[i].ChildNodes[iName].InnerText == "CultureInfo")
									{
										found = true;
										break;
									}
								}

								if(found)
								{
									// Modificar el hijo Value
									for(int iValue = 0; iValue < nList[i].ChildNodes.Count; iValue++)
									{
										if(nList[i].ChildNodes[iValue].Name == "Value")
										{
											nList[i].ChildNodes[iValue].InnerText = language;
											found = true;
											break;
										}
									}

								}
							}
							// The file is saved even when no entry matched.
							doc.Save(settingFilePath);
						}
				}
			}
		}
	}
}
