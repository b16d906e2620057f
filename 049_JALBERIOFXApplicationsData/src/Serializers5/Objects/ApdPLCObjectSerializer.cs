/*
 * Extends the Serializers5 app-object serializer for PLC objects. After the base element is built,
 * a "PLC_Extensions" child receives the PLC environment type and then the program. For an
 * IFsmPlcObject the program is a state-machine description; for any other object it is plain
 * TextData. Inputs, Outputs and Internals lists follow. pSerializeFSM writes states, links,
 * general code lines and the Optimized flag. pAddInnerItems and pAddInternalVariables write
 * connection items and internal variables, and both use pAddBitsNode for per-bit aliases. State
 * keys, link keys, condition keys, output names and item names are used directly as element names.
 */
#region "Using Directives"

using JALBERIO.Common;
using JALBERIO.Common.Application;
using JALBERIO.Common.Items;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Objects.Items;
using JALBERIO.Common.Types;

using JALBERIO.Utilities.Xml;
using System.Xml;
using System.Collections;
using System.Collections.Generic;
using JALBERIO.Common.Macro;

#endregion

namespace JALBERIO.FX.Applications.Data.Serializers5.Objects
{
    #region "APD::PLC Object Serializer"

    public class ApdPLCObjectSerializer :  ApdAppObjectSerializer
    {        
        #region "Methods: Serialization"

        public override XmlElement Serialize(XmlDocument destDoc, IApplicationElement oElement)
        {
            // The element must be an IPLCObject. Otherwise oPLC is null and its first use throws
            // NullReferenceException.
            XmlElement appObj = base.Serialize(destDoc,oElement);
            IPLCObject oPLC = oElement as IPLCObject;

            // PLC Extension
            XmlElement oPLCExtension = XmlUtility.AddNode(destDoc, appObj, "PLC_Extensions");
            // Environment holds the numeric value of PLCType, not its name.
            XmlUtility.AddNode(destDoc, oPLCExtension, "Environment", ((int) oPLC.PLCType).ToString());

            // Serialize the specific PLC text in FSM or Base
            if (oElement is IFsmPlcObject)
            {
                pSerializeFSM(destDoc, oPLCExtension, (IFsmPlcObject)oElement);
            }
            else
            {
                XmlUtility.AddNode(destDoc, oPLCExtension, "TextData", oPLC.SourceCode);
            }

            // Connections
            pAddInnerItems(destDoc, oPLCExtension, "Inputs", oPLC.Inputs);
            pAddInnerItems(destDoc, oPLCExtension, "Outputs", oPLC.Outputs);
            pAddInternalVariables(destDoc, oPLCExtension, "Internals", oPLC.PLCIntVars);

            appObj.AppendChild(oPLCExtension);
            return appObj;
        }

        /// <summary>
        /// Each state becomes an element named by its Key. Each link becomes an element named by
        /// its origin and destination keys joined together.
        /// </summary>
        private void pSerializeFSM(XmlDocument destDoc, XmlElement oPLCExtension, IFsmPlcObject oFsmObject)
        {            
            // Serialize states
            XmlElement oStatesEl = XmlUtility.AddNode(destDoc, oPLCExtension, "States");
            XmlElement oState,oOutputsEl,oCodeEl,oPosEl;
            foreach(IFSMState oFSMState in oFsmObject.States)
            {
                oState = XmlUtility.AddNode(destDoc, oStatesEl, oFSMState.Key);
                XmlUtility.AddNode(destDoc, oState, "Name", oFSMState.Name);
                XmlUtility.AddNode(destDoc, oState, "Description", oFSMState.Description);
                // UserCodePosition is written as its integer value.
                XmlUtility.AddNode(destDoc, oState, "UserCodePosition", ((int) oFSMState.UserCodePosition).ToString());

                // Saving the configuration for the outputs
                oOutputsEl = XmlUtility.AddNode(destDoc, oState, "Output_Configuration");
                // A null Outputs collection still leaves an empty Output_Configuration element.
                if(oFSMState.Outputs != null)
                {                    
                    XmlElement oOutputEl;
                    foreach(IFSMStateOutConfig oOutput in oFSMState.Outputs)
                    {
                        // Each output element is named by the output's Name. Two outputs with the
                        // same name produce sibling elements with the same name.
                        oOutputEl = XmlUtility.AddNode(destDoc, oOutputsEl, oOutput.Name);
                        XmlUtility.AddNode(destDoc, oOutputEl, "Key", oOutput.Key);
                        XmlUtility.AddNode(destDoc, oOutputEl, "Type", ((int) oOutput.Type).ToString());
                        XmlUtility.AddNode(destDoc, oOutputEl, "Value", oOutput.Value);
                    }
                }

                // State code & position
                oCodeEl = XmlUtility.AddNode(destDoc, oState, "State_Code");
                // Only the label of the state's user code is written, and UserCode must not be
                // null.
                XmlUtility.AddNode(destDoc, oCodeEl, "Label", oFSMState.UserCode.Label);

                oPosEl = XmlUtility.AddNode(destDoc, oState, "Pos");
                // Position values are written with ToString under the current culture, in the
                // order Left, Top, Height, Width.
                XmlUtility.AddNode(destDoc, oPosEl, "Left", oFSMState.Position.Left.ToString());
                XmlUtility.AddNode(destDoc, oPosEl, "Top", oFSMState.Position.Top.ToString());
                XmlUtility.AddNode(destDoc, oPosEl, "Height", oFSMState.Position.Height.ToString());
                XmlUtility.AddNode(destDoc, oPosEl, "Width", oFSMState.Position.Width.ToString());
            }

            // Serialize links
            XmlElement oLinksEl = XmlUtility.AddNode(destDoc, oPLCExtension, "Links");
            foreach(IFSMLink oFSMLink in oFsmObject.Links)
            {
                // Origin "S1" and destination "S2" give the element name "S1S2". Two links in the
                // same direction between the same pair of states get the same name and differ only
                // by position.
                string sKey = oFSMLink.OriginState.Key + oFSMLink.DestinationState.Key;
                XmlElement oLinkEl = XmlUtility.AddNode(destDoc, oLinksEl, sKey);
                XmlUtility.AddNode(destDoc, oLinkEl, "Name", oFSMLink.Name);
                XmlUtility.AddNode(destDoc, oLinkEl, "Description", oFSMLink.Description);
                XmlUtility.AddNode(destDoc, oLinkEl, "Origin", oFSMLink.OriginState.Key);
                XmlUtility.AddNode(destDoc, oLinkEl, "Destination", oFSMLink.DestinationState.Key);
                // Extra is always present. It holds the points serialized with ';' and ',' as
                // separators, or an empty string when ExtraPoints is null.
                if(oFSMLink.ExtraPoints != null)
                    XmlUtility.AddNode(destDoc, oLinkEl, "Extra", oFSMLink.ExtraPoints.Serialize(';', ','));
                else
                {
                    XmlUtility.AddNode(destDoc, oLinkEl, "Extra", "");
                }

                XmlUtility.AddNode(destDoc, oLinkEl, "Priority", oFSMLink.Priority.ToString());

                // Serialize conditions
                if(oFSMLink.Conditions != null)
                {
                    XmlElement oConditionsEl = XmlUtility.AddNode(destDoc, oLinkEl, "Condition");
                    foreach(IFSMLinkCondition oLinkCondition in oFSMLink.Conditions)
                    {
                        // Each condition element is named by its Key and holds the condition's
                        // Name and its numeric Type.
                        XmlElement oConditionEl = XmlUtility.AddNode(destDoc, oConditionsEl, oLinkCondition.Key);
                        XmlUtility.AddNode(destDoc, oConditionEl, "Name", oLinkCondition.Name);
                        XmlUtility.AddNode(destDoc, oConditionEl, "Type", ((int) oLinkCondition.Type).ToString());
                    }
                }
                else
                {
                    XmlUtility.AddNode(destDoc, oLinkEl, "Condition");
                }
            }

        
            // Serialize general code & Optimized
            XmlElement oGenCodeEl = XmlUtility.AddNode(destDoc, oPLCExtension, "GeneralCode");
            IFSMUserCode oGenCode = oFsmObject.GeneralCode;
            if(oGenCode != null)
            {                
                int iLinesNo = 0;
                foreach(string sLine in oGenCode.CodeLines)
                {
                    XmlElement oLineCodeEl = XmlUtility.AddNode(destDoc, oGenCodeEl, "G" + iLinesNo);
                    XmlUtility.AddNode(destDoc, oLineCodeEl, "LineCode", sLine);
                    iLinesNo++;
                }
            }
            // The Optimized flag is written as "1" or "0".
            XmlUtility.AddNode(destDoc, oPLCExtension, "Optimized", (oFsmObject.Optimized) ? "1" : "0");
        }


        // Methods: Utility
        private void pAddInternalVariables(XmlDocument destDoc, XmlElement oPLCExtension, string nodeName, List<IPLCInternalVariable> list)
        {
            XmlElement oXmlNode = destDoc.CreateElement(nodeName);
            if (list != null) 
            {
                XmlElement oxxNode;
                foreach (IPLCInternalVariable oItem in list)
                {
                    oxxNode = XmlUtility.AddNode(destDoc, oXmlNode, oItem.Name);
                  
                    XmlUtility.AddNode(destDoc, oxxNode, "VarType", ((int) oItem.IntVarType).ToString());

                    switch (oItem.IntVarType)
                    {
                        case eIntVarType.Int32:
                            XmlUtility.AddNode(destDoc, oxxNode, "Value", oItem.Value.ToString());
                            break;

                        case eIntVarType.Bit:
                            pAddBitsNode(destDoc, oxxNode, oItem.Bits);
                            break;
                    }
                }
            }
            // The element is appended even when it is empty, so Internals is always present.
            oPLCExtension.AppendChild(oXmlNode);
        }

        /// <summary>
        /// Skips items whose ConnectionType is Empty. Each other item becomes an element named by
        /// its Name, holding Alias, SNVTType (outputs only), the numeric ConnectionType and its
        /// bits. oItems must not be null, and each entry must be an IPLCItem or the foreach cast
        /// throws InvalidCastException.
        /// </summary>
        private void pAddInnerItems(XmlDocument destDoc, XmlElement oPLCExtension, string nodeName, IEnumerable oItems)
        {
            int index = 0;
            XmlElement oXmlNode = destDoc.CreateElement(nodeName);
            XmlElement oxxNode;

            foreach (IPLCItem oItem in oItems)
            {
                if (oItem.ConnectionType != ePLCConnectionType.Empty)
                {
                    oxxNode = XmlUtility.AddNode(destDoc, oXmlNode, oItem.Name);

                    XmlUtility.AddNode(destDoc, oxxNode, "Alias", oItem.AliasName);

                    if (oItem.Direction == eDirection.Output)
                    {
                        // pGetSNVT returns null when no type can be found for the item.
                        XmlUtility.AddNode(destDoc, oxxNode, "SNVTType", pGetSNVT(oItem));
                    }

                     XmlUtility.AddNode(destDoc, oxxNode, "ConnectionType", ((int) oItem.ConnectionType).ToString());
                     pAddBitsNode(destDoc, oxxNode, oItem.Bits);

                     index++;
                }
            }
            oPLCExtension.AppendChild(oXmlNode);
        }

        /// <summary>
        /// A null array adds nothing, not even an empty Bits node. Otherwise each non-null bit gets
        /// a child named "_" plus its index, so gaps keep their positions: bits set at 0 and 2 give
        /// _0 and _2.
        /// </summary>
        private void pAddBitsNode(XmlDocument destDoc, XmlElement oParentNode, IPLCBit[] aBits)
        {
            if(aBits != null)
            {
                XmlElement oBitsNode = XmlUtility.AddNode(destDoc, oParentNode, "Bits");
                for(int i = 0; i < aBits.Length; ++i)
                {
                    IPLCBit oBit = aBits[i];
                    if( oBit != null )
                    {
                        XmlElement oBitNode = XmlUtility.AddNode(destDoc, oBitsNode, "_" + i);
                        XmlUtility.AddNode(destDoc, oBitNode, "Alias", aBits[i].Name);
                    }
                }
            }
        }

        /// <summary>
        /// Uses the item's own Type. Only when that is null and the item is an output does it fall
        /// back to the Type of its Source, reached through ITarget. The result is the type's
        /// NumericID as text, or null when no type was found.
        /// </summary>
        private string pGetSNVT(IPLCItem oItem)
        {
            string sSNVT = null;
            IType oItemType = oItem.Type;
            if ((oItemType == null) && (oItem.Direction == eDirection.Output))
            {
                // Try to get the Type from the IP Source
                ITarget oTarget = oItem as ITarget;
                IApplicationItem oSrc = (IApplicationItem)oTarget.Source;
                if (oSrc != null)
                {
                    oItemType = oSrc.Type;
                }
            }

            // Serialize type
            if (oItemType != null)
            {
                sSNVT = oItemType.NumericID.ToString();
            }
            return sSNVT;
        }        
        #endregion        
    }
    #endregion
}
