using System;
using System.Collections.Generic;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.Displays;
using XmlUtility = JALBERIO.Utilities.Xml.XmlUtility;
using System.Xml;

namespace JALBERIO.FX.Displays.Points
{
    /// <summary>
    /// Numeric point type. It limits which conversion functions may be chosen at design time.
    /// </summary>
    [Serializable()]
    public class NumericPointType : PointType, INumericPointType
    {
        /// <summary>
        /// The supported conversion functions define which type of inputs
        /// can the operator choose from at design time.  This is a subset of 
        /// the set of conversion functions published by UoM manager.
        /// 
        /// Int key is the positive conversion function id, while int value
        /// is mapping function id.
        /// </summary>
        /// <see cref="JALBERIO.Common.UoM.IUoMManager"/>
        private  Dictionary<int, int> _conversionFunctions;

        #region Constructors

        internal NumericPointType(int id, string name, int FirmwareCode, Dictionary<int, int> conversionFunctions)
            : base(id, name, FirmwareCode)
        {
            _conversionFunctions = conversionFunctions;
        }

        #endregion

      
        # region INumericPointType Members


        public Dictionary<int, int> SupportedConversionFunctions
        {
            get 
            { 
                return _conversionFunctions;
            }
        }

        #endregion
        #region INumericPointType Members


        /// <summary>
        /// Checks only the keys, which are the positive conversion function ids. The mapped ids are
        /// not looked at.
        /// </summary>
        public bool IsSupported(int conversionFunctId)
        {
            return _conversionFunctions.ContainsKey(conversionFunctId);
        }

        #endregion
    }
}
