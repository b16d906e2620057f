/*
 * Base class for display data points that holds a label, a writable flag, per-table offsets and a
 * link to the owning DisplayApplication. The label is kept in two places: the m_label field and,
 * once an index is set, an entry in the application's master language found by _labelUTId. The
 * getter prefers that language entry and copies it back into the field, while the setter replaces
 * the language entry and stores the new index. Serialize writes a DataPoint node with the label
 * index, then passes that node to the subclass's InnerSerialize for its own attributes.
 */
using System;
using System.Collections.Generic;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Compilers;
using JALBERIO.Common.UoM;
using JALBERIO.FX.Displays.Languages;
using JALBERIO.Utilities.Xml;
using System.Xml;

namespace JALBERIO.FX.Displays.Points
{
    [Serializable]
    public abstract class DataPoint : IDataPoint, ICloneable, ICompile, IApplicationDependentItem
    {
        protected string m_label;
        private int _labelUTId;
        internal DisplayApplication _appl;
        protected bool m_isWritable;
        private Dictionary<eDBTableType, string> _offsets;

        // we need to create this interface because the DataPoint(for Xml)
        // is deserialaized by a diffrent path and thus in a diffrent time
        // then the actual object in the data - so we use the DisplayApplication
        // object to get the actual label from the ID.
        public abstract object Clone();

        /// <summary>
        /// Copy constructor: the index is reset to 0, so the copy reads its label from the copied
        /// text rather than the original's language entry. Offsets are not copied and start empty,
        /// while the application reference is shared.
        /// </summary>
        internal DataPoint(DataPoint point)
        {
            m_label = point.m_label;
            _labelUTId = 0;
            _appl = point._appl;
            m_isWritable = point.m_isWritable;
            _offsets = new Dictionary<eDBTableType, string>();
        }

        internal DataPoint(string name, DisplayApplication appl)
        {
            m_label = name;
            _appl = appl;
            _offsets = new Dictionary<eDBTableType, string>();
            m_isWritable = true;
        }

        protected internal abstract void InnerSerialize(XmlDocument doc, XmlNode dataPointNode);

        public virtual string PointLabel
        {
            get
            {
                // update m_label if need be, ie, init from xml
                string label = m_label;
                // An index of 0 or less means there is no language entry, and m_label is returned
                // unchanged; for example, after SetLabelUTId(5) the text comes from master
                // language entry 5.
                if (_labelUTId > 0)
                {
                    label = _appl.Languages.GetMasterLanguage()[_labelUTId].Text;
                    m_label = label;
                }
                return label;
            }
            set
            {
                // An equal value does nothing: no event is raised and the languages are not
                // touched.
                if (value != m_label)
                {
                    // The event fires before the field and index change, so a handler reading
                    // PointLabel still sees the old text while the event args carry the new one.
                    if (PointLabelChanged != null)
                    {
                        PointLabelChanged(this, new DataPointEventArgs(value));
                    }
                    //remove old label from languages
                    (_appl.Languages as ApplicationLanguageSet).RemoveTextByIndex(_labelUTId, value);
                    //add new label to languages
                    _labelUTId = (_appl.Languages as ApplicationLanguageSet).AddTextAndGetIndex(value, _appl);
                    m_label = value;
                }
            }
        }

        public event EventHandler PointLabelChanged;

        public virtual string PointValueLabel { get { return ""; } }

        public virtual bool IsDisplayWritable
        {
            get
            {
                return m_isWritable;
            }
            set
            {
                m_isWritable = value;
            }
        }

        /// <summary>
        /// UserText offsets come from the label's language entry, not from _offsets; any other type
        /// returns its stored offset, or the literal "FFFF" if none has been set.
        /// </summary>
        public virtual string GetOffset(eDBTableType type)
        {
            if (type == eDBTableType.UserText)
            {
                return (_appl.Languages.GetMasterLanguage()[_labelUTId] as ICompile).GetOffset(type);
            }
            if (_offsets.ContainsKey(type))
            {
                return _offsets[type];
            }
            return "FFFF";
        }

        /// <summary>
        /// Removing first makes SetOffset overwrite, so each table type holds at most one offset.
        /// </summary>
        public void SetOffset(eDBTableType type, string offset)
        {
            if (_offsets.ContainsKey(type))
                _offsets.Remove(type);

            _offsets.Add(type, offset);
        }

        internal int LabelUTId
        {
            get { return _labelUTId; }
        }

        /// <summary>
        /// Unlike the PointLabel setter, this only stores the index, with no event and no language
        /// update; the getter fetches the text on its next call.
        /// </summary>
        internal void SetLabelUTId(int id)
        {
            _labelUTId = id;
        }

        internal void SetName(string text)
        {
            m_label = text;
        }

        /// <summary>
        /// Raises PointValueChanged with the given sender and empty EventArgs; subclasses call it
        /// after a value-defining property changes.
        /// </summary>
        protected virtual void OnPointValueChanging(object sender)
        {
            if (PointValueChanged!= null)
            {
                PointValueChanged(sender, new EventArgs());
            }
        }

        public event EventHandler PointValueChanged;

        public event EventHandler DataPointReplaced;

        /// <summary>
        /// Raises DataPointReplaced and passes the replacing item inside NotifyCollectionEventArgs.
        /// </summary>
        internal virtual void replace(object item)
        {
            if (DataPointReplaced != null)
            {
                DataPointReplaced(this, new Utilities.Collections.NotifyCollectionEventArgs(item));
            }
        }

        internal void Serialize(XmlDocument doc, XmlNode fatherNode)
        {
            XmlNode dataPoint = XmlUtility.AddNode(doc, fatherNode, "DataPoint");

            // optional attributes
            XmlUtility.AddAttribute(doc, dataPoint, "LabelId", LabelUTId);

            // LabelId is written before the subclass adds its attributes to the same node.
            InnerSerialize(doc, dataPoint);
        }

        public virtual void SetApplication(IDisplayApplication app)
        {
            // Because of the "as" cast, an application that is not a DisplayApplication leaves
            // _appl null.
            _appl = app as DisplayApplication;
        }
    }

    /// <summary>
    /// Carries the new label that the PointLabel setter is about to store.
    /// </summary>
    [Serializable]
    public class DataPointEventArgs : EventArgs
    {
        private string _label;

        public DataPointEventArgs(string label): base()
        {
            _label = label;
        }

        public string Label { get { return _label; } }
    }
}
