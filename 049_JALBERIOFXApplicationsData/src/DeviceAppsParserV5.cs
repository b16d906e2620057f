/*
 * Turns the device-applications section of an XML configuration, format versions 0.0.0 up to any
 * 5.x, into calls on an IDeviceAppsBuilder. Parse builds the main device "D1" from the
 * Configuration node: first its own attributes, inputs and outputs, then its tree of application
 * objects, which recurses into nested macros. It then builds each slave configuration as "D2",
 * "D3" and so on, and reads the top-level connections. Every link found along the way goes into
 * one shared LinkInfo list, while continuation symbols are created as they are met. Only after all
 * devices and objects exist does Parse hand the collected links and attribute links to the builder
 * and signal completion.
 */
using System;
using System.Collections.Generic;
using System.Xml.XPath;
using System.Linq;
using JALBERIO.Common.Macro;
using JALBERIO.Common.Application.Data;
using JALBERIO.Common.Drawing;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.Utilities.Drawing;

namespace JALBERIO.FX.Applications.Data
{
    /// <summary>
    /// Stateless apart from its constants, so one instance can parse several documents; all working
    /// state travels through method parameters.
    /// </summary>
    public class DeviceAppsParserV5 : ISectionParser
    {
        /// <summary>
        /// Key segment for a device or macro input, as in "D1\RIN\" followed by the input's element
        /// name.
        /// </summary>
        private const string K_INPUT_PREFIX = "\\RIN\\";
        /// <summary>
        /// Key segment for outputs of devices, macros and app objects, as in "D1/O2\ROU\" followed
        /// by the output name.
        /// </summary>
        private const string K_OUTPUT_PREFIX = "\\ROU\\";
        /// <summary>
        /// Key segment for device and macro attributes; keys carrying it are routed into attribute
        /// links rather than ordinary links.
        /// </summary>
        private const string K_ATTRIBUTE_PREFIX = "\\ATT\\";
        /// <summary>
        /// Joins a parent key to a LinkKey read from the file, as in "D1" plus "/" plus the LinkKey
        /// text.
        /// </summary>
        private const string K_SLASH_TOKEN = "/";

        /// <summary>
        /// The section this parser handles, paired with the version range below.
        /// </summary>
        public eApdSectionID ApdSectionID
        {
            get { return eApdSectionID.DeviceApplications; }
        }

        /// <summary>
        /// Lowest format version accepted, 0.0.0.
        /// </summary>
        public Version FromVersion
        {
            get { return new Version(0, 0, 0); }
        }

        public Version ToVersion
        {
            // Minor and build set to Int32.MaxValue so that every 5.x.y version still falls inside
            // the range.
            get { return new Version(5, Int32.MaxValue, Int32.MaxValue); }
        }

        /// <summary>
        /// Order matters: the devices and their objects are added first, then links (including
        /// continuation links), then attribute links, and ParsingCompletedEventHandler comes last.
        /// nDeviceAppID drives both the progress events and the "D" keys.
        /// </summary>
        public virtual void Parse(XPathDocument oXPathDocument, IUnknownBuilder oUnknownBuilder, IParseContext oParseContext, IParseEventHandler oParseEventHandler)
        {
            // If the builder does not expose IDeviceAppsBuilder, nothing is parsed and no progress
            // event is raised.
            IDeviceAppsBuilder oDevAppsBuilder = oUnknownBuilder.QueryInterface<IDeviceAppsBuilder>();
            if (oDevAppsBuilder == null)
                return;

            // Shared by every device, macro and top-level connection; pAddAttributes takes its
            // attribute links back out before the final loop.
            List<LinkInfo> oLinkInfoList = new List<LinkInfo>();

            //contient les MacroAttributes et les Attributs de ses Blocs Fonction
            IList<MacroAttributeTemplate> oMacroAttributeList = new List<MacroAttributeTemplate>();

            XPathNavigator oNavigatorDocument = oXPathDocument.CreateNavigator();

            // The root Configuration node describes the main device; slaves sit below it under
            // SlaveConfigurations.
            XPathNavigator oNavigatorDevice = oNavigatorDocument.SelectSingleNode("Configuration");

            // Device and firmware version are passed to AddDeviceApp as read, without any check.
            string strDeviceKey = Utility.GetXmlElementValue(oNavigatorDevice, "Device");
            string strVersion = Utility.GetXmlElementValue(oNavigatorDevice, "FWVersion");

            // The main device is always 1, so its key is "D1"; each slave found later increments
            // this to get the next key and progress step.
            int nDeviceAppID = 1; //Seul App dans le Device...


            //V1.2 : Le +1 permet de prendre en compte le Device
            if (oParseEventHandler != null)
                oParseEventHandler.HandleEvent(eParseEvent.LoadingProgressStep, nDeviceAppID);

            // Main-device labels are attached with a null container, that is, at device level
            // rather than inside a macro.
            if (oParseContext.LoadGraphicSymbols)
            {
                pParseLabels(oNavigatorDevice, null, oDevAppsBuilder);
            }

            // The main device's own macro node carries its name, position and description, plus
            // its attributes, references and child objects.
            XPathNavigator oNavigatorMacro = oNavigatorDocument.SelectSingleNode("Configuration/AppObjects/O_Macro");
            string strMacroDescriptor = Utility.GetXmlElementValue(oNavigatorMacro, "UserName");
            string strGraphicPointX = Utility.GetXmlElementValue(oNavigatorMacro, "X_Position");
            string strGraphicPointY = Utility.GetXmlElementValue(oNavigatorMacro, "Y_Position");
            string strDescription = Utility.GetXmlElementValue(oNavigatorMacro, "Description");

            // X and Y come from separate elements and are joined into one "X;Y" string, for
            // example "120;40", before GraphicPoint parses them.
            GraphicPoint oGraphicPoint = GraphicPoint.Parse(strGraphicPointX + ";" + strGraphicPointY);

            // The main device gets key "D1" and address 0; slaves pass their N2Address instead.
            IHandle<IContainerElement> oHandleDeviceApp = oDevAppsBuilder.AddDeviceApp("D1", strMacroDescriptor, strDescription, strDeviceKey, strVersion, 0, oGraphicPoint);

            // The device profile is parsed before its objects, so device attributes, inputs and
            // outputs are in place before the objects are.
            pParseDevAppProfile(oNavigatorMacro, nDeviceAppID, oHandleDeviceApp, oDevAppsBuilder, oLinkInfoList, oMacroAttributeList, oParseContext);

            // The format version is read once from the document and passed down so that
            // special-object parsers can be picked per version.
            Version oApdVersion = ApdManager.GetApdVersion(oXPathDocument);
            pParseAppObjects(oNavigatorMacro, "D1", oHandleDeviceApp, oDevAppsBuilder, oLinkInfoList, oMacroAttributeList, oParseContext, oApdVersion);

            //Slaves
            XPathNodeIterator oNavigatorSlaveIterator = oNavigatorDocument.Select("Configuration/SlaveConfigurations/Configuration");
            // Slaves are numbered in document order: the first slave is "D2", the second "D3", and
            // so on.
            while (oNavigatorSlaveIterator.MoveNext())
            {
                nDeviceAppID += 1;
                //V1.2 : Le +1 permet de faire avancer la barre de progression du nombre de Slave trouvé
                if (oParseEventHandler != null)
                    oParseEventHandler.HandleEvent(eParseEvent.LoadingProgressStep, nDeviceAppID);

                // Each slave repeats the main-device steps and adds its links to the same shared
                // list.
                pParseSlave(oNavigatorSlaveIterator.Current, nDeviceAppID, oDevAppsBuilder, oLinkInfoList, oMacroAttributeList, oParseContext, oApdVersion);
            }

            //Liens sur les Nv entre Devices
            XPathNodeIterator oNavigatorLinksIterator = oNavigatorDocument.Select("Configuration/Connections/Item");
            // Connections between devices are described by type, index and subindex, not by key,
            // and have no container, so null is passed.
            while (oNavigatorLinksIterator.MoveNext())
            {
                pParseConnections(oNavigatorLinksIterator.Current, null, oDevAppsBuilder, oLinkInfoList, oParseContext);
            }

            IGraphicPath oGraphicPath;
            // Runs only after every device and object has been added, so each link refers to
            // elements that already exist in the builder.
            foreach (LinkInfo oLinkInfo in oLinkInfoList)
            {
                //Parse GraphicPath
                oGraphicPath = Common.Drawing.GraphicPath.Parse(oLinkInfo.ExtraPoints, ';', ',');

                // Key-based entries are linked by their source and target keys; any other entry
                // goes through AddIndexBaseLink together with the container it was read in.
                if (oLinkInfo.Mode == LinkInfo.eMode.KeyBased)
                    oDevAppsBuilder.AddLink(oLinkInfo.SourceKey, oLinkInfo.TargetKey, oGraphicPath);
                else
                    oDevAppsBuilder.AddIndexBaseLink(oLinkInfo.HandleContainer, oLinkInfo.SourceKey, oLinkInfo.TargetKey, oGraphicPath);

                //ajout du lien CM
                if (oLinkInfo.ContinuationMaster != null)
                {
                    // Set by pParseContinuations when a ContMaster was present; ties that
                    // continuation master to the link's source key.
                    oDevAppsBuilder.AddContinuationMasterLink(oLinkInfo.HandleContainer, oLinkInfo.ContinuationMaster, oLinkInfo.SourceKey);
                }

                //ajout du lien CS
                if (oLinkInfo.ContinuationSlave != null)
                {
                    // Ties the continuation slave to the link's target key.
                    oDevAppsBuilder.AddContinuationSlaveLink(oLinkInfo.HandleContainer, oLinkInfo.ContinuationSlave, oLinkInfo.TargetKey, null);
                }

            }

            //attribute links
            foreach(MacroAttributeTemplate oMacroAttribute in oMacroAttributeList)
            {
                // These lists were moved out of oLinkInfoList by pAddAttributes, so each attribute
                // link is added here once, as an attribute link rather than an ordinary link.
                foreach (LinkInfo oLinkInfo in oMacroAttribute.LinkInfoList)
                {
                    (oDevAppsBuilder as DeviceAppsBuilder).AddAttributeLink(oLinkInfo.SourceKey, oLinkInfo.TargetKey);
                }
            }

            // Called exactly once, after all items and links have been handed to the builder.
            oDevAppsBuilder.ParsingCompletedEventHandler();
        }

        /// <summary>
        /// Reads a Connections/Item into an index-based LinkInfo that keeps the container handle,
        /// and queues it for Parse's final loop. Continuations are read only when graphic symbols
        /// are loaded.
        /// </summary>
        protected void pParseConnections(XPathNavigator oNavigatorLinkItem, IHandle<IContainerElement> oHandleContainer, IDeviceAppsBuilder oDevAppsBuilder, IList<LinkInfo> oLinkInfoList, IParseContext oParseContext)
        {
            //Source
            XPathNavigator oNavigatorSource = oNavigatorLinkItem.SelectSingleNode("Source");
            // Source and target are each described by Type, Index and SubIndex strings, which are
            // stored unconverted.
            string strSourceItemType = Utility.GetXmlElementValue(oNavigatorSource, "Type");
            string strSourceIndex = Utility.GetXmlElementValue(oNavigatorSource, "Index");
            string strSourceSubIndex = Utility.GetXmlElementValue(oNavigatorSource, "SubIndex");

            //Target
            XPathNavigator oNavigatorTarget = oNavigatorLinkItem.SelectSingleNode("Target");
            string strTargetItemType = Utility.GetXmlElementValue(oNavigatorTarget, "Type");
            string strTargetIndex = Utility.GetXmlElementValue(oNavigatorTarget, "Index");
            string strTargetSubIndex = Utility.GetXmlElementValue(oNavigatorTarget, "SubIndex");

            //Link
            string strLinkExtraPoints = Utility.GetXmlElementValue(oNavigatorLinkItem, "ExtraPoints");
            LinkInfo oLinkInfo = new LinkInfo(oHandleContainer, strSourceItemType, strSourceIndex, strSourceSubIndex, strTargetItemType,
                                                strTargetIndex, strTargetSubIndex, strLinkExtraPoints);
            // Only queued here; the builder receives the link later in Parse.
            oLinkInfoList.Add(oLinkInfo);

            //Parse Continuations
            if (oParseContext.LoadGraphicSymbols)
            {
                // The LinkInfo is already in the list, so pParseContinuations can still attach
                // continuation handles to it by reference.
                XPathNavigator oNavigatorContinuations = oNavigatorLinkItem.SelectSingleNode("Continuations");
                if (oNavigatorContinuations != null)
                {
                    pParseContinuations(oNavigatorContinuations, oLinkInfo, oHandleContainer, oDevAppsBuilder);
                }
            }
        }

        /// <summary>
        /// Adds one builder label for each Labels/Label element under the given node. Each label
        /// accepts two layouts: separate elements (TextAlignement or Alignment,
        /// FontName/FontSize/FontStyle, BorderStyle/BorderColor) or combined "Font" and "Border"
        /// strings.
        /// </summary>
        protected void pParseLabels(XPathNavigator oNavigatorParent, IHandle<IContainerElement> oHandleContainer, IDeviceAppsBuilder oDevAppsBuilder)
        {
            XPathNavigator oNavigatorLabels = oNavigatorParent.SelectSingleNode("Labels");
            if(oNavigatorLabels != null)
            {
                XPathNodeIterator oNavigatorLabelIterator = oNavigatorLabels.Select("Label");
                while (oNavigatorLabelIterator.MoveNext())
                {
                    XPathNavigator oNavigatorLabel = oNavigatorLabelIterator.Current;

                    string strText = Utility.GetXmlElementValue(oNavigatorLabel, "Text");
                    string strPosition = Utility.GetXmlElementValue(oNavigatorLabel, "Position");
                    string strTextAlignement = Utility.GetXmlElementValue(oNavigatorLabel, "TextAlignement");
                    // Alignment is the fallback element name when TextAlignement is missing or
                    // empty.
                    if (string.IsNullOrEmpty(strTextAlignement))
                    {
                        strTextAlignement = Utility.GetXmlElementValue(oNavigatorLabel, "Alignment");
                    }
                    string strFontName = Utility.GetXmlElementValue(oNavigatorLabel, "FontName");
                    string strFontSize = Utility.GetXmlElementValue(oNavigatorLabel, "FontSize");
                    string strFontStyle = Utility.GetXmlElementValue(oNavigatorLabel, "FontStyle");
                    // Combined layout "Name,Size,Style", for example "Name,8.25,Bold" gives name
                    // "Name", size "8.25" and style "Bold". Fewer than three comma parts throws
                    // IndexOutOfRangeException.
                    if(string.IsNullOrEmpty(strFontName))
                    {
                        string strFont = Utility.GetXmlElementValue(oNavigatorLabel, "Font");
                        string[] strParts = strFont.Split(",".ToCharArray());

                        strFontName = strParts[0];
                        strFontSize = strParts[1];                           
                        strFontStyle = strParts[2];                        
                    }

                    string strBorderStyle = Utility.GetXmlElementValue(oNavigatorLabel, "BorderStyle");
                    string strBorderColor = Utility.GetXmlElementValue(oNavigatorLabel, "BorderColor");
                    // Combined layout "Style,Color", for example "Dash,-16777216"; it needs at
                    // least two parts.
                    if (string.IsNullOrEmpty(strBorderStyle))
                    {
                        string strBorder = Utility.GetXmlElementValue(oNavigatorLabel, "Border");
                        string[] strBorderParts = strBorder.Split(",".ToCharArray());                        
                        strBorderStyle = strBorderParts[0];
                        strBorderColor = strBorderParts[1];
                    }

                    // Every raw string is converted here, so a malformed value throws before any
                    // label is added.
                    System.Drawing.Color oBorderColor = pParseLabelBorderColor(strBorderColor);
                    System.Drawing.FontStyle oFontStyle = pParseLabelFontStyle(strFontStyle);
                    System.Drawing.Drawing2D.DashStyle oDashStlye = pParseLabelBorderStyle(strBorderStyle);
                    System.Drawing.ContentAlignment oContentAlignement = pParseLabelTextAlignement(strTextAlignement);

                    System.Drawing.Rectangle oRectangle = pParseLabelBounds(strPosition);
                    // The size is read with the invariant culture, so a size such as "8.25" always
                    // uses a dot as decimal separator.
                    float fSize = Convert.ToSingle(strFontSize, System.Globalization.CultureInfo.InvariantCulture);

                    System.Drawing.Font oFont = new System.Drawing.Font(strFontName, fSize, oFontStyle);
                    // Text colour is fixed to black and the background to transparent; only border
                    // colour and style come from the file.
                    oDevAppsBuilder.AddLabel(oHandleContainer, oRectangle, strText, oFont, oContentAlignement, System.Drawing.Color.Black, System.Drawing.Color.Transparent, oBorderColor, oDashStlye);

                }
            }
        }
        
        /// <summary>
        /// Expects "left,top,width,height"; for example "10,20,100,30" gives a rectangle at (10,20)
        /// of size 100 by 30. Fewer than four parts throws IndexOutOfRangeException.
        /// </summary>
        protected System.Drawing.Rectangle pParseLabelBounds(string strPosition)
        {
            string[] strParts = strPosition.Split(",".ToCharArray());
            int nLeft = Convert.ToInt32(strParts[0]);
            int nTop = Convert.ToInt32(strParts[1]);
            int nWidth = Convert.ToInt32(strParts[2]);
            int nHeight = Convert.ToInt32(strParts[3]);

            System.Drawing.Rectangle oRectangle = new System.Drawing.Rectangle(nLeft, nTop, nWidth, nHeight);
            return oRectangle;
        }

        /// <summary>
        /// Maps the stored numeric code to an alignment. Only 0, 2, 3, 5 and 6 are recognised; any
        /// other number, including 1 and 4, keeps the TopLeft default. A null string converts to 0
        /// and so also gives TopLeft.
        /// </summary>
        protected System.Drawing.ContentAlignment pParseLabelTextAlignement(string strTextAlign)
        {
            System.Drawing.ContentAlignment oAlignement = System.Drawing.ContentAlignment.TopLeft;
            int nAlignement = Convert.ToInt32(strTextAlign);
            switch(nAlignement)
            {
                case 0:
                    oAlignement = System.Drawing.ContentAlignment.TopLeft;
                    break;
                case 2:
                    oAlignement = System.Drawing.ContentAlignment.BottomLeft;
                    break;
                case 3:
                    oAlignement = System.Drawing.ContentAlignment.TopRight;
                    break;
                case 5:
                    oAlignement = System.Drawing.ContentAlignment.BottomRight;
                    break;
                case 6:
                    oAlignement = System.Drawing.ContentAlignment.TopCenter;
                    break;

            }
            return oAlignement;
        }

        /// <summary>
        /// Enum.Parse accepts a member name such as "Dash" or its number such as "1". It is
        /// case-sensitive and throws ArgumentException for an unknown name.
        /// </summary>
        protected System.Drawing.Drawing2D.DashStyle pParseLabelBorderStyle(string strDashStyle)
        {
            System.Drawing.Drawing2D.DashStyle oDashStyle = (System.Drawing.Drawing2D.DashStyle)Enum.Parse(typeof(System.Drawing.Drawing2D.DashStyle), strDashStyle);
            
            return oDashStyle;
        }

        /// <summary>
        /// The value is a signed decimal packed ARGB integer; for example "-16777216" is
        /// 0xFF000000, which is opaque black.
        /// </summary>
        protected System.Drawing.Color pParseLabelBorderColor(string strColor)
        {
            int nColor = Convert.ToInt32(strColor);
            System.Drawing.Color oColor = System.Drawing.Color.FromArgb(nColor);
            return oColor;
        }

        protected System.Drawing.FontStyle pParseLabelFontStyle(string strFontStyle)
        {
            // FontStyle is a flags enum, so a comma-separated list such as "Bold, Italic" combines
            // both styles.
            System.Drawing.FontStyle oFontStyle = (System.Drawing.FontStyle)Enum.Parse(typeof(System.Drawing.FontStyle), strFontStyle);
            return oFontStyle;
        }

        /// <summary>
        /// Creates the continuation master and/or slave found under a link and stores their handles
        /// on oLinkInfo, so that Parse adds the matching CM and CS links later. The slave reuses
        /// the master's name, which stays null when there is no ContMaster.
        /// </summary>
        protected void pParseContinuations(XPathNavigator oNavigatorContinuations, LinkInfo oLinkInfo, IHandle<IContainerElement> oHandleContainer, IDeviceAppsBuilder oDevAppsBuilder)
        {
            //CM
            XPathNavigator oNavigatorContMaster = oNavigatorContinuations.SelectSingleNode("ContMaster");
            string strCMName = null;
            if (oNavigatorContMaster != null)
            {
                // The name is used twice: as the master's name here and as the slave's reference
                // below.
                strCMName = Utility.GetXmlElementValue(oNavigatorContMaster, "Name");
                string strExtraPoints = Utility.GetXmlElementValue(oNavigatorContMaster, "ExtraPoints");
                Common.Drawing.GraphicPath oGraphicPath = Common.Drawing.GraphicPath.Parse(strExtraPoints, ';', ',');
                string strPosition = Utility.GetXmlElementValue(oNavigatorContMaster, "Position");
                GraphicPoint oPosition = GraphicPoint.Parse(strPosition, ',');

                //Control graphic path most nearest continuation of the link
                //la position le plus proche de la link vers la continuation
                if (oGraphicPath != null)
                {
                    // The drawn path is kept only if its last point lies within 250 units of the
                    // master's position on both axes. For example, a last point (100,100) and
                    // position (400,120) give deltaX 300, so the path is dropped. An empty path is
                    // also dropped.
                    if (oGraphicPath.Points.Count > 0)
                    {
                        int nLastPointPosition = oGraphicPath.Points.Count - 1;
                        int nDeltaX = Math.Abs(oGraphicPath.Points[nLastPointPosition].X - oPosition.X);
                        int nDeltaY = Math.Abs(oGraphicPath.Points[nLastPointPosition].Y - oPosition.Y);
                        if (nDeltaX > 250 || nDeltaY > 250)
                            oGraphicPath = null;
                    }
                    else
                    {
                        oGraphicPath = null;
                    }
                }

                // The name is passed for both of the two string parameters.
                IHandle<IContinuationMaster> oHandleContMaster =
                    oDevAppsBuilder.AddContinuationMaster(oHandleContainer, strCMName, strCMName, oPosition, oGraphicPath);

                // Saved on the shared LinkInfo; the final loop in Parse adds the continuation
                // master link only when this is non-null.
                oLinkInfo.ContinuationMaster = oHandleContMaster;
            }
            oNavigatorContMaster = null;

            XPathNavigator oNavigatorContSlave = oNavigatorContinuations.SelectSingleNode("ContSlave");
            if (oNavigatorContSlave != null)
            {
                string strPosition = Utility.GetXmlElementValue(oNavigatorContSlave, "Position");
                GraphicPoint oPosition = GraphicPoint.Parse(strPosition, ',');

                IHandle<IContinuationSlave> oHandleContSlave =
                    oDevAppsBuilder.AddContinuationSlave(oHandleContainer, strCMName, oPosition);

                oLinkInfo.ContinuationSlave = oHandleContSlave;
            }
        }

        /// <summary>
        /// Walks the children of I_Configuration/AppObjects in document order and numbers them O1,
        /// O2 and so on under strParentKey, so the third child of "D1" gets key "D1/O3". Special
        /// types go to a registered parser, O_Macro becomes a container and is walked recursively,
        /// and every other type becomes a plain app object. Connections at this level are read
        /// last.
        /// </summary>
        protected void pParseAppObjects(XPathNavigator oNavigatorParent, string strParentKey, IHandle<IContainerElement> oHandleContainer, IDeviceAppsBuilder oDevAppsBuilder, List<LinkInfo> oLinkInfoList, IList<MacroAttributeTemplate> oMacroAttributeList, IParseContext oParseContext, Version oVersion)
        {
            // Counts every child, special or not, so each object's number equals its position
            // among its siblings; GetAppObjectExecOrderWeightFromKey later reads this number back.
            int nAppObjectNumber = 0;

            XPathNavigator oNavigatorAppObject = oNavigatorParent.SelectSingleNode("I_Configuration/AppObjects");
            // MoveToFirstChild moves this navigator onto the first object; the do-while then steps
            // the same navigator across the siblings.
            if (oNavigatorAppObject != null && oNavigatorAppObject.MoveToFirstChild())
            {
                do
                {
                    nAppObjectNumber += 1;
                    string strAppObjectID = "O" + nAppObjectNumber.ToString();
                    string strAppObjectKey = strParentKey + "/" + strAppObjectID;

                    // The element name is the object type, for example "O_Macro".
                    string strAppObjectType = oNavigatorAppObject.Name;

                    if (ParserRegistry.GetInstance().IsSpecialObject(strAppObjectType))
                    {
                        // The parser is looked up by type and document version; its returned
                        // handle then receives the same attributes and outputs as a standard
                        // object.
                        ISpecialObjectParser oParser = ParserRegistry.GetInstance().Find(strAppObjectType, oVersion);                       
                        IHandle<IApplicationElement> oHandleApp = oParser.Parse(oHandleContainer, strAppObjectKey, oNavigatorAppObject, oDevAppsBuilder);
                        pParseAppObjectProfile(oNavigatorAppObject, strAppObjectKey, oHandleApp, oDevAppsBuilder);
                    }
                    else
                    {//application standard ou macro app
                        string strUserName = null;
                        GraphicPoint oGraphicPoint = null;

                        ParseAppObjectHeader(oNavigatorAppObject, out strUserName, out oGraphicPoint);

                        // The comparison ignores case, so any casing of "O_Macro" is treated as a
                        // macro.
                        if (string.Compare(strAppObjectType, "O_Macro", true) != 0)
                        {
                            IHandle<IApplicationElement> oHandleApp = oDevAppsBuilder.
                                                            AddAppObject(oHandleContainer, nAppObjectNumber, strAppObjectType,
                                                                    strAppObjectKey, strUserName, oGraphicPoint);
                            pParseAppObjectProfile(oNavigatorAppObject, strAppObjectKey, oHandleApp, oDevAppsBuilder);
                        }
                        else
                        {
                            IHandle<IContainerElement> oHandleMacroApp = oDevAppsBuilder.
                                                            AddMacroObject(oHandleContainer, nAppObjectNumber, strAppObjectType,
                                                                    strAppObjectKey, strUserName, oGraphicPoint);

                            //Parse macro profile
                            pParseMacroProfile(oNavigatorAppObject, strAppObjectKey, oHandleMacroApp, oDevAppsBuilder, oLinkInfoList, oMacroAttributeList, oParseContext);

                            //Parse AppObjects inside macro
                            pParseAppObjects(oNavigatorAppObject, strAppObjectKey, oHandleMacroApp, oDevAppsBuilder, oLinkInfoList, oMacroAttributeList, oParseContext, oVersion);

                            // Macro labels are attached to the macro's container and, as at device
                            // level, only when graphic symbols are loaded.
                            if (oParseContext.LoadGraphicSymbols)
                            {
                                pParseLabels(oNavigatorAppObject, oHandleMacroApp, oDevAppsBuilder);
                            }


                        }
                    }
                }
                while (oNavigatorAppObject.MoveToNext());
            }

            //Links des AppObjects à l'intérieur du macro (aucun faite sur la GPlus...)
            XPathNodeIterator oNavigatorLinksIterator = oNavigatorParent.Select("I_Configuration/Connections/Item");
            // Connections inside this container are read with its handle, so their index-based
            // links are resolved within it.
            while (oNavigatorLinksIterator.MoveNext())
                pParseConnections(oNavigatorLinksIterator.Current, oHandleContainer, oDevAppsBuilder, oLinkInfoList, oParseContext);
        }

        /// <summary>
        /// Copies attribute and output details onto an object that has already been added.
        /// Attribute values are sent as-is; output keys are built from the object key.
        /// </summary>
        protected void pParseAppObjectProfile(XPathNavigator oNavigatorAppObj, string strAppObjKey, IHandle<IApplicationElement> oHandleElement, IDeviceAppsBuilder oDevAppsBuilder)
        {
            //Attributes
            XPathNavigator oNavigatorAttributes = oNavigatorAppObj.SelectSingleNode("Attributes");
            if (oNavigatorAttributes != null && oNavigatorAttributes.MoveToFirstChild())
            {
                do
                {
                    // The attribute's element name is its key and its InnerXml is the value, so
                    // any child markup is passed on as raw text.
                    string strItemKey = oNavigatorAttributes.Name;
                    string strItemInnerValue = oNavigatorAttributes.InnerXml;
                    oDevAppsBuilder.UpdateAttribute(oHandleElement, strItemKey, strItemInnerValue);
                }
                while (oNavigatorAttributes.MoveToNext());
            }

            //Outputs
            XPathNavigator oNavigatorOutpus = oNavigatorAppObj.SelectSingleNode("Outputs");
            if (oNavigatorOutpus != null && oNavigatorOutpus.MoveToFirstChild())
            {
                do
                {
                    string strOutputDescriptor = oNavigatorOutpus.Name;

                    // For example, object "D1/O2" with output element "Out1" gives key
                    // "D1/O2\ROU\Out1".
                    string strFullKeyOutput = strAppObjKey + K_OUTPUT_PREFIX + strOutputDescriptor;

                    // XPathNavigator.GetAttribute returns an empty string when the attribute is
                    // missing, and an empty value leaves the output non-displayable.
                    string sDisplayConnector = oNavigatorOutpus.GetAttribute("IsDisplayable", "");

                    bool hasDisplayableGraphicSymbols = false;

                    if (!string.IsNullOrEmpty(sDisplayConnector))
                    {
                        hasDisplayableGraphicSymbols = JALBERIO.Utilities.Converters.BaseConverter.NumericStringToBool(sDisplayConnector);
                    }

                     //On n'a plus de valeur sur les attributs de sorties
                    oDevAppsBuilder.UpdateOutput(oHandleElement, strFullKeyOutput, hasDisplayableGraphicSymbols);

                   
                }
                while (oNavigatorOutpus.MoveToNext());
            }
        }

        /// <summary>
        /// Adds a nested macro's attributes, input connectors and output connectors under
        /// strMacroKey, and queues the links each connector refers to. Inputs act as link sources
        /// and outputs as link targets.
        /// </summary>
        protected void pParseMacroProfile(XPathNavigator oNavigatorMacro, string strMacroKey, IHandle<IContainerElement> oHandleContainer, IDeviceAppsBuilder oDevAppsBuilder, List<LinkInfo> oLinkInfoList, IList<MacroAttributeTemplate> oMacroAttributeList, IParseContext oParseContext)
        {
            pAddAttributes(oNavigatorMacro, strMacroKey, oHandleContainer, oDevAppsBuilder, oLinkInfoList, oMacroAttributeList, oParseContext);

            //In references
            XPathNavigator oNavigatorInReferences = oNavigatorMacro.SelectSingleNode("I_AppObject/InReferences");
            if (oNavigatorInReferences != null && oNavigatorInReferences.MoveToFirstChild())
            {
                do
                {
                    string strDescriptor = oNavigatorInReferences.Name;    
                    string strInputPosition = Utility.GetXmlElementValue(oNavigatorInReferences, "Position");
                    // For example, macro "D1/O3" with input element "In1" gives key
                    // "D1/O3\RIN\In1".
                    string strInputKey = strMacroKey + K_INPUT_PREFIX + strDescriptor;
                    string strSnvtType = Utility.GetXmlElementValue(oNavigatorInReferences, "SNVTConnectedItem");
                    GraphicPoint oInputPoint = GraphicPoint.Parse(strInputPosition, ',');
                    oDevAppsBuilder.AddMacroInput(oHandleContainer, strInputKey, strDescriptor, strSnvtType, oInputPoint, 0);

                    // A non-empty source key makes each RefersTo/Link of this input a target,
                    // keyed under the macro, for example "D1/O3/" followed by the LinkKey text.
                    pParseLinks(oNavigatorInReferences, strInputKey, "", strMacroKey, oLinkInfoList, oParseContext, oHandleContainer, oDevAppsBuilder);
                }
                while (oNavigatorInReferences.MoveToNext());
            }
            oNavigatorInReferences = null;

            //Out references
            XPathNavigator oNavigatorOutReferences = oNavigatorMacro.SelectSingleNode("I_AppObject/OutReferences");
            if (oNavigatorOutReferences != null && oNavigatorOutReferences.MoveToFirstChild())
            {
                do
                {
                    string strDescriptor = oNavigatorOutReferences.Name;
                    string strOutputPosition = Utility.GetXmlElementValue(oNavigatorOutReferences, "Position");
                    string strOutputKey = strMacroKey + K_OUTPUT_PREFIX + strDescriptor;
                    GraphicPoint oOutputPoint = GraphicPoint.Parse(strOutputPosition, ',');
                    oDevAppsBuilder.AddMacroOutput(oHandleContainer, strOutputKey, strDescriptor, oOutputPoint, 0);
                    // An empty source with a fixed target makes each RefersTo/Link of this output
                    // a source under the macro key.
                    pParseLinks(oNavigatorOutReferences, "", strOutputKey, strMacroKey, oLinkInfoList, oParseContext, oHandleContainer, oDevAppsBuilder);
                }
                while (oNavigatorOutReferences.MoveToNext());
            }
        }

        /// <summary>
        /// Adds each attribute of a device or macro and moves its links from the shared list into a
        /// MacroAttributeTemplate. This way Parse adds them as attribute links instead of ordinary
        /// links.
        /// </summary>
        protected void pAddAttributes(XPathNavigator oNavigatorMacro, string strMacroKey, IHandle<IContainerElement> oHandleContainer, IDeviceAppsBuilder oDevAppsBuilder, 
                                        List<LinkInfo> oLinkInfoList, IList<MacroAttributeTemplate> oMacroAttributeList, IParseContext oParseContext)
        {
            XPathNavigator oNavigatorAttributes = oNavigatorMacro.SelectSingleNode("I_AppObject/Attributes");
            if (oNavigatorAttributes != null && oNavigatorAttributes.MoveToFirstChild())
            {
                do
                {
                    string strAttributeDescriptor = oNavigatorAttributes.Name;
                    // For example, device "D1" with attribute element "Gain" gives key
                    // "D1\ATT\Gain".
                    string strItemKey = strMacroKey + K_ATTRIBUTE_PREFIX + strAttributeDescriptor;
                    string strPosition = Utility.GetXmlElementValue(oNavigatorAttributes, "Position");
                    GraphicPoint oAttributePoint = GraphicPoint.Parse(strPosition, ',');
                    string strValue = Utility.GetXmlElementValue(oNavigatorAttributes, "Value");

                    //get generated list
                    pParseLinks(oNavigatorAttributes, strItemKey, "", strMacroKey, oLinkInfoList, oParseContext, oHandleContainer, oDevAppsBuilder);
                    // pParseLinks has just appended this attribute's links to the shared list;
                    // they are copied here, then removed from it.
                    List<LinkInfo> oLinkInfoListAttribute = oLinkInfoList.FindAll(li => li.SourceKey == strItemKey);
                    // Removal matches on SourceKey, so any entry already in the list with the same
                    // source key is removed as well.
                    oLinkInfoList.RemoveAll(li => li.SourceKey == strItemKey);

                    //contient les attributs du macro
                    oMacroAttributeList.Add(new MacroAttributeTemplate(oHandleContainer, strItemKey, strAttributeDescriptor, strValue, oLinkInfoListAttribute, oAttributePoint));
                    oDevAppsBuilder.AddMacroAttribute(oHandleContainer, strItemKey, strAttributeDescriptor, oAttributePoint);
                }
                while (oNavigatorAttributes.MoveToNext());
            }
        }

        /// <summary>
        /// Builds one slave device the same way as the main device, using key "D" plus nDeviceAppID
        /// and the slave's own N2Address.
        /// </summary>
        protected void pParseSlave(XPathNavigator oNavigatorSlave, int nDeviceAppID, IDeviceAppsBuilder oDevAppsBuilder, List<LinkInfo> oLinkInfoList, IList<MacroAttributeTemplate> oMacroAttributeList, 
                                    IParseContext oParseContext, Version oVersion)
        {
            //Device
            string strDeviceKey = Utility.GetXmlElementValue(oNavigatorSlave, "Device");
            string strVersion = Utility.GetXmlElementValue(oNavigatorSlave, "FWVersion");
            string strN2Address = Utility.GetXmlElementValue(oNavigatorSlave, "N2Address");
            // Convert.ToInt32 returns 0 for a null string and throws FormatException for text that
            // is not a number.
            int nAddress = Convert.ToInt32(strN2Address);

            //Macro
            XPathNavigator oNavigatorMacro = oNavigatorSlave.SelectSingleNode("AppObjects/O_Macro");
            string strMacroDescriptor = Utility.GetXmlElementValue(oNavigatorMacro, "UserName");
            string strGraphicPointX = Utility.GetXmlElementValue(oNavigatorMacro, "X_Position");
            string strGraphicPointY = Utility.GetXmlElementValue(oNavigatorMacro, "Y_Position");
            string strDescription = Utility.GetXmlElementValue(oNavigatorMacro, "Description");

            GraphicPoint oGraphicPoint = GraphicPoint.Parse(strGraphicPointX + ";" + strGraphicPointY);

            string strDevAppKey = "D" + nDeviceAppID.ToString();

            IHandle<IContainerElement> oHandleDevApp = oDevAppsBuilder.AddDeviceApp(strDevAppKey, strMacroDescriptor, strDescription, strDeviceKey, strVersion, nAddress, oGraphicPoint);
            pParseDevAppProfile(oNavigatorMacro, nDeviceAppID, oHandleDevApp, oDevAppsBuilder, oLinkInfoList, oMacroAttributeList, oParseContext);
            pParseAppObjects(oNavigatorMacro, strDevAppKey, oHandleDevApp, oDevAppsBuilder, oLinkInfoList, oMacroAttributeList, oParseContext, oVersion);
            // Slave labels are parsed here without checking LoadGraphicSymbols and are attached to
            // the slave's own device container.
            pParseLabels(oNavigatorMacro, oHandleDevApp, oDevAppsBuilder);
        }

        /// <summary>
        /// Adds a device's attributes, then its inputs with optional type and value, then its
        /// outputs, and queues the links on each of them. Keys all start with "D" plus
        /// nDeviceAppID, for example "D2\RIN\nviIn".
        /// </summary>
        protected void pParseDevAppProfile(XPathNavigator oNavigatorMacro, int nDeviceAppID, IHandle<IContainerElement> oHandleDevApp, IDeviceAppsBuilder oDevAppsBuilder, List<LinkInfo> oLinkInfoList, 
                                            IList<MacroAttributeTemplate> oMacroAttributeList, IParseContext oParseContext)
        {
            XPathNavigator oNavigatorDevItem;

            //Add attributes
            string strDeviceKey = "D" + nDeviceAppID.ToString();
            pAddAttributes(oNavigatorMacro, strDeviceKey, oHandleDevApp, oDevAppsBuilder, oLinkInfoList, oMacroAttributeList, oParseContext);

            //In references
            XPathNavigator oNavigatorInReferences = oNavigatorMacro.SelectSingleNode("I_AppObject/InReferences");
            if (oNavigatorInReferences != null && oNavigatorInReferences.MoveToFirstChild())
            {
                do
                {
                    string strDescriptor = oNavigatorInReferences.Name;
                    string strItemKey = strDeviceKey + K_INPUT_PREFIX + strDescriptor;
                    string strInputPosition = Utility.GetXmlElementValue(oNavigatorInReferences, "Position");
                    string strValue = Utility.GetXmlElementValue(oNavigatorInReferences, "Value");
                    string strSnvtType = Utility.GetXmlElementValue(oNavigatorInReferences, "SNVTConnectedItem");
                    // An input is displayable when its IsDisplayable attribute is "1" or when it
                    // has a connected type.
                    bool bIsDisplayable = oNavigatorInReferences.GetAttribute("IsDisplayable", "") == "1";
                    if (!bIsDisplayable)
                        bIsDisplayable = !string.IsNullOrEmpty(strSnvtType);
                    bool bHasValue = false;
                    IType oType = null;
                    IValue oValue = null;
                    // A type is built only when a type name is present; with no type, no value is
                    // ever attached.
                    if(!string.IsNullOrEmpty(strSnvtType))
                        oType = TypeBuilder.GetInstance().Build(strSnvtType);
                    if (oType != null && !string.IsNullOrEmpty(strValue))
                    {
                        bHasValue = true;
                        // For a scalar type the Value text becomes an IValue. For a struct,
                        // bHasValue is true but oValue stays null, and the fields are filled in
                        // after the item exists.
                        if (!(oType is IStructType))
                            oValue = oType.CreateValue(strValue);
                    }

                    GraphicPoint oPosition = GraphicPoint.Parse(strInputPosition, ',');

                    // The item must exist before its struct field values are set through its
                    // handle.
                    IHandle<IApplicationItem> oHandleDevItem = oDevAppsBuilder.AddDeviceItem(oHandleDevApp, strItemKey, strDescriptor, eDirection.Input, bHasValue, oType, oValue, bIsDisplayable, oPosition, 0);

                    if (oType is IStructType)
                    {
                        if (bHasValue) //Assigned explicit value
                        {
                            oNavigatorDevItem = oNavigatorInReferences.SelectSingleNode("Fields");
                            // When a struct value is given, its values are read from the Fields
                            // child, which pParseExplicitCPStructValue walks recursively.
                            pParseExplicitCPStructValue(oNavigatorDevItem, strItemKey, oHandleDevItem, oDevAppsBuilder);
                        }
                    }

                    //links
                    pParseLinks(oNavigatorInReferences, strItemKey, "", strDeviceKey, oLinkInfoList, oParseContext, oHandleDevApp, oDevAppsBuilder);

                    //fields (struct) links
                    oNavigatorDevItem = oNavigatorInReferences.SelectSingleNode("Fields");
                    // Field links are read one level deep only. A field "f" of "D1\RIN\nvi" uses
                    // source key "D1\RIN\nvi.f".
                    if (oNavigatorDevItem != null && oNavigatorDevItem.MoveToFirstChild())
                    {
                        do
                        {
                            string strFieldID = oNavigatorDevItem.Name;
                            string strFieldKey = strItemKey + "." + strFieldID;
                            pParseLinks(oNavigatorDevItem, strFieldKey, "", strDeviceKey, oLinkInfoList, oParseContext, oHandleDevApp, oDevAppsBuilder);
                        }
                        while (oNavigatorDevItem.MoveToNext());
                    }
                }
                while (oNavigatorInReferences.MoveToNext());
            }
            oNavigatorInReferences = null;

            //out references
            XPathNavigator oNavigatorOutReferences = oNavigatorMacro.SelectSingleNode("I_AppObject/OutReferences");
            if (oNavigatorOutReferences != null && oNavigatorOutReferences.MoveToFirstChild())
            {
                do
                {
                    string strDescriptor = oNavigatorOutReferences.Name;
                    string strItemKey = strDeviceKey + K_OUTPUT_PREFIX + strDescriptor;
                    string strOutputPosition = Utility.GetXmlElementValue(oNavigatorOutReferences, "Position");
                    // Outputs read their type from SNVTType, whereas inputs use SNVTConnectedItem.
                    string strSnvtType = Utility.GetXmlElementValue(oNavigatorOutReferences, "SNVTType");
                    IType oType = null;

                    if (!string.IsNullOrEmpty(strSnvtType))
                        oType = TypeBuilder.GetInstance().Build(strSnvtType);

                    bool bIsDisplayable = !string.IsNullOrEmpty(strSnvtType); //Entrée magique
                    GraphicPoint oPosition = GraphicPoint.Parse(strOutputPosition, ',');

                    // Outputs never carry a value: hasValue is false and the value is null.
                    oDevAppsBuilder.AddDeviceItem(oHandleDevApp, strItemKey, strDescriptor, eDirection.Output, false, oType, null, bIsDisplayable, oPosition, 0);
                    // The output is the link target; each LinkKey becomes a source under the
                    // device key.
                    pParseLinks(oNavigatorOutReferences, "", strItemKey, strDeviceKey, oLinkInfoList, oParseContext, oHandleDevApp, oDevAppsBuilder);
                }
                while (oNavigatorOutReferences.MoveToNext());
            }
        }

        /// <summary>
        /// Walks the children of a Fields element. A child with its own non-empty Fields is
        /// recursed into with an extended key; otherwise the child's Value text is stored. For
        /// example, item K, field "a" containing field "b" with Value "3" gives
        /// UpdateExplicitCPFieldValue for "K.a.b" with "3".
        /// </summary>
        protected void pParseExplicitCPStructValue(XPathNavigator oNavigatorFields, string strItemKey, IHandle<IApplicationItem> oHandleDeviceItem, IDeviceAppsBuilder oDeviceAppsBuilder)
        {
            // The passed navigator is moved through the children, so the caller must not rely on
            // its position afterwards.
            if (oNavigatorFields.MoveToFirstChild())
            {
                do
                {
                    //Attributs explicitement renseignés
                    XPathNavigator oNavigatorFieldFields = null;
                    XPathNodeIterator oNavigatorFieldsIterator = oNavigatorFields.Select("Fields");
                    // Only the first Fields child that has children counts; an empty Fields
                    // element leaves the field treated as a leaf.
                    while (oNavigatorFieldsIterator.MoveNext())
                    {
                        if (oNavigatorFieldsIterator.Current.HasChildren)
                        {
                            oNavigatorFieldFields = oNavigatorFieldsIterator.Current;
                            break;
                        }
                    }

                    string strSubItemKey = strItemKey + "." + oNavigatorFields.Name;

                    if (oNavigatorFieldFields != null) //structure aninbriquée...
                    {
                        pParseExplicitCPStructValue(oNavigatorFieldFields, strSubItemKey, oHandleDeviceItem, oDeviceAppsBuilder);
                    }
                    else //Dernière balise avec la valeur texte...
                    {
                        string strText = Utility.GetXmlElementValue(oNavigatorFields, "Value");
                        oDeviceAppsBuilder.UpdateExplicitCPFieldValue(oHandleDeviceItem, strSubItemKey, strText);
                    }
                }
                while (oNavigatorFields.MoveToNext());
            }
        }

        /// <summary>
        /// Appends one key-based LinkInfo for each RefersTo/Link under oNavigator. The caller fixes
        /// one end of the link by passing either a source key or a target key, and this method
        /// builds the other end from each link's LinkKey.
        /// </summary>
        protected void pParseLinks(XPathNavigator oNavigator, string strSourceKey, string strTargetKey, string strParentKey, IList<LinkInfo> oLinkInfoList, IParseContext oParseContext, IHandle<IContainerElement> oHandleContainer, IDeviceAppsBuilder oDevAppsBuilder)
        {
            //SourceKey ou TargetKey se resolevent au niveau de l'appel
            
            //Links
            XPathNodeIterator oNavigatorLinks = oNavigator.Select("RefersTo/Link");
            // With a non-empty source key, every link's target becomes strParentKey + "/" +
            // LinkKey; with an empty one, every link's source is built that way and strTargetKey
            // stays fixed.
            bool bRightConnector = !string.IsNullOrEmpty(strSourceKey); //right connector have source key
            bool bLeftConnector = !bRightConnector;
            if (oNavigatorLinks != null)
            {
                while (oNavigatorLinks.MoveNext())
                {
                    XPathNavigator oNavigatorLink = oNavigatorLinks.Current;
                    if (bLeftConnector)
                        strSourceKey = strParentKey + K_SLASH_TOKEN + Utility.GetXmlElementValue(oNavigatorLink, "LinkKey");
                    if (bRightConnector)
                        strTargetKey = strParentKey + K_SLASH_TOKEN + Utility.GetXmlElementValue(oNavigatorLink, "LinkKey");
                    string strLinkExtraPoints = Utility.GetXmlElementValue(oNavigatorLink, "ExtraPoints");
                    // Key-based entry; Parse later sends it to AddLink when its mode is KeyBased.
                    LinkInfo oLinkInfo = new LinkInfo(strSourceKey, strTargetKey, strLinkExtraPoints);
                    oLinkInfoList.Add(oLinkInfo);

                    //Parse Continuations
                    if (oParseContext.LoadGraphicSymbols)
                    {
                        XPathNavigator oNavigatorContinuations = oNavigatorLink.SelectSingleNode("Continuations");
                        if (oNavigatorContinuations != null)
                        {
                            // Continuations are attached to the LinkInfo already in the list, so
                            // their handles are seen when Parse walks the list.
                            pParseContinuations(oNavigatorContinuations, oLinkInfo, oHandleContainer, oDevAppsBuilder);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Shared helper that reads an object's UserName and joins its X and Y into the "X;Y" form
        /// GraphicPoint.Parse takes here.
        /// </summary>
        internal static void ParseAppObjectHeader(XPathNavigator oNavigatorAppObject, out string strUserName, out GraphicPoint oGraphicPoint)
        {
            strUserName = Utility.GetXmlElementValue(oNavigatorAppObject, "UserName");
            string strGraphicPointX = Utility.GetXmlElementValue(oNavigatorAppObject, "X_Position");
            string strGraphicPointY = Utility.GetXmlElementValue(oNavigatorAppObject, "Y_Position");
            string strGraphicPoint = strGraphicPointX + ";" + strGraphicPointY;
            oGraphicPoint = GraphicPoint.Parse(strGraphicPoint);
        }

        /// <summary>
        /// Returns the number after the last "/O" in a key, for example 12 for "D1/O3/O12". Sorting
        /// by this number instead of by the text places O10 after O9. The key must end with that
        /// number, or Convert.ToInt32 throws.
        /// </summary>
        internal static int GetAppObjectExecOrderWeightFromKey(string strAppObjectKey)
        {
            //The execution order is based on alphabetical order....But , 
            //with 10 Objects , the sequencing is wrong : O1, O10, O2, ... O9
            //We use the AppObjectKey so...
            int nLastIndexOf = strAppObjectKey.LastIndexOf("/O");
            string strNumber = strAppObjectKey.Substring(nLastIndexOf + 2);
            int nAppObjectExecOrderWeight = Convert.ToInt32(strNumber);
            return nAppObjectExecOrderWeight;
        }

    }
}
