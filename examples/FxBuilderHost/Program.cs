using System;
using System.IO;
using System.Text;
using System.Xml;
using JALBERIO.Common;
using JALBERIO.Common.Application;
using JALBERIO.FX.Applications.Data;

namespace FxBuilderHost
{
    /// <summary>
    /// Plays FX Builder's part for the plug-ins it drives over COM: creates the plug-in's class, calls it in the
    /// order FX Builder does with the XML strings in and out, and writes what comes back to a file.
    /// Usage: FxBuilderHost &lt;verb&gt; &lt;arguments&gt;
    /// </summary>
    public static partial class Program
    {
        private delegate int Verb(string[] args);

        [STAThread]
        public static int Main(string[] args)
        {
            if (args.Length == 0)
                return Usage();
            Verb verb;
            switch (args[0].ToLowerInvariant())
            {
                case "simulator":
                    verb = Simulator;
                    break;
                case "events": verb = Events; break;
                case "conditions": verb = Conditions; break;
                case "splash": verb = Splash; break;
                case "trends": verb = Trends; break;
                case "compilers": verb = Compilers; break;
                case "networkviewer": verb = NetworkViewer; break;
                case "gateway": verb = Gateway; break;
                case "iom": verb = Iom; break;
                case "bacnet": verb = BACnet; break;
                case "n2": verb = N2; break;
                case "lon": verb = Lon; break;
                case "displays": verb = Displays; break;
                case "express": verb = Express; break;
                case "apppoints": verb = AppPoints; break;
                case "plc": verb = Plc; break;
                case "convert": verb = ApdConvert; break;
                case "deconvert": verb = ApdDeconvert; break;
                case "gatewayconvert": verb = GatewayConvert; break;
                default:
                    return Usage();
            }
            string[] rest = new string[args.Length - 1];
            Array.Copy(args, 1, rest, 0, rest.Length);
            return verb(rest);
        }

        private static int Usage()
        {
            Console.Error.WriteLine("FxBuilderHost simulator <application.apd> <session in|-> <session out> [SI|US]");
            Console.Error.WriteLine("FxBuilderHost events <application.apd> <events out.xml> <events area out.hex>");
            Console.Error.WriteLine("FxBuilderHost conditions <application.apd> <conditions in.xml|-> <conditions out.xml>");
            Console.Error.WriteLine("FxBuilderHost splash [version]");
            Console.Error.WriteLine("FxBuilderHost trends <application.apd> <trends out.xml> <trends area out.hex>");
            Console.Error.WriteLine("FxBuilderHost compilers <application.apd> <extended area out.xml> (+ .objects.xml beside it: the N2 and IOM objects)");
            Console.Error.WriteLine("FxBuilderHost networkviewer <application.apd|network.xml> <events out.txt> [key of a device to disable ...]");
            Console.Error.WriteLine("FxBuilderHost gateway <application.apd> <converted out.apd> <gateway out.xml>");
            Console.Error.WriteLine("FxBuilderHost iom <application.apd> <iom out.xml>");
            Console.Error.WriteLine("FxBuilderHost bacnet <application.apd> <profile in.xml|-> <profile out.xml> <documentation out.doc> <BACnet area out.txt>");
            Console.Error.WriteLine("FxBuilderHost n2 <application.apd> <n2 profile in.xml|-> <n2 profile out.xml> (+ .prn, .doc, .hex beside it)");
            Console.Error.WriteLine("FxBuilderHost lon <application.apd> <lon profile in.xml|-> <lon profile out.xml> (+ .doc, .hex, .xif beside it)");
            Console.Error.WriteLine("FxBuilderHost displays <application.apd> <display out.xml> <display area out.hex> (+ .statistics.txt, .log beside them)");
            Console.Error.WriteLine("FxBuilderHost express <template.apt|apx> <skin.skc|-> <output folder> | select <templates folder> <output folder> (+ express-result.txt in it)");
            Console.Error.WriteLine("FxBuilderHost apppoints <application.apd> <profile items out.txt> <events out.xml> <trends out.xml> [SI|US] [new CP name=type list]");
            Console.Error.WriteLine("FxBuilderHost plc <program.src> <result out.txt> <variables.var | NAME=II.B (logic) NAME=II (memory) ...>");
            Console.Error.WriteLine("FxBuilderHost convert <application before 4.0.apd> <converted out.apd>");
            Console.Error.WriteLine("FxBuilderHost deconvert <application.apd> <old profile out.xml>");
            Console.Error.WriteLine("FxBuilderHost gatewayconvert <application with old gateway objects.apd> <converted out.apd>");
            return 2;
        }

        /// <summary>
        /// 022 SimulatorWrapper.LaunchSimulator: the application as FX Builder hands it to the simulator, the
        /// session of the last run (or none), not a macro, FX Builder's database path (none, a null BSTR: the simulator
        /// then reads the framework database its configuration names beside it) and the unit system; the session comes
        /// back when the window closes.
        /// </summary>
        private static int Simulator(string[] args)
        {
            if (args.Length < 3)
                return Usage();
            string appXml = SimulationDocument(args[0]).OuterXml;
            string sessionXml = args[1] == "-" ? "" : File.ReadAllText(args[1]);
            string units = args.Length > 3 ? args[3] : "SI";

            new global::Simulator.SimulatorWrapper().LaunchSimulator(appXml, ref sessionXml, false, null, units);

            File.WriteAllText(args[2], sessionXml);
            return 0;
        }

        /// <summary>
        /// FX Builder's own model of an application (the document it hands to a plug-in, or the .apd), loaded by
        /// 049's ApdManager over FX Builder's database.
        /// </summary>
        public static IApplication LoadApplication(XmlDocument app)
        {
            DBConnections.CreateInstance(DatabasePath());
            return new ApdManager().LoadApplication(new MemoryStream(Encoding.UTF8.GetBytes(app.OuterXml)), new ParseContext(true), null);
        }

        /// <summary>
        /// The application document FX Builder passes to the simulator: the device and firmware of the
        /// application, its main macro as Macro with each profile item keyed as FX Builder keys the application's
        /// items (D1\RIN\name, D1\ROU\name), and its export.
        /// </summary>
        public static XmlDocument SimulationDocument(string apdFile)
        {
            XmlDocument apd = new XmlDocument();
            apd.XmlResolver = null;
            apd.Load(apdFile);
            XmlElement root = apd.DocumentElement;

            XmlDocument doc = new XmlDocument();
            XmlElement sim = doc.CreateElement(root.Name);
            doc.AppendChild(sim);
            foreach (string name in new string[] { "Device", "FWVersion", "Export" })
            {
                XmlNode node = root.SelectSingleNode(name);
                if (node != null)
                    sim.AppendChild(doc.ImportNode(node, true));
            }
            XmlNode macro = root.SelectSingleNode("AppObjects/O_Macro");
            if (macro != null)
            {
                XmlElement element = doc.CreateElement("Macro");
                foreach (XmlNode child in macro.ChildNodes)
                    element.AppendChild(doc.ImportNode(child, true));
                foreach (XmlElement item in element.SelectNodes("I_AppObject/InReferences/*|I_AppObject/OutReferences/*"))
                    item.AppendChild(doc.CreateElement("Key")).InnerText = (item.ParentNode.Name == "InReferences" ? @"D1\RIN\" : @"D1\ROU\") + item.Name;
                sim.AppendChild(element);
            }
            return doc;
        }
    }
}
