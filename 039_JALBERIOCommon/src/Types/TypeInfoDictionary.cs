using System;
using System.Collections;
using System.Collections.Generic;
using System.Xml;
using System.Xml.XPath;

using JALBERIO.Common.Utilities;

namespace JALBERIO.Common.Types
{
    public class TypeInfoDictionary
    {
        // Singleton
        private static TypeInfoDictionary _theInstance;
        /// <summary>
        /// Static, so every instance reads the same table, filled by the private constructor from
        /// the file.
        /// </summary>
        private static IDictionary<string,TypeInfo> _innerDictionary;

        // Constructor with the TypeDefaultFile as a param. As the method is private it can only be called from this class
        private TypeInfoDictionary(string TypeDefaultFile)
        {
            // Load the XML document in memory
            XmlDocument xDocument = new XmlDocument();
            // No resolver, so the file's external references and DTDs are not fetched while
            // loading.
            xDocument.XmlResolver = null;
            xDocument.Load(TypeDefaultFile);
            // Create a navigator for the XDocument
            XPathNavigator xNavigator = xDocument.CreateNavigator();
            // Get a list of all the nodes (in this case corresponding to Types)
            _innerDictionary = new Dictionary<string,TypeInfo>();
            // Navigate thru the nodes
            XPathNodeIterator nodes = xNavigator.Select("TYPES/TYPE");
            while (nodes.MoveNext())
            {
                string ID = nodes.Current.GetAttribute("ID", "");
                string Priority = nodes.Current.GetAttribute("Priority", "");
                string States = nodes.Current.GetAttribute("States", "");
                // ID and Priority must be integers; a bad number throws, and a repeated ID throws
                // from Add.
                _innerDictionary.Add(ID, new TypeInfo(int.Parse(ID), int.Parse(Priority), States));
            }
        }

        // method used to get the instance of the singleton
        public static TypeInfoDictionary GetInstance(string TypeDefaultFile)
        {
            // The file is read only on the first call; later calls return the same instance
            // whatever file they pass.
            if (_theInstance == null) _theInstance = new TypeInfoDictionary(TypeDefaultFile);
            return _theInstance;
        }
        // method used to get the instance of the singleton. In this case a file is not needed as the singleton should be previously instantiated
        public static TypeInfoDictionary GetInstance()
        {
            // Returns null until the overload taking a file has been called.
            return _theInstance;
        }

        // true if the instance has already been instantiated
        public static bool IsInstantiated { get { return (_theInstance != null); } }

        // by default
        public TypeInfo this[string key]
        {
            get { return _innerDictionary[key]; }
        }

        // from a string containing a list of types in decimal format, separated by comas, we return a sorted list of approved types
		public List <TypeInfo> GetFilteredList (string compatibleSNVTs)
		{
			// An empty entry, such as from a trailing comma, fails int.Parse below.
			string [] types = compatibleSNVTs.Split(',');		
			int length = types.Length;
			List<TypeInfo> theList = new List<TypeInfo>(length);
			TypeInfo theValue = null;
			for (int i = 0; i < length; i++)
			{
				string currentKey = types[i].Trim();
				if (_innerDictionary.ContainsKey(currentKey))
					theValue = _innerDictionary[currentKey];
				else
                    theValue = new TypeInfo(int.Parse(currentKey), 9000000 + i, "");
				theList.Add(theValue);
			}
			theList.Sort();
			return theList;
		}
		
		public string GetFirstType (string compatibleSNVTs)
		{
			List <TypeInfo> sorted = this.GetFilteredList(compatibleSNVTs);
			string theString = null;
			if (sorted != null)
				theString = sorted[0].Id.ToString();
			return theString;
		}
	}
}
