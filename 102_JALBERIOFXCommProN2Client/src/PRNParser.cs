/*
 * Turns a PRN text file into an N2 profile. PRNHeader first consumes the project block. Then each
 * remaining line is compared with five section titles. The AI, BI, AO and BO sections are each
 * read by _BuildRegion as fixed-column rows up to a blank line. The parameters section is read to
 * the end of the file, and its rows are sorted by tag into ADF, ADI and BD lists. All parsing
 * happens in the constructor, which opens and closes the file. The reader _sr and the field line
 * carry the read position between helpers, so they only work when called in file order.
 */
using System;
using System.IO;
using System.Collections.Generic;

using JALBERIO.Common.Network.N2;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.FXCommProN2.Client;
using JALBERIO.FXCommProN2.Server.Interfaces;

namespace JALBERIO.FXCommProN2.Client
{
    public class PRNParser
    {
        /// <summary>
        /// Max value address for PRN Points
        /// </summary>
        private const ushort MAX_PRN_POINT_ADDRESS = 256;

        /// <summary>
        /// Each title must equal a whole line exactly, including its spacing, or the section is
        /// skipped.
        /// </summary>
        private const string ANALOG_INPUTS_SESSION_BEGINNING = "ANALOG INPUTS  (* Denotes OPERATOR-DEFINED AI)";
        private const string BINARY_INPUTS_SESSION_BEGINNING = "BINARY INPUTS  (* Denotes OPERATOR-DEFINED BI)";
        private const string ANALOG_OUTPUTS_SESSION_BEGINNING = "ANALOG OUTPUTS (* Denotes OPERATOR-DEFINED AO)";
        private const string BINARY_OUTPUTS_SESSION_BEGINNING = "BINARY OUTPUTS (* Denotes OPERATOR-DEFINED BO)";
        private const string PARAMETERS_SESSION_BEGINNING =     "PARAMETERS (* Denotes MONITOR ONLY Parameters)";
        
        /// <summary>
        /// Searched for in the line right after a title; if found, the section has no rows.
        /// </summary>
        private const string NONE = "(NONE)";
        /// <summary>
        /// Searched for in a section's column-heading row. The offset where each is found is the
        /// start column of that field in every data row.
        /// </summary>
        private const string UNITS = "Units";
        private const string KEY = "Key";

        /// <summary>
        /// The current line, shared by _BuildProfile and _BuildRegion; each reads past what the
        /// other left.
        /// </summary>
        private string line;

        private IPRNHeader _header;
        private List<ICommProN2Region> _regions;

        private StreamReader _sr;

        private PRNRegion _region;
        /// <summary>
        /// Stays null when the single-argument constructor is used; it is passed to every point and
        /// to the profile.
        /// </summary>
        private string _deviceAddress;

        private string _fileName;

        private ICommProN2ValueProvider _valueProvider;
        
        public PRNParser(string PRNpath)
        {
            _fileName = PRNpath;

            // No value provider is given, so the points get no type or value.

            _BuildProfile(null, _fileName);
        }

        public PRNParser(ICommProN2ValueProvider valueProvider, string DeviceAddress, string PRNpath)
        {
            _valueProvider = valueProvider;

            _deviceAddress = DeviceAddress;

            _fileName = PRNpath;

            _BuildProfile(valueProvider, PRNpath);
        }

        /// <summary>
        /// Returns null when no region was built. Otherwise the profile receives this parser's
        /// header and the same region list object, not a copy.
        /// </summary>
        public ICommProN2Profile GetPRNProfile4CommPro()
        {
            if (_regions.Count > 0)
            {
                return (ICommProN2Profile)new PRNProfile(_deviceAddress, _header, _regions);
            }
            else
                return null;
        }

        private void _BuildProfile(ICommProN2ValueProvider valueProvider, string PRNpath)
        {
            // The file is read front to back only once, and the reader is closed at the end of
            // _BuildProfile.
            _sr = new StreamReader(PRNpath);

            // The header constructor advances _sr past the project block, so section scanning
            // starts after it.
            _header = (IPRNHeader)new PRNHeader(_sr);
            // Seven is the number of region kinds that can be added: AI, BI, AO, BO, ADF, ADI and
            // BD.
            _regions = new List<ICommProN2Region>(7);

            // Lines that match no title are read and dropped. The loop stops when the stream is
            // exhausted.
            do
            {
                line = _sr.ReadLine();
                switch (line)
                {
                    case ANALOG_INPUTS_SESSION_BEGINNING:
                        _BuildRegion((int)eN2Type.Region_1);
                        break;

                    case BINARY_INPUTS_SESSION_BEGINNING:
                        _BuildRegion((int)eN2Type.Region_2);
                        break;

                    case ANALOG_OUTPUTS_SESSION_BEGINNING:
                        _BuildRegion((int)eN2Type.Region_3);
                        break;

                    case BINARY_OUTPUTS_SESSION_BEGINNING:
                        _BuildRegion((int)eN2Type.Region_4);
                        break;

                    case PARAMETERS_SESSION_BEGINNING:

                        // One list per parameter region. Each becomes a region only if it ends up
                        // non-empty.
                        List<ICommProN2Point> pointsADF = new List<ICommProN2Point>(MAX_PRN_POINT_ADDRESS);
                        List<ICommProN2Point> pointsADI = new List<ICommProN2Point>(MAX_PRN_POINT_ADDRESS);
                        List<ICommProN2Point> pointsBD = new List<ICommProN2Point>(MAX_PRN_POINT_ADDRESS);

                        //go to next line
                        line = _sr.ReadLine();

                        //validation
                        if (line.Contains(NONE) == false)
                        {

                            // Zero means no Key column was found; it is only used when hasKey is
                            // true.
                            int KeyPosition = 0;

                            // This is the column-heading row, two lines below the title.
                            line = _sr.ReadLine();

                            bool hasUoM = false;
                            bool hasKey = false;

                            if (_HasUoMColumn(line))
                            {
                                hasUoM = true;
                                // The offset returned here is discarded; it is taken again below.
                                _GetUoMColumnPosition(line);
                            }

                            if (_HasKeyColumn(line))
                            {
                                hasKey = true;
                                KeyPosition = _GetKeyColumnPosition(line);
                            }

                            if (hasUoM)
                            {
                                int UoMPosition = _GetUoMColumnPosition(line);

                                // Skips the one line between the heading row and the first data
                                // row.
                                _sr.ReadLine();
                                do
                                {
                                    line = _sr.ReadLine();

                                    // Every remaining line of the file is tried, and only lines
                                    // that pass the point test become points, so blank or text
                                    // lines inside the section are skipped.
                                    if (_IsPRNPoint(line))
                                    {
                                        PRNPoint point;

                                        if (hasKey)
                                        {
                                            point = new PRNPoint(line, UoMPosition, KeyPosition, _deviceAddress, valueProvider);
                                        }
                                        else
                                        {
                                            point = new PRNPoint(line, UoMPosition, _deviceAddress, valueProvider);
                                        }

                                        // A row tagged with something other than ADF, ADI or BD
                                        // gets no parameter region here; only _Add2OtherRegions
                                        // can place it.
                                        switch (point.RegionName)
                                        {
                                            case "ADF":

                                                point.SetRegionIndex((int)eN2Type.Region_5);

                                                pointsADF.Add(point as ICommProN2Point);
                                                break;

                                            case "ADI":

                                                point.SetRegionIndex((int)eN2Type.Region_6);

                                                pointsADI.Add(point as ICommProN2Point);
                                                break;

                                            case "BD":

                                                point.SetRegionIndex((int)eN2Type.Region_7);

                                                pointsBD.Add(point as ICommProN2Point);
                                                break;
                                        }

                                        // The ADF, ADI and BD regions are not yet in _regions at
                                        // this point. This call can only match regions built from
                                        // earlier sections, for example AI for a row tagged AI. On
                                        // a match, the point's region index is reset to that
                                        // region's.
                                        _Add2OtherRegions(point);
                                    }
                                } while (_sr.EndOfStream == false);
                            }
                            else
                            {
                                _sr.ReadLine();
                                do
                                {
                                    line = _sr.ReadLine();

                                    if (_IsPRNPoint(line))
                                    {
                                        PRNPoint point = new PRNPoint(line, _deviceAddress, valueProvider);

                                        switch (point.RegionName)
                                        {
                                            case "ADF":

                                                point.SetRegionIndex((int)eN2Type.Region_5);

                                                pointsADF.Add(point as ICommProN2Point);
                                                break;

                                            case "ADI":
                                                point.SetRegionIndex((int)eN2Type.Region_6);

                                                pointsADI.Add(point as ICommProN2Point);
                                                break;

                                            case "BD":
                                                point.SetRegionIndex((int)eN2Type.Region_7);

                                                pointsBD.Add(point as ICommProN2Point);
                                                break;
                                        }

                                        _Add2OtherRegions(point);
                                    }
                                } while (_sr.EndOfStream == false);
                            }
                        }

                        //region analog points floating
                        if (pointsADF.Count > 0)
                        {
                            // Regions are appended in the order ADF, ADI, BD, after any regions
                            // built from earlier sections.
                            _region = new PRNRegion((int)eN2Type.Region_5, pointsADF);
                            _regions.Add(_region as ICommProN2Region);
                        }

                        //region analog points integer
                        if (pointsADI.Count > 0)
                        {
                            _region = new PRNRegion((int)eN2Type.Region_6, pointsADI);
                            _regions.Add(_region as ICommProN2Region);
                        }

                        //region binary points
                        if (pointsBD.Count > 0)
                        {
                            _region = new PRNRegion((int)eN2Type.Region_7, pointsBD);
                            _regions.Add(_region as ICommProN2Region);
                        }

                        break;
                }
            } while (_sr.EndOfStream == false);

            _sr.Close();
        }


        private bool _HasUoMColumn(string line)
        {
            // A plain substring test, so "Units" anywhere in the heading row counts.
            return line.Contains(UNITS);
        }

        private bool _HasKeyColumn(string line)
        {
            return line.Contains(KEY);
        }

        private int _GetUoMColumnPosition(string line)
        {
            return line.IndexOf(UNITS);
        }

        private int _GetKeyColumnPosition(string line)
        {
            return line.IndexOf(KEY);
        }

        /// <summary>
        /// A row counts as a point if it contains any of the seven tags anywhere. It also needs
        /// characters 8 to 17 to parse as a number no greater than 256. The first tag found decides
        /// the result. A row shorter than 18 characters, or non-numeric text there, throws inside
        /// the try and gives false. For example, a row with "AI" and "       5  " at that offset
        /// gives true; one with "300" gives false.
        /// </summary>
        private bool _IsPRNPoint(string line)
        {
            string[] regions = { "AI", "BI", "AO", "BO", "ADF", "ADI", "BD" };

            foreach (string row in regions)
            {
                if (line.Contains(row))
                {
                    try
                    {
                        if (Convert.ToSingle(line.Substring(8, 10).Trim()) <= MAX_PRN_POINT_ADDRESS)
                        {
                            return true;
                        }
                        else
                        {
                            return false;
                        }
                    }
                    catch
                    {
                        return false;
                    }
                }
            }

            return false;
        }

        /// <summary>
        /// Expects _sr right after a section title. It reads the "(NONE)" check line, then the
        /// heading row, skips one line, and tests the first data row. The region is created only if
        /// that first row is a point. _ReadPoints then consumes rows up to and including the next
        /// blank line. n is the region index and also selects the tag in PRNRegion.
        /// </summary>
        private void _BuildRegion(int n)
        {
            int UoMPosition = 0;
            int KeyPosition = 0;

            bool hasUoM = false;
            bool hasKey = false;

            line = _sr.ReadLine();

            //validation
            if (line.Contains(NONE) == false)
            {
                //go to coluns row
                line = _sr.ReadLine();

                if (_HasUoMColumn(line))
                {
                    hasUoM = true;
                    UoMPosition = _GetUoMColumnPosition(line);
                }

                if (_HasKeyColumn(line))
                {
                    hasKey = true;
                    KeyPosition = _GetKeyColumnPosition(line);
                }

                // The Key column only matters when there is a Units column, because the unit field
                // is cut off before it.
                if (hasUoM)
                {
                    _sr.ReadLine();
                    line = _sr.ReadLine();

                    if (_IsPRNPoint(line))
                    {
                        if (hasKey)
                        {
                            _region = new PRNRegion(n, _ReadPoints(line, UoMPosition, KeyPosition, n));
                        }
                        else
                        {
                            _region = new PRNRegion(n, _ReadPoints(line, UoMPosition, n));
                        }

                        _regions.Add(_region as ICommProN2Region);
                    }
                }
                else
                {
                    _sr.ReadLine();
                    line = _sr.ReadLine();

                    if (_IsPRNPoint(line))
                    {
                        _region = new PRNRegion(n, _ReadPoints(line, n));
                        _regions.Add(_region as ICommProN2Region);
                    }
                }
            }
        }


        /// <summary>
        /// Appends the point to each existing region whose tag equals the point's region name, and
        /// sets the point's region index to that region's. This can replace an index set just
        /// before the call.
        /// </summary>
        private void _Add2OtherRegions(PRNPoint point)
        {
            foreach (PRNRegion region in _regions)
            {
                if (region.Name == point.RegionName)
                {
                    point.SetRegionIndex((int)region.Index);
                    region.Add(point);
                }
            }
        }

        /// <summary>
        /// The first row arrives already read. Each row becomes a point with the given region
        /// index, and the loop reads the next row until one is empty after trimming. That blank
        /// line is consumed. Rows here are not checked with _IsPRNPoint. This overload reads no
        /// unit column.
        /// </summary>
        private List<ICommProN2Point> _ReadPoints(string line, int regionIndex)
        {
            List<ICommProN2Point> points = new List<ICommProN2Point>();

            while (true)
            {
                if (line.Trim().Length == 0)
                {
                    break;
                }

                PRNPoint point = new PRNPoint(line, _deviceAddress, _valueProvider);

                point.SetRegionIndex(regionIndex);

                points.Add(point as ICommProN2Point);
                line = _sr.ReadLine();
            }

            return points;
        }

        /// <summary>
        /// Same as the overload above, but each point also reads its unit from the Units column up
        /// to the end of the row.
        /// </summary>
        private List<ICommProN2Point> _ReadPoints(string line, int UoMposition, int regionIndex)
        {
            List<ICommProN2Point> points = new List<ICommProN2Point>();

            while (true)
            {
                if (line.Trim().Length == 0)
                {
                    break;
                }

                PRNPoint point = new PRNPoint(line, UoMposition, _deviceAddress, _valueProvider);

                point.SetRegionIndex(regionIndex);

                points.Add(point as ICommProN2Point);
                line = _sr.ReadLine();
            }

            return points;
        }

        /// <summary>
        /// Same again, but each unit is cut off before the Key column.
        /// </summary>
        private List<ICommProN2Point> _ReadPoints(string line, int UoMposition, int KeyPosition, int regionIndex)
        {
            List<ICommProN2Point> points = new List<ICommProN2Point>();

            while (true)
            {
                if (line.Trim().Length == 0)
                {
                    break;
                }

                PRNPoint point = new PRNPoint(line, UoMposition, KeyPosition, _deviceAddress, _valueProvider);

                point.SetRegionIndex(regionIndex);

                points.Add(point as ICommProN2Point);
                line = _sr.ReadLine();
            }

            return points;
        }
    }
}
