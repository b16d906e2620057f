/*
 * Loads an embedded XML resource of device families once and exposes, per family ID, the maximum
 * number of bindings that family allows. The static constructor parses the resource into an
 * XPathDocument. The first call to either accessor builds the ID-to-limit Hashtable from it, and
 * later calls reuse that table. GetFamilyIds returns the key view of that same table.
 */
using System;
using System.Collections.Generic;
using System.Xml.XPath;
using System.IO;
using System.Reflection;
using System.Collections;
using JALBERIO.FXCommProBacNet.Engine.P2P;
using JALBERIO.BACnet.Core;

namespace JALBERIO.FXCommProBACnet.UI.P2PPlugin {

    internal class DevicesInfoManager {

        #region Constructor

        static DevicesInfoManager() {
            Stream infoStream = Assembly.GetExecutingAssembly().
                GetManifestResourceStream("JALBERIO.FXCommProBACnet.UI.P2PPlugin.P2PDevicesInfo.xml");
            _devicesDoc = new XPathDocument(infoStream);
        }
        #endregion

        #region Methods
        internal static Hashtable GetMaxBindings() {
            if (_maxBindings == null) {
                _buildsLimit();
            }
            return _maxBindings;
        }
        internal static ICollection GetFamilyIds() {
            if (_maxBindings == null) {
                _buildsLimit();
            }
            return _maxBindings.Keys;
        }
        #endregion

        #region Private Methods
        private static void _buildsLimit() {
            ushort familyID;
            int maxNumOfBindings;
            XPathNavigator nav = _devicesDoc.CreateNavigator();
            XPathNodeIterator nit = nav.Select("Devices");
            _maxBindings = new Hashtable();
            // Steps onto the Devices root element, then to its first child; the loop reads that
            // child and each following sibling.
            nit.MoveNext();
            nit.Current.MoveToFirstChild();
            do {
                // FamilyID is parsed as hexadecimal, so "1A" becomes 26; a repeated ID makes
                // Hashtable.Add throw.
                familyID = Convert.ToUInt16(nit.Current.SelectSingleNode("FamilyID").Value, 16);
                maxNumOfBindings = Convert.ToInt16(nit.Current.SelectSingleNode("MaxNumOfBindings").Value);
                _maxBindings.Add(familyID, maxNumOfBindings);
            } while (nit.Current.MoveToNext());
        }
        #endregion

        #region private members
        private static XPathDocument _devicesDoc;
        private static Hashtable _maxBindings;
        #endregion

    }
}
