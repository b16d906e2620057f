/*
 * Writes a fixed-width text report of an N2 profile. Callers set the header values through
 * write-only properties, then call Write, which creates the file named by FileName and emits the
 * project block, two empty sections, the AI, BI, AO and BO tables, and one combined parameters
 * table. Each table method asks the profile for one eN2Type region and hands it to pWritePoints,
 * which sorts its points by ObjectNumber and prints one padded line per point on the network. The
 * column offsets written here are the ones PRNPoint reads back, and the Engineering Units line is
 * the one PRNHeader parses, so layout changes must be made on both sides.
 */
namespace JALBERIO.FX.Profiles.N2
{
    using System;
    using System.Collections.Generic;
    using System.IO;

    using JALBERIO.Common.Items;
    using JALBERIO.Common.Network.N2;
    using JALBERIO.Common.Types;
    using JALBERIO.Common.UoM;

    public class PRNBuilder : IPRNBuilder
    {
        /// <summary>
        /// Sentinel ObjectNumber for a point without an address; pWritePoints throws
        /// InvalidDataException when it meets one. Being UInt16.MaxValue it sorts last, so every
        /// other point line of that region is already written when the throw happens.
        /// </summary>
        public const UInt16 K_INVALID_N2_POINT = 65535;
        private String m_strFileName = "";
        private String m_strDeviceGroup = "";
        private String m_strDeviceName = "";
        private String m_strOperatorName = "";
        private String m_strJobName = "";
        private String m_strApplicationGroup = "";
        private String m_strApplicationName = "";
        /// <summary>
        /// Chooses both the Metric or English text of the Engineering Units line and which
        /// UnitsOfMeasures entry supplies each numeric point's unit label; left unset it holds the
        /// enum's zero value.
        /// </summary>
        private eMeasureSystem m_eEngineeringUnits;
        /// <summary>
        /// Source of every region printed; when null, each point section prints (NONE) instead of a
        /// table.
        /// </summary>
        private IN2Profile m_oN2Profile;


        internal PRNBuilder( IN2Profile oN2Profile) : base()
        {
            this.m_oN2Profile = oN2Profile;
        }

        public String FileName
        {
            set { this.m_strFileName = value; ; }
        }

        public String DeviceGroup
        {
            set { this.m_strDeviceGroup = value; ; }
        }

        public String DeviceName
        {
            set { this.m_strDeviceName = value; ; }
        }

        public String OperatorName
        {
            set { this.m_strOperatorName = value; ; }
        }

        public String JobName
        {
            set { this.m_strJobName = value; ; }
        }

        public String ApplicationGroup
        {
            set { this.m_strApplicationGroup = value; ; }
        }

        public String ApplicationName
        {
            set { this.m_strApplicationName = value; ; }
        }

        public eMeasureSystem MeasureSystem
        {
            set { this.m_eEngineeringUnits = value; ; }
        }

        /// <summary>
        /// Returns false without touching the disk when FileName is empty; otherwise creates or
        /// overwrites that file and returns true once every section is written. Errors from opening
        /// the file or from a section, such as an invalid or duplicate point address, propagate as
        /// exceptions rather than a false result, and the using block still closes the file,
        /// leaving what was written so far.
        /// </summary>
        public bool Write()
        {
            bool result = false;

            if (m_strFileName != "") 
            {
                using (StreamWriter fileOutput = new StreamWriter(m_strFileName)) 
                {
                    DateTime timeNow = DateTime.Now;

                    fileOutput.WriteLine("STANDARD CONFIGURATION PRINT - SHORT FORM");
                    fileOutput.WriteLine("----------------------------------------");
                    fileOutput.WriteLine("");

                    fileOutput.WriteLine("PROJECT INFORMATION");
                    fileOutput.WriteLine("   Configuration File : " + m_strFileName);
                    // Stamps the date Write runs, not a stored value; the / in the pattern becomes
                    // the current culture's date separator.
                    fileOutput.WriteLine("   Configuration date : " + timeNow.ToString("MM/dd/yyyy"));
                    fileOutput.WriteLine("   Operator Name      : " + m_strOperatorName);
                    fileOutput.WriteLine("   Job Name           : " + m_strJobName);
                    // Only SI yields Metric; every other measure system prints English. PRNHeader
                    // keeps only the first word after the colon, so this text reads back as Metric
                    // or English.
                    fileOutput.WriteLine("   Engineering Units  : " + (m_eEngineeringUnits == eMeasureSystem.SI ? "Metric (Degrees C)" : "English (Degrees F)"));
                    fileOutput.WriteLine("   Device Group       : " + m_strDeviceGroup);
                    fileOutput.WriteLine("   Device Name        : " + m_strDeviceName);
                    fileOutput.WriteLine("   Application Group  : " + m_strApplicationGroup);
                    fileOutput.WriteLine("   Application Name   : " + m_strApplicationName); 
                    fileOutput.WriteLine("");
                    fileOutput.WriteLine("");

                    fileOutput.WriteLine("QUESTION AND ANSWER SESSION");
                    fileOutput.WriteLine("---------------------------");
                    fileOutput.WriteLine("(NONE)");
                    fileOutput.WriteLine("");

                    fileOutput.WriteLine("SIDELOOP DEFINITION");
                    fileOutput.WriteLine("-------------------");
                    fileOutput.WriteLine("(NONE)");
                    fileOutput.WriteLine("");

                    // Sections follow a fixed order, AI, BI, AO, BO then parameters, matching
                    // region numbers 1 to 7 that PRNRegion maps to the same tags.
                    pWriteRegionAI(fileOutput);
                    pWriteRegionBI(fileOutput);
                    pWriteRegionAO(fileOutput);
                    pWriteRegionBO(fileOutput);
                    pWriteParameters(fileOutput);

                    result = true;
                }
            }

            return result;
        }// Write

        /// <summary>
        /// Prints the AI table from Region_1. (NONE) is written for three distinct cases: no
        /// profile, no such region, or a region with zero points; every branch ends with the same
        /// two blank lines so the next heading is separated the same way.
        /// </summary>
        private void pWriteRegionAI(StreamWriter fileOutput)
        {
            fileOutput.WriteLine("ANALOG INPUTS  (* Denotes OPERATOR-DEFINED AI)");

            if (m_oN2Profile != null) 
            {
                IN2Region region = m_oN2Profile.GetN2Region(eN2Type.Region_1);

                if (region != null) 
                {
                    if (region.NumberOfPoints > 0) 
                    {
                        // The dash row widths 5, 7, 24 and 10 equal the PadRight widths used in
                        // pWritePoints, so the labels sit over their columns.
                        fileOutput.WriteLine("  Point  Point");
                        fileOutput.WriteLine("  Type   Address   Long Name                  Short Name   Units             ");
                        fileOutput.WriteLine("  -----  -------   ------------------------   ----------   ------            ");
                        this.pWritePoints(fileOutput, region);
                    } 
                    else 
                    {
                        fileOutput.WriteLine("(NONE)");
                    }
                } 
                else 
                {
                    fileOutput.WriteLine("(NONE)");
                }
            } 
            else 
            {
                fileOutput.WriteLine("(NONE)");
            }

            fileOutput.WriteLine("");
            fileOutput.WriteLine("");
        }// pWriteRegionAI

        /// <summary>
        /// Same structure as pWriteRegionAI, reading Region_2 under the BI heading.
        /// </summary>
        private void pWriteRegionBI(StreamWriter fileOutput)
        {
            fileOutput.WriteLine("BINARY INPUTS  (* Denotes OPERATOR-DEFINED BI)");

            if (m_oN2Profile != null) 
            {
                IN2Region region = m_oN2Profile.GetN2Region(eN2Type.Region_2);

                if (region != null) 
                {
                    if (region.NumberOfPoints > 0) 
                    {
                        fileOutput.WriteLine("  Point  Point");
                        fileOutput.WriteLine("  Type   Address   Long Name                  Short Name   Units             ");
                        fileOutput.WriteLine("  -----  -------   ------------------------   ----------   ------            ");
                        this.pWritePoints(fileOutput, region);
                    } 
                    else 
                    {
                        fileOutput.WriteLine("(NONE)");
                    }
                } 
                else 
                {
                    fileOutput.WriteLine("(NONE)");
                }
            } 
            else 
            {
                fileOutput.WriteLine("(NONE)");
            }

            fileOutput.WriteLine("");
            fileOutput.WriteLine("");
        }// pWriteRegionBI

        /// <summary>
        /// Same structure as pWriteRegionAI, reading Region_3 under the AO heading.
        /// </summary>
        private void pWriteRegionAO(StreamWriter fileOutput)
        {
            fileOutput.WriteLine("ANALOG OUTPUTS (* Denotes OPERATOR-DEFINED AO)");

            if (m_oN2Profile != null) 
            {
                IN2Region region = m_oN2Profile.GetN2Region(eN2Type.Region_3);

                if (region != null) 
                {
                    if (region.NumberOfPoints > 0) 
                    {
                        fileOutput.WriteLine("  Point  Point");
                        fileOutput.WriteLine("  Type   Address   Long Name                  Short Name   Units             ");
                        fileOutput.WriteLine("  -----  -------   ------------------------   ----------   ------            ");
                        this.pWritePoints(fileOutput, region);
                    } 
                    else 
                    {
                        fileOutput.WriteLine("(NONE)");
                    }
                } 
                else 
                {
                    fileOutput.WriteLine("(NONE)");
                }
            } 
            else 
            {
                fileOutput.WriteLine("(NONE)");
            }

            fileOutput.WriteLine("");
            fileOutput.WriteLine("");
        }// pWriteRegionAO

        /// <summary>
        /// Same structure as pWriteRegionAI, reading Region_4 under the BO heading.
        /// </summary>
        private void pWriteRegionBO(StreamWriter fileOutput)
        {
            fileOutput.WriteLine("BINARY OUTPUTS (* Denotes OPERATOR-DEFINED BO)");

            if (m_oN2Profile != null) 
            {
                IN2Region region = m_oN2Profile.GetN2Region(eN2Type.Region_4);

                if (region != null) 
                {
                    if (region.NumberOfPoints > 0) 
                    {
                        fileOutput.WriteLine("  Point  Point");
                        fileOutput.WriteLine("  Type   Address   Long Name                  Short Name   Units             ");
                        fileOutput.WriteLine("  -----  -------   ------------------------   ----------   ------            ");
                        this.pWritePoints(fileOutput, region);
                    } 
                    else 
                    {
                        fileOutput.WriteLine("(NONE)");
                    }
                } 
                else 
                {
                    fileOutput.WriteLine("(NONE)");
                }
            } 
            else 
            {
                fileOutput.WriteLine("(NONE)");
            }

            fileOutput.WriteLine("");
            fileOutput.WriteLine("");
        }// pWriteRegionBO

        /// <summary>
        /// Prints Region_5, Region_6 and Region_7 in one shared table, each present region followed
        /// by a single blank line. Unlike the other sections there is no point-count check, so a
        /// present but empty region still produces the column header and a blank line, and (NONE)
        /// appears only when all three lookups return null or there is no profile.
        /// </summary>
        private void pWriteParameters(StreamWriter fileOutput)
        {
            // The lookups run before the profile null check, so each is guarded by the ternary and
            // yields null when there is no profile.
            IN2Region adfRegion = m_oN2Profile != null ? m_oN2Profile.GetN2Region(eN2Type.Region_5) : null;
            IN2Region adiRegion = m_oN2Profile != null ? m_oN2Profile.GetN2Region(eN2Type.Region_6) : null;
            IN2Region bdRegion = m_oN2Profile != null ? m_oN2Profile.GetN2Region(eN2Type.Region_7) : null;

            fileOutput.WriteLine("PARAMETERS (* Denotes MONITOR ONLY Parameters)");

            if (m_oN2Profile != null) 
            {
                bool isAdf = adfRegion == null ? false : true;
                bool isAdi = adiRegion == null ? false : true;
                bool isBd = bdRegion == null ? false : true;

                if (isAdf || isAdi || isBd) 
                {
                    fileOutput.WriteLine("  Point  Point");
                    fileOutput.WriteLine("  Type   Address   Long Name                  Short Name   Units             ");
                    fileOutput.WriteLine("  -----  -------   ------------------------   ----------   ------            ");

                    if (isAdf) 
                    {
                        pWritePoints(fileOutput, adfRegion);
                        fileOutput.WriteLine();               // there should be a blank line between regions...IF the region isn't null
                    }

                    if (isAdi) 
                    {
                        pWritePoints(fileOutput, adiRegion);
                        fileOutput.WriteLine();               // there should be a blank line between regions...IF the region isn't null
                    }

                    if (isBd) 
                    {
                        pWritePoints(fileOutput, bdRegion);
                        fileOutput.WriteLine();               // there should be a blank line between regions...IF the region isn't null
                    }
                } 
                else 
                {
                    fileOutput.WriteLine("(NONE)");
                }
            } 
            else 
            {
                fileOutput.WriteLine("(NONE)");
            }
        }// pWriteParameters

        /// <summary>
        /// Indexes points by ObjectNumber so they print in ascending address order whatever order
        /// the region enumerates them in. SortedList.Add throws ArgumentException when two points
        /// share an ObjectNumber, which aborts Write; an empty sequence gives an empty list.
        /// </summary>
        private SortedList<UInt16, IN2Point> pGetSortedPointList(IEnumerable<IN2Point> points)
        {
            SortedList<UInt16, IN2Point> result = new SortedList<UInt16, IN2Point>();

            foreach (IN2Point point in points) 
            {
                result.Add(point.ObjectNumber, point);
            }

            return result;
        }

        /// <summary>
        /// Writes one 76-character line per point: a 2-character marker, the region name padded to
        /// 5, then address, long name, short name and units padded to 7, 24, 10 and 17 with 2 or 3
        /// spaces between, which puts them at columns 9, 19, 46 and 59. Points whose OnTheNetwork
        /// is false are skipped, and each point must be an N2Point or the cast throws.
        /// </summary>
        private void pWritePoints(StreamWriter fileOutput, IN2Region region)
        {
            IN2Point point;
            String strLine;

            SortedList<UInt16, IN2Point> sortedPoints = pGetSortedPointList(region.Points);

            foreach (KeyValuePair<UInt16, IN2Point> keyValuePair in sortedPoints)
            {
                point = keyValuePair.Value;

                if (point.ObjectNumber == K_INVALID_N2_POINT)
                    throw new InvalidDataException("Invalid Point Address for point: " + region.Name + ":" + point.LongName);

                if (((N2Point)point).OnTheNetwork)
                {
                    // An asterisk in the first column marks an Input point, as the table headings
                    // state; PRNPoint reads that asterisk back as eDirection.Input.
                    if (point.Item.Direction == eDirection.Input)
                        strLine = " *" + region.Name.PadRight(5, ' ');      // make sure region name is 5 character long by padding with spaces
                    else
                        strLine = "  " + region.Name.PadRight(5, ' ');

                    // For example ObjectNumber 0 prints as "1" followed by six spaces; the largest
                    // accepted value, 65534, prints as 65535, still within 7 characters.
                    strLine += "  " + Convert.ToString(point.ObjectNumber + 1).PadRight(7, ' ');      // point address (N2 values to be 1-based when written to file)
                    // PadRight only widens and never cuts, so a long name over 24 characters or a
                    // short name over 10 shifts every later column away from the offsets PRNPoint
                    // reads.
                    strLine += "   " + point.LongName.PadRight(24, ' ');                                 // ensure long name is 24 characters wide
                    strLine += "   " + point.ShortName.PadRight(10, ' ');                                // ensure short name is 10 characters wide

                    if (point.Item.Type is INumericType)
                    {
                        INumericType numericType = (INumericType)point.Item.Type;
                        // The label comes from the unit entry keyed by the chosen measure system,
                        // so the same point prints different units in SI and non-SI reports.
                        strLine += "   " + numericType.UnitsOfMeasures[m_eEngineeringUnits].Unit.FlatLabel.PadRight(17, ' ');
                    }
                    else
                    {
                        // Non-numeric items get 17 blank characters so every line keeps the same
                        // width.
                        String strUnit = "";
                        strLine += "   " + strUnit.PadRight(17, ' ');
                    }

                    fileOutput.WriteLine(strLine);
                }
            }
        }// pWritePoints
    }// class PRNBuilder
}// NameSpace	JALBERIO.FX.Profiles.N2
