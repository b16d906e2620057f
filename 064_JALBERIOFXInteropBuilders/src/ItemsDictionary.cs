using System;
using System.Collections.Generic;
using JALBERIO.FX.Types;
using JalberioDBFaces;
using JALBERIO.FX.Profiles;
using JALBERIO.FX.Objects;
using JALBERIO.Common.Types;//enumtype
using System.Collections;//ienumerator
using JALBERIO.FX.Devices;//ipath
using JALBERIO.Common.UoM;//measuresystem
using JALBERIO.Common.Utilities;//graphic point
using JALBERIO.Common.Items;
using Type = JALBERIO.Common.Types.Type;

namespace JALBERIO.FX.Interop.Builders
{
    using IOverridableItem = JalberioDBFaces.IOverridableItem;
    using IInput = JalberioDBFaces.IInput;
    using IOutput = JalberioDBFaces.IOutput;
    using IState = JalberioDBFaces.IState;
    using State = JALBERIO.Common.Types.State;
    using GraphicPoint = JALBERIO.Utilities.Drawing.GraphicPoint;
    using TypeInfoList = JALBERIO.FX.Common.TypeInfoList;
    using ISource = JALBERIO.Common.Items.ISource;

    /// <summary>
    /// Maps each item's extended key to the built network or device item. Network items are added
    /// before any device, so a device input can find the network item its linked source points to.
    /// </summary>
    public class ItemsDictionary
    {
        //------------------------------------private fiedls-------------------
        private Dictionary<string, Object> m_oDictionary = new Dictionary<string, Object>(); //first the key, the value the value object
        private TypeBuilderEx m_oTypeBuilder = null;
        MeasureSystem m_eMeasureSystem;
        bool m_bCheckLimits = false;
        //---------------------------------public methods---------------------
        /// <summary>
        /// Crates a dictionary of items.
        /// <remarks>All fields are initialized, but links are not done yet.</remarks>
        /// </summary>
        public ItemsDictionary(IProfile oVbProfile, IDevices oVbDevices, TypeBuilderEx oTypeBuilder, MeasureSystem eMeasureSystem, bool bCheckLimits)
        {
            // These fields are set first because the helpers called in the loops below read them:
            // the type builder, the measure system, and the limit-check flag that
            // pBuildAvaliableTypes uses.
            m_bCheckLimits = bCheckLimits;
            m_oTypeBuilder = oTypeBuilder;
            m_eMeasureSystem = eMeasureSystem;

        //------------------Network variables-------------------------------------
            foreach (INetworkVariable oVbNetworkVariable in oVbProfile.NVs)
            {
                //create the item
                String strName = oVbNetworkVariable.Name;
                // The item's type comes from the SNVT ID. The type override below is chosen by
                // checking this type, so the type has to be built first.
                Type oType = m_oTypeBuilder.Build(oVbNetworkVariable.SNVTType.ID);
                eDirection eDir = pTranslateDirection(oVbNetworkVariable.Direction);
                NetworkNV oNetworkNV = new NetworkNV(strName, oType, eDir);

                //set the typeoverride
                pSetTypeOverride((IOverridableItem)oVbNetworkVariable, oNetworkNV);

                //assign the key
                oNetworkNV.Key = oVbNetworkVariable.ExtendedKey;
                //assign the custompoint key
                oNetworkNV.PointKey = oVbNetworkVariable.PointKey;
                //avaliable types
                oNetworkNV.AvailableTypes = pBuildAvaliableTypes(oVbNetworkVariable.AvailableTypes);
                //set the graphic location
                oNetworkNV.Location = new GraphicPoint( (int)oVbNetworkVariable.XPosition, (int)oVbNetworkVariable.YPosition);
                //add it to the dictionary
                m_oDictionary.Add(oNetworkNV.Key, oNetworkNV);
            }
        //-----------Config properties-------------------------------------------
            foreach (IConfigProperty oVbConfigProperty in oVbProfile.CPs)
            {
                // Config properties come after network variables and before devices. Device inputs
                // are classified by what their linked source resolves to, so the network CPs must
                // already be in the dictionary.
                String strName = oVbConfigProperty.Name;
                String strValue = oVbConfigProperty.Value;
                Type oType = m_oTypeBuilder.Build(oVbConfigProperty.SNVTType.ID);
                NetworkCP oNetworkCP = new NetworkCP(strName, oType);

                //set the typeoverride
                pSetTypeOverride((IOverridableItem)oVbConfigProperty, oNetworkCP);

                // The override is set before the value because pSetNetworkCPValue creates enum
                // values from TypeOverride when one is present.
                pSetNetworkCPValue(oNetworkCP, strValue);
                // Dictionary.Add throws on a duplicate key, so every ExtendedKey across NVs, CPs
                // and device items must be unique.
                oNetworkCP.Key = oVbConfigProperty.ExtendedKey;
                //assign the custompoint key
                oNetworkCP.PointKey = oVbConfigProperty.PointKey;
                //avaliable types
                oNetworkCP.AvailableTypes = pBuildAvaliableTypes(oVbConfigProperty.AvailableTypes);
                //set the graphic location
                oNetworkCP.Location = new GraphicPoint((int)oVbConfigProperty.XPosition, (int)oVbConfigProperty.YPosition);
                //add it to the dictionary
                m_oDictionary.Add(oNetworkCP.Key, oNetworkCP);
            }
        //--------------------devices---------------------------------------
            // A null device list adds no device items.
            if (oVbDevices == null)
                return;
            foreach (IDevice oVbDevice in oVbDevices)
            {
                // This is reassigned for each input and output. It is declared outside so it can
                // be reused across those loops.
                IMacroItem oVbMacroItem = null; //actually it is an import, but anyway....
                IConfigurationClass oVbConfiguration = (IConfigurationClass)oVbDevice.Configuration;
                //find macro..., this is priory
                IMacro oVbMacro = null;
                // Only the first app object is used, and it is cast to IMacro. If there are no app
                // objects, oVbMacro stays null and the MacroInputs loop throws.
                foreach (IAppObject oVbAppObject in oVbDevice.Configuration.AppObjects)
                {
                    oVbMacro = (IMacro)oVbAppObject;
                    break;
                }
                //its better to delare those here, then in each scope
                DeviceNV oNV = null;
                DeviceCP oCP = null;
                Type oType = null;

                //  inputs
                foreach (IMacroInput oVbMacroInput in oVbMacro.MacroInputs)
                {
                    // The same COM object is viewed through several interfaces: IMacroItem for the
                    // available types, IInput for the key.
                    oVbMacroItem = (IMacroItem)oVbMacroInput;
                    IInput oImport = (IInput)oVbMacroInput;
                    String strName = oVbMacroInput.Name;
                    TypeInfoList aAvailableTypes = pBuildAvaliableTypes(oVbMacroItem.AvailableTypes);
                    String strTypeID = null;
                    // With no SNVT type, the first available type is used. When limit checking is
                    // on, that list is just "1", so the type built here is "1". An empty list
                    // throws.
                    if (oVbMacroInput.SNVTType == null)
                        strTypeID = aAvailableTypes[0].Id.ToString();
                    else
                        strTypeID = oVbMacroInput.SNVTType.ID;
                    oType = m_oTypeBuilder.Build(strTypeID);

                    //those imports which are explicit cp's
                    if (oVbMacroInput.IsExplicitCP)
                    {
                        // Explicit CPs take their value from the stored CP value or from the field
                        // values. Values are consumed from a space-separated string, one per leaf
                        // field, in field order.
                        oCP = new DeviceCP(strName, oType, false);
                        oCP.Key = oImport.ExtendedKey;
                        String strValues = pGetValueFromMacroInput(oVbMacroInput);
                        pSetDeviceCPValue(oCP, ref strValues);
                        oCP.AvailableTypes = aAvailableTypes;
                        m_oDictionary.Add(oCP.Key, oCP);
                    }
                    else //these are imports which are nv's, or cp's if linked to a network cp
                    {
                        // An input linked to a network CP becomes a device CP. Any other input,
                        // including one linked to a network NV or a device output, becomes an
                        // input NV.
                        bool bLinked = false;
                        String strLinkedItemKey = null;
                        ISource oLinkedSource = null;

                        //check if we have a linked item
                        if (oVbMacroInput.LinkedSource != null)
                        {
                            strLinkedItemKey = oVbMacroInput.LinkedSource.GlobalKey;
                            // Device outputs of later devices are not in the dictionary yet, so
                            // this lookup can return null. In that case the input stays an NV.
                            oLinkedSource = (ISource)GetItem(strLinkedItemKey);
                        }
                        if (oLinkedSource != null)
                        {
                            bLinked = oLinkedSource is NetworkCP;
                        }

                        if (!bLinked)
                        {
                            // Non-explicit inputs get no value here. Only their type, key and
                            // available types are set.
                            oNV = new DeviceNV(strName, eDirection.Input, oType, false);
                            oNV.Key = oImport.ExtendedKey;
                            oNV.AvailableTypes = aAvailableTypes;
                            m_oDictionary.Add(oNV.Key, oNV);
                        }
                        else
                        {
                            oCP = new DeviceCP(strName, oType, false);
                            oCP.Key = oImport.ExtendedKey;
                            oCP.AvailableTypes = aAvailableTypes;
                            m_oDictionary.Add(oCP.Key, oCP);
                        }
                    }
                }
            //outputs
                foreach (IMacroOutput oVbMacroOutput in oVbMacro.MacroOutputs)
                {
                    oVbMacroItem = (IMacroItem)oVbMacroOutput;
                    IOutput oExport = (IOutput)oVbMacroOutput;
                    String strName = oVbMacroOutput.Name;
                    TypeInfoList aAvailableTypes = pBuildAvaliableTypes(oVbMacroItem.AvailableTypes);
                    String strTypeID = null;
                    if (oVbMacroOutput.SNVTType == null)
                        strTypeID = aAvailableTypes[0].Id.ToString();
                    else
                        strTypeID = oVbMacroOutput.SNVTType.ID;
                    oType = m_oTypeBuilder.Build(strTypeID);
                    // Outputs are always built as output NVs. Links are not wired here;
                    // DevProfileBuilder wires them.
                    oNV = new DeviceNV(strName, eDirection.Output, oType, false);
                    oNV.Key = oExport.ExtendedKey;
                    oNV.AvailableTypes = aAvailableTypes;
                    m_oDictionary.Add(oNV.Key, oNV);
                }
                
            }
        }
        /// <summary>
        /// Retrieves the item from the dictionary
        /// </summary>
        /// <remarks> Just to make code clearer</remarks>
        /// <param name="strKey">Item key</param>
        /// <returns>The item</returns>
        public Object GetItem(String strKey)
        {
            // A missing key returns null instead of throwing. Callers cast the result, so null
            // passes through as "not found".
            if (m_oDictionary.ContainsKey(strKey))
                return m_oDictionary[strKey];
            else
                return null;
        } 
        //---------------------------------private methods--------------------------
        /// <summary>
        /// Sets the type override value for this item
        /// </summary>
        /// <param name="oOverridableItem">The item where the typeoverride can be aquired</param>
        /// <param name="oNetworkItem">The item which should get the typeoverride</param>
        private void pSetTypeOverride(IOverridableItem oOverridableItem, NetworkItem oNetworkItem)
        {
            IFields oVbFields = null;

                // Only enum and struct types can carry an override. Numeric items are left without
                // one.
                if (oNetworkItem.Type is IEnumType)
                {
                    oNetworkItem.TypeOverride = pBuildEnumTypeOverride(oOverridableItem);
                }
                else if (oNetworkItem.Type is IStructType)
                {
                    // The fields come from whichever interface the item implements. If none
                    // matches, oVbFields stays null and the loop below throws.
                    if (oOverridableItem is INetworkVariable)
                    {
                        oVbFields =((INetworkVariable)oOverridableItem).Fields;
                    }
                    else if (oOverridableItem is IConfigProperty)
                    {
                        oVbFields =((IConfigProperty)oOverridableItem).Fields;
                    }
                    else if (oOverridableItem is IField)
                    {
                        oVbFields =((IField)oOverridableItem).Fields;
                    }

                    // The COM fields and the item's Fields are matched by position, so both must
                    // be in the same order and the item must have at least as many fields.
                    int nCount = 0;
                    foreach (IField oVbField in oVbFields)
                    {
                        // Each field is handled recursively, so nested structs get their overrides
                        // too.
                        pSetTypeOverride((IOverridableItem)oVbField, (NetworkItem)oNetworkItem.Fields[nCount]);
                        nCount = nCount + 1;
                    }
                }
        }
        /// <summary>
        /// Builds the EnumTypeOverride
        /// </summary>
        /// <remarks> The overriden type is always EnumType</remarks>
        /// <param name="oOverridableItem">Item from which the typeoverride should be resolved</param>
        /// <returns>type: EnumType</returns>
        private EnumType pBuildEnumTypeOverride(IOverridableItem oOverridableItem)
        {
            State oState = null;
            States oStates = null;

            ITypeOverride oVbTypeOverride = oOverridableItem.TypeOverride;
            if (oVbTypeOverride == null)
                return null;

            // Only an "ENUM" overriding type, in any case, produces an override. Any other kind
            // returns null and the item keeps its base type.
            if (oVbTypeOverride.OverridingType.ToUpper() == "ENUM")    //the only supported typosverride
            {
                oStates = new States();
                foreach (IState oVbState in oVbTypeOverride.States)
                {
                    // A state value is cast to int, so any fractional part is cut off.
                    oState = new State(oVbState.Name, (int)oVbState.Value);
                    oStates.Add(oState);
                }
                return m_oTypeBuilder.BuildEnumType(oStates);
            }
            return null;
        }
        /// <summary>
        /// Builds the string array from the available types.
        /// <remarks>Used by the verifier. If the checking of limits is on, it will add nv as the only available type</remarks>
        /// </summary>
        /// <param name="oVbAvailableTypes">Available types</param>
        /// <returns>String array of the available types</returns>
        private TypeInfoList pBuildAvaliableTypes(ICompatibleSNVTs oVbAvailableTypes)
        {
            TypeInfoList aTypes = new TypeInfoList();
            // When limits are checked, the COM list is ignored and "1" becomes the only available
            // type, whatever was passed in.
            if (m_bCheckLimits == true)
            {
                aTypes.Add("1");
            }
            else
            {
                foreach (ICompatibleSNVT oCompatibleSNVT in oVbAvailableTypes)
                {
                    aTypes.Add(oCompatibleSNVT.ID);
                }
            }
            return aTypes;
        }
        /// <summary>
        /// Translates the vbprofile direction into local one
        /// </summary>
        /// <param name="Direction">Direction of the device</param>
        /// <returns>type: eDirection</returns>
        private eDirection pTranslateDirection(eDIRECTION Direction)
        {
            // Any direction other than input or output maps to UNKNOWN.
            eDirection eDir = eDirection.Undefined;
            switch (Direction)
            {
                case eDIRECTION.eDIRECTION_INPUT:
                    eDir = eDirection.Input;
                    break;
                case eDIRECTION.eDIRECTION_OUTPUT:
                    eDir = eDirection.Output;
                    break;
            }
            return eDir;
        }
        /// <summary>
        /// Parses the string value of the struct type to substrings
        /// <remarks> Very similar to pParseStructValue on server side</remarks>
        /// </summary>
        /// <param name="strValue">string for one device input/output</param>
        /// <returns>string array containing the values for the struct subitems</returns>
        private String[] pParseStructValue(String strValue)
        {
            strValue = strValue.Trim();//this should result in "{ ...... }"
            // An empty or all-space value throws here, because index 0 does not exist.
            if (strValue.ToCharArray()[0] == '{' && strValue.ToCharArray()[strValue.Length - 1] == '}')
            {
                // Only the outer braces are stripped. For example, "{ {1 2} {3 4} }" becomes "{1
                // 2} {3 4}".
                strValue = strValue.Substring(1, strValue.Length - 2);//this should result in "  ..... "
                strValue = strValue.Trim();//this should result in ".....", if the values were between {}
            }
            // If inner "}" remain, the string is split on them, so "{1 2} {3 4}" gives "1 2", " 3
            // 4" and a trailing "". With no "}", it is split on spaces, so "1 2 3" gives three
            // parts.
            strValue = strValue.Replace("{", "");
            // This collapses double spaces only once. Runs of three or more spaces still leave
            // empty parts after the split.
            strValue = strValue.Replace("  ", " ");
            if (strValue.IndexOf('}') != -1)
            {
                return strValue.Split("}".ToCharArray());
            }
            else
            {
                return strValue.Split(" ".ToCharArray());
            }
        }

        /// <summary>
        /// Converts value fron the form of SNVT into string
        /// </summary>
        /// <remarks>Recursive function. For struct types value is setted once again for each subitem</remarks>
        /// <param name="oNetworkCP">Network config property</param>
        /// <param name="strValue">string containing the SNVT based value</param>
        private void pSetNetworkCPValue(NetworkCP oNetworkCP, String strValue)
        {
            String[] values;
            if (oNetworkCP.Type is IStructType)
            {
                values = pParseStructValue(strValue);
                // There must be at least as many parsed parts as fields, or values[n] throws.
                for (int n = 0; n < oNetworkCP.Fields.Count; n++)
                {
                    pSetNetworkCPValue((NetworkCP)oNetworkCP.Fields[n], values[n]);//everything is passed as string
                }
            }
            else if (oNetworkCP.Type is INumericType)
            {
                INumericType oNumericType = (INumericType)oNetworkCP.Type;
                // The stored value is read as SI and then only relabelled with the configured
                // measure system.
                INumericValue oNumericValue = (INumericValue)oNumericType.CreateValue(strValue, eMeasureSystem.SI); //si, appmanager has its own conversions
                oNumericValue.System = (eMeasureSystem)m_eMeasureSystem; //measure system units
                oNetworkCP.Value = (Value)oNumericValue;
            }
            else if (oNetworkCP.Type is IEnumType) //there are not other types of SNVT possible
            {
                // When present, the override defines the allowed states, so it is used to create
                // the value.
                if (oNetworkCP.TypeOverride != null)
                    oNetworkCP.Value = (Value)oNetworkCP.TypeOverride.CreateValue(strValue);
                else
                    oNetworkCP.Value = (Value)((AbstractType)oNetworkCP.Type).CreateValue(strValue);
            }

        }
        /// <summary>
        /// Extracts value and converts it into string
        /// </summary>
        /// <remarks>Used only by pGetValueFromMacroInput</remarks>
        /// <param name="oField">Item for which the value should be obtain</param>
        /// <returns>Value</returns>
        private String pGetValueFromField(IField oField)
        {
            //this is used only for imports because NV's cannot have fields
            String value = "";
            // A non-null Fields marks a struct. Its leaf values are joined with a space after each
            // one, so the result ends with a trailing space.
            if (oField.Fields != null)//struct type -> parse each field value
            {
                foreach (IField oFieldIterator in oField.Fields)
                {
                    value = value + pGetValueFromField(oFieldIterator) + " ";
                }
            }
            else//enumtype or numerictype
            {
                // A missing value falls back to the type's default, formatted in the configured
                // measure system.
                if (oField.Value == null)
                    value = pGetDefaultValue(oField.SNVTType.ID);
                else
                    value = pRemoveUnitLabel(oField.Value); //removes the unit label from the value
            }
            return value;
        }
        /// <summary>
        /// Extracts value from the macroinput.
        /// <remarks>In case that the value is struct type, it parses each field once again</remarks>
        /// </summary>
        /// <param name="oMacroInput">The macroitem for which the value should be obtain</param>
        /// <returns>Value</returns>
        private String pGetValueFromMacroInput(IMacroInput oMacroInput)
        {
            String value = "";
            IDisplayItem oItem = (IDisplayItem)oMacroInput;
            if (oMacroInput.IsStruct)
            {
                foreach (IField oField in oItem.Fields)
                {
                    value = value + pGetValueFromField(oField) + " ";
                }
            }
            else
            {
                // The value is assumed to be a leaf. Struct inputs take the branch above.
                if (oMacroInput.ExplicitCPValue == null)
                    value = pGetDefaultValue(oMacroInput.SNVTType.ID);
                else
                    value = pRemoveUnitLabel(oMacroInput.ExplicitCPValue); //removes the unit label from the value
            }
            return value;
        }
        /// <summary>
        /// Removes the unit label from value
        /// <remarks>comunication server is not capable of handling values with unit label</remarks>>
        /// </summary>
        /// <param name="strValue">Old value</param>
        /// <returns>Value without unit label</returns>
        private String pRemoveUnitLabel(String strValue)
        {
            // Everything from the first space onward is cut off. For example, "21.5 °C" becomes
            // "21.5". This also means a value containing a space keeps only its first word.
            int nIndex = strValue.IndexOf(' ');
            if (nIndex != -1)
            {
                strValue = strValue.Substring(0, nIndex);
            }
            return strValue;
        }
        /// <summary>
        /// Gets the default value for the snvt
        /// </summary>
        /// <param name="strSnvtID">Snvt of the item</param>
        /// <returns>constructed default value</returns>
        private String pGetDefaultValue(String strSnvtID)
        {
            // The default goes through ToString so that pRemoveUnitLabel and pSetDeviceCPValue can
            // treat it like a stored value.
            Type oType = m_oTypeBuilder.Build(strSnvtID);
            Value oValue = (Value)((AbstractType)oType).GetDefault();
            if (oType is INumericType)
                ((INumericValue)oValue).System = (eMeasureSystem)m_eMeasureSystem;
            return oValue.ToString();
        }
        /// <summary>
        /// Sets the value of the device cp
        /// </summary>
        /// <remarks>strValues is passed by reference, each time there is a call of pSetDeviceCPValue, recursive calls make this function not thread safe </remarks>>
        /// <param name="oDeviceCP">Item which should obtain value</param>
        /// <param name="strValues">string with values</param>
        private void pSetDeviceCPValue(DeviceCP oDeviceCP, ref String strValues)
        {
            // strValues is consumed from the front by each leaf in turn. For example, "1 2 3"
            // gives "1" to the first leaf and leaves " 2 3" for the next.
            String value = null;
            if (oDeviceCP.Fields != null)
            {
                foreach (DeviceCP oFieldIterator in oDeviceCP.Fields)
                {
                    pSetDeviceCPValue(oFieldIterator, ref strValues);
                }
            }
            else
            {
                //trimama values i prvo i poslednje mesto
                strValues = strValues.Trim();
                int nIndex = strValues.IndexOf(' ');
                if (nIndex != -1)
                {
                    value = strValues.Substring(0, nIndex);
                    // The remainder keeps its leading space. The Trim above removes it on the next
                    // call.
                    strValues = strValues.Substring(nIndex, strValues.Length - nIndex);
                }
                else
                {
                    value = strValues;
                    // Once the string is exhausted, any later leaves receive an empty string.
                    strValues = "";
                }
                if (oDeviceCP.Type is INumericType)
                {
                    INumericValue oInvalid = null;
                    double dInvalid = 0;
                    bool bParseException = false;
                    if(((AbstractType)(oDeviceCP.Type)).HasInvalid)
                    {
                        oInvalid = (INumericValue)((INumericType)(oDeviceCP.Type)).Invalid;
                        oInvalid.System = (eMeasureSystem)m_eMeasureSystem;
                    }

                    try
                    {
                        // The parse is used only for comparison with the invalid value. The stored
                        // value is created from the original string.
                        dInvalid = double.Parse(value);
                    }
                    catch (Exception e)
                    {
                        bParseException = true;
                        String strText = e.Message;
                    }

                    if(((AbstractType)(oDeviceCP.Type)).HasInvalid)
                    {
                        // A value at or above the invalid value, or one that cannot be parsed, is
                        // stored as the invalid value. For example, if the invalid value is
                        // 327.67, then 400 is stored as invalid.
                        if(dInvalid >= oInvalid.ToNumeric() || bParseException)
                            oDeviceCP.Value = (Value)oInvalid;
                        else
                            oDeviceCP.Value = (Value)((INumericType)(oDeviceCP.Type)).CreateValue(value, (eMeasureSystem)m_eMeasureSystem);
 
                    }
                    else
                    {
                        // With no invalid value defined, an unparsable value leaves the CP without
                        // a value.
                        if(!bParseException)
                            oDeviceCP.Value = (Value)((INumericType)(oDeviceCP.Type)).CreateValue(value, (eMeasureSystem)m_eMeasureSystem);
                    }
                    
                    
                }
                else
                {
                    oDeviceCP.Value = (Value)((AbstractType)oDeviceCP.Type).CreateValue(value);
                }
            }
        }
    }
}
