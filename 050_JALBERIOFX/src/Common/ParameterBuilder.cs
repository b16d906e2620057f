/*
 * Reads parameter definitions from XML into Parameter objects and later merges saved XML values
 * back into them. BuildParameters walks the children of a parameters node, skips comments, and
 * builds each child through one of two pBuildParameter overloads. The keyed overload also derives
 * a backslash-separated global key from the parent node's name, element positions and numeric
 * keys. UpdateParameters and pUpdateParameter work on parameters that already exist: they keep
 * name, key, type and display flag, parse new values from the XML, and rebuild nested elements and
 * struct fields by pairing existing entries with XML children in order. Struct-typed parameters
 * never receive a value from build XML; their content lives in their fields.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Xml;
using JALBERIO.Common.Types;
using JALBERIO.Common.Items;
using JALBERIO.Common.Services;

namespace JALBERIO.FX.Common
{
    public class ParameterBuilder
    {
        #region Constants
        //XML les inialisation des parametres
        // Parameter storage
        private const string XML_ELEM_PARAMS_NAME = "Name";
        /// <summary>
        /// These are the child element names read under each parameter node; Key is also read as an
        /// attribute by the update methods.
        /// </summary>
        private const string XML_ELEM_PARAMS_KEY = "Key";
        private const string XML_ELEM_PARAMS_TYPE = "SNVTType";
        private const string XML_ELEM_PARAMS_VALUE = "Value";
        private const string XML_ELEM_PARAMS_DEFAULT_VALUE = "DefaultValue";
        private const string XML_ELEM_PARAMS_DISP_CHANGEABLE = "DisplayChangeable";
        private const string XML_ELEM_PARAMS_ELEMENTS = "Elements";
        private const string XML_ELEM_PARAMS_ELEMENT = "ELEMENT";
        private const string XML_ELEM_PARAMS_ELEMENT_FIELDS = "Fields";        
        #endregion

        public ParameterBuilder()
        {
        }

        /// <summary>
        /// Returns a Parameters list with one entry per non-comment child of parameterNode, in
        /// document order; a null node passes a null list to Parameters. With withGlobalKey set,
        /// the name of parameterNode's parent becomes the root of every global key.
        /// </summary>
        public IParameters BuildParameters(XmlNode parameterNode, bool withGlobalKey)
        {
            Parameter   oParam;
            List<IParameter> colParameters = null;
            if (parameterNode != null)
            {
                colParameters = new List<IParameter>();
                foreach (XmlNode nParam in parameterNode)
                {
                    // Without this check, an XML comment would become a parameter keyed comment,
                    // taken from its node name #comment.
                    if (nParam.NodeType == XmlNodeType.Comment)
                    {
                        continue;
                    }

                    if(withGlobalKey == true)
                    {
                        // Example: for Device/Params/_3, the root global key is Device and the
                        // parameter gets Device\3.
                        oParam = (Parameter)pBuildParameter(nParam, parameterNode.ParentNode.Name);
                    }
                    else
                    {
                        oParam = (Parameter)pBuildParameter(nParam);
                    }
                    
                    colParameters.Add(oParam);
                }
            }
            return new Parameters(colParameters);
        }

        /// <summary>
        /// Builds without global keys, so every GlobalKey stays empty.
        /// </summary>
        public IParameters BuildParameters(XmlNode parameterNode)
        {
            return BuildParameters(parameterNode, false);
        }
        /// <summary>
        /// Writes saved values into an existing parameter set. Each child of parameterNode must
        /// carry a Value element with text and must match a parameter by key, or the lookup chain
        /// throws.
        /// </summary>
        public void UpdateParameters(IParameters parameters, XmlNode parameterNode)
        {
            string sParamName, sValue;
            IValue oValue;

            IParameter oParameter;
            IList<IParameter> oNestedParams = null;
            string sGlobalKey;

            foreach (XmlNode arg in parameterNode.ChildNodes)
            {
                // A leading underscore is dropped, so _Speed looks up the key Speed; this matches
                // how pBuildParameter strips the first character of the node name.
                if (arg.Name.StartsWith("_"))
                {
                    sParamName = arg.Name.Remove(0, 1);
                }
                else
                {
                    sParamName = arg.Name;
                }

                sGlobalKey = "";
                sValue = arg.SelectSingleNode(XML_ELEM_PARAMS_VALUE).FirstChild.Value;
                oParameter = parameters.GetItemByKey(sParamName);
               
                // Here the global key comes from a Key attribute; when the attribute is absent,
                // the parameter keeps its current GlobalKey.
                XmlAttribute globalKeyAttr = arg.Attributes[XML_ELEM_PARAMS_KEY];
                if (globalKeyAttr != null)
                {
                    sGlobalKey = globalKeyAttr.Value;
                    oParameter.GlobalKey = sGlobalKey;
                }
                
                // Parsing goes through the parameter's own type; a parameter with no type keeps
                // its current value.
                if (oParameter.Type != null)
                {
                    oValue = oParameter.Type.CreateValue(sValue);
                    oParameter.Value = oValue;
                }

                // Nested elements and struct fields are rebuilt from the existing entries, paired
                // in order with the XML Elements and Fields children. The cast requires the
                // concrete Parameter class.
                if (oParameter.NestedParameters != null)
                {
                    XmlNode nestedParamNode = arg.SelectSingleNode(XML_ELEM_PARAMS_ELEMENTS);
                    oNestedParams = pBuildInnerParameters(oParameter.NestedParameters, nestedParamNode);
                    ((Parameter)oParameter).SetNestedParams(oNestedParams);
                }

                if (oParameter.Fields != null)
                {
                    XmlNode nestedParamNode = arg.SelectSingleNode(XML_ELEM_PARAMS_ELEMENT_FIELDS);
                    oNestedParams = pBuildInnerParameters(oParameter.Fields, nestedParamNode);
                    ((Parameter)oParameter).SetFields(oNestedParams);
                }
            }
        }

        /// <summary>
        /// Builds one parameter without a global key. The key defaults to the node name minus its
        /// first character (_Speed gives Speed) and is replaced by a Key child if one is present. A
        /// later Value or DefaultValue child overwrites an earlier one.
        /// </summary>
        private IParameter pBuildParameter(XmlNode paramNode)
        {
            string sName = null;
            string sKey = null;
            string sTypeID = null;
            string sValue = null;
            bool bDispChangeable = false;
            IType oType = null;
            IValue oValue = null;
            IList<IParameter> oNestedParams = null;
            IList<IParameter> oFieldParams = null;

            sName = "";
            sKey = "";
            sTypeID = "";
            oType = null;
            sValue = "";
            oValue = null;
            oNestedParams = null;
            oFieldParams = null;

            #region Parse properties fields

            sKey = paramNode.Name.Substring(1);
            foreach (XmlNode childNode in paramNode.ChildNodes)
            {
                switch (childNode.Name)
                {
                    case XML_ELEM_PARAMS_NAME:
                        sName = childNode.FirstChild.Value;
                        break;
                    case XML_ELEM_PARAMS_KEY:
                        sKey = childNode.FirstChild.Value;
                        break;
                    case XML_ELEM_PARAMS_TYPE:
                        sTypeID = childNode.FirstChild.Value;
                        // The type is built from the SNVTType id text; if that child is missing,
                        // the type stays null and no value is created.
                        oType = JALBERIO.Common.Types.TypeBuilder.GetInstance().Build(sTypeID);
                        break;
                    case XML_ELEM_PARAMS_VALUE:
                    case XML_ELEM_PARAMS_DEFAULT_VALUE:
                        sValue = "";
                        // An empty Value element yields an empty string, which is still passed to
                        // CreateValue for non-struct types.
                        if (childNode.FirstChild == null)
                            break;
                        sValue = childNode.FirstChild.Value;
                        break;
                    // The element's presence alone sets the flag; its text is not read.
                    case XML_ELEM_PARAMS_DISP_CHANGEABLE:
                        bDispChangeable = true;
                        break;
                    case XML_ELEM_PARAMS_ELEMENTS:
                        // Elements and Fields children are built recursively under the same rules,
                        // each child node becoming one parameter.
                        oNestedParams = pBuildInnerParameters(childNode);
                        break;
                    case XML_ELEM_PARAMS_ELEMENT_FIELDS:
                        oFieldParams = pBuildInnerParameters(childNode);
                        break;
                }
            }
            #endregion

            // Struct types get no value. The Parameter constructor creates their fields instead,
            // and a Fields child then replaces those through SetFields.
            if ((oType != null) && !(oType is IStructType))
            {
                oValue = oType.CreateValue(sValue);
            }

            Parameter nestedParamObject = new Parameter(sName, oType, bDispChangeable);
            nestedParamObject.Key = sKey;
            nestedParamObject.Value = oValue;
            // Passed even when null, so a parameter without Elements has NestedParameters set to
            // null.
            nestedParamObject.SetNestedParams(oNestedParams);

            if (oFieldParams != null)
            {
                nestedParamObject.SetFields(oFieldParams);
            }
            return nestedParamObject;
        }

        /// <summary>
        /// Parses exactly as the overload above and adds global keys: a numeric key extends the
        /// parent's key with a backslash segment, while a non-numeric key inherits the parent's key
        /// unchanged.
        /// </summary>
        private IParameter pBuildParameter(XmlNode paramNode, string parentGlobalKey)
        {
            string sName = null;
            string sKey = null;
            int iKey;
            string sTypeID = null;
            string sValue = null;
            bool bDispChangeable = false;
            IType oType = null;
            IValue oValue = null;
            IList<IParameter> oNestedParams = null;
            IList<IParameter> oFieldParams = null;

            sName = "";
            sKey = "";
            sTypeID = "";
            oType = null;
            sValue = "";
            oValue = null;
            oNestedParams = null;
            oFieldParams = null;

            #region Parse properties fields

            sKey = paramNode.Name.Substring(1);
            foreach (XmlNode childNode in paramNode.ChildNodes)
            {
                switch (childNode.Name)
                {
                    case XML_ELEM_PARAMS_NAME:
                        sName = childNode.FirstChild.Value;
                        break;
                    case XML_ELEM_PARAMS_KEY:
                        sKey = childNode.FirstChild.Value;
                        break;
                    case XML_ELEM_PARAMS_TYPE:
                        sTypeID = childNode.FirstChild.Value;
                        oType = JALBERIO.Common.Types.TypeBuilder.GetInstance().Build(sTypeID);
                        break;
                    case XML_ELEM_PARAMS_VALUE:
                    case XML_ELEM_PARAMS_DEFAULT_VALUE:
                        sValue = "";
                        if (childNode.FirstChild == null)
                            break;
                        sValue = childNode.FirstChild.Value;
                        break;
                    case XML_ELEM_PARAMS_DISP_CHANGEABLE:
                        bDispChangeable = true;
                        break;
                    case XML_ELEM_PARAMS_ELEMENTS:
                        // Uses the key as parsed so far, so a Key child placed after Elements does
                        // not affect the children's prefix. Elements passes true, so each child
                        // also gets its 1-based position appended; Fields passes false.
                        if(Int32.TryParse(sKey, out iKey))
                        {
                            // Example: with parent Device and key 3, two element children get the
                            // prefixes Device\3\1 and Device\3\2 before their own keys are
                            // applied.
                            oNestedParams = pBuildInnerParametersWithKey(childNode, parentGlobalKey + "\\" + sKey, true);
                        }
                        else
                        {
                            oNestedParams = pBuildInnerParametersWithKey(childNode, parentGlobalKey, true);
                        }
                        break;
                    case XML_ELEM_PARAMS_ELEMENT_FIELDS:
                        if(Int32.TryParse(sKey, out iKey))
                        {
                            oFieldParams = pBuildInnerParametersWithKey(childNode, parentGlobalKey + "\\" + sKey, false);
                        }
                        else
                        {
                            oFieldParams = pBuildInnerParametersWithKey(childNode, parentGlobalKey, false);
                        }
                        break;
                }
            }
            #endregion

            if ((oType != null) && !(oType is IStructType))
            {
                oValue = oType.CreateValue(sValue);
            }

            Parameter nestedParamObject = new Parameter(sName, oType, bDispChangeable);
            nestedParamObject.Key = sKey;
            nestedParamObject.Value = oValue;


            // Example: parentGlobalKey Device\3\1 with key 0 gives Device\3\1\0, while key Speed
            // leaves it at Device\3\1. A null parent key leaves GlobalKey empty.
            if (parentGlobalKey != null)
            {
                if (Int32.TryParse(sKey, out iKey))
                {
                    nestedParamObject.GlobalKey = parentGlobalKey + "\\" + sKey;
                }
                else
                {
                    nestedParamObject.GlobalKey = parentGlobalKey;
                }
            }

            nestedParamObject.SetNestedParams(oNestedParams);

            if (oFieldParams != null)
            {
                nestedParamObject.SetFields(oFieldParams);
            }

            return nestedParamObject;
        }

        /// <summary>
        /// Produces a fresh Parameter that copies name, key, type, display flag and current value
        /// from originalParam, then overlays the XML. A non-empty Value text is parsed by the
        /// original type, and nested elements and fields are rebuilt recursively.
        /// </summary>
        private IParameter pUpdateParameter(IParameter originalParam, XmlNode paramNode)
        {
            string sName = null;
            string sKey = null;
            string sValue = null;
            bool bDispChangeable = false;
            IType oType = null;
            IValue oValue = null;
            IList<IParameter> oNestedParams = null;
            IList<IParameter> oFieldParams = null;

            sKey = originalParam.Key;
            sName = originalParam.Name;
            oType = originalParam.Type;
            oValue = originalParam.Value;

			// GlobalKey comes only from a Key attribute; without one, the new parameter gets an
			// empty GlobalKey rather than the original's.
			string sGlobalKey = "";
			XmlAttribute oGlobalKeyAttr = paramNode.Attributes[XML_ELEM_PARAMS_KEY];
			if(oGlobalKeyAttr != null)
			{
				sGlobalKey = oGlobalKeyAttr.Value;
			}

            #region Parse properties fields

            XmlNode valueItem = paramNode.SelectSingleNode(XML_ELEM_PARAMS_VALUE);
            if (valueItem != null)
            {
                sValue = valueItem.InnerText;
                if (originalParam.Type != null && sValue != "")
                {
                    // A parse failure is swallowed and the original value is kept; an empty Value
                    // text is skipped in the same way.
                    try
                    {
                        oValue = originalParam.Type.CreateValue(sValue);
                    }
                    catch
                    {
                        // not first time load so keep the same old value
                    }
                }
            }

            bDispChangeable = originalParam.DisplayChangeable;

            // Both lists are rebuilt only if the original had them, so XML Elements or Fields
            // under a parameter without them are ignored.
            if (originalParam.NestedParameters != null)
            {
                XmlNode nestedParamNode = paramNode.SelectSingleNode(XML_ELEM_PARAMS_ELEMENTS);
                oNestedParams = pBuildInnerParameters(originalParam.NestedParameters, nestedParamNode);
            }

            if (originalParam.Fields != null)
            {
                XmlNode nestedParamNode = paramNode.SelectSingleNode(XML_ELEM_PARAMS_ELEMENT_FIELDS);
                oFieldParams = pBuildInnerParameters(originalParam.Fields, nestedParamNode);
            }

            #endregion


            // The constructor regenerates struct fields from the type; SetFields then replaces
            // them with the rebuilt list when the original had fields.
            Parameter nestedParamObject = new Parameter(sName, oType, bDispChangeable);
            nestedParamObject.Key = sKey;
			nestedParamObject.GlobalKey = sGlobalKey;
            nestedParamObject.SetNestedParams(oNestedParams);

            if (oFieldParams != null)
            {
                nestedParamObject.SetFields(oFieldParams);
            }

            // We should not update parameters with stuct type
            if (!(nestedParamObject.Type is IStructType))
            {
                nestedParamObject.Value = oValue;
            }

            return nestedParamObject;
        }

        /// <summary>
        /// Builds each child of Elements with the keyed pBuildParameter. When element is true, each
        /// child's parent key gets its 1-based position, so parent P gives P\1, P\2 and so on; when
        /// it is false, every child shares P.
        /// </summary>
        private IList<IParameter> pBuildInnerParametersWithKey(XmlNode Elements, string parentGlobalKey, bool element)
        {
            IList<IParameter> colParameters = new List<IParameter>();
            int iInd = 1;
            string sGlobalKey;
            
            foreach (XmlNode paramNode in Elements.ChildNodes)
            {
                sGlobalKey = parentGlobalKey;
                if(element == true)
                {
                    sGlobalKey = sGlobalKey + "\\" + iInd.ToString();
                }
                IParameter nestedParam = pBuildParameter(paramNode, sGlobalKey);
                colParameters.Add(nestedParam);
                iInd++;
            }
            return colParameters;
        }

        private IList<IParameter> pBuildInnerParameters(XmlNode Elements)
        {
            IList<IParameter> colParameters = new List<IParameter>();
            foreach (XmlNode paramNode in Elements.ChildNodes)
            {
                IParameter nestedParam = pBuildParameter(paramNode);
                colParameters.Add(nestedParam);
            }
            return colParameters;
        }

        /// <summary>
        /// Pairs existing parameters with XML children by position. Child i updates existing entry
        /// i, and every child beyond the existing count reuses the last entry as its template.
        /// Example: two existing entries and four XML children give four results built from entries
        /// 1, 2, 2 and 2. The result length follows the XML, so fewer XML children drop the
        /// trailing entries.
        /// </summary>
        private IList<IParameter> pBuildInnerParameters(IEnumerable innerParams, XmlNode Elements)
        {
            IList<IParameter> colParameters = new List<IParameter>();
            // Copies the enumerable into a list so that entries can be reached by index.
            foreach (IParameter nestedParam in innerParams)
            {
                colParameters.Add(nestedParam);
            }

            IList<IParameter> colParameters2 = new List<IParameter>();
            {
                int nestedParamIdx = 0;
                IParameter nestedParam = null;
                foreach (XmlNode paramNode in Elements.ChildNodes)
                {
                    if (nestedParamIdx < colParameters.Count)
                    {
                        nestedParam = pUpdateParameter(colParameters[nestedParamIdx], paramNode);
                        nestedParamIdx++;
                    }
                    else
                    {
                        nestedParam = pUpdateParameter(colParameters[nestedParamIdx - 1], paramNode);
                    }
                    colParameters2.Add(nestedParam);
                }
                return colParameters2;
            }
        }
    }
}
