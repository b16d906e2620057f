/*
 * Provides object configuration through a single shared instance, which currently answers the
 * maximum number of room-sensor instances per device. The constructor asks the database
 * connections for the configuration file path once. Each device's answer is read from that XML
 * file on first request and cached for later calls. A small helper quotes device values so they
 * can be used as literals in the XPath query.
 */
using System;
using System.Collections.Generic;
using System.Xml;
using System.Xml.XPath;

using JALBERIO.Common;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Devices;

namespace JALBERIO.FX.Objects
{
    public class ObjectConfiguration : IObjectConfiguration
    {
        private string m_RoomSensorConfigFile;
        private Dictionary<IDevice, int> m_RoomSensorMaxInstances;
        private static IObjectConfiguration ms_oInstance;

        private ObjectConfiguration()
        {
            this.m_RoomSensorConfigFile = DBConnections.GetInstance().GetObjectConfigFile("O_NRMSENS_ID");
            this.m_RoomSensorMaxInstances = new Dictionary<IDevice, int>();
        }

        /// <summary>
        /// Creates the shared instance on first call and returns the same instance after that.
        /// Creating it reads the configuration file path.
        /// </summary>
        internal static IObjectConfiguration GetInstance()
        {
            if (ms_oInstance == null)
            {
                ms_oInstance = new ObjectConfiguration();
            }
            return ms_oInstance;
        }

        #region IObjectConfiguration Members

        public int GetRoomSensorMaxInstances(IDevice oDevice)
        {
            int nRoomSensorMaxInstances = 0;
            // A cached answer, including a 0, is returned without reading the file again. The file
            // is read only for a device not yet seen.
            if (this.m_RoomSensorMaxInstances.ContainsKey(oDevice))
            {
                nRoomSensorMaxInstances = this.m_RoomSensorMaxInstances[oDevice];
            }
            else
            {
                XPathDocument oDocModels;
                XmlReaderSettings oSettings = new XmlReaderSettings();
                oSettings.DtdProcessing = DtdProcessing.Ignore;
                oSettings.XmlResolver = null;
                using (XmlReader oReader = XmlReader.Create(this.m_RoomSensorConfigFile, oSettings))
                {
                    oDocModels = new XPathDocument(oReader);
                }
                XPathNavigator oNavigator = oDocModels.CreateNavigator ();
                string sPath = string.Format("AppObject/MaxInstances/Device[Name={0} and FWVersion={1}]",
                    pToXPathLiteral(Convert.ToString(oDevice.Name)), pToXPathLiteral(Convert.ToString(oDevice.FWVersion)));
                XPathNavigator oNodeMaxInstances = oNavigator.SelectSingleNode (sPath);
                if (oNodeMaxInstances != null)
                {
                    // A missing Device node, or an Instances value that is not an integer, leaves
                    // the result at 0. That 0 is then cached for the device like any other answer.
                    int.TryParse(oNodeMaxInstances.SelectSingleNode("Instances").Value, out nRoomSensorMaxInstances);
                }
                this.m_RoomSensorMaxInstances.Add(oDevice, nRoomSensorMaxInstances);
            }

            return nRoomSensorMaxInstances;
        }

        #endregion

        /// <summary>
        /// Builds an XPath string literal, which cannot escape quotes itself. Text without an
        /// apostrophe is wrapped in apostrophes, and text without a double quote is wrapped in
        /// double quotes. Text holding both is split at each apostrophe into a concat call: a'b"c
        /// becomes concat('a',"'",'b"c').
        /// </summary>
        private static string pToXPathLiteral(string sValue)
        {
            if (sValue == null)
            {
                return "''";
            }
            if (!sValue.Contains("'"))
            {
                return "'" + sValue + "'";
            }
            if (!sValue.Contains("\""))
            {
                return "\"" + sValue + "\"";
            }
            return "concat('" + sValue.Replace("'", "',\"'\",'") + "')";
        }
    }
}
