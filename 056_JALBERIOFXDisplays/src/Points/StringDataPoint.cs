/*
 * Represents a displayable data point whose value comes from a string source, either a service
 * parameter or a contact. Construction stores the source, takes its type as the string type, and
 * derives a flattened label trimmed to the display width. Clone goes through the copy constructor.
 * NumChars gives the space the value needs, and ItemKey exposes the source key.
 */
using System;
using System.Xml;
using System.Xml.Schema;

using JALBERIO.Common.Types;
using JALBERIO.Common.Services;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.Displays.Compilers;

namespace JALBERIO.FX.Displays.Points
{
    [Serializable]
    public class StringDataPoint : DataPoint, ICompilableStringDataPoint
    {
        #region Members

        #endregion

        /// <summary>
        /// Copies the source reference and string type directly without rerunning _init, so no
        /// label is derived here.
        /// </summary>
        internal StringDataPoint(StringDataPoint point)
            : base(point)
        {
            _referencedItem = point._referencedItem;
            _stringType = point._stringType;
        }

        internal StringDataPoint(IStringSource refItem, DisplayApplication appl)
                        : base(refItem.Name, appl)
        {
            _referencedItem = refItem;
            _init();
        }

        internal StringDataPoint(string label, IStringSource refItem, DisplayApplication appl)
            : base(label, appl)
        {
            _referencedItem = refItem;
            _init();
        }


        #region Public Interface
        public IStringSource ReferencedItem
        {
            get { return _referencedItem; }
            set
            {
                // The new source is stored before replace is called, so replace works with the
                // current item.
                _referencedItem = value;
                replace(_referencedItem);
            }
        }

        public ePropertyType StringType { get { return _stringType; } set { _stringType = value; } }

        public int NumChars
        {
            get
            {
                // Enum sources always take 4 characters, and any other source takes its length
                // plus one, so a length of 10 gives 11.
                if(_referencedItem.SourceType == ePropertyType.Enum)
                    return 4;
                return _referencedItem.Length + 1;
            }
        }

        public string ItemKey { get { return _referencedItem.Key; } }
        #endregion

        #region Private
        private void _init()
        {
            // Only sources implementing IParameter take the service-parameter path, and every
            // other source is handled as a contact.
            if (_referencedItem is IParameter)
            {
                _initByServiceParam();
            }
            else // Contact
            {
                _initByContact();
            }
        }

        private void _initByContact()
        {
            _stringType = _referencedItem.SourceType;
            string lbl = _appl.Display.CharactersInfo.GetFlat(_referencedItem.Name);
            // Contacts always trim to the virtual page width minus 9, whatever the visible area
            // is.
            m_label = lbl.Substring(0, Math.Min(_appl.Display.PagesInfo.PageVirtualCols -9, lbl.Length));
        }

        private void _initByServiceParam()
        {

            _stringType = _referencedItem.SourceType;
            string lbl = _appl.Display.CharactersInfo.GetFlat(_referencedItem.Name);
            // With more than 9 visible columns, the label keeps at most the visible columns minus
            // 9; for example, 20 columns and a 15-character label keep 11 characters. Otherwise,
            // the limit is the virtual page width minus 9.
            if (_appl.Display.VisualArea.Cols > 9)
            {
                m_label = lbl.Substring(0, Math.Min(_appl.Display.VisualArea.Cols -9, lbl.Length));
            }
            else
            {
                m_label = lbl.Substring(0, Math.Min(_appl.Display.PagesInfo.PageVirtualCols -9, lbl.Length));
            }


        }

        private IStringSource _referencedItem;
        private ePropertyType _stringType;
        #endregion

        #region ICloneable Interface
        public override object Clone()
        {
            return new StringDataPoint(this);
        }
        #endregion

        #region DataPoint Members
        /// <summary>
        /// Adds nothing to the data point node for this point type.
        /// </summary>
        protected internal override void InnerSerialize(XmlDocument doc, XmlNode dataPointNode)
        {

        }
        #endregion

    }
}
