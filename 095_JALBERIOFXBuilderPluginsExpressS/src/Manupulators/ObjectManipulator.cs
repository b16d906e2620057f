/*
 * Base for manipulations applied to one application object during element extraction: the
 * constructor stores the mode, the container, the object, the item and the extraction info, and
 * each subclass acts on them in Manipulate. The constants list upper-case software ids of logic
 * objects that manipulators can test against.
 */
using JALBERIO.Common.Items;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Macro;
using JALBERIO.FXBuilder.Plugins.Express.Server.Distillers;
namespace JALBERIO.FXBuilder.Plugins.Express.Server.Manupulators
{
    public abstract class ObjectManipulator
    {
        /// <summary>
        /// Upper-case software ids, for comparison with an object's upper-cased id.
        /// </summary>
        public const string SW_ID_PLC_UPPERCASE = "O_PLC_ID";
        public const string SW_ID_AND_UPPERCASE = "O_AND_ID";
        public const string SW_ID_AND8_UPPERCASE = "O_AND8_ID";
        public const string SW_ID_OR_UPPERCASE = "O_OR_ID";
        public const string SW_ID_OR8_UPPERCASE = "O_OR8_ID";
        public const string SW_ID_XOR_UPPERCASE = "O_XOR_ID";
        public const string SW_ID_XOR8_UPPERCASE = "O_XOR8_ID";
        public const string SW_ID_OVERRIDELOGIC_UPPERCASE = "O_OVRDL_ID";
        public const string SW_ID_ENUMLOGIC_UPPERCASE = "O_ENLOGIC_ID";
        public const string SW_ID_AVERAGE_UPPERCASE = "O_AVERAGE_ID";
        public const string SW_ID_AVERAGE8_UPPERCASE = "O_AVERAGE8_ID";
        public const string SW_ID_CALCUL_UPPERCASE = "O_CALCUL_ID";
        public const string SW_ID_EXTCALCUL_UPPERCASE = "O_EXTCALC_ID";
        public const string SW_ID_MAX_UPPERCASE = "O_MAXIMUM_ID";
        public const string SW_ID_MAX8_UPPERCASE = "O_MAXIMUM8_ID";
        public const string SW_ID_MIN_UPPERCASE = "O_MINIMUM_ID";
        public const string SW_ID_MIN8_UPPERCASE = "O_MINIMUM8_ID";
        public const string SW_ID_SELECTOR_UPPERCASE = "O_SELECTR_ID";
        public const string SW_ID_SELECTOR8_UPPERCASE = "O_SELECTOR8_ID";

        /// <summary>
        /// Set only in the constructor and read by subclasses in Manipulate.
        /// </summary>
        protected IContainerElement m_Container;
        protected IAppObject m_AppObject;
        protected IObjectItem m_ObjItem;
        protected ElementExtractionInfo m_info; 
        protected eManipulationModes m_Modes;
        
        public ObjectManipulator(eManipulationModes mode, IContainerElement oContainer, IAppObject oAppObject, IObjectItem oObjItem, ElementExtractionInfo oInfo)
        {
            m_Container = oContainer;
            m_AppObject = oAppObject;
            m_ObjItem = oObjItem;
            m_info = oInfo;
            m_Modes = mode;
        }

        /// <summary>
        /// Performs the change on m_AppObject using the stored mode, container, item and info.
        /// </summary>
        public abstract void Manipulate();
    }
}
