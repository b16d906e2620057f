/*
 * Loads and saves display application templates as XML, reusing the APD parser base and narrowing
 * what a template may hold. Load builds a fresh DisplayApplication on the current display and
 * control application and runs the parse steps in a fixed order, with folder events frozen
 * throughout. Save writes the header, template name and description, units, accounts, buttons,
 * LEDs, folders and languages of the wrapped application. The overrides keep only menu and normal
 * folders and pages, a fixed set of point types, and LED conditions on such pages. On load, enum
 * points whose item is missing become text placeholders, while numeric points with a missing item
 * are dropped.
 */
namespace JALBERIO.FX.Displays
{
    #region USING DIRECTIVES

    using System;
    using System.Xml;
    using JALBERIO.Utilities.Collections.Generics;
    using JALBERIO.Utilities.Xml;
    using JALBERIO.Common.Displays;
    using JALBERIO.Common.Displays.Buttons;
    using JALBERIO.Common.Displays.Events;
    using JALBERIO.Common.Displays.Folders;
    using JALBERIO.Common.Displays.Leds;
    using JALBERIO.Common.Displays.Pages;
    using JALBERIO.Common.Displays.Points;
    using JALBERIO.Common.Displays.Templates;
    using JALBERIO.Common.Items;

    using JALBERIO.FX.Displays.Buttons;
    using JALBERIO.FX.Displays.Events;
    using JALBERIO.FX.Displays.Folders;
    using JALBERIO.FX.Displays.Leds;
    using JALBERIO.FX.Displays.Languages;
    using JALBERIO.FX.Displays.Pages;
    using JALBERIO.FX.Displays.Points;
    using JALBERIO.FX.Profiles.Displays;
   
    #endregion

    [Serializable()]
    class TemplateManager : ApdDisplayApplicationParser,ITemplateBuilder
    {
        #region FIELD

        private const string TEMPLATE = "Template";
        private const string TEMPLATE_NAME = "Name";
        private const string TEMPLATE_DESCRIPTION = "Descriprion";
        /// <summary>
        /// The application being saved, and the source of the display, control application and
        /// application type when loading.
        /// </summary>
        private DisplayApplication _dispApp;

        #endregion

        #region CONSTRUCTORS
        /// <summary>
        /// Passes the control application to the parser base; the display application given here is
        /// the one Save writes and Load takes its context from.
        /// </summary>
        public TemplateManager(DisplayApplication application,
                                DisplayControlApplication ctrApp) :
            base(ctrApp)
        {
            _dispApp = application;
        }
        #endregion CONSTRUCTORS

        internal IDisplayApplication Load(string fileName)
        {
            #region INTERNAL PARSING
            XmlDocument doc = new XmlDocument();
            // XmlDocument.Load throws on a missing file or malformed XML before any field is
            // assigned.
            doc.Load(fileName);
            // _displayEl and _cntrApp are inherited fields; they are set here before any Parse
            // step runs, so they must stay ahead of those calls.
            _displayEl = (XmlElement)doc.SelectSingleNode(APD_DISPLAY_NODE);
            string masterIsoCode = _displayEl.GetAttribute(APD_DISPLAY_MASTER_LANGUAGE);
            Display parentDisplay = _dispApp.Display as Display;
            _cntrApp = _dispApp.ControlApplication as DisplayControlApplication;
            
            //Get values from current application
            JALBERIO.Common.Devices.eFXDisplayMode dispType = _dispApp.ApplicationType;

            //Create an empty application with default parameters.
            DisplayApplication dispAppl = new DisplayApplication(parentDisplay, masterIsoCode);
            // Folder events stay frozen for the whole parse and are released only just before
            // returning.
            dispAppl.Folders.FreezeEvents();
            dispAppl.SetControlApplication(_cntrApp);
            dispAppl.ApplicationType = dispType;

            ParseLanguages(dispAppl);
            // The master language is looked up only after ParseLanguages, and system and
            // application texts are added after it is set.
            _masterLanguage = dispAppl.Languages[masterIsoCode];
            AddDefaultSystemTexts(dispAppl);
            UpdateSystemTexts(dispAppl);
            ParseUoMSystems(dispAppl);
            ParseAccounts(dispAppl);
            ParseFolders(dispAppl);
            ParseButtons(dispAppl);
            ParseLeds(dispAppl);
            AddApplicationTexts(dispAppl);
            AddUoMSystems(dispAppl);
            // Update runs over all display parts once folders, buttons and LEDs are parsed, and
            // the UoM preference is applied after it.
            this.Update(dispAppl, _cntrApp, eDisplayParts.All);
            UpdateUoMPreference(dispAppl);
            dispAppl.Folders.UnFreezeEvents();
            return dispAppl;
            #endregion INTERNAL PARSING
        }

        internal void Save(string fileName, string name, string description)
        {
            #region INTERNAL SERIALIZATION
            XmlDocument doc = new XmlDocument();
            // SerializeHeader returns the display node that every following section is appended
            // to, in the order written here.
            XmlNode displayNode = SerializeHeader(doc, _dispApp );
            this.SerializeTemplateInfo(doc, displayNode, name, description);
            this.SerializeUoM(doc, displayNode, _dispApp);
            this.SerializeAccounts(doc, displayNode, _dispApp.Accounts);

            // Buttons are rebuilt from the display and passed in, rather than read from the
            // application.
            ObservableSet<IApplicationButton> btns = BuildButtons(_dispApp.Display);
            this.SerializeButtons(doc, displayNode,_dispApp, btns);
            this.SerializeLeds(doc, displayNode, _dispApp);
            this.SerializeFolders(_dispApp,doc, displayNode, _dispApp.Folders);
            this.SerializeLanguages(doc, displayNode, _dispApp.Languages);
            // The file is written only after every section is built in memory.
            doc.Save(fileName);
            #endregion INTERNAL SERIALIZATION
        }

        #region PROTECTED/INTERNAL METHODS

        protected internal override void SerializeFolders(DisplayApplication dispAppl, XmlDocument doc, XmlNode displayNode, ObservableSet<IFolder> folders)
        {
            XmlNode foldersNode = XmlUtility.AddNode(doc, displayNode, "Folders");
            foreach (Folder f in folders)
            {

                // Only menu and normal folders are written, so system folders such as event alerts
                // are left out of the template; their pages are sorted before being serialized.
                if (f.Type.Id == FolderTypeEnum.Menu ||
                   f.Type.Id == FolderTypeEnum.Normal)
                {
                    this.SortPageIPs(f);
                    XmlNode folderNode = CreateFolderNode(doc, foldersNode , f);
                    SerializePages(doc, folderNode, f.Pages);
                    AddFolderInactiveButtons(doc, folderNode, f);
                }

            }
        }

        protected internal override void SerializePoints(XmlDocument doc, XmlNode pageNode, ObservableSet<IPoint> points)
        {
            // Points are visited by index in collection order; points of any type not listed below
            // are dropped, and no Points node is written for a page without points.
            int numPoints = points.Count;
            if (numPoints > 0)
            {
                XmlNode pointsNode = XmlUtility.AddNode(doc, pageNode, "Points");
                for (int i = 0; i < numPoints; ++i)
                {
                    IPoint point = points[i];
                    //Template may contains only items or text.

                    if (point.Type.Id == PointTypeEnum.Text ||
                        PointsInfo.IsNumericPoint(point.Type.Id) ||
                        point.Type.Id == PointTypeEnum.Digital ||
                        point.Type.Id == PointTypeEnum.Analog ||
                        point.Type.Id == PointTypeEnum.Enum ||
                        point.Type.Id == PointTypeEnum.Monitor )



                    { 
                       this.SerializeSinglePoint(doc, pointsNode, point);
                    }
                }
            }
        }


        protected internal override void SerializeSingleLed(XmlDocument doc, XmlElement ledsEl, ApplicationLed led, DisplayApplication dispApp)
        {
            // Each LED is written with its LedId even when it has no conditions.
            XmlElement ledEl = XmlUtility.AddNode(doc, ledsEl, "Led");
            XmlUtility.AddAttribute(doc, ledEl, "LedId", led.Led.Id );
            // The Conditions element is created whenever any condition exists, even if none passes
            // the template filter, so it can end up empty.
            if (led.LedConditions.Count > 0)
            {
                XmlElement conditionsEl = XmlUtility.AddNode(doc, ledEl, "Conditions");

                foreach (LedCondition ledCondition in led.LedConditions)
                {
                    if (_IsValidConditionForTemplate(ledCondition))
                    {
                        this.SerializeLedCondition(doc, conditionsEl, ledCondition,dispApp);
                    }
                }
            }

        }

        protected internal override InfoPoint ParseNumericPoint(DisplayApplication dispApp, IPointType pointType,
            Location pointLocation, XmlElement pointEl, XmlElement dpEl)
        {
            InfoPoint ip = null;
            string key = dpEl.GetAttribute("AppItemKey");
            
            //Search item in control application;
            IApplicationItem refItem = _cntrApp.GetItemFromKey(key);
            // A numeric point whose item no longer exists is not created at all; the caller
            // receives null, unlike enum points, which get a placeholder.
            if (refItem == null)
            {
                ip = null;
            }
            else
            {
                

                NumericDataPoint ndp = null;
                int maxPointLength =
                    dispApp.Display.PointsInfo.MaxPointLength;
                int maxValueLength =
                    dispApp.Display.PointsInfo.MaxValueLength;
                IPointsBuilder pb = dispApp.BuildersPool.GetBuilder<IPointsBuilder>();
                // ReadOnly is required: GetAttribute returns an empty string for a missing
                // attribute and bool.Parse then throws FormatException.
                bool readOnly = bool.Parse(dpEl.GetAttribute("ReadOnly"));
                XmlElement uomEl = (XmlElement)pointEl.SelectSingleNode("UoM");

                string location = uomEl.GetAttribute("Location");
                // This location is applied to the point's UoM label at the end of the method.
                Location curLoc = new Location(location);
                //The point should receive invalid
                bool sendInvalid = false;
                int invalidLabelId = 0;
                //Check if this point may receive the invalid value.
                if (dpEl.HasAttribute("SendInvalid"))
                {
                    sendInvalid = bool.Parse(XmlUtility.GetDefaultValue(dpEl.GetAttribute("SendInvalid"), "false"));
                }
                if (dpEl.HasAttribute("InvalidLabelId"))
                {
                    invalidLabelId = int.Parse(dpEl.GetAttribute("InvalidLabelId"));
                }

                // The builder creates the point from the control item; the casts assume a numeric
                // item yields a NumericPoint with a NumericDataPoint.
                ip = (InfoPoint)pb.CreatePoint(pointLocation, refItem);
                NumericPoint point = (NumericPoint)ip;

                 // The UoM labels of both representations are registered in the language set and
                 // the returned indexes stored, so the data point needs at least two
                 // representations.
                 ndp = (point.DataPoint as NumericDataPoint);
                 //Add texts to the application language collection.
                 NumericRepresentation nr =
                   ndp.Representations[0] as NumericRepresentation;
                 int index =
                     (dispApp.Languages as ApplicationLanguageSet).AddTextAndGetIndex(nr.UoMLabel, dispApp);
                 nr.SetUomLabelId(index);


                 NumericRepresentation nr2 =
                   ndp.Representations[1] as NumericRepresentation;
                 index =
                      (dispApp.Languages as ApplicationLanguageSet).AddTextAndGetIndex(nr2.UoMLabel, dispApp);
                 nr2.SetUomLabelId(index);

                ndp.PlaceHolderKey = key; //Only to synchronize
                // The invalid label's occurrence count is raised even when the default index 0 is
                // used.
                ndp.SetInvalidLabelID(invalidLabelId);
                (dispApp.Languages as ApplicationLanguageSet).IncOccurenciesByIndex(invalidLabelId);
                ndp.SendInvalid = sendInvalid;

                // The per-type counter counts only points actually created.
                dispApp.IncCounter(pointType);
                ndp.ReadOnly = readOnly;
                ((point.UoMLabel) as LocalizedLabel).CurrentLocation = curLoc;

            }

            return ip;

        }
        private InfoPoint CreatePlaceholder(string key, XmlElement dpEl, DisplayApplication dispApp,
            Location pointLocation)
        {
            IPointsBuilder pb = dispApp.
                    BuildersPool.
                    GetBuilder<IPointsBuilder>();

            // The placeholder shows the master-language text stored under LabelId and keeps the
            // missing item's key in PlaceHolderKey.
            int labelId = int.Parse(dpEl.GetAttribute("LabelId"));
            string label = dispApp.Languages.
                GetMasterLanguage()[labelId].Text;

            TextDataPoint tdp = (TextDataPoint)pb.CreateDataPoint(label);
            tdp.PlaceHolderKey = key;
            int maxPointLength = dispApp.Display.PointsInfo.MaxPointLength;
            IPointType pType = dispApp.Display.PointsInfo.GetPointType(PointTypeEnum.Text);
            // The placeholder is always a Text point, whatever point type the template recorded.
            InfoPoint point = new TextPoint(pType, pointLocation, maxPointLength, tdp);
            return point;
            
        }
        protected internal override InfoPoint ParseEnumPoint(DisplayApplication dispApp, IPointType pointType,
            Location pointLocation, XmlElement dpEl)
        {

            #region INTERNAL ENUM PARSING
            
            InfoPoint ip = null;
            string key = dpEl.GetAttribute("AppItemKey");
            
            //Search item in control application;
            IApplicationItem refItem = _cntrApp.GetItemFromKey(key);
            // Missing enum items become text placeholders; ReadOnly and the point counter are
            // handled only for real enum points.
            if (refItem == null)
            {
                ip = null;
                //Create a placeholder
                ip = CreatePlaceholder(key, dpEl, dispApp, pointLocation);
            }
            else
            {
                EnumDataPoint edp = null;
                IPointsBuilder pb = dispApp.
                    BuildersPool.
                    GetBuilder<IPointsBuilder>();

                
                ip = (InfoPoint)pb.CreatePoint(pointLocation, refItem);
                EnumPoint point = (EnumPoint)ip;
                
                edp = point.DataPoint as EnumDataPoint;
                // Display writability follows the control item's own ReadOnly flag, while ReadOnly
                // below comes from the template.
                edp.IsDisplayWritable = !refItem.ReadOnly;
                
                    ObservableSet<IEnumStatus> pEnums = edp.EnumStatuses;
                // Each status name is added to the application languages and the returned text
                // index is stored on the status; the cast expects every status to be a
                // LogicStatus.
                foreach (LogicStatus state in pEnums)
                    {
                        int index =
                        (dispApp.Languages as ApplicationLanguageSet).AddTextAndGetIndex(state.Name, dispApp);
                        state.SetNameUTId(index);
                    }
                

                
                edp.PlaceHolderKey = key; //Only to synchronize
                
                
                bool readOnly = bool.Parse(dpEl.GetAttribute("ReadOnly"));
                
                  
                    edp.ReadOnly = readOnly;
                 
                    dispApp.IncCounter(pointType);

            }

            return ip;

            #endregion INTERNAL ENUM PARSING
        }
        
        #endregion PROTECTED/INTERNAL METHODS

        #region PRIVATE METHODS

        private void SerializeTemplateInfo(XmlDocument doc, XmlNode displayNode, string name, string description)
        {
            // Writes a Template node carrying the name and description as attributes.
            XmlNode templateNode = XmlUtility.AddNode(doc, displayNode, TEMPLATE );
            XmlUtility.AddAttribute(doc, templateNode, TEMPLATE_NAME, name);
            XmlUtility.AddAttribute(doc, templateNode, TEMPLATE_DESCRIPTION, description);
        }

        protected internal override bool IsButtonToSave(ApplicationButton appBtn, ApplicationButton initAppButton)
        {
            
            #region INTERNAL BUTTON SAVE CHECKING

            // A button is saved when any press task passes IsTaskToSave; a button with no such
            // task is dropped.
            foreach (ApplicationTask task in appBtn.TaskOnPress)
            {
                if (IsTaskToSave(task, null))
                {
                    return true;
                }
            }
            foreach (ApplicationTask task in appBtn.TaskOnPress)
            {
                if (IsTaskToSave(task, null))
                {
                    return true;
                }
            }
            return false;
            #endregion INTERNAL BUTTON SAVE CHECKING


        }

        protected internal override bool IsTaskToSave(ApplicationTask task,ApplicationTask initTask)
        {
            // Returns true for a task with no target and for a target Page of menu or normal type;
            // any other target, including other pages, gives false.
            bool isInactive = (task.Target == null);
            //Only pages and svt active may be saved
            if (task.Target is Page)
            {
                Page p = task.Target as Page;
                isInactive = (p.Type.Id == PageTypeEnum.MENU_PAGE ||
                              p.Type.Id == PageTypeEnum.Normal);
            }
            return (isInactive);

        }
        #region Templates

       

        /// <summary>
        /// Returns true only when a condition refers to a menu or standard page.
        /// </summary>
        protected internal override bool IsLedToSave(IApplicationLed appLed)
        {
            // One qualifying condition is enough to save the whole LED.
            foreach (ILedCondition cond in appLed.LedConditions)
            {
                if (_IsValidConditionForTemplate(cond))
                {
                    return true;
                }
            }
            return false;
        }

        private bool _IsValidConditionForTemplate(ILedCondition ledCond)
        {
            bool valid = false;
            // Only page sources count; conditions on any other source are never kept in a
            // template.
            if (ledCond.Source is Page)
            {
                Page p = ledCond.Source as Page;
                valid = p.Type.Id == PageTypeEnum.MENU_PAGE ||
                        p.Type.Id == PageTypeEnum.Normal;
            }
             
            return valid;
        }
        #endregion Templates
        #endregion PRIVATE METHODS

        #region ITemplateBuilder Members

        public IDisplayApplicationTemplate BuildTemplate(string name, string description, string sourceFile)
        {
            // No device filter is passed, so the built template's SupportsDevice returns true for
            // every device.
            return new DisplayApplicationTemplate(name, description, sourceFile);
        }

        #endregion
    }
}
