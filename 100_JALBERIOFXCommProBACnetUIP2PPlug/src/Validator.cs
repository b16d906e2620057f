using System;
using System.Xml.XPath;
using System.Collections;
using JALBERIO.FXCommProBacNet.Engine.P2P;
using JALBERIO.BACnet.Core;

namespace JALBERIO.FXCommProBACnet.UI.P2PPlugin {
    /// <summary>
    /// Compatibility rules between a local and a remote object, plus per-family binding limits.
    /// </summary>
    internal static class Validator {

        /// <summary>
        /// Property ids read from each object's property list.
        /// </summary>
        private const int PROP_UNITS = 117;
        private const int PROP_NUMBER_OF_STATES = 74;

        private static Hashtable _limitsTable;

        /// <summary>
        /// Limits are loaded once per process from the embedded device table.
        /// </summary>
        static Validator() {
            _limitsTable = new Hashtable();
            _limitsTable = DevicesInfoManager.GetMaxBindings();
        }

        /// <summary>
        /// Compares if both object types are of the same category (analog, binary, multi state).
        /// </summary>
        /// <param name="clientObject">The local object.</param>
        /// <param name="serverObject">The remote object.</param>
        /// <returns>True if object types are compatible.</returns>
        public static bool CheckTypes(IP2PObjectInfo clientObject, IP2PObjectInfo serverObject) {
            bool isValid = true;
            switch (clientObject.Type) {
                case eBACnetObjectTypes.AI:
                case eBACnetObjectTypes.AO:
                case eBACnetObjectTypes.AV:
                    isValid &= (serverObject.Type == eBACnetObjectTypes.AI ||
                                serverObject.Type == eBACnetObjectTypes.AO ||
                                serverObject.Type == eBACnetObjectTypes.AV);
                    break;
                case eBACnetObjectTypes.BI:
                case eBACnetObjectTypes.BO:
                case eBACnetObjectTypes.BV:
                    isValid &= (serverObject.Type == eBACnetObjectTypes.BI ||
                                serverObject.Type == eBACnetObjectTypes.BO ||
                                serverObject.Type == eBACnetObjectTypes.BV);
                    break;
                case eBACnetObjectTypes.MSV:
                    isValid &= (serverObject.Type == eBACnetObjectTypes.MSV);
                    break;

                default:
                    isValid = false;
                    break;
            }
            return isValid;
        }

        /// <summary>
        /// Returns true if all the object units matches.
        /// </summary>
        /// <param name="clientObject">The local object.</param>
        /// <param name="serverObject">The remote object.</param>
        /// <returns>True if units compatible.</returns>
        public static bool CheckUnits(IP2PObjectInfo clientObject, IP2PObjectInfo serverObject) {
            bool isValid = true;
            if (clientObject.Type == eBACnetObjectTypes.AI || clientObject.Type == eBACnetObjectTypes.AO || clientObject.Type == eBACnetObjectTypes.AV) {
                // A units value that is not an integer makes the pair invalid rather than
                // throwing.
                try {
                    int nClientUnit = 95;
                    int nServerUnit = 95;
                    bool invalidObject = false;
                    foreach (IP2PPropertyInfo prop in clientObject.Properties) {
                        if (prop.Id == PROP_UNITS) {
                            nClientUnit = Int32.Parse(prop.Value);
                            invalidObject = true;
                        }
                    }
                    foreach (IP2PPropertyInfo prop in serverObject.Properties) {
                        if (prop.Id == PROP_UNITS) {
                            nServerUnit = Int32.Parse(prop.Value);
                            invalidObject = !invalidObject;
                        }
                    }
                    // Example: client 62 and server 64 fail; client 62 and server 95 pass.
                    if (nClientUnit != 95 && nServerUnit != 95 && nClientUnit != nServerUnit) {
                        isValid = false;
                    }
                } catch {
                    // un-recognized unit
                    isValid = false;
                }
            }
            return isValid;
        }

        /// <summary>
        /// Returns true if all objects are either not multi-states, or are multi-states with the same number of states.
        /// </summary>
        /// <param name="clientObject">The local object.</param>
        /// <param name="serverObject">The remote object.</param>
        /// <returns>True if both object are not multi state value or have the same number of states.</returns>
        public static bool CheckNumberOfStates(IP2PObjectInfo clientObject, IP2PObjectInfo serverObject) {
            bool isValid = true;
            if (clientObject.Type == eBACnetObjectTypes.MSV && serverObject.Type == eBACnetObjectTypes.MSV) {
                int clientNumState = 0;
                int serverNumState = 0;
                foreach (IP2PPropertyInfo prop in clientObject.Properties) {
                    if (prop.Id == PROP_NUMBER_OF_STATES) {
                        clientNumState = Int32.Parse(prop.Value);
                    }
                }
                foreach (IP2PPropertyInfo prop in serverObject.Properties) {
                    if (prop.Id == PROP_NUMBER_OF_STATES) {
                        serverNumState = Int32.Parse(prop.Value);
                    }
                }
                isValid = (clientNumState == serverNumState);
            }
            return isValid;
        }

        /// <summary>
        /// Returns true if the number of bindings is below the limit.
        /// </summary>
        /// <param name="numberOfBindings">The number of bindings</param>
        /// <param name="controller">The controller</param>
        /// <returns>true if we are still below the limit</returns>
        public static bool CheckBindingLimits(int numberOfBindings, IP2PControllerInfo controller) {
            return numberOfBindings < Convert.ToInt32(_limitsTable[controller.FamilyID]);
        }

        /// <summary>
        /// Check wether a local objet can be binded to a remote objet or not.
        /// </summary>
        /// <param name="clientObject">The local object.</param>
        /// <param name="serverObject">The remote object.</param>
        /// <param name="direction"></param>
        /// <returns>True if it is bindable.</returns>
        public static bool IsBindable(IP2PObjectInfo clientObject, IP2PObjectInfo serverObject, eP2PDirection direction) {
            bool isValid = true;
            isValid &= CheckTypes(clientObject, serverObject);
            isValid &= CheckUnits(clientObject, serverObject);
            isValid &= CheckNumberOfStates(clientObject, serverObject);
            return isValid;
        }
    }
}
