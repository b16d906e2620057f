/*
 * Holds one region's parsed points and maps its region number, 1 to 7, to the AI, BI, AO, BO, ADF,
 * ADI or BD tag, the same order in which PRNBuilder writes its tables.
 */
namespace JALBERIO.FX.Profiles.N2
{
    using System;
    using System.Collections.Generic;

    using JALBERIO.Common.Network.N2;
    using JALBERIO.Common.Types;

    internal class PRNRegion : IPRNRegion, IRegion
    {
        private Int32 _regionIndex;
        private String _regionTag;
        private List<IPRNPoint> _points;

        /// <summary>
        /// Any number outside 1 to 7 leaves the tag null, so Name and Description then return null.
        /// </summary>
        public PRNRegion(Int32 num, List<IPRNPoint> Points)
        {
            _regionIndex = num;
            _points = Points;

            switch (this._regionIndex)
            {
                case 1:                     // AnalogInput
                    this._regionTag = "AI";
                    break;

                case 2:                     // BinaryInput
                    this._regionTag = "BI";
                    break;

                case 3:                     // AnalogOutput
                    this._regionTag = "AO";
                    break;

                case 4:                     // BinaryOutput
                    this._regionTag = "BO";
                    break;

                case 5:                     // AnalogDataEntry
                    this._regionTag = "ADF";
                    break;

                case 6:                     // AnalogDataInput
                    this._regionTag = "ADI";
                    break;

                case 7:                     // BinaryData
                    this._regionTag = "BD";
                    break;

                default:                    // Unknown
                    break;
            }
        }

        /// <summary>
        /// Casts the stored number directly, with no range check.
        /// </summary>
        public eN2Type Index
        {
            get { return (eN2Type)_regionIndex; }   // Region Number and N2 Type match directly
        }

        public String Description
        {
            get { return _regionTag; }
        }

        /// <summary>
        /// Name and Description both return the same tag.
        /// </summary>
        public String Name
        {
            get { return _regionTag; }
        }

        public List<IPRNPoint> Points
        {
            get { return _points; }
        }

        /// <summary>
        /// Appends to the list given to the constructor, which is held without copying.
        /// </summary>
        public void Add( IPRNPoint point)
        {
            _points.Add(point);
        }
    }
}
