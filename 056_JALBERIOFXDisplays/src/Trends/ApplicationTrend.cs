using System;
using System.Collections.Generic;
using JALBERIO.Common.Displays.Trends;
using JALBERIO.Common.Trends;
using JALBERIO.Common.Types;
using JALBERIO.Common.UoM;
using JALBERIO.FX.Displays.Languages;

namespace JALBERIO.FX.Displays.Trends
{
    /// <summary>
    /// A trend of the control application shown by the display: its display name (a user text of
    /// the application) and the unit labels of the trended item in the SI and US systems.
    /// </summary>
    [Serializable]
    public class ApplicationTrend : IApplicationTrend
    {
        private string _displayName;
        private int _textUTId;
        private ITrend _relatedTrend;
        private DisplayApplication _application;

        internal ApplicationTrend(string displayName, ITrend relatedTrend, DisplayApplication application)
        {
            _relatedTrend = relatedTrend;
            _application = application;
            DisplayName = displayName;
        }

        private ApplicationTrend(ApplicationTrend original)
        {
            _displayName = original._displayName;
            _textUTId = original._textUTId;
            _relatedTrend = original._relatedTrend;
            _application = original._application;
        }

        public string DisplayName
        {
            get
            {
                if (_textUTId > 0)
                {
                    _displayName = _application.Languages.GetMasterLanguage()[_textUTId].Text;
                }
                return _displayName;
            }
            set
            {
                if (value != _displayName)
                {
                    _displayName = value;
                    ApplicationLanguageSet languages = _application.Languages as ApplicationLanguageSet;
                    languages.RemoveTextByIndex(_textUTId, value);
                    _textUTId = languages.AddTextAndGetIndex(value, _application);
                }
            }
        }

        internal int TextUTId
        {
            get { return _textUTId; }
        }

        public ITrend RelatedTrend
        {
            get { return _relatedTrend; }
        }

        public string UoMSI
        {
            get { return GetUoMLabel(eMeasureSystem.SI); }
        }

        public string UoMUS
        {
            get { return GetUoMLabel(eMeasureSystem.US); }
        }

        /// <summary>
        /// The first unit the trended item's numeric type offers in the system; an enum item or a
        /// system without units gives an empty label.
        /// </summary>
        private string GetUoMLabel(eMeasureSystem system)
        {
            INumericType numType = (_relatedTrend != null && _relatedTrend.TrendedItem != null) ? _relatedTrend.TrendedItem.Type as INumericType : null;
            if (numType == null || numType.CompatibleUnits == null)
            {
                return String.Empty;
            }
            List<ISystemUoM> units = numType.CompatibleUnits[system];
            return (units != null && units.Count > 0) ? units[0].Unit.Label : String.Empty;
        }

        public object Clone()
        {
            return new ApplicationTrend(this);
        }

        public override string ToString()
        {
            return DisplayName;
        }
    }
}
