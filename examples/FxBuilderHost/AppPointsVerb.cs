using System;
using System.Collections.Generic;
using System.IO;
using System.Text;
using System.Xml;

using JalberioDBFaces;
using JALBERIO.FX.Interop.AppPointPlugIn;

namespace FxBuilderHost
{
    public static partial class Program
    {
        /// <summary>
        /// 062 AppPointPlugIn as FX Builder calls it: ExtractAPD writes the start-up application when the application
        /// file does not exist yet; a new CP (name=type list) takes GetDefaultType of its types and GetDefaultValue of
        /// that type; CheckLimits on the profile; then Launch with FX Builder's call-back, the selected device, the
        /// application's profile and devices (its JalberioDBFaces objects, filled from the .apd), the unit system, FX
        /// Builder's folder and the events, trends and conditions. Writes the profile items (read through Count and
        /// the indexer), events and trends that come back.
        /// </summary>
        private static int AppPoints(string[] args)
        {
            if (args.Length < 4)
                return Usage();
            AppPointPlugIn plugIn = new AppPointPlugIn();
            if (!File.Exists(args[0]))
                plugIn.ExtractAPD(args[0]);
            XmlDocument apd = new XmlDocument();
            apd.XmlResolver = null;
            apd.Load(args[0]);
            AppPointsHost host = new AppPointsHost(apd);
            string events = host.EventsXml;
            string trends = host.TrendsXml;
            string conditions = "";
            string units = args.Length > 4 ? args[4] : "SI";
            if (args.Length > 5)
            {
                string[] cp = args[5].Split('=');
                string type = plugIn.GetDefaultType(cp[1], DatabasePath());
                host.AddCP(cp[0], type, plugIn.GetDefaultValue(type, DatabasePath(), true), cp[1].Split(','));
            }
            if (!plugIn.CheckLimits(host.Profile, host.Devices, units, DatabasePath()))
                return 1;

            ProfileItems items = plugIn.Launch(host, host.Device, host.Profile, host.Devices, units, DatabasePath(),
                ref events, ref trends, ref conditions, false);
            if (items == null)
                return 1;
            StringBuilder text = new StringBuilder();
            for (int i = 0; i < items.Count; i++)
                text.AppendLine(string.Join("\t", new string[] { items[i].Key, items[i].Name, items[i].ItemType, items[i].SnvtID,
                    items[i].Permanent ? "1" : "0", items[i].Value, items[i].TypeOverride }));
            File.WriteAllText(args[1], text.ToString());
            File.WriteAllText(args[2], events);
            File.WriteAllText(args[3], trends);
            return 0;
        }
    }

    /// <summary>
    /// FX Builder's objects of an application as the application points plug-in reads them: the device (key D1) with
    /// its main macro, inputs, outputs and objects, the application profile's NVs and CPs (point keys P1, P2, ... in
    /// the file's order), the links of the file's Connections, and the events and trends by point key. Answers the
    /// plug-in's call-back: no part of it uses an item.
    /// </summary>
    public class AppPointsHost : ICbkServer
    {
        private const string DEVICE_KEY = "D1";

        public readonly JalberioDBFaces.Device Device = new JalberioDBFaces.Device();
        public readonly Devices Devices = new Devices();
        public readonly Profile Profile = new Profile();
        public readonly string EventsXml;
        public readonly string TrendsXml;
        public readonly List<string> AskedKeys = new List<string>();

        public AppPointsHost(XmlDocument apd)
        {
            XmlElement root = apd.DocumentElement;
            Device.Name = root.SelectSingleNode("Device").InnerText;
            Device.FwVersion = root.SelectSingleNode("FWVersion").InnerText;
            Device.GlobalKey = DEVICE_KEY;
            Device.Configuration.Name = root.SelectSingleNode("Name").InnerText;
            Devices.Add(Device);

            Dictionary<string, string> pointKeys = new Dictionary<string, string>();
            List<ISubItemConnable> nvs = new List<ISubItemConnable>();
            List<ISubItemConnable> cps = new List<ISubItemConnable>();
            foreach (XmlElement point in root.SelectNodes("ApplicationProfile/ApPoint"))
            {
                string pointKey = "P" + (pointKeys.Count + 1);
                pointKeys[point.GetAttribute("Key")] = pointKey;
                XmlElement info = (XmlElement)point.SelectSingleNode("ExtendedInfo");
                string[] location = (info != null && info.HasAttribute("Location") ? info.GetAttribute("Location") : "0;0").Split(';');
                if (point.GetAttribute("Permanent") == "1")
                {
                    ConfigProperty cp = new ConfigProperty();
                    cp.Name = point.GetAttribute("Name");
                    cp.Value = point.GetAttribute("Value");
                    cp.SNVTType = new SNVTType(point.GetAttribute("Type"));
                    cp.AvailableTypes.Add(new SNVTType(point.GetAttribute("Type")));
                    cp.ExtendedKey = point.GetAttribute("Key");
                    cp.PointKey = pointKey;
                    cp.XPosition = double.Parse(location[0]);
                    cp.YPosition = double.Parse(location[1]);
                    Profile.CPs.Add(cp);
                    cps.Add(cp);
                }
                else
                {
                    NetworkVariable nv = new NetworkVariable();
                    nv.Name = point.GetAttribute("Name");
                    nv.SNVTType = new SNVTType(point.GetAttribute("Type"));
                    nv.AvailableTypes.Add(new SNVTType(point.GetAttribute("Type")));
                    nv.Direction = point.GetAttribute("Direction") == "Out" ? eDIRECTION.eDIRECTION_OUTPUT : eDIRECTION.eDIRECTION_INPUT;
                    nv.ExtendedKey = point.GetAttribute("Key");
                    nv.PointKey = pointKey;
                    nv.XPosition = double.Parse(location[0]);
                    nv.YPosition = double.Parse(location[1]);
                    Profile.NVs.Add(nv);
                    nvs.Add(nv);
                }
            }

            Macro macro = new Macro();
            XmlElement macroElement = (XmlElement)root.SelectSingleNode("AppObjects/O_Macro");
            macro.UserName = macroElement.SelectSingleNode("UserName").InnerText;
            macro.UniqueIDString = macroElement.Name;
            macro.Description = macro.UserName;
            macro.ExtendedKey = DEVICE_KEY + "\\" + macro.UserName;
            foreach (XmlElement reference in macroElement.SelectNodes("I_AppObject/InReferences/*"))
            {
                MacroInput input = new MacroInput();
                input.Name = reference.Name;
                input.SNVTType = new SNVTType(reference.SelectSingleNode("SNVT").InnerText);
                input.AvailableTypes.Add((SNVTType)input.SNVTType);
                input.ExtendedKey = macro.ExtendedKey + "\\" + reference.Name;
                macro.MacroInputs.Add(input);
            }
            foreach (XmlElement reference in macroElement.SelectNodes("I_AppObject/OutReferences/*"))
            {
                MacroOutput output = new MacroOutput();
                output.Name = reference.Name;
                output.SNVTType = new SNVTType(reference.SelectSingleNode("SNVT").InnerText);
                output.AvailableTypes.Add((SNVTType)output.SNVTType);
                output.ExtendedKey = macro.ExtendedKey + "\\" + reference.Name;
                macro.MacroOutputs.Add(output);
            }
            foreach (XmlElement element in macroElement.SelectNodes("I_Configuration/AppObjects/*"))
            {
                JalberioDBFaces.AppObject appObject = new JalberioDBFaces.AppObject();
                appObject.UniqueIDString = element.Name;
                appObject.UserName = element.SelectSingleNode("UserName").InnerText;
                appObject.Description = appObject.UserName;
                appObject.Category = "";
                appObject.ExtendedKey = macro.ExtendedKey + "\\" + appObject.UserName;
                macro.AppObjects.Add(appObject);
            }
            Device.Configuration.AppObjects.Add(macro);

            // Connections: 2 an NV, 3 a CP of the profile (by index), 7 an input, 8 an output of the macro (by sub-index).
            foreach (XmlElement item in root.SelectNodes("Connections/Item"))
            {
                XmlNode source = item.SelectSingleNode("Source");
                XmlNode target = item.SelectSingleNode("Target");
                if (target.SelectSingleNode("Type").InnerText == "7")
                {
                    List<ISubItemConnable> points = source.SelectSingleNode("Type").InnerText == "3" ? cps : nvs;
                    ((MacroInput)macro.MacroInputs[int.Parse(target.SelectSingleNode("SubIndex").InnerText)]).LinkedSource =
                        points[int.Parse(source.SelectSingleNode("Index").InnerText)];
                }
                else if (source.SelectSingleNode("Type").InnerText == "8")
                {
                    ((MacroOutput)macro.MacroOutputs[int.Parse(source.SelectSingleNode("SubIndex").InnerText)]).LinkedTarget =
                        nvs[int.Parse(target.SelectSingleNode("Index").InnerText)];
                }
            }

            XmlNode events = root.SelectSingleNode("Events");
            XmlNode trends = root.SelectSingleNode("Trends_Area");
            EventsXml = "<Devices><Device Key=\"" + DEVICE_KEY + "\">" + pByPointKey(events == null ? "<Events />" : events.OuterXml, pointKeys) + "</Device></Devices>";
            TrendsXml = trends == null ? "" : "<Devices><Device Key=\"" + DEVICE_KEY + "\">" + pByPointKey(trends.OuterXml, pointKeys) + "</Device></Devices>";
        }

        /// <summary>
        /// A CP the user adds to the profile, of the type and value given, that may take these types.
        /// </summary>
        public void AddCP(string name, string type, string value, string[] types)
        {
            ConfigProperty cp = new ConfigProperty();
            cp.Name = name;
            cp.Value = value;
            cp.SNVTType = new SNVTType(type);
            foreach (string available in types)
                cp.AvailableTypes.Add(new SNVTType(available));
            cp.PointKey = "P" + (Profile.NVs.Count + Profile.CPs.Count + 1);
            cp.ExtendedKey = "PGeneric_Profile\\CPS\\" + name;
            Profile.CPs.Add(cp);
        }

        /// <summary>
        /// The items the file's events and trends refer to, by their point keys.
        /// </summary>
        private static string pByPointKey(string xml, Dictionary<string, string> pointKeys)
        {
            foreach (KeyValuePair<string, string> key in pointKeys)
                xml = xml.Replace("\"" + key.Key + "\"", "\"" + key.Value + "\"");
            return xml;
        }

        public int IsItemUsed(ref string strItemKey)
        {
            AskedKeys.Add(strItemKey);
            return 0;
        }
    }
}
