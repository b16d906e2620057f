/*
 * Control data point whose value is a set of enumeration statuses, some of them selected. The
 * point subscribes to each status's PointStatusChanged event, so any status change, or swapping
 * the whole set, raises the point's value-changing notification for the display to recalculate
 * overlaps. Its value label is the longest selected status name, and serialization appends the
 * selected statuses after the attributes written by ControlDataPoint. AvailableStatuses lists the
 * states the referenced item's enum type allows, apart from the stored statuses.
 */
using System;
using System.Xml;
using JALBERIO.Common.Exceptions;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Accounts;
using JALBERIO.Common.Displays.Buttons;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.Utilities.Xml;
using JALBERIO.Utilities.Collections;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.FX.Displays.Points
{
    [Serializable]
    public class EnumDataPoint : ControlDataPoint, IEnumDataPoint
    {
        private ObservableSet<IEnumStatus> _statuses;

        private EnumDataPoint(EnumDataPoint point)
            :base(point)
        {
            // Deep clone so the copy's selections are independent; handlers are attached to the
            // cloned statuses, not the source's.
            this._statuses = point._statuses.Clone(Utilities.Cloning.eCloningMode.Deep);
            foreach (IEnumStatus o in this._statuses)
            {
                ((EnumStatus)o).PointStatusChanged += new EventHandler(Point_ValueChanged);
            }
        }

        internal EnumDataPoint(String name, IApplicationItem refItem, ILevel pwdLevel, ObservableSet<IEnumStatus> statuses, DisplayApplication appl)
            : base(name, refItem, pwdLevel, appl)
        {
            _statuses = statuses;
            // Every status must be an EnumStatus, or the cast in the loop throws.
            foreach (IEnumStatus o in this._statuses)
            {
                ((EnumStatus)o).PointStatusChanged += new EventHandler(Point_ValueChanged);
            }
        }

        /// <summary>
        /// Shared handler for every status change; forwards the point itself as the changing item.
        /// </summary>
        internal void Point_ValueChanged(Object sender, EventArgs args)
        {
            this.OnPointValueChanging(this);
        }

        public override string PointValueLabel
        {
            get
            {
                // Picks the longest selected name; on equal lengths the first one found stays
                // because the comparison is strict. Example: selected "On" and "Alarm" give
                // "Alarm". With nothing selected the label is empty.
                String val = "";
                Int32 maxLength = 0;

                foreach (IEnumStatus status in _statuses)
                {
                    if (status.IsSelected && status.Name.Length > maxLength)
                    {
                        val = status.Name;
                        maxLength = status.Name.Length;
                    }
                }

                return val;

            }
        }

        #region IEnumDataPoint Members

        public ObservableSet<IEnumStatus> EnumStatuses
        {
            get { return _statuses; }
            set
            {
                // Detach from the old set first so its statuses stop notifying this point;
                // removing with a new delegate works because delegates compare by target and
                // method.
                if (_statuses != null)
                {
                    foreach (IEnumStatus o in _statuses)
                    {
                        ((EnumStatus)o).PointStatusChanged -= new EventHandler(Point_ValueChanged);
                    }
                }
                _statuses = value;
                // A null set is accepted and leaves no subscriptions.
                if (_statuses != null)
                {
                    foreach (IEnumStatus o in _statuses)
                    {
                        ((EnumStatus)o).PointStatusChanged += new EventHandler(Point_ValueChanged);
                    }
                }
                //fire a point value changed event to cause recalculation of overlaps on display
                this.OnPointValueChanging(this);
            }
        }
        #endregion

        #region IButtonTarget Members

        public String TargetID
        {
            get
            {
                // TargetID and SourceID both resolve to the referenced item's key.
                String key = ItemKey;
                return key;
            }
        }

        #endregion

        #region IApplicationSource Members

        public String SourceID
        {
            get
            {
                String key = ItemKey;
                return key;
            }
        }
        #endregion

        /// <summary>
        /// returns a collection of states for this enum point data type
        /// </summary>
        public ObservableSet<IState> AvailableStatuses
        {
            get
            {
                ObservableSet<IState> states = new ObservableSet<IState>();
                // A type override, when present, takes precedence over the item's declared type.
                IType theType = (ReferencedItem as IOverridableItem).TypeOverride 
                                ?? ReferencedItem.Type;
                IEnumType et = theType as IEnumType;
                // A non-enum type yields an empty set; a fresh set is built on each read, so
                // adding to it does not change the type.
                if (et != null)
                {
                    IStates s = et.States;
                    foreach (IState o in s)
                    {
                        states.Add(o);
                    }
                }                
                
                return states;
            }
        }

        public void SetStatusesSelection(Boolean sel)
        {
            // Applies the same selection to every status.
            foreach (EnumStatus st in this._statuses)
            {
                st.SetSelected(sel);
            }
        }

        public override Object Clone()
        {
            return new EnumDataPoint(this);
        }

        protected internal override void SerializeEx(XmlDocument doc, XmlNode dataPointNode)
        {
            // The placeholder attribute is written only when a key has been set.
            if (!String.IsNullOrEmpty(PlaceHolderKey))
            {
                XmlUtility.AddAttribute(doc, dataPointNode, "ObjItemKey", PlaceHolderKey);
            }

            // The States node is always added, even with no selection; only selected statuses get
            // a State child carrying their Value and TextId.
            XmlElement statesNode = XmlUtility.AddNode(doc, dataPointNode, "States");
            foreach (EnumStatus st in this._statuses)
            {
                if (st.IsSelected)
                {
                    XmlElement snode = XmlUtility.AddNode(doc, statesNode, "State");
                    XmlUtility.AddAttribute(doc, snode, "Value", st.Value);
                    XmlUtility.AddAttribute(doc, snode, "TextId", st.NameUTId);
                }
            }
        }

        internal IEnumStatus GetStatusFromId(Int32 id)
        {
            // Matches on the status Value, not on its position in the set.
            IEnumStatus st = this._statuses.Find(delegate(IEnumStatus val) { return (val.Value == id); });
            return st;
        }

        public string CompleteName
        {
            // Same text as Name, the wrapped item's name.
            get { return Name; }
        }

        public override void SetApplication(IDisplayApplication app)
        {
            base.SetApplication(app);
            // Each status must implement IApplicationDependentItem, since the foreach casts to it.
            foreach (IApplicationDependentItem ais in this._statuses)
            {
                ais.SetApplication(app);
            }
        }
    }
}
