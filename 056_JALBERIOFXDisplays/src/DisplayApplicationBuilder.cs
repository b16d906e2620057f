/*
 * Turns display application descriptions into IDisplayApplication objects and turns them back into
 * XML text. Each Build overload ends with a parser bound to a controller application. XML display
 * nodes go to a new-format or old-format parser, chosen from the node's SectionFormat attribute.
 * Display models and templates go to an init parser through a "Template" node built on the spot.
 * Controller applications given as .apd text are loaded first and wrapped by the display profile
 * factory, and after parsing AddNotUIEvents appends one display-side event for each non-UI event
 * of the controller.
 */
#region Using directives

using System;

using System.Xml;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Exceptions;
using JALBERIO.Utilities;
using JALBERIO.Utilities.Xml;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Common;
using JALBERIO.Common.Events;
using JALBERIO.Common.Devices;
using JALBERIO.Common.Displays.Accounts;
using JALBERIO.Common.Displays.Events;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Common.Application.Display;
using JALBERIO.Common.Application;
using JALBERIO.FX.Applications.Data;
using JALBERIO.FX.Profiles.Displays;
#endregion

namespace JALBERIO.FX.Displays
{
    public class DisplayApplicationBuilder : IDisplayApplicationBuilder, IDisplayAppSerializer
    {
        /// <summary>
        /// Static, so each constructor call replaces the connection seen by every builder instance,
        /// not just the new one.
        /// </summary>
        private static DBConnections _db;


        public DisplayApplicationBuilder()
        {
            _db = DBConnections.GetInstance();
        }

        /// <summary>
        /// Loads the file through a template manager seeded with the earlier application, then
        /// attaches the non-interface events of that earlier application's control logic.
        /// </summary>
        /// <summary>
        /// The database the display descriptions are read from becomes the shared one.
        /// </summary>
        public DisplayApplicationBuilder(DBConnections db)
        {
            _db = db;
        }

        /// <summary>
        /// The display application of a "Display" node, on the controller application of an
        /// application stream (the .apd XML; its first device application is the controller).
        /// </summary>
        public IDisplayApplication Build(string displayApplicationStream, string controlApplicationStream)
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(displayApplicationStream);
            // The controller application is built first because the parser chosen for the display
            // node is constructed around it.
            return this.Build(doc.DocumentElement, _buildControlApplication(controlApplicationStream));
        }

        /// <summary>
        /// A new display application for a display model, on the controller application of an
        /// application stream.
        /// </summary>
        public IDisplayApplication Build(string displayName, string fwVersion, string language, string controlApplicationStream, FXDisplayMode type)
        {
            IDisplayControlApplication ctrApp = _buildControlApplication(controlApplicationStream);
            DisplayApplicationParser parser = new InitDisplayApplicationParser((DisplayControlApplication)ctrApp);
            var doc = new XmlDocument();
            // The init parser gets one pipe-separated text: display name, firmware version,
            // language and mode name. The mode is cast through int, so the text carries the name
            // of the eFXDisplayMode member whose number equals the FXDisplayMode value.
            var xmlNode = XmlUtility.CreateNode(doc, "Template",
                displayName + "|" + fwVersion + "|" + language + "|" + ((eFXDisplayMode)(int)type).ToString(), new string[0]);
            DisplayApplication dispAppl = parser.Parse(xmlNode, eDisplayParts.All);
            this.AddNotUIEvents(dispAppl, ctrApp);
            return dispAppl;
        }

        private IDisplayControlApplication _buildControlApplication(string controlApplicationStream)
        {
            // The .apd text is encoded as UTF-8 bytes into a memory stream because the loader
            // reads a stream.
            IApplication app = new ApdManager().LoadApplication(new System.IO.MemoryStream(System.Text.Encoding.UTF8.GetBytes(controlApplicationStream)), new ParseContext(true), null);
            return new DisplayProfileFactory().CreateDisplayControlApplication(app, app.DeviceApplications[0]);
        }

        public IDisplayApplication Build(DisplayApplication previuosApp, string fileName)
        {
            TemplateManager tempManager = new TemplateManager(previuosApp, null);
            IDisplayApplication newApp = tempManager.Load(fileName);
            this.AddNotUIEvents((DisplayApplication)newApp, previuosApp.ControlApplication);
            return newApp;
        }

        public IDisplayApplication Build(XmlNode displayNode, IDisplayControlApplication ctrApp)
        {
            return this.Build(displayNode, ctrApp, eDisplayParts.All);
        }

        internal IDisplayApplication Build(XmlNode displayNode, IDisplayControlApplication ctrApp, eDisplayParts buildParts)
        {
            DisplayApplicationParser parser = null;
            DisplayApplication dispAppl = null;
            // The format check runs before parsing; a node with no SectionFormat and no
            // Application child throws here, so no parser is created.
            ParsingModeEnum parserMode = this._getParsingMode(displayNode as XmlElement);
            switch (parserMode)
            {
                case ParsingModeEnum.NEW:
                    parser = new ApdDisplayApplicationParser((JALBERIO.FX.Profiles.Displays.DisplayControlApplication)ctrApp);
                    break;

                case ParsingModeEnum.OLD:
                    parser = new OldApdDisplayApplicationParser((JALBERIO.FX.Profiles.Displays.DisplayControlApplication)ctrApp);
                    break;
            }
            if (parser != null)
                dispAppl = parser.Parse(displayNode, buildParts);

            // AddNotUIEvents leaves a null parse result untouched, so null passes through to the
            // caller.
            this.AddNotUIEvents(dispAppl, ctrApp);
            return dispAppl;
        }

        internal IDisplayApplication Build(IDisplayApplication oldAppl, IDisplayControlApplication ctrApp, eDisplayParts buildParts)
        {
            //serialize the old display Application (Appl) to get the stream
            string applStream = this.Serialize(oldAppl);
            //construct, from the stream, a new IDisplayApplication using the new ctrApp
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(applStream);
            return this.Build(doc.DocumentElement, ctrApp, buildParts);
        }

        public IDisplayApplication Build(IDisplayTemplate displayTemplate, string language, IDisplayControlApplication ctrApp, eFXDisplayMode mode)
        {
            DisplayApplicationParser parser = null;
            DisplayApplication dispAppl = null;

            // Same path as the display-name overload, but the mode is already an eFXDisplayMode,
            // so its name goes into the template text directly.
            parser = new InitDisplayApplicationParser((JALBERIO.FX.Profiles.Displays.DisplayControlApplication)ctrApp);
            var doc = new XmlDocument();
            var xmlNode = XmlUtility.CreateNode(doc, "Template",
                displayTemplate.Name + "|" + displayTemplate.FWversion + "|" + language + "|" + mode.ToString(), new string[0]);
            dispAppl = parser.Parse(xmlNode, eDisplayParts.All);

            this.AddNotUIEvents(dispAppl, ctrApp);            
            return dispAppl;
        }

        public string Serialize(IDisplayApplication appl)
        {
            // Serialization always uses the new-format parser, including for applications that
            // were read in the old format. Both the application and its control application must
            // be the concrete classes, or the casts throw InvalidCastException.
            ApdDisplayApplicationParser parser = new ApdDisplayApplicationParser((JALBERIO.FX.Profiles.Displays.DisplayControlApplication)appl.ControlApplication);
            return parser.Serialize((DisplayApplication)appl);
        }

        public string RemapKeys(string displApplStream, ICompilingDictionary mappingDictionary)
        {
            return displApplStream;
        }

        internal void AddNotUIEvents(DisplayApplication dispApp, IDisplayControlApplication ctrApp)
        {
            // A null display or controller application ends the method with nothing added.
            if (dispApp == null)
                return;
            if (ctrApp == null)
                return;

            // The set is created only when missing; entries already in it are kept and the new
            // events are appended.
            if (dispApp.ApplicationLogicEventsNotUI == null) 
                dispApp.ApplicationLogicEventsNotUI = new ObservableSet<IApplicationLogicEvent>();
            // All additions in the loop are made between FreezeEvents and UnFreezeEvents on the
            // same set.
            dispApp.ApplicationLogicEventsNotUI.FreezeEvents();
            if (ctrApp.EventsNotUI != null)
            {
                foreach (ILogicEvent ev in ctrApp.EventsNotUI)
                {
                    string name = ev.Name;
                    // Spaces are removed before truncating, e.g. "Motor Start Alarm" becomes
                    // "MotorStartAlarm" (15 characters), then "MotorSta". Names of 8 characters or
                    // fewer stay whole.
                    name = name.Replace(" ", "");
                    if (name.Length > 8) name = name.Substring(0, 8);
                    bool hasButton = false;
                    int levelIndex = 0;
                    // Each created event gets the same defaults: account level 0, event priority
                    // 0, no button, not overridden, display mode None and an empty text set. Only
                    // the name and RelatedEvent come from the controller event.
                    ILevel level = dispApp.Display.AccountsInfo.GetLevel(levelIndex);
                    bool hasOverriden = false;
                    EventsDisplayMode eventType = EventsDisplayMode.None;
                    int priorityIndex = 0;
                    ILevel priority = dispApp.Display.EventsInfo.GetPriority(priorityIndex);
                    ObservableSet<IUserText> eventTextSet = new ObservableSet<IUserText>();
                    JALBERIO.FX.Displays.Events.ApplicationLogicEvent logicEv = new JALBERIO.FX.Displays.Events.ApplicationLogicEvent(name, hasButton, 0, hasOverriden, eventType, level, priority, eventTextSet, dispApp);
                    // RelatedEvent keeps the link from the display-side event back to the
                    // controller event it was made from.
                    logicEv.RelatedEvent = ev;
                    dispApp.ApplicationLogicEventsNotUI.Add(logicEv);
                }
                
            }
            dispApp.ApplicationLogicEventsNotUI.UnFreezeEvents();
        }

        private ParsingModeEnum _getParsingMode(XmlElement displayNode)
        {
            // Any non-empty SectionFormat value selects the new format; its content is not
            // checked.
            ParsingModeEnum parsingMode = ParsingModeEnum.NEW;
            string sectionFormat = displayNode.GetAttribute("SectionFormat");
            // An element without the attribute gives an empty string here. For example,
            // <Display><Application/></Display> parses as old format, while <Display
            // SectionFormat="a"> parses as new.
            if (sectionFormat == null || sectionFormat.Equals(""))
            {                
                //old format
                if (displayNode.SelectSingleNode("Application") != null)
                {
                    parsingMode = ParsingModeEnum.OLD;
                }
                else
                {
                    // An empty SectionFormat with no Application child is rejected instead of
                    // guessing a format.
                    throw new DisplayException("Unknown display node format in Apd file.");
                }
            }
            return parsingMode;
        }
    }
}
