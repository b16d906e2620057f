/*
 * Reads a PRN text file once, when the object is built, and turns it into a header plus a list of
 * point regions that GetPRNProfile wraps into a profile. The constructor opens a StreamReader and
 * lets PRNHeader read from it. It then scans line by line for exact section headings: AI, BI, AO
 * and BO sections go through _BuildRegion, while the PARAMETERS section is split inline into ADF,
 * ADI and BD lists by each point's RegionName. The reader and the field line are shared by all the
 * private methods, so each call carries on from wherever the previous one left the stream. The
 * Units and Key offsets in a section's column heading line are passed to PRNPoint to cut each data
 * row.
 */
using System;
using System.Collections.Generic;
using JALBERIO.Common.Network.N2;
using System.IO;

namespace JALBERIO.FX.Profiles.N2
{
    public class PRNParser : IPRNParser
    {
        /// <summary>
        /// The switch in _BuildProfile compares these headings with whole lines, so spacing and
        /// case must match exactly; a heading with extra or missing spaces is treated as an
        /// ordinary line and ignored.
        /// </summary>
        private const string ANALOG_INPUTS_SESSION_BEGINNING = "ANALOG INPUTS  (* Denotes OPERATOR-DEFINED AI)";
        private const string BINARY_INPUTS_SESSION_BEGINNING = "BINARY INPUTS  (* Denotes OPERATOR-DEFINED BI)";
        private const string ANALOG_OUTPUTS_SESSION_BEGINNING = "ANALOG OUTPUTS (* Denotes OPERATOR-DEFINED AO)";
        private const string BINARY_OUTPUTS_SESSION_BEGINNING = "BINARY OUTPUTS (* Denotes OPERATOR-DEFINED BO)";
        private const string PARAMETERS_SESSION_BEGINNING = "PARAMETERS (* Denotes MONITOR ONLY Parameters)";

        /// <summary>
        /// When this appears on the line right after a section heading, the section has no points.
        /// </summary>
        private const string NONE = "(NONE)";
        /// <summary>
        /// Column titles searched for in a section's column heading line; their character offsets
        /// become the cut positions passed to PRNPoint.
        /// </summary>
        private const string UNITS = "Units";
        private const string KEY = "Key";

        /// <summary>
        /// Most recent line read from _sr; _BuildProfile and _BuildRegion both read into it and
        /// advance the same reader.
        /// </summary>
        private string line;
        private IPRNHeader _header;
        private PRNRegion _region;
        /// <summary>
        /// Holds regions in the order their sections were found; a section adds a region only when
        /// it yields at least one point.
        /// </summary>
        private List<IPRNRegion> _regions = null;
        private StreamReader _sr = null;
        private string _fileName = null;

        /// <summary>
        /// All parsing happens here, so a missing or unreadable file raises from the constructor
        /// rather than from GetPRNProfile.
        /// </summary>
        public PRNParser(string PRNFilePath)
        {
            _fileName = PRNFilePath;
            _BuildProfile(_fileName);
        }

        #region Public Implementation of IPRNParser Interface

        public IPRNProfile GetPRNProfile()
        {
            // A file with no point-bearing sections yields null rather than an empty profile.
            if (_regions.Count > 0)
            {
                return new PRNProfile(_header, _regions);
            }
            else
            {
                return null;
            }
        }

        #endregion

        #region Non-public (private) Methods

        private void _BuildProfile(string PRNpath)
        {
            #region Create the StreamReader to read PRN file

            _sr = new StreamReader(PRNpath);
            
            #endregion

            #region Build PRN Header

            // PRNHeader is given the open reader, so any lines it consumes are not seen by the
            // section scan below.
            _header = new PRNHeader(_sr);
            
            #endregion

            #region Initialize Regions list

            // The Profile will have, by default, 7 regions
            _regions = new List<IPRNRegion>(7);

            #endregion

            #region read file until end of stream

            // Lines before any known heading, and rows left over after _BuildRegion returns, fall
            // to the default case and are skipped.
            do
            {
                line = _sr.ReadLine();
                switch (line)
                {
                    case ANALOG_INPUTS_SESSION_BEGINNING:
                        _BuildRegion((int)ePRNRegionIndex.AI);
                        break;
                    case BINARY_INPUTS_SESSION_BEGINNING:
                        _BuildRegion((int)ePRNRegionIndex.BI);
                        break;
                    case ANALOG_OUTPUTS_SESSION_BEGINNING:
                        _BuildRegion((int)ePRNRegionIndex.AO);
                        break;
                    case BINARY_OUTPUTS_SESSION_BEGINNING:
                        _BuildRegion((int)ePRNRegionIndex.BO);
                        break;
                    case PARAMETERS_SESSION_BEGINNING:
                        // Parameters of all three kinds share one table, so they are sorted into
                        // separate lists here and turned into regions only after the whole table
                        // is read.
                        List<IPRNPoint> ADF = new List<IPRNPoint>(255);
                        List<IPRNPoint> ADI = new List<IPRNPoint>(255);
                        List<IPRNPoint> BD = new List<IPRNPoint>(255);

                        // If this line holds (NONE), no rows are read and the three lists stay
                        // empty, so no parameter region is added.
                        line = _sr.ReadLine(); // Dummy Line
                        if (!line.Contains(NONE))
                        {
                            // This is the column heading line, which is checked for Units and Key.
                            line = _sr.ReadLine(); // Reach the END

                            #region Check UoM and Key column
                            int keyColumnPos = 0;
                            bool hasUoMcolumn = false;
                            bool hasKeycolumn = false;
                            if (_HasUoMColumn(line))
                            {
                                hasUoMcolumn = true;
                                _GetUoMColumnPosition(line);
                            }
                            if (_HasKeyColumn(line))
                            {
                                hasKeycolumn = true;
                                keyColumnPos = _GetKeyColumnPosition(line);
                            }
                            #endregion

                            // With a Units column, each row is cut at that offset, and also at the
                            // Key offset when one exists; otherwise the whole row goes to the
                            // one-argument PRNPoint constructor.
                            if (hasUoMcolumn)
                            {
                                int UoMcolumnPos = _GetUoMColumnPosition(line);
                                _sr.ReadLine(); // Dummy Line

                                #region Group PRN points in the corresponding regions
                                // Unlike _ReadPoints, this loop runs to the end of the file rather
                                // than stopping at a blank line, so it skips blank and non-point
                                // lines, and the outer loop ends right after it.
                                do
                                {
                                    line = _sr.ReadLine();
                                    if (_IsPRNPoint(line))
                                    {
                                        PRNPoint point;
                                        if (hasKeycolumn)
                                        {
                                            point = new PRNPoint(line, UoMcolumnPos, keyColumnPos);
                                        }
                                        else
                                        {
                                            point = new PRNPoint(line, UoMcolumnPos);
                                        }

                                        // A point whose RegionName is none of these three is still
                                        // offered to existing regions below, but joins no
                                        // parameter list.
                                        switch (point.RegionName)
                                        {
                                            case "ADF":
                                                point.SetRegionIndex((int)ePRNRegionIndex.ADF);
                                                ADF.Add(point);
                                                break;
                                            case "ADI":
                                                point.SetRegionIndex((int)ePRNRegionIndex.ADI);
                                                ADI.Add(point);
                                                break;
                                            case "BD":
                                                point.SetRegionIndex((int)ePRNRegionIndex.BD);
                                                BD.Add(point);
                                                break;
                                        }
                                        // Also appends the point to every region already in
                                        // _regions whose Name equals its RegionName, for example
                                        // one built from an input or output section read earlier.
                                        _Add2OtherRegions(point);
                                    }
                                }
                                while (!_sr.EndOfStream); // Last point is followed by an Empty Line, which indicates the End of Parameters Session 
                                #endregion

                            }
                            else
                            {
                                _sr.ReadLine(); // Dummy Line

                                #region Group PRN points in the corresponding regions
                                do
                                {
                                    line = _sr.ReadLine();
                                    if (_IsPRNPoint(line))
                                    {
                                        PRNPoint point = new PRNPoint(line);

                                        switch (point.RegionName)
                                        {
                                            case "ADF":
                                                point.SetRegionIndex((int)ePRNRegionIndex.ADF);
                                                ADF.Add(point);
                                                break;
                                            case "ADI":
                                                point.SetRegionIndex((int)ePRNRegionIndex.ADI);
                                                ADI.Add(point);
                                                break;
                                            case "BD":
                                                point.SetRegionIndex((int)ePRNRegionIndex.BD);
                                                BD.Add(point);
                                                break;
                                        }
                                        _Add2OtherRegions(point);
                                    }
                                }
                                while (!_sr.EndOfStream); // Last point is followed by an Empty Line, which indicates the End of Parameters Session 
                                #endregion
                            }
                        }

                        // Parameter regions are appended after any earlier sections, in the fixed
                        // order ADF, ADI, BD, and only when non-empty.
                        if (ADF.Count > 0)
                        {
                            _region = new PRNRegion((int)ePRNRegionIndex.ADF, ADF);
                            _regions.Add(_region);
                        }
                        if (ADI.Count > 0)
                        {
                            _region = new PRNRegion((int)ePRNRegionIndex.ADI, ADI);
                            _regions.Add(_region);
                        }
                        if (BD.Count > 0)
                        {
                            _region = new PRNRegion((int)ePRNRegionIndex.BD, BD);
                            _regions.Add(_region);
                        }

                        break;
                    default:
                        break;
                }
            }
            while (!_sr.EndOfStream);

            #endregion

            // Close the file stream
            _sr.Close();
        }

        private bool _HasUoMColumn(string line)
        {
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
        /// A line counts as a point when it contains one of the seven type codes and its characters
        /// 8 to 17, trimmed, parse as a number below 255 using the current culture. For example, a
        /// row with "  12      " in that field gives 12 and passes. A line shorter than 18
        /// characters makes Substring throw, which is caught and returns false. A failed parse
        /// returns false at once, without trying the remaining codes.
        /// </summary>
        private bool _IsPRNPoint(string line)
        {
            string[] segmentTypes = new string[7] { "AI", "BI", "AO", "BO", "ADF", "ADI", "BD" };

            foreach (string type in segmentTypes)
            {
                if (line.Contains(type))
                {
                    try
                    {
                        if (Convert.ToSingle(line.Substring(8, 10).Trim()) < 255f)
                            return true;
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
        /// Reads one input or output section whose heading was just matched; n is the region index
        /// given to the region and to every point in it. The layout expected after the heading is:
        /// a line that is either (NONE) or skipped, the column heading line, one more skipped line,
        /// then data rows up to a blank line.
        /// </summary>
        private void _BuildRegion(int n)
        {
            int UoMcolumnPos = 0;
            int keyColumnPos = 0;
            bool hasUoMcolumn = false;
            bool hasKeycolumn = false;

            line = _sr.ReadLine(); // Dummy line
            if (!line.Contains(NONE))
            {
                line = _sr.ReadLine(); // Reach the END
                
                #region Check UoM and Key column
                if (_HasUoMColumn(line))
                {
                    hasUoMcolumn = true;
                    UoMcolumnPos = _GetUoMColumnPosition(line);
                }
                if (_HasKeyColumn(line))
                {
                    hasKeycolumn = true;
                    keyColumnPos = _GetKeyColumnPosition(line);
                }
                #endregion

                if (hasUoMcolumn)
                {
                    _sr.ReadLine();  // Dummy line
                    line = _sr.ReadLine();

                    // Only the first row is tested. If it is not a point, the section adds no
                    // region, and its remaining rows are left for the outer scan, which ignores
                    // them.
                    if (_IsPRNPoint(line))
                    {
                        if (hasKeycolumn)
                        {
                            // The Key offset is used only together with Units; a Key column
                            // without a Units column is located but never passed on.
                            _region = new PRNRegion(n, _ReadPoints(line, UoMcolumnPos, keyColumnPos, n));
                        }
                        else
                        {
                            _region = new PRNRegion(n, _ReadPoints(line, UoMcolumnPos, n));
                        }
                        _regions.Add(_region);
                    }
                    else
                    {
                        // Void region: there is no point defined
                        // Do nothing here
                    }
                }
                else
                {
                    _sr.ReadLine();  // Dummy line
                    line = _sr.ReadLine();

                    if (_IsPRNPoint(line))
                    {
                        _region = new PRNRegion(n, _ReadPoints(line, n));
                        _regions.Add(_region);
                    }
                    else
                    {
                        // Void region: there is no point defined
                        // Do nothing here
                    }

                    
                }
            }
            else
            {
                // Void region: the "(NONE)" string is flagging the absence of points in the region
                // Do nothing here
            }
        }

        /// <summary>
        /// Compares each region's Name with the point's RegionName, so a point is added to several
        /// regions if more than one shares that name.
        /// </summary>
        private void _Add2OtherRegions(PRNPoint point)
        {
            foreach (PRNRegion region in _regions)
            {
                if (region.Name == point.RegionName)
                {
                    region.Add(point);
                }
            }
        }

        /// <summary>
        /// The caller has already read and tested the first row. Every following line becomes a
        /// point until the end of the stream (null) or a whitespace-only line, which is consumed
        /// and ends the section.
        /// </summary>
        private List<IPRNPoint> _ReadPoints(string line, int regionIndex)
        {
            List<IPRNPoint> points = new List<IPRNPoint>();
            
            while (true)
            {
                if (line == null || line.Trim().Length == 0) break;

                PRNPoint point = new PRNPoint(line);
                point.SetRegionIndex(regionIndex);
                points.Add(point);

                line = _sr.ReadLine();
            }

            return points;
        }
        
        /// <summary>
        /// Same loop as the two-argument version, but each row is cut at the Units column offset
        /// found in the heading line.
        /// </summary>
        private List<IPRNPoint> _ReadPoints(string line, int UoMposition, int regionIndex)
        {
            List<IPRNPoint> points = new List<IPRNPoint>();

            while (true)
            {
                if (line == null || line.Trim().Length == 0) break;

                PRNPoint point = new PRNPoint(line, UoMposition);
                point.SetRegionIndex(regionIndex);
                points.Add(point);

                line = _sr.ReadLine();
            }

            return points;
        }

        /// <summary>
        /// Same loop again, passing both the Units and Key column offsets to PRNPoint.
        /// </summary>
        private List<IPRNPoint> _ReadPoints(string line, int UoMposition, int KeyPosition, int regionIndex)
        {
            List<IPRNPoint> points = new List<IPRNPoint>();

            while (true)
            {
                if (line == null || line.Trim().Length == 0) break;

                PRNPoint point = new PRNPoint(line, UoMposition, KeyPosition);
                point.SetRegionIndex(regionIndex);
                points.Add(point);

                line = _sr.ReadLine();
            }

            return points;
        }

        #endregion
    }
}
