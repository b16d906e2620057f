using System;
using System.Text;
using JALBERIO.Common.Application.Compiler;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Compilers;
using JALBERIO.Common.Displays.Folders;
using JALBERIO.Common.Displays.Pages;
using JALBERIO.Common.Displays.Points;

namespace JALBERIO.FX.Compilers.Displays.FixedAreas.ApplicationTable
{
    /// <summary>
    /// Builds the info point stream of each page that has active info points and stores it on the
    /// page; no area is returned or stored in the container.
    /// </summary>
    internal class InfoPointCompiler : IAreaCompiler
    {
        public const int DB_IP_MENU = 0x0A;

        private IDisplayApplication _application;
        private ICompilingDictionary _ctrlAppDictionary;
        private ApplicationTable _container;
        private bool _logEnabled;

        //======================================================================================
        /// <summary>
        /// Compiler for InfoPoint Area
        /// </summary>
        /// <param name="application">Application</param>
        /// <param name="ctrlAppDisctionary">Application Dictionary</param>
        //======================================================================================
        internal InfoPointCompiler(IDisplayApplication application, ICompilingDictionary ctrlAppDisctionary, ApplicationTable table)
        {
            _application = application;
            _ctrlAppDictionary = ctrlAppDisctionary;
            _container = table;
        }

        public void SetApplication(IDisplayApplication app)
        {
            _application = app;
        }

        //======================================================================================
        /// <summary>
        /// Compiles the InfoPoint streams of the pages
        /// </summary>
        /// <returns></returns>
        //======================================================================================
        public StringBuilder Compile(bool logEnabled)
        {
            _logEnabled = logEnabled;

            ICompilableCharactersInfo charsInfo = _application.Display.CharactersInfo as ICompilableCharactersInfo;

            foreach(IFolder folder in _application.Folders)
            {
                foreach (IPage page in folder.Pages)
                {
                    if (page.CountActiveInfoPoints > 0)
                    {
                        StringBuilder sb = new StringBuilder("");
                        foreach(IPoint infoPoint in page.Points)
                        {
                            IFirmwareItem tempFirmIt = infoPoint.Type as IFirmwareItem;
                            // Upper nibble is the type firmware code, lower nibble is the label
                            // row modulo 16: code 2 on row 3 gives 0x23, while row 19 also gives
                            // 3.
                            int tempInt = (tempFirmIt.FirmwareCode << 4) + (infoPoint.PointLabel.CurrentLocation.Y) % 16;
                            sb.Append(charsInfo.ToHex(tempInt, 2));

                            switch (infoPoint.Type.Id) 
                            {
                                case PointTypeEnum.Date: //Date Info Point
                                    // A null result means no in-use preference 3 or no preference
                                    // point for it; CompileDateIP then keeps the point's own
                                    // format.
                                    IPoint infoPointFormat = FindPreference(3); //Get the Date or Time Appliciton Preference

                                    sb.Append(CompileDateIP(infoPoint, infoPointFormat));
                                    break;
                                case PointTypeEnum.Time: //DateAndTime Info Point
                                    sb.Append(CompileDateAndTimeIP(infoPoint));
                                    break;
                                case PointTypeEnum.Text: //Text Info Point
                                    sb.Append(CompileTextIP(infoPoint));
                                    break;
                                case PointTypeEnum.String: //String Info Point
                                    sb.Append(CompileStringIP(infoPoint));
                                    break;
                                default: //Generic Info Point (Numeric, Enum, ...)
                                    sb.Append(CompileGenericInfoPoint(infoPoint));
                                    break;
                            }
                        }

                        // we insert custom info point only inside Home Page
                        if (page.Type.Id == PageTypeEnum.Home)
                             sb.Append(CompileHomePageMenus());

                        (page as ICompilablePage).InfoPointStream = sb.ToString();

                    }
                }
            }
            // Returns null and sets no container area; the results exist only as the page streams.
            return null;
        }

        //----------------------------------------------------------------------------------------
        //          USEFUL METHODS
        //----------------------------------------------------------------------------------------
        private IPoint FindPreference(int prefId)
        {
            //find the prefId preference into the application preferences    
            IPreferencePointType preferences = ((IPreferencePointType)_application.Display.PointsInfo.GetPointType(PointTypeEnum.Preference));
            if (preferences != null)
            {
                // A preference that exists but is not in use ends the search with null. If the
                // preference type itself is missing, the folder scan below still runs.
                IPreference appPref = preferences.AvailablePreferences.Find(p => p.Id == prefId && p.InUse);
                if (appPref == null)
                    return null;
            }
            //and then for all preferences data point browse for the ones referring to the found preference  
            foreach(IFolder folder in _application.Folders)
            {
                // Only setpoint and user-format folders are searched, and the first matching point
                // found wins.
                if(folder.Type.Id == FolderTypeEnum.SETPOINT || folder.Type.Id == FolderTypeEnum.USER_FORMAT)
                {
                    foreach(IPage page in folder.Pages)
                    {
                        foreach(IPoint infoPoint in page.Points)
                        {
                            if(infoPoint.Type.Id == PointTypeEnum.Preference)
                            {
                                int refPrefId = (infoPoint.DataPoint as IPreferenceDataPoint).ReferencedItem.Id;
                                if(refPrefId == prefId)
                                    return infoPoint;
                            }
                        }
                    }
                }
            }
            return null;
        }


        //======================================================================================
        /// <summary>
        /// GetLog (Textual | XML)
        /// </summary>
        /// <param name="type">Log type</param>
        /// <returns>The string with the Log data follows the correct format requested.</returns>
        //======================================================================================
        public StringBuilder GetLog(eLogFormat type)
        {
            StringBuilder sb;
            if (_logEnabled)
            {
                if (type == eLogFormat.Txt)
                    sb = new StringBuilder("InfoPoint Area is included in PageArea");
                else
                    sb = new StringBuilder("<!-- InfoPoint Area is included in PageArea -->");
            }
            else
            {
                if (type == eLogFormat.Txt)
                    sb = new StringBuilder("InfoPoint Area Logger not enabled");
                else
                    sb = new StringBuilder("<!-- InfoPoint Area Logger not enabled -->");
            }

            return sb;
        }

        /// <summary>
        /// Writes a four-byte menu link for each menu-visible, non-virtual folder, up to
        /// MaxMenuItems; the order is the order of Folders.
        /// </summary>
        public string CompileHomePageMenus()
        {
            StringBuilder menuData = new StringBuilder();
            int validFolderCounter = 0;
            ICompilableCharactersInfo charInfo = _application.Display.CharactersInfo as ICompilableCharactersInfo;

            foreach(IFolder folder in _application.Folders)
            {
                if(folder.IsVisibleInMenu && validFolderCounter < _application.Display.FoldersInfo.MaxMenuItems && !folder.IsVirtual)
                {
                    int infoPointId = 0xA0; //Menu Info Point 
                    menuData.Append(charInfo.ToHex(infoPointId, 2));
                    // Relies on the folder Index set by FolderCompiler, so the folders have to be
                    // compiled before the pages.
                    menuData.Append(charInfo.ToHex(((folder as ICompilableFolder).Index), 2));
                    //The InfoPoint is 4 bytes long but the last two are not used in the case of a menu link
                    menuData.Append("00");
                    menuData.Append("00");
                    validFolderCounter++;
                }
            }
            return menuData.ToString();
        }

        public string CompileDateIP(IPoint point, IPoint dateFormat)
        {
            if (dateFormat != null) //User has put the InfoPoint DATE so Compile also a DateTime InfoPoint
            {
                // Sets the format on the point's data point, so it stays changed after this call.
                IEnumStatus app_format = (dateFormat.DataPoint as IPreferenceDataPoint).RenamedStatuses.Find(st => st.IsSelected);
                (point.DataPoint as IDateTimeDataPoint).FormatID = app_format.Value;
            }

            return CompileDateAndTimeIP(point);
        }

        public string CompileDateAndTimeIP(IPoint point)
        {
            //--------16 bytes--------
            //xxxxxxxx xxxxxxxx xxxxxxxx xxxxxxxx
            //|rptfmt| |offset |xxxp xxxe
            //where:    fmt = date and/or time format   p = path     e = editable r = row
            //          t = separator type              x = filler   o = obsolete      fmt used to be segment data  
            //p: if RadioButton READ_ONLY gets the value of the Read Only RadioButton
            //e: if Date Format obsolete is 0 otherwise gets the value of the Editable RadioButton    
            ICompilableCharactersInfo charInfo = _application.Display.CharactersInfo as ICompilableCharactersInfo;
            StringBuilder sb = new StringBuilder();

            IDateTimeDataPoint dataPoint = (IDateTimeDataPoint)point.DataPoint;

            sb.Append("00"); //byte used to store the row in DatePoints
            int tempInt;

            Location pLoc = point.PointLabel.CurrentLocation;
            // Packed into 16 bits: label column from bit 11, value column from bit 6 and separator
            // from bit 3; label column 2, value column 5 and separator 1 give 0x1000 + 0x140 + 0x8
            // = 0x1148.
            tempInt = (pLoc.X << 11) + (point.PointValueLabel.CurrentLocation.X << 6) + (dataPoint.SeparatorID << 3);

            if (point.Type.Id == PointTypeEnum.Date) //DATE popint : Editable field no more present into these points but a format field is    
                tempInt += (dataPoint.FormatID << 1) + (dataPoint.ReadOnly ? 0 : 1); //shift done now of 1 because the editable field is always OFF
            else //TIME or DATE+TIME points : Editable field no more present into these points but obsolete field is    
                tempInt += (dataPoint.ReadOnly ? 0 : 1) << 2; //shift done now of 2 due to the obsolete fixed field
            sb.Append(charInfo.ToHex(tempInt, 4));
            sb.Append((dataPoint as ICompile).GetOffset(eDBTableType.LANGUAGE_ITEMS_AREA));
            return sb.ToString();
        }


        public string CompileStringIP(IPoint point)
        {
            /*
             Offset	|	Size	|	Description
            ________________________________________________
               0		1 byte	|	Point Preference Label row | path to data point , where applicable
               1		1 byte	|	unused
               2		1 byte	|	Refer to appcommon.h: point structure definition for data type text string
               3		1 byte	|	unused
            */
            StringBuilder sb = new StringBuilder();
            ICompilableCharactersInfo charInfo = _application.Display.CharactersInfo as ICompilableCharactersInfo;

            //First : PointLabel Row
            sb.Append(charInfo.ToHex((point as IDisplayCompilableItem).Index, 2));
            //Second: unused so set to zero
            sb.Append("0000");
            return sb.ToString();
        }

        public string CompileTextIP(IPoint point)
        {
            /*
            Offset	|	Size	|	Description
            ________________________________________________
               0		2			Point data label
               2		2  byte	column	| row | segment data property
               4		1 byte		Language Item Offset
               5		2 byte		RTF Label Offset
            */
            StringBuilder sb = new StringBuilder();

            //First  : Point Data Label  column | row | = ppoint->data.text.width columns offset_x | offset_y | = 0
            int tempInt =point.PointLabel.CurrentLocation.X << 3;
            // The label column is shifted left by 3 into one byte, so only columns 0 to 31 fit.
            sb.Append((_application.Display.CharactersInfo as ICompilableCharactersInfo).ToHex(tempInt, 2));

            //Second : Language Item Offset
            sb.Append((point.DataPoint as ICompile).GetOffset(eDBTableType.LANGUAGE_ITEMS_AREA));

            return sb.ToString();
        }

        private string CompileGenericInfoPoint(IPoint point)
        {
            /*
            Offset |   Size    |   Description
            ___________________________________________________________
               0		2		xxxi iiii | iiii iiii   8 bit index of the device related to this InfoPoint 
               2		1 byte	x00o | oooo | or xxxr | rrrr |  o-> number of columns of the point (right aligned), r-> point row   
               3		1 byte	x00u | 000i or 00xr | r000 | u-> UoM column, i-> segment data input property, r-> point row
               4		1 byte	x00u | 000 o-> UoM stream index    
               5        1 byte bool which indicates if the point ha to be displayed aligned to the left or to the right
               6		1 byte	If Units Of Measure isn't a Character Offset it's a Stream Index so this Field gets the value 0xFF insted of the right Offset
               7        1 byte   Unused
         --> 8		x byte	segment data and units of measure streams
            */

            StringBuilder sb = new StringBuilder();
            ICompilableCharactersInfo charInfo = _application.Display.CharactersInfo as ICompilableCharactersInfo;

            //First : PointLabel Row   
            sb.Append(charInfo.ToHex((point as IDisplayCompilableItem).Index, 2));
            int constraint;
            // Data Label column offset_x 

            Location pLoc = point.PointLabel.CurrentLocation;
            // Same bit layout as the date-time word; the unit of measure column goes in from bit
            // 1, and only for numeric points.
            constraint = (pLoc.X << 11) + (point.PointValueLabel.CurrentLocation.X << 6);
            if (point is INumericPoint)
            {
                INumericPoint nPoint = point as INumericPoint;
                constraint += (nPoint.UoMLabel.CurrentLocation.X) << 1;
            }
            sb.Append(charInfo.ToHex(constraint, 4));

            return sb.ToString();
        }
    }
}
