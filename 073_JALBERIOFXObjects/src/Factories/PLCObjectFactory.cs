using System;
using System.Collections.Generic;
using System.Xml;
using JALBERIO.Common.Objects;
using JALBERIO.FX.Objects.Items;
using JALBERIO.FX.Objects.PLC.FSM;
using JALBERIO.FX.Common.Drawing;
using JALBERIO.Common.Drawing;
using JALBERIO.Common.Objects.Items;
using JALBERIO.Common.Types;
using JALBERIO.Common.Items;
using JALBERIO.FX.Objects.PLC;
using System.Drawing;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.FX.Objects.Factories
{
    ///<summary>
    ///Factoria de objetos de tipo PLC
    ///</summary>
    internal class PLCObjectFactory : NativeObjectFactory
    {
        ///<summary>
        ///Nombre del elemento XML de valores por defecto que contendrá las entradas que se autoginicializan
        ///</summary>
        private const string XML_ELEM_DEFAULTVALUES = "DefaultValues";

        ///<summary>
        ///Nombre del elemento XML de extensiones PLC para un objeto PLC BIN.
        ///</summary>
        private const string XML_ELEM_OBJ_PLC_EXT = "PLC_Extensions";

        ///<summary>
        ///Nombre del elemento XML del entorno del objeto.
        ///</summary>
        private const string XML_ELEM_OBJ_PLC_ENV = "Environment";

        ///<summary>
        ///Nombre del elemento XML de textdata de un objeto de tipo PLC
        ///</summary>
        private const string XML_ELEM_OBJ_PLC_TEXTDATA = "TextData";

        ///<summary>
        ///Nombre del elemento XML de datos de entradas de un objeto de tipo PLC
        ///</summary>
        private const string XML_ELEM_OBJ_PLC_INPUTS = "Inputs";

        ///<summary>
        ///Nombre del elemento XML de datos de salidas de un objeto de tipo PLC.
        ///</summary>
        private const string XML_ELEM_OBJ_PLC_OUTPUTS = "Outputs";

        ///<summary>
        ///Nombre del elemento XML de Variables internas de un Objeto de tipo PLC.
        ///</summary>
        /// 
        private const string XML_ELEM_OBJ_PLC_INTERNALS = "Internals";

        /// <summary>
        /// Nombre del elemento XML del alias (entrada o salida)
        /// </summary>
        private const string XML_ELEM_PLC_ITEM_ALIAS = "Alias";

        /// <summary>
        /// Nombre del elemento XML del SNVT (entrada o salida)
        /// </summary>
        private const string XML_ELEM_PLC_ITEM_SNVT = "SNVTType";

        /// <summary>
        /// Nombre del elemento XML del tipo de conexion (entrada o salida)
        /// </summary>
        private const string XML_ELEM_PLC_ITEM_CONN_TYPE = "ConnectionType";

        /// <summary>
        /// Nombre del elemento XML de bits (entrada o salidas).
        /// </summary>
        private const string XML_ELEM_PLC_ITEM_BITS = "Bits";

        /// <summary>
        /// Nombre del elemento XML del alias de bit (entrada o salida)
        /// </summary>
        private const string XML_ELEM_PLC_ITEM_BIT_ALIAS = "Alias";

        ///<summary>
        /// Nombre del elemento XML del tipo de variable (variable interna).
        /// </summary>
        private const string XML_ELEM_PLC_ITEM_VAR_TYPE = "VarType";

        ///<summary>
        /// Nombre del elemento XML del Valor (variable interna constante).
        /// </summary>
        private const string XML_ELEM_PLC_ITEM_VALUE = "Value";

        /// <summary>
        /// Nombre del sub-elemento XML de Estados FSM de un objeto de tipo Finite State Machine
        /// </summary>
        private const string XML_ELEM_PLC_FSM_STATES = "States";

        /// <summary>
        /// Nombre del sub-elemento XML de Transiciones FSM de un objeto de tipo Finite State Machine
        /// </summary>
        private const string XML_ELEM_PLC_FSM_LINKS = "Links";

        /// <summary>
        /// Nombre del elemento XML que agrupa el codigo general
        /// </summary>
        private const string XML_ELEM_PLC_FSM_GEN_CODE = "GeneralCode";

        /// <summary>
        /// Nombre del elemento XML que agrupa flag del optimizador.
        /// </summary>
        private const string XML_ELEM_PLC_FSM_OPTIMIZED = "Optimized";

        /// <summary>
        /// Nombre del elemento XML que contiene el nombre del estado
        /// </summary>
        private const string XML_ELEM_FSM_STATE_NAME = "Name";

        /// <summary>
        /// Nombre del elemento XML que contiene la descripción del estado
        /// </summary>
        private const string XML_ELEM_FSM_STATE_DESC = "Description";

        /// <summary>
        /// Nombre del elemento XML que contiene la posición del código de usuario del estado
        /// </summary>
        private const string XML_ELEM_FSM_STATE_CODE_POS = "UserCodePosition";

        /// <summary>
        /// Nombre del elemento XML que contiene la configuración de las salidas del estado
        /// </summary>
        private const string XML_ELEM_FSM_STATE_OUT_CONFIG = "Output_Configuration";

        /// <summary>
        /// Nombre del elemento XML que contiene el código del estado (IF)
        /// </summary>
        private const string XML_ELEM_FSM_STATE_CODE = "State_Code";

        /// <summary>
        /// Nombre del elemento XML que contiene la posición gráfica del estado
        /// </summary>
        private const string XML_ELEM_FSM_STATE_POSITION = "Pos";

        /// <summary>
        /// Nombre del elemento XML que contiene el valor de la izquierda
        /// </summary>
        private const string XML_ELEM_FSM_STATE_POSITION_LEFT = "Left";

        /// <summary>
        /// Nombre del elemento XML que contiene el valor del tope superior
        /// </summary>
        private const string XML_ELEM_FSM_STATE_POSITION_TOP = "Top";

        /// <summary>
        /// Nombre del elemento XML que contiene el valor de la altura del estado
        /// </summary>
        private const string XML_ELEM_FSM_STATE_POSITION_HEIGHT = "Height";

        /// <summary>
        /// Nombre del elemento XML que contiene el valor del ancho del estado
        /// </summary>
        private const string XML_ELEM_FSM_STATE_POSITION_WIDTH = "Width";

        /// <summary>
        /// Nombre del elemento XML de las claves de las salidas del estado
        /// </summary>
        private const string XML_ELEM_FSM_OUTPUT_KEY = "Key";

        /// <summary>
        /// Nombre del elemento XML del tipo de las salidas del estado
        /// </summary>
        private const string XML_ELEM_FSM_OUTPUT_TYPE = "Type";

        /// <summary>
        /// Nombre del elemento XML del valor de las salidas del estado
        /// </summary>
        private const string XML_ELEM_FSM_OUTPUT_VALUE = "Value";

        /// <summary>
        /// Nombre del elemento XML que contiene el nombre del link
        /// </summary>
        private const string XML_ELEM_FSM_LINK_NAME = "Name";

        /// <summary>
        /// Nombre del elemento XML del link descripción
        /// </summary>
        private const string XML_ELEM_FSM_LINK_DESCRIPTION = "Description";

        /// <summary>
        /// Nombre del elemento XML del link para información extra
        /// </summary>
        private const string XML_ELEM_FSM_LINK_EXTRA = "Extra";

        /// <summary>
        /// Nombre del elemento XML del link origen
        /// </summary>
        private const string XML_ELEM_FSM_LINK_ORIGIN = "Origin";

        /// <summary>
        /// Nombre del elemento XML del link destino
        /// </summary>
        private const string XML_ELEM_FSM_LINK_DESTINATION = "Destination";

        /// <summary>
        /// Nombre del elemento XML del Link prioridad
        /// </summary>
        private const string XML_ELEM_FSM_LINK_PRIORITY = "Priority";

        /// <summary>
        /// Nombre del elemento XML del link condición
        /// </summary>
        private const string XML_ELEM_FSM_LINK_CONDITION = "Condition";

        /// <summary>
        /// Nombre del elemento XML del link elemento nombre
        /// </summary>
        private const string XML_ELEM_FSM_LINK_ELEM_NAME = "Name";

        /// <summary>
        /// Nombre del elemento XML del link elemento tipo
        /// </summary>
        private const string XML_ELEM_FSM_LINK_ELEM_TYPE = "Type";

        /// <summary>
        /// Nombre del elemento XML de Código General
        /// </summary>
        private const string XML_ELEM_FSM_GENERAL_CODE = "GeneralCode";

        /// <summary>
        /// Nombre del elemento XML de código para el label del label
        /// </summary>
        private const string XML_ELEM_FSM_CODE_LABEL = "Label";

        #region CONSTRUCTOR

        ///<summary>
        ///Busca en un archivo XML, los campos extendidos para un objeto de tipo PLC.
        ///</summary>
        ///<param name="path">Nombre de archivo XML</param>
        public PLCObjectFactory(String path)
            : base(path) 
        {
        }
        #endregion

        
        protected override void CalculateCDBSize(IAppObject obj)
        {
        
        }
  
        /// <summary>
        /// Construye el FSMCode a partir del XML
        /// </summary>
        /// <param name="generalCodeNode">XmlNode a partir del cual buscar el XmlNode por cada línea de código</param>
        /// <returns>FSMCode</returns>
        private static FSMUserCode pBuildGeneralCode(XmlNode generalCodeNode)
        {

            // The array is sized by every child node of the general code element, comments
            // included, but only the contiguous G0, G1, ... run is filled, so any extra children
            // leave trailing null entries.
            string[] codes = new string[generalCodeNode.ChildNodes.Count];

            // Reading stops at the first missing index: with G0, G1 and G3 present, G3 is never
            // read. A G element without a LineCode child, or with an empty one, throws a
            // NullReferenceException.
            for (int i = 0; generalCodeNode.SelectSingleNode("G" + i) != null; i++)
            {
                codes[i] = generalCodeNode.SelectSingleNode("G"+ i +"/LineCode").FirstChild.Value;
            }
            return new FSMUserCode(codes);
        }

        /// <summary>
        /// Construye la configuracion de las salidas (deben añadirse al layout)
        /// </summary>
        /// <param name="OutsNode">XMLNode que contiene la configuración de las salidas</param>
        /// <returns>Lista de FSMStateOutputs</returns>
        ///
        private static List<IFSMStateOutConfig> pBuildOutsConfig(XmlNode OutsNode)
        {
            
            // These values are shared across all outputs in the loop. An output element that omits
            // Key, Type or Value keeps the previous output's value instead of null or NONE.
            string outputKey = null;
            eOutputValueType outputType = eOutputValueType.NONE;
            string outputValue = null;

            // An empty Output_Configuration yields null, not an empty list, so the state receives
            // null output configuration in that case.
            if (OutsNode.ChildNodes.Count == 0)
            {
                return null;
            }
            //Iterando sobre toda la locación programática de las salidas
            List<IFSMStateOutConfig> outsConfigFSM = new List<IFSMStateOutConfig>();
            foreach (XmlNode outConfigNode in OutsNode.ChildNodes)
            {
                //Comentarios debe ser filtrado
                if(outConfigNode.NodeType != XmlNodeType.Comment)
                {
                    //Salida a procesar
                    string outName = outConfigNode.Name;
                    foreach (XmlNode outElement in outConfigNode.ChildNodes)
                    {
                        switch (outElement.Name)
                        {
                            //Valor clave de la salida (no puede ser null)
                            case XML_ELEM_FSM_OUTPUT_KEY:
                                {
                                    // Key, Type and Value each need text content. An empty element
                                    // has no FirstChild and throws.
                                    outputKey = outElement.FirstChild.Value;
                                    break;
                                }
                            //Tipo de salida
                            case XML_ELEM_FSM_OUTPUT_TYPE:
                                {
                                    // The numeric Type is cast straight to the enum, so a number
                                    // outside the enum range is still accepted.
                                    outputType = (eOutputValueType)int.Parse(outElement.FirstChild.Value);
                                    break;
                                }
                            //Valor a auto-asignar. Numérico o chip de SNVT
                            case XML_ELEM_FSM_OUTPUT_VALUE:
                                {
                                    outputValue = outElement.FirstChild.Value;
                                    break;
                                }
                        }
                    }
                    // The output's name is the element name of its configuration node.
                    FSMStateOutConfig outConfig = new FSMStateOutConfig(outName, outputKey, outputType, outputValue);
                    outsConfigFSM.Add(outConfig);
                }
            }
            return outsConfigFSM;
        } 
        
        /// <summary>
        /// Construye el objeto IFSMUserCode a partir del XmlNode <State_Code>
        /// </summary>
        /// <param name="userCodeNode"> XmlNode correspondiente a <State_Code></param>
        /// <returns>IFSMUserCode</returns>
        private static FSMUserCode pBuildUserCode(XmlNode userCodeNode)
        {
            string labelCode;
            // One slot is subtracted for the Label child, so the Label element must exist. A
            // State_Code holding only a Label gives a zero-length array, and a State_Code with no
            // children at all gives a size of -1, which throws.
            string[] userCode = new string[userCodeNode.ChildNodes.Count - /* <Label> */ 1];
            // Recuperación del label
            labelCode = userCodeNode.SelectSingleNode(XML_ELEM_FSM_CODE_LABEL).FirstChild.Value;
            // Código de estado
            for (int i = 0; userCodeNode.SelectSingleNode("C" + i)!=null; i++)
            {
                // Lines are read from C0 upward until the first gap. Each C element must have a
                // non-empty Line_Text, otherwise FirstChild is null and the read throws.
                userCode[i] = userCodeNode.SelectSingleNode("C" + i + "/Line_Text").FirstChild.Value;
            }
            
            return new FSMUserCode(labelCode, userCode);
        }
         
         /// <summary>
        /// Busca subnodos relevantes y construye un IFSMLink a partir del XmlNode provisto
        /// </summary>
        /// <param name="FSMLinks">Lista a la que se agrega el IFSMLink construido</param>
        /// <param name="linkNode">link XmlNode a analizar</param>
        /// <param name="oFSMStates">IFSMState* para acceder a los estados por clave</param>
        private static void pBuildFSMLinks(List<IFSMLink> FSMLinks, XmlNode linkNode, FSMStates oFSMStates)
        {
            string linkName = null;
            string linkDescription = null;
            int linkPriority = 0;
            IFSMState linkOrigin = null;
            IFSMState linkDestination = null;
            string sElement;
            FSMLinkElements linkCondition = null;
            IFSMLink newFSMLink;
            IGraphicPath extra=null;
            foreach (XmlNode conditionElement in linkNode.ChildNodes)
            {
                //Comentarios deben ser filtrados
                if (conditionElement.NodeType != XmlNodeType.Comment)
                {
                    switch (conditionElement.Name)
                    {
                        //Elemento para nombre
                        case XML_ELEM_FSM_LINK_NAME:
                            // An empty Name element is skipped, so linkName stays null instead of
                            // throwing. Description and Extra follow the same rule.
                            if (conditionElement.FirstChild == null) continue;
                            linkName = conditionElement.FirstChild.Value;
                            break;
                        //Elemento para descripción
                        case XML_ELEM_FSM_LINK_DESCRIPTION:
                            if (conditionElement.FirstChild == null) continue;
                            linkDescription = conditionElement.FirstChild.Value;
                            break;

                        //Elemento para información extra
                        case XML_ELEM_FSM_LINK_EXTRA:

                            if (conditionElement.FirstChild == null) continue;
                            sElement = conditionElement.FirstChild.Value;
                            // The Extra text is parsed as a graphic path, with ';' between points
                            // and ',' between coordinates.
                            extra =  GraphicPath.Parse(sElement, ';', ',');
                            break;

                        //Elemento para prioridad de ejecución
                        case XML_ELEM_FSM_LINK_PRIORITY:
                            // Unlike Name and Description, Priority has no empty-element guard. An
                            // empty or non-numeric Priority throws.
                            linkPriority = int.Parse(conditionElement.FirstChild.Value);
                            break;

                        //Clave de origen de la transición
                        case XML_ELEM_FSM_LINK_ORIGIN:
                            // The origin key must match the element name of a state already
                            // loaded. This is why pBuildFSMItems builds every state before any
                            // link.
                            linkOrigin = oFSMStates[conditionElement.FirstChild.Value];  
                            break;
                        //Clave de destino de la transición
                        case XML_ELEM_FSM_LINK_DESTINATION:
                            // The destination is looked up the same way as the origin, so it
                            // depends on all states being present in oFSMStates before this link
                            // is read.
                            linkDestination = oFSMStates[conditionElement.FirstChild.Value]; 
                            break;
                        //Condición
                        case XML_ELEM_FSM_LINK_CONDITION:
                            // An empty Condition element leaves linkCondition null, rather than an
                            // empty element collection.
                            if (conditionElement.ChildNodes.Count != 0)
                            {
                                linkCondition = new FSMLinkElements();
                                pBuildCondition(conditionElement, linkCondition);
                            }
                            break;
                        default:
                            continue;
                    }
                }
            }
            // Links are appended in document order, and each XML child that is not a comment
            // produces exactly one link. Any field missing from the XML keeps its default: null,
            // or 0 for the priority.
            newFSMLink = new FSMLink(linkName, linkDescription, linkOrigin, extra, linkDestination, linkPriority, linkCondition);
            FSMLinks.Add(newFSMLink);
            
        }

        /// <summary>
        /// Construye la condición de tipo IFSMLinkElements
        /// </summary>
        /// <param name="conditionNode">Contiene un XML sin procesar de una condicion</param>
        /// <param name="FSMCondition">Referencia de la condición a cargar</param>
        private static void pBuildCondition(XmlNode conditionNode, FSMLinkElements FSMCondition)
        {
            // These values are declared outside the loop and are not reset for each element. A
            // condition element that lacks Name or Type therefore inherits the value from the
            // previous element.
            string conditionKey = null;
            string conditionName = null;
            eLinkElementType conditionType= eLinkElementType.NONE;
            //Iterando sobre cada elemento de la condición
            foreach (XmlNode conditionElement in conditionNode.ChildNodes)
            {
                if(conditionElement.NodeType != XmlNodeType.Comment)
                {
                    //Iterando para cada elemento dentro de elemento de la condición
                    foreach (XmlNode conditionElementElem in conditionElement.ChildNodes)
                    {
                        if (conditionElementElem.NodeType != XmlNodeType.Comment)
                        {
                            switch (conditionElementElem.Name)
                            {
                                //Para el caso de esta lectura, es el nombre del HPL
                                case XML_ELEM_FSM_LINK_ELEM_NAME:
                                    conditionName = conditionElementElem.FirstChild.Value;
                                    break;
                                //Para el caso de esta lectura, es el tipo de elemento HPL
                                case XML_ELEM_FSM_LINK_ELEM_TYPE:
                                    conditionType = (eLinkElementType)Int32.Parse(conditionElementElem.FirstChild.Value);
                                    break;
                                default:
                                    continue;
                            }
                        }
                    }
                    //Instanciando el elemento HPL
                    conditionKey = conditionElement.Name;
                    
                    FSMLinkElement condition = new FSMLinkElement(conditionName, conditionType);
                    condition.Key = conditionKey;
                    FSMCondition.Add(condition);
                }
            }
            return;
        }
        
        /// <summary>
        /// Crea un objeto de estado de la FSM a partir del XMlNode provisto
        /// </summary>
        /// <param name="FSMStates">Instancia de Estados para almacenar estado</param>
        /// <param name="stateNode">XmlNode a analizar</param>
        private static void pBuildFSMStates(FSMStates FSMStates, XmlNode stateNode)
        {
            // These values start fresh for every state. A missing Name leaves stateName null, and
            // a missing Pos leaves an empty Rectangle at 0,0 with size 0,0.
            string stateName = null;
            string stateDescription = null;
            string stateKey;
            eUserCodePosition stateUserCodePos = eUserCodePosition.During_Output_Update;
            FSMState newFSMState;
            List<IFSMStateOutConfig> stateOutConfig= null;
            FSMUserCode stateCode=null;
            Rectangle statePos= new Rectangle();
            //Recorrer elementos del State en XML
            //Elementos: 
            //Name, Descripción, Pos, UserCodePosition, Output_Configuration, State_Code,  
            foreach (XmlNode stateElement in stateNode.ChildNodes)
            {
                //Comentarios deben ser filtrados
                if (stateElement.NodeType != XmlNodeType.Comment)
                {
                    switch (stateElement.Name)
                    {
                        //Elemento para nombre
                        case XML_ELEM_FSM_STATE_NAME:
                            // Name has no empty guard, unlike Description, so an empty Name
                            // element throws.
                            stateName = stateElement.FirstChild.Value;
                            break;
                        //Elemento para descripción
                        case XML_ELEM_FSM_STATE_DESC:
                            if (stateElement.FirstChild == null) continue;
                            stateDescription = stateElement.FirstChild.Value;
                            break;
                        //Elemento para posición del código
                        case XML_ELEM_FSM_STATE_CODE_POS:
                            stateUserCodePos = (eUserCodePosition)int.Parse(stateElement.FirstChild.Value);
                            break;
                        //Elemento para configuración de salidas
                        case XML_ELEM_FSM_STATE_OUT_CONFIG:
                            stateOutConfig = pBuildOutsConfig(stateElement);
                            break;
                        //Elemento para código fuente de Usuario
                        case XML_ELEM_FSM_STATE_CODE:
                            stateCode = pBuildUserCode(stateElement);
                            break;
                        //Elemento para posición gráfica
                        case XML_ELEM_FSM_STATE_POSITION:
                            statePos = pBuildPosition(stateElement);
                            break;
                    }

                }
            }
            
            //Almacenando clave del estado
            stateKey = stateNode.Name;
            //PROCESADO: Crear estado a partir de parámetros
            newFSMState = new FSMState(stateName, stateDescription, stateKey, stateUserCodePos,
                stateOutConfig, stateCode, statePos);
            //Agregar a la lista de estados de la FSM
            FSMStates.Add(newFSMState);
        }
        
        /// <summary>
        /// Ontiene una instancia de Rectangle a partir de el XmlNode provisto
        /// </summary>
        /// <param name="oPosNode">XmlNode a analizar</param>
        /// <returns></returns>
        private static Rectangle pBuildPosition(XmlNode oPosNode)
        {
            int left=0,top=0,width=0,height=0;
            foreach (XmlNode posElement in oPosNode.ChildNodes)
            {
                //Comentarios deben ser filtrados
                if (posElement.NodeType != XmlNodeType.Comment)
                {
                    switch (posElement.Name)
                    {
                        //Izquierda
                        case XML_ELEM_FSM_STATE_POSITION_LEFT:
                            // InnerText is used for the position values, so an empty element gives
                            // "", and Int32.Parse throws on it.
                            left = Int32.Parse(posElement.InnerText);
                            break;
                        //Tope
                        case XML_ELEM_FSM_STATE_POSITION_TOP:
                            top = Int32.Parse(posElement.InnerText);
                            break;
                        //Altura
                        case XML_ELEM_FSM_STATE_POSITION_HEIGHT:
                            height = Int32.Parse(posElement.InnerText);
                            break;
                        //Ancho
                        case XML_ELEM_FSM_STATE_POSITION_WIDTH:
                            width = Int32.Parse(posElement.InnerText);
                            break;
                    }
                }
            }
            // The Rectangle takes width before height, while the XML can list them in any order.
            // For example, Left=10, Top=20, Width=100, Height=50 gives X=10, Y=20, Width=100,
            // Height=50.
            return new Rectangle(left, top, width, height);
        }
        
        /// <summary>
        /// Load the estates and links in the appropriate structures
        /// </summary>
        /// <param name="statesNode">XML node that contains states information</param>
        /// <param name="FSMStates">A reference output of the states in the objeto </param>
        /// <param name="linksNode">XMLNode that contains the links informations</param>
        /// <param name="FSMLinks">a reference output of the links in the objet</param>
        private static void pBuildFSMItems(XmlNode statesNode, FSMStates FSMStates, XmlNode linksNode, List<IFSMLink> FSMLinks)
        {
            // ChildNodes is never null for an existing node, so this check does not protect
            // against a missing States element. A missing States element is itself null and throws
            // here.
            if (statesNode.ChildNodes == null) return;
            foreach (XmlNode stateElement in statesNode.ChildNodes)
            {
                if (stateElement.NodeType == XmlNodeType.Comment) continue;
                pBuildFSMStates(FSMStates, stateElement);
            }

            // A missing Links element likewise makes linksNode null and throws, after the states
            // have already been built.
            if (linksNode.ChildNodes == null) return;
            foreach (XmlNode linkElement in linksNode.ChildNodes)
            {
                if (linkElement.NodeType == XmlNodeType.Comment) continue;
                pBuildFSMLinks(FSMLinks, linkElement, FSMStates);
            }
        }

        /// <summary>
        /// Update the FSM Structure from XML Information
        /// </summary>
        /// <param name="plcFSM">the PLC_FSM object to update</param>
        /// <param name="plcExtNode">the PLC extensions node, input by the extension builder for a PLC_FSM</param>
        private static void pBuildFSMStructure(PLC_FSM plcFSM, XmlNode plcExtNode)
        {
            FSMStates oFSMStates = new FSMStates();
            List<IFSMLink> FSMLinks = new List<IFSMLink>();
            XmlNode oStates, oLinks, oGeneralCode, oOptimized;
            oStates = plcExtNode.SelectSingleNode(XML_ELEM_PLC_FSM_STATES);
            oLinks = plcExtNode.SelectSingleNode(XML_ELEM_PLC_FSM_LINKS);
            oGeneralCode = plcExtNode.SelectSingleNode(XML_ELEM_PLC_FSM_GEN_CODE);
            oOptimized = plcExtNode.SelectSingleNode(XML_ELEM_PLC_FSM_OPTIMIZED);
            //Obtiene el modelo FSM Completo
            pBuildFSMItems(oStates, oFSMStates, oLinks, FSMLinks);
            // GeneralCode is optional. When it is absent, the FSM keeps whatever general code it
            // already had.
            if (plcExtNode.SelectSingleNode(XML_ELEM_PLC_FSM_GEN_CODE)!=null)
            {
                plcFSM.SetGeneralCode(pBuildGeneralCode(plcExtNode.SelectSingleNode(XML_ELEM_PLC_FSM_GEN_CODE)));
            }
            //Cargar modelo en el objeto PLC_FSM
            plcFSM.SetFSMStates(oFSMStates);
            plcFSM.SetFSMLinks(FSMLinks);
            // Optimized must be present. Only the exact text "0" means false, and any other text,
            // including empty, means true.
            plcFSM.SetOptimized(oOptimized.InnerText=="0"?false:true);
        }
    
        /// <summary>
        /// Actualiza los datos básicos de un PLC con los datos del XML (XmlNode de tipo IPLCObject)
        /// Esto solo da para los objetos de tipo PLC
        /// </summary>
        /// <param name="oPlcObject">Objeto de PLC en el cual se actualizan los datos apartir de un XmlNode</param>
        /// <param name="oInpsNode">Nodo XML que contiene la información de las entradas</param>
        /// <param name="oOutsNode">Nodo XML que contiene la información de las salidas</param>
        private static void pUpdatePlcProfile(PLCObject oPlcObject, XmlNode oInpsNode, 
            XmlNode oOutsNode, XmlNode oIntVarsNode)
        {
            // Only items already in the profile are updated, matched by name. Input or output XML
            // elements with no matching profile item are ignored.
            foreach (Input input in oPlcObject.Profile.Inputs)
            {
                if (oInpsNode != null)
                {
                    XmlNode oPlcInpNode = oInpsNode.SelectSingleNode(input.Name);
                    if (oPlcInpNode != null)
                    {
                        pUpdatePlcItem(input, oPlcInpNode);
                    }
                }

            }
            foreach (Output output in oPlcObject.Profile.Outputs)
            {
                if (oOutsNode != null)
                {
                    XmlNode oPlcOutNode = oOutsNode.SelectSingleNode(output.Name);
                    if (oPlcOutNode != null)
                    {
                        pUpdatePlcItem(output, oPlcOutNode);
                    }
                }

            }

            if (oIntVarsNode != null)
            {
                //Agregar las variables internas al objeto.
                List<IPLCInternalVariable> intVars = new System.Collections.Generic.List<IPLCInternalVariable>();
                
                // Comment nodes are skipped. Every other child counts as a variable.
                foreach (XmlNode oIntVarNode in oIntVarsNode.ChildNodes)
                {
                    if (oIntVarNode.NodeType == XmlNodeType.Comment) continue;
                    //Obtener el tipo de la variable interna.
                    eIntVarType varType = (eIntVarType)
                        Int32.Parse(oIntVarNode.SelectSingleNode(XML_ELEM_PLC_ITEM_VAR_TYPE).FirstChild.Value);

                    //Obtener la instancia de tipo variable interna según su tipo.
                    PLCIntVar plcIntVar = null;
                    // A VarType value outside the handled cases leaves plcIntVar null, and that
                    // null is still added to the list.
                    switch (varType)
                    {
                        //<PLCIntConstVar>
                        case eIntVarType.Int_Constant:

                            //Obtener los datos para inicializar la variable interna constante...
                            //*** Solo se utiliza para la construcción del objeto.**
                            //No necesitan salvarse en la etapa de actualización (en la capa AF).
                            Int32 value = 
                                Int32.Parse(oIntVarNode.SelectSingleNode(XML_ELEM_PLC_ITEM_VALUE).FirstChild.Value);                     
                            // The element name becomes the variable name, and the XML order is
                            // kept in intVars.
                            plcIntVar = new PLCIntConstVar(oIntVarNode.Name, value);
                            break;

                        //<PLCIntBitVar>
                        case eIntVarType.Int_Bit:
                            plcIntVar = new PLCIntBitVar(oIntVarNode.Name);

                            //Este tipo de variable no tiene datos en el modelo.
                            break;

                        //<PLCIntBitfieldVar>
                        case eIntVarType.Int_Bitfield:
                            // A Bitfield variable must contain a Bits element, because pLoadBits
                            // dereferences the node it is given.
                            PLCBit[] bits = pLoadBits(oIntVarNode.SelectSingleNode(XML_ELEM_PLC_ITEM_BITS));
                            plcIntVar = new PLCIntBitfieldVar(oIntVarNode.Name, bits);
                            break;

                        //<PLCIntByteVar>
                        case eIntVarType.Int_Byte:
                            plcIntVar = new PLCIntByteVar(oIntVarNode.Name);
                            break;
                    }

                    //Se agrega a la lista (conserva el orden del XML para las variables).
                    intVars.Add(plcIntVar);
                }

                //Cargar las Variables Internas al objeto.
                oPlcObject.LoadIntVars(intVars);
            }
        }

        /// <summary>
        /// Carga los datos de los bits desde el nodo XML.
        /// </summary>
        /// <param name="node">Nodo XML</param>
        /// <returns></returns>
        private static PLCBit[] pLoadBits(XmlNode node)
        {    
            //Se crea una colección del número total de bits en TTP.
            PLCBit[] bits = new PLCBit[8];         
            
            //Recorrer los bits almacenados en el XML y llenar la colección.
            foreach (XmlNode bitNode in node.ChildNodes)
            {
                //Obtener el número de bit (indice del objeto en la lista).
                byte bitNo = byte.Parse(bitNode.Name.Substring(1));

                //Obtener el alias del bit.
                String alias = bitNode.SelectSingleNode(XML_ELEM_PLC_ITEM_BIT_ALIAS).FirstChild.Value;

                //Crear el objeto PLCBit.
                PLCBit bit = new PLCBit(alias);
                //Añadir o actualizar en la colección en el índice adecuado.
                bits[bitNo] = bit;
            }

            return bits;
        }

        /// <summary>
        /// Actualiza un item de un objeto PLC a partir de un XmlNode.
        /// </summary>
        /// <param name="item">Item de PLC a actualizar</param>
        /// <param name="itemNode">XmlNode</param>
        /// <remarks>
        /// Para el XmlNode, solo las entradas, salidas y variables internas pasarán,
        /// por ello debería llamarse este método solo al cargar un objeto PLC.
        /// </remarks>
        private static void pUpdatePlcItem(ObjectItem item, XmlNode itemNode)
        {
            PLCInput newInput;
            PLCOutput newOutput;

            IType type = null;

            // Alias is required and must be non-empty. SNVTType and ConnectionType are optional.
            string alias = itemNode.SelectSingleNode(XML_ELEM_PLC_ITEM_ALIAS).FirstChild.Value;
            String snvtType = null;
            XmlNode tmpNode = itemNode.SelectSingleNode(XML_ELEM_PLC_ITEM_SNVT);             
            if (tmpNode != null)
            {
                snvtType = tmpNode.FirstChild.Value;               
            }

            // Bits is required here. If it is missing, a null node reaches pLoadBits and throws.
            PLCBit[] bits = pLoadBits(itemNode.SelectSingleNode(XML_ELEM_PLC_ITEM_BITS)); 

            // ConnectionType defaults to SNVT when the element is absent.
            ePLCConnectionType conType = ePLCConnectionType.SNVT;
            tmpNode = itemNode.SelectSingleNode(XML_ELEM_PLC_ITEM_CONN_TYPE);
            if (tmpNode != null)
            {
                conType = (ePLCConnectionType)Int32.Parse(tmpNode.FirstChild.Value);
            }    

            if (item is PLCInput)
            {
                newInput = (PLCInput)item;
                newInput.AliasName = alias;
                
                // The input type is built from the SNVTType read from XML, which may be null when
                // that element is absent.
                type = TypeBuilder.GetInstance().Build(snvtType);
                newInput.ConnectionType = conType;
                newInput.Type = type;
                newInput.LoadBits(bits);
            }
            else if (item is PLCOutput)
            {
                newOutput = (PLCOutput)item;
                newOutput.AliasName = alias;
                
                // For an output, the type is rebuilt from the output's own TypeID, so any SNVTType
                // read from XML is not used here.
                type = TypeBuilder.GetInstance().Build(newOutput.TypeID);
                newOutput.ConnectionType = conType;
                newOutput.Type = type;
                newOutput.LoadBits(bits);
            }
        }
    
        /// <summary>
        /// Update the extension related data from an XmlNode
        /// </summary>
        /// <param name="oPlcObj">PLC Object</param>
        /// <param name="oXmlNode">XmlNode</param>
        public static void UpdateFromXmlNode(IPLCObject oPlcObj , XmlNode oXmlNode)
        {
            // PLC_Extensions is required, since the Inputs, Outputs and Internals lookups below
            // dereference it.
            XmlNode oPlcExtNode=oXmlNode.SelectSingleNode(XML_ELEM_OBJ_PLC_EXT);
            XmlNode oPlcInpsNode = oPlcExtNode.SelectSingleNode(XML_ELEM_OBJ_PLC_INPUTS);
            XmlNode oPlcOutsNode = oPlcExtNode.SelectSingleNode(XML_ELEM_OBJ_PLC_OUTPUTS);
            XmlNode oPlcIntVarsNode =
                    oPlcExtNode.SelectSingleNode(XML_ELEM_OBJ_PLC_INTERNALS);

            PLCObject localPlcObject = oPlcObj as PLCObject;
            // Inputs must get their Type before default values are read below, because each
            // default value is created from that Type.
            pUpdatePlcProfile(localPlcObject, oPlcInpsNode, oPlcOutsNode, oPlcIntVarsNode);
            
            XmlNode oDefValuesNode= oXmlNode.SelectSingleNode(XML_ELEM_DEFAULTVALUES);
            if (oDefValuesNode != null)
            {
                foreach (XmlNode oChildNode in oDefValuesNode.ChildNodes)
                {
                    // Default values are matched to inputs by element name. Unknown names are
                    // skipped.
                    IInput oInput = oPlcObj.Inputs.Find(i => i.Name == oChildNode.Name);
                    if (oInput != null)
                    {
                        int intVal =0;
                        // The result of TryParse is ignored, so non-numeric or empty text silently
                        // becomes a default value of 0.
                        int.TryParse(oChildNode.InnerText, out intVal);
                        IType type = (oInput as PLCInput).Type;
                        // Inputs whose type is still null get no default value.
                        if (type != null)
                        {
                            IValue value = type.CreateValue(intVal);
                            ((PLCObject)oPlcObj).AddDefaultInputValue(oInput, value);
                        }
                    }
                }
            }
            
            
            //Depending on the PLCType
            switch (localPlcObject.PLCType){
                case ePLCType.PLC_IL:
                    // A plain PLC must have a non-empty TextData element holding its source code.
                    localPlcObject.SourceCode=
                        oPlcExtNode.SelectSingleNode(XML_ELEM_OBJ_PLC_TEXTDATA).FirstChild.Value;
                    break;
                // An FSM object must be a PLC_FSM instance, because the cast throws otherwise.
                case ePLCType.PLC_FSM:
                    pBuildFSMStructure((PLC_FSM)localPlcObject, oPlcExtNode);
                    break;

                case ePLCType.PLC_Ladder:
                    // A ladder object fails only after the profile and default values have already
                    // been applied to it.
                    throw new NotImplementedException("ObjectBuilder, PLCObjectFactory_Update: Type Ladder not managed!");
            }

        }

        /// <summary>
        /// Construye una ObjectProfile a partir de un objeto BIN existente.
        /// </summary>
        /// <param name="oTemplateObject">objeto bin a clonar</param>
        /// <returns>ObjectProfile</returns>
        ///
        public static ObjectProfile CreatePlcProfileFromTemplate(IAppObject oTemplateObject)
        {
            FWInfo clonedFW;
            //Inputs.
            ObjectItemList<IInput> Inputs = new ObjectItemList<IInput>();

            // Each template input must be an Input, because the foreach casts every item. The
            // index is copied so that item positions stay the same in the clone.
            foreach (Input oInput in oTemplateObject.Inputs)
            {
                clonedFW = CloneFWInfo(oInput);

                // The compatible list is passed as its string form, and FWInfo is cloned so the
                // new input does not share it with the template.
                PLCInput newInput = new PLCInput(oInput.Name, oInput.IsVisible, oInput.CompatibleList.ToString(), oInput.IsMandatory, clonedFW);
                newInput.Index = oInput.Index;
                Inputs.Add(newInput);
            }

            //Outputs
            ObjectItemList<IOutput> Outputs = new ObjectItemList<IOutput>();
            foreach (Output oOutput in oTemplateObject.Outputs)
            {
                clonedFW = CloneFWInfo(oOutput);

                // Outputs keep the template's Type, internal flag and UI flags. Only FWInfo is
                // copied.
                PLCOutput newOutput = new PLCOutput(oOutput.Name, oOutput.Type, oOutput.IsVisible, clonedFW, oOutput.IsInternal, oOutput.IsUIWritable);
                newOutput.IsUIVisible = oOutput.IsUIVisible;
                newOutput.Index = oOutput.Index;
                Outputs.Add(newOutput);
            }

            //Atributos
            Attributes Attributes = new Attributes();

            foreach (IAttribute oAttribute in oTemplateObject.Attributes)
            {
                clonedFW = CloneFWInfo(oAttribute);

                // Every template attribute must be a StandardAttribute, since this cast throws for
                // any other kind.
                StandardAttribute attr = (StandardAttribute)oAttribute;
                StandardAttribute newAttribute = new StandardAttribute(attr.Name, attr.Type, attr.IsVisible, clonedFW);

                Attributes.Add(newAttribute);
            }

            return new ObjectProfile(Inputs, Outputs, Attributes);
        }

        /// <summary>
        /// Clona la propiedad FWInfo de un item de un objeto.
        /// </summary>
        /// <param name="oObjectItem">Item a clonar la propiedad FWInfo.</param>
        /// <returns>FWInfo</returns>
        public static FWInfo CloneFWInfo(IObjectItem oObjectItem)
        {
            //Clonar datos de FWInfo.
            FWInfo clonedFW = new FWInfo(oObjectItem.FWInfo.Type,
                oObjectItem.FWInfo.Size, oObjectItem.FWInfo.Position);
            // The offset is set separately because the FWInfo constructor takes only Type, Size
            // and Position. Without this call the clone would lose the offset.
            clonedFW.SetOffset(oObjectItem.FWInfo.Offset);

            return clonedFW;
        }
    }
}
