using System;
using System.Collections.Generic;
using JALBERIO.Common.Items;
using JALBERIO.Common.Network.N2;
using JALBERIO.Common.Types;


namespace JALBERIO.FXCommProN2.Client
{
    class PRNRegion : ICommProN2Region
    {
        //fields
        int _regionIndex;
        string _regionTag;
        List<ICommProN2Point> _points;

        /// <summary>
        /// Region_1 to Region_4 become AI, BI, AO and BO, and Region_5 to Region_7 become ADF, ADI
        /// and BD. Any other number leaves the tag null. The parser matches points to regions by
        /// comparing this tag with each point's row tag.
        /// </summary>
        public PRNRegion(int num, List<ICommProN2Point> Points)
        {
            _regionIndex = num;
            // The list is kept, not copied, so Add also grows the caller's list.
            _points = Points;

            switch (_regionIndex)
            {
                case (int)eN2Type.Region_1:
                    _regionTag = "AI";
                    break;
                case (int)eN2Type.Region_2:
                    _regionTag = "BI";
                    break;
                case (int)eN2Type.Region_3:
                    _regionTag = "AO";
                    break;
                case (int)eN2Type.Region_4:
                    _regionTag = "BO";
                    break;
                case (int)eN2Type.Region_5:
                    _regionTag = "ADF";
                    break;
                case (int)eN2Type.Region_6:
                    _regionTag = "ADI";
                    break;
                case (int)eN2Type.Region_7:
                    _regionTag = "BD";
                    break;
            }
        }

        /// <summary>
        /// Casts the stored number back, so Index gives the same enum value that was passed in as
        /// an int.
        /// </summary>
        public eN2Type Index
        {
            get
            {
                return (eN2Type)_regionIndex;
            }
        }

        public string Description
        {
            get
            {
                return _regionTag;
            }
        }

        public string Name
        {
            get
            {
                return _regionTag;
            }
        }



        public List<ICommProN2Point> N2Points
        { 
            get
            {
                return _points;
            }
        }//read-only

        public void Add(PRNPoint point)
        {
            _points.Add(point as ICommProN2Point);
        }

    }
}
