/*
 * Turns XML descriptions of system network variables and configuration properties into LON network
 * items and keeps them in two ID-keyed dictionaries. The constructor first stores the type
 * builder, function-block finder and network factory, then parses the NV list and the CP list.
 * Either list may be null and is then skipped. Each element's SNVT is resolved to a type, its
 * direction is decided, and the factory builds the item; permanent items are filed as CPs and the
 * rest as NVs. Tuning CPs also get their scope, resource index and always-create flag from the
 * same element. GetSystemNV and GetSystemCP return null for an unknown ID.
 */
using System;
using System.Collections.Generic;

using System.Xml;

using JALBERIO.Common.Types;
using JALBERIO.Common.Items;

using JALBERIO.Common.Network.LON;

using JALBERIO.Common.Utilities;

namespace JALBERIO.FX.Profiles.LON
{
      /// <summary>
      /// Holds one item per system NV or CP ID. The two dictionaries are separate, so an NV and a
      /// CP may share an ID.
      /// </summary>
      class SystemItemDictionary
      {

            private     Dictionary<String, LONNetworkNV>            m_oDictSysNVs           =       new Dictionary<string, LONNetworkNV>();
            private     Dictionary<String, LONNetworkCP>            m_oDictSysCPs           =       new Dictionary<string, LONNetworkCP>();
            private     JALBERIO.FX.Types.TypeBuilderEx                  m_oTypeBuilder          =       null;
            private     FunctBlockFinder                            m_oFunctBlockFinder     =       null;

            private     LONNetworkFactory                           m_oLONNetworkFactory      =       null;

            /// <summary>
            /// The collaborators must be assigned before pPopulateDictionary runs, because parsing
            /// calls the type builder, the finder and the factory for every element.
            /// </summary>
            public      SystemItemDictionary(XmlNodeList oXmlListSysNVs, XmlNodeList oXmlListSysCPs, JALBERIO.FX.Types.TypeBuilderEx oTypeBuilder, FunctBlockFinder oFunctBlockFinder, LONNetworkFactory oLONNetworkFactory)
            {
                  m_oLONNetworkFactory = oLONNetworkFactory;
                  m_oFunctBlockFinder   =     oFunctBlockFinder;

                  m_oTypeBuilder        =     oTypeBuilder;

                  if(oXmlListSysNVs != null)
                  {
                        //  NVs
                        pPopulateDictionary(oXmlListSysNVs, false);
                  }
                  if(oXmlListSysCPs != null)
                  {
                        //  CPs
                        pPopulateDictionary(oXmlListSysCPs, true);
                  }
            }

            /// <summary>
            /// bPermanent selects the CP path (true) or the NV path (false); it is also passed to
            /// the factory so the kind of item built matches the dictionary it is filed in.
            /// </summary>
            private     void        pPopulateDictionary(XmlNodeList oXmlList, bool bPermanent)
            {
                  foreach(XmlElement oXmlElement in oXmlList)
                  {
                        // ID, Name, Direction and SNVT are required; a missing one yields a null
                        // attribute and reading Value throws.
                        String strID          =     oXmlElement.Attributes["ID"].Value;
                        String strName        =     oXmlElement.Attributes["Name"].Value;
                        String strDirection   =     oXmlElement.Attributes["Direction"].Value;
                        String strSNVT        =     oXmlElement.Attributes["SNVT"].Value;

                        // Optional attributes default to an empty string when absent, and that
                        // empty string is what reaches the factory, the finder or the parsers
                        // below.
                        String strSelfDoc     =     "";
                        String strAlwaysCreate =    "";
                        if(oXmlElement.Attributes["AlwaysCreate"]!=null) strAlwaysCreate = oXmlElement.Attributes["AlwaysCreate"].Value;
                        if(oXmlElement.Attributes["SelfDoc"]!=null) strSelfDoc = oXmlElement.Attributes["SelfDoc"].Value;

                        String strFblockKey  =      "";
                        if(oXmlElement.Attributes["FuncBlockKey"]!=null) strFblockKey = oXmlElement.Attributes["FuncBlockKey"].Value;

                        String strScope         =   "";
                        if(oXmlElement.Attributes["Scope"]!=null) strScope = oXmlElement.Attributes["Scope"].Value;

                        String strResourceIndex     =     "";
                        if(oXmlElement.Attributes["ResourceIndex"]!=null) strResourceIndex = oXmlElement.Attributes["ResourceIndex"].Value;

                        String strRawValue           =     "";
                        if(oXmlElement.Attributes["RawValue"]!=null)  strRawValue = oXmlElement.Attributes["RawValue"].Value;

                        JALBERIO.Common.Types.Type oJALBERIOType = m_oTypeBuilder.Build(strSNVT);

                        eDirection  eDir                      =   eDirection.Input;
                        // Only the exact, case-sensitive text "Input" gives an input; "input",
                        // "In" or "Output" all become Output.
                        if(strDirection!="Input") eDir         =   eDirection.Output;

                        // The factory returns the common interface; the casts below rely on it
                        // returning a CP subtype when bPermanent is true and an NV otherwise.
                        ILONNetworkItem      oLONNetworkNV =   m_oLONNetworkFactory.BuildLONNetworkItem(strName, strSelfDoc, oJALBERIOType, strRawValue, eDir, bPermanent, true, true, -1, m_oFunctBlockFinder.GetFromKey(strFblockKey));
                        // Add throws on a repeated ID within the same list.
                        if(bPermanent)
                        {
                              //      Keep it as CP/Tuning
                              m_oDictSysCPs.Add(strID, (LONNetworkCP) oLONNetworkNV);
                              if(oLONNetworkNV is LONNetworkTuningCP)
                              {
                                    LONNetworkTuningCP       oLONNetworkTuningCP  =     (LONNetworkTuningCP)oLONNetworkNV;
                                    // Scope must name an eLONScopeCP member (or its number); when
                                    // Scope is absent, the empty string makes Enum.Parse throw.
                                    oLONNetworkTuningCP.Scope                 =     (eLONScopeCP)Enum.Parse(typeof(eLONScopeCP), strScope);
                                    // ResourceIndex must be an integer string such as "3"; when it
                                    // is absent, Int32.Parse("") throws FormatException.
                                    oLONNetworkTuningCP.ResourceIndex         =     Int32.Parse(strResourceIndex);
                                    // Only the exact value "1" sets AlwaysCreate; "true", "0" or
                                    // an absent attribute give false.
                                    oLONNetworkTuningCP.AlwaysCreate          =     (strAlwaysCreate=="1");
                              }
                        }
                        else
                        {
                              //      Keep it as NV
                              m_oDictSysNVs.Add(strID, (LONNetworkNV)oLONNetworkNV);
                        }
                  }
            }

            public      LONNetworkCP      GetSystemCP(String strID)
            {
                  LONNetworkCP oLONNetworkCP = null;
                  // TryGetValue leaves the result null for an ID that is not present; a null ID
                  // throws.
                  m_oDictSysCPs.TryGetValue(strID, out oLONNetworkCP);
                  return      oLONNetworkCP;
            }

            public      LONNetworkNV      GetSystemNV(String strID)
            {
                  LONNetworkNV oLONNetworkNV = null;
                  // This works the same way as GetSystemCP, but searches only the NV dictionary.
                  m_oDictSysNVs.TryGetValue(strID, out oLONNetworkNV);
                  return      oLONNetworkNV;
            }
      }
}
