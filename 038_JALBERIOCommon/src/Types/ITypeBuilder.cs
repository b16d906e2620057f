/*
 * Builds types from an ID, an N2 region or signal definitions, and returns special types by ID.
 * Enumeration types can be built from name and value couples, from hardware attribute XML for a
 * named device, or from behavior attribute XML for a software object.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using JALBERIO.Common.Items;
using JALBERIO.Common.Signals;
using JALBERIO.Utilities.Attributes;
using JALBERIO.Utilities.Generics;

namespace JALBERIO.Common.Types
{
    public interface ITypeBuilder
    {      
        IType Build(string ID);

        /// <summary>
        /// The argument is an eN2Type, and each of its members stands for one N2 region, hence the
        /// parameter name.
        /// </summary>
        IType  BuildN2Type(eN2Type region);


        ISignalType BuildAnalogSignal(String sID);
        ISignalType BuildDigitalSignal();


        IEnumType BuildEnumType(IEnumerable<INameValueCouple<int, string>> stateList);
        IState BuildState(string name, Int32 value);

        /// <summary>
        /// Constructs hw specification tables
        /// </summary>
        /// <param name="node"></param>
        /// <param name="hwEnumType"></param>
        /// <param name="strDeviceName"></param>
        /// <returns></returns>
        IEnumType BuildHwAttribute(XmlNode node, eHwEnumType  hwEnumType, string  strDeviceName);
        IEnumType BuildBehaviorAttribute(XmlNode attNode, string id, string strSwObjectID);

        IType GetSpecialType(String strTypeID);
    }
}
