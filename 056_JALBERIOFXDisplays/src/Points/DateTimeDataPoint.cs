/*
 * Data point whose value label is a format string looked up by format id, with each space replaced
 * by the separator looked up by separator id. Changing either id raises PointValueChanged through
 * the base class. Clone copies the ids and the flag but shares the same lookup dictionaries.
 * InnerSerialize adds ReadOnly, SeparatorId and FormatId to the node that the base Serialize
 * created.
 */
using System;
using System.Collections.Generic;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.Displays;

using JALBERIO.Common.UoM;
using JALBERIO.FX.Displays.Languages;
using JALBERIO.Utilities.Xml;
using System.Xml;

namespace JALBERIO.FX.Displays.Points
{
    [Serializable]
    public class DateTimeDataPoint : DataPoint, IDateTimeDataPoint
    {
        private int _formatId;
        private int _separatorId;
        private bool _readOnly;
        private Dictionary<int, string> _formats;
        private Dictionary<int, string> _separators;

        /// <summary>
        /// Copy CTOR.
        /// </summary>
        /// <param name="point">A DateTime point to copy from.</param>
        private DateTimeDataPoint(DateTimeDataPoint point) : base(point)
        {
            _formatId = point._formatId;
            _separatorId = point._separatorId;
            _readOnly = point._readOnly;
            // The dictionaries are assigned by reference, so the clone and the original share the
            // same lookup tables.
            _formats = point._formats;
            _separators = point._separators;
        }

        internal DateTimeDataPoint(string name, int defaultFormat, int defaultSeparator,
            Dictionary<int, string> formats, Dictionary<int, string> separators, DisplayApplication appl)
            : base(name, appl)
        {
            // The default ids must be keys in the given dictionaries, or PointValueLabel throws
            // KeyNotFoundException.
            _formatId = defaultFormat;
            _separatorId = defaultSeparator;
            _readOnly = false;
            _formats = formats;
            _separators = separators;
        }

        public override string PointValueLabel
        {
            get
            {
                // For example, format "dd MM yyyy" with separator "/" gives "dd/MM/yyyy"; an
                // unknown id throws KeyNotFoundException.
                string formatString = _formats[_formatId];
                string seperator = _separators[_separatorId];
                return formatString.Replace(" ", seperator);
            }
        }

        public int FormatID
        {
            get
            {
                return _formatId;
            }
            set
            {
                // The change is checked before the assignment, so the event fires only when the id
                // actually differs.
                bool changed = (_formatId != value);
                _formatId = value;
                if (changed)
                {
                    OnPointValueChanging(this);
                }
            }
        }

        public int SeparatorID
        {
            get
            {
                return _separatorId;
            }
            set
            {
                // Same rule as FormatID: setting the current value raises no event.
                bool changed = (_separatorId != value);
                _separatorId = value;
                if (changed)
                {
                    OnPointValueChanging(this);
                }
            }
        }

        /// <summary>
        /// Only stored, copied and serialized here; nothing in this class checks it, and it is
        /// separate from the base IsDisplayWritable.
        /// </summary>
        public bool ReadOnly
        {
            get { return _readOnly; }
            set { _readOnly = value; }
        }

        public override object Clone()
        {
            return new DateTimeDataPoint(this);
        }

        /// <summary>
        /// Called by the base Serialize after LabelId has been written, so these attributes follow
        /// it on the same node.
        /// </summary>
        protected internal override void InnerSerialize(XmlDocument doc, XmlNode dataPointNode)
        {
             // optional attributes
            XmlUtility.AddAttribute(doc, dataPointNode, "ReadOnly", _readOnly);
            // Required attributes
            XmlUtility.AddAttribute(doc, dataPointNode, "SeparatorId", _separatorId);
            XmlUtility.AddAttribute(doc, dataPointNode, "FormatId", _formatId);
        }
    }
}
