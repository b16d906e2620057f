/*
 * Looks up new numeric IDs for old display keys in a Mapping.xml file stored under
 * basePath/displayName, and reads type attributes from old APD display XML. One instance is cached
 * in static fields and replaced only when the display name changes. Each Get method builds an
 * XPath query on an element's OldKey attribute. The query passes through GetID, which returns -1
 * for anything it cannot resolve.
 */
using System;
using System.IO;
using System.Xml;
using System.Xml.XPath;

namespace JALBERIO.FX.Displays {
	internal class OldDisplayInfos
	{
		#region Fields
		/// <summary>
		/// Cached instance. Its key is only _displayName, so a call that keeps the display name but
		/// passes a different basePath gets the instance loaded from the earlier path.
		/// </summary>
		private static OldDisplayInfos _internalInstance;
		private static string _displayName;
		private IXPathNavigable _document;
		#endregion


		#region Constructor
		/// <summary>
		/// Loads basePath/displayName/Mapping.xml once into a read-only XPathDocument. If the file
		/// is missing, it throws DisplayException and leaves no instance in the cache.
		/// </summary>
		private OldDisplayInfos(string basePath, string displayName)
		{
			string displayFile = Path.Combine(basePath, displayName);
			displayFile = Path.Combine(displayFile, "Mapping.xml");
			
			if (File.Exists(displayFile))
			{
				_document = new XPathDocument(displayFile).CreateNavigator();
			}
			else
			{
				throw new DisplayException("Mapping file: " + displayFile + " unfound.");
			}
		}
		#endregion


        #region Public Methods

        public static OldDisplayInfos GetInstance(string basePath, string displayName)
        {
            // A new instance is stored only after its constructor succeeds, so a failed load keeps
            // the previous cache.
            if (_internalInstance == null || _displayName != displayName)
            {
                _internalInstance = new OldDisplayInfos(basePath, displayName);
                _displayName = displayName;
            }
            return _internalInstance;
        }


        public int GetTask(string key)
        {
            return GetNewID("//Task[@OldKey='" + key + "']");
        }


        public int GetButton(string key)
        {
            return GetNewID("//Button[@OldKey='" + key + "']");
        }


        public int GetLed(string key)
        {
            return GetNewID("//Led[@OldKey='" + key + "']");
        }


        public int GetEntryState(string key)
        {
            return GetNewID("//EntryState[@OldKey='" + key + "']");
        }


        public int GetFolderType(string key)
        {
            return GetNewID("//FolderType[@OldKey='" + key + "']");
        }


        public int GetPageType(string key)
        {
            return GetNewID("//PageType[@OldKey='" + key + "']");
        }


        public int GetPointType(string key)
        {
            return GetNewID("//PointType[@OldKey='" + key + "']");
        }


        public int GetBlinkingMode(string key)
        {
            return GetNewID("//BlinkingMode[@OldKey='" + key + "']");
        }


        public int GetPreference(string key)
        {
            return GetNewID("//Preference[@OldKey='" + key + "']");
        }


        public int GetConversionFunction(string key)
        {
            return GetNewID("//ConversionFunction[@OldKey='" + key + "']");
        }


        public int GetSeparator(string key)
        {
            return GetNewID("//Separator[@OldKey='" + key + "']");
        }


        public int GetFormat(string key)
        {
            return GetNewID("//Format[@OldKey='" + key + "']");
        }


        public int GetSystemVariable(string key)
        {
            return GetNewID("//SystemVariable[@OldKey='" + key + "']");
        }


        /// <summary>
        /// Expects at least six '|' separated parts. It drops two characters from part 3 and one
        /// from part 5, then adds one to each number. For example, parts "xx4" and "y0" give
        /// "F5/P1".
        /// </summary>
        public string RemapOldPageKeys(string oldKeys)
        {
            string[] keys = oldKeys.Split('|');
            string fKey = "F" + (int.Parse(keys[3].Substring(2)) + 1);
            string pKey = "P" + (int.Parse(keys[5].Substring(1)) + 1);
            return fKey + "/" + pKey;
        }

        /// <summary>
        /// Reads the PageType attribute of the first page whose GblKey matches, within the given
        /// old APD element.
        /// </summary>
        public int GetPageTypeFromOldApd(XmlElement apdDoc, string pageKey)
        {
            string qry = string.Format("PageGroups/PageGroup/Pages/Page[@GblKey='{0}']", pageKey);
            return GetID(apdDoc, qry, "PageType");
        }

        /// <summary>
        /// Reads the GroupType attribute of the first page group whose GblKey matches.
        /// </summary>
        public int GetFolderTypeFromOldApd(XmlElement apdDoc, string folderKey)
        {
            string qry = string.Format("PageGroups/PageGroup[@GblKey='{0}']", folderKey);
            return GetID(apdDoc, qry, "GroupType");
        }

        #endregion Public Methods


        #region Private Methods
        private int GetNewID(string qry)
        {
            return GetID(_document, qry, "ID");
        }

        /// <summary>
        /// Returns -1 in three cases: no node matches, the attribute is absent (GetAttribute then
        /// returns an empty string), or the value does not parse as an int. A parse failure is
        /// caught and ignored, so callers cannot tell a lookup miss from bad data.
        /// </summary>
        private int GetID(IXPathNavigable doc, string qry, string sAttributeName)
        {
            XPathNavigator result = doc.CreateNavigator().SelectSingleNode(qry);
            int value = -1;
            if (result != null)
            {
                string idValue = result.GetAttribute(sAttributeName, "");
                try
                {
                    if (idValue != "")
                    {
                        value = int.Parse(idValue);
                    }
                }
                catch
                {
                }
            }
            return value;
        }
        #endregion Private Methods
    }
}
