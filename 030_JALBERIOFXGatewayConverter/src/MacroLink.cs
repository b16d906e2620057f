/*
 * Records one link between a macro input or output and a named item of an app object, plus a
 * removed flag that can be set but never cleared.
 */
namespace JALBERIO.FX.GatewayConverter
{
    internal class MacroLink
    {
        AppObject m_oAppObject = null;     // Source or Target AppObject of the Intelink
        string m_strItemName = null;       // Source or Target ObjectItem name
        MacroItem m_oMacroItem = null;
        bool m_bIsRemoved = false;

        internal MacroLink(MacroItem oMacroItem, AppObject oAppObject, string strItemName)
        {
            m_oMacroItem = oMacroItem;
            m_oAppObject = oAppObject;
            m_strItemName = strItemName;
        }

        /// <summary>
        /// Only marks the link; it stays in its macro item's Links until it is removed there.
        /// </summary>
        internal void SetRemoved()
        {
            m_bIsRemoved = true;
        }

        internal AppObject AppObject
        {
            get { return m_oAppObject; }
        }

        internal string ItemName
        {
            get { return m_strItemName; }
        }

        internal MacroItem MacroItem
        {
            get { return m_oMacroItem; }
        }

        internal bool IsRemoved
        {
            get { return m_bIsRemoved; }
        }

        /// <summary>
        /// Writes the pair in signal direction: for an input macro item the macro comes first, e.g.
        /// "M" to "Obj\X"; for an output the object item comes first, "Obj\X" to "M".
        /// </summary>
        public override string ToString()
        {
            string strPathItemPairs = null;

            if (m_oMacroItem.Direction == Directions.Input)
            {
                strPathItemPairs = "\"" + m_oMacroItem.Name +
                                   "\" to \"" + m_oAppObject.UserName + "\\" + m_strItemName + "\"";
            }
            else
            {
                strPathItemPairs = "\"" + m_oAppObject.UserName + "\\" + m_strItemName +
                                   "\" to \"" + m_oMacroItem.Name + "\"";
            }

            return strPathItemPairs;
        }
    }
}
