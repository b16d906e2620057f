/*
 * Builds a lookup of standard LON profiles from XML elements, keyed by each element's ID. The
 * constructor reads the ID, ShortDex and XmlFile attributes once, and lookups later return the
 * stored LONStandardProfile by that ID.
 */
using System;
using System.Collections.Generic;

using System.Xml;

namespace JALBERIO.FX.Profiles.LON
{
      class StandardProfileDictionary
      {
            /// <summary>
            /// Keys are the ID attribute values exactly as written, so lookups are case-sensitive.
            /// </summary>
            private     Dictionary<String, LONStandardProfile>        m_oDictStandardProfile          =         new Dictionary<String, LONStandardProfile>();

            public      StandardProfileDictionary(XmlNodeList oXmlList)
            {
                  // Every node in the list is cast to XmlElement, so a list that also holds
                  // comment or text nodes fails here.
                  foreach(XmlElement oXmlElement in oXmlList)
                  {
                        // All three attributes are required: a missing one gives a null attribute,
                        // and reading its Value throws.
                        String strID            =         oXmlElement.Attributes["ID"].Value;
                        String strShortDex      =         oXmlElement.Attributes["ShortDex"].Value;
                        String strXmlFile       =         oXmlElement.Attributes["XmlFile"].Value;
                        // Add throws if two elements share an ID, which stops construction
                        // partway.
                        m_oDictStandardProfile.Add(strID, new LONStandardProfile(strID, strShortDex, strXmlFile));
                  }
            }

            public      LONStandardProfile      GetStandardProfile(String strID)
            {
                  LONStandardProfile      oLONStandardProfile = null;
                  // An unknown ID leaves the result null rather than throwing, but a null ID makes
                  // TryGetValue throw.
                  m_oDictStandardProfile.TryGetValue(strID, out oLONStandardProfile);
                  return      oLONStandardProfile;
            }
      }
}
