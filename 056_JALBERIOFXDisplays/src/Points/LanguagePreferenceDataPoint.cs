/*
 * Holds a preference point's states as numbered slots, each tied to an application language, with
 * slot 0 acting as the master-language slot. The constructor takes the given states and subscribes
 * each to Point_ValueChanged. SetMasterLanguage swaps languages and names between slot 0 and
 * another slot. RemoveState and CompactStates close gaps through _shiftStatesDown, which keeps the
 * slot count fixed. RenamedStatuses hands out a new set over the same state objects, and
 * InnerSerialize writes the slots in order as XML.
 */
using System;

using JALBERIO.Common.Displays.Languages;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.Displays.Accounts;
using JALBERIO.Common.Displays.Compilers;

using JALBERIO.Utilities.Xml;
using JALBERIO.Utilities.Cloning;
using JALBERIO.Utilities.Generics;

using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.FX.Displays.Points
{
    [Serializable]
    public class LanguagePreferenceDataPoint : PreferenceDataPoint, ILanguagePreferenceDataPoint
    {
        #region Constructors

        internal LanguagePreferenceDataPoint(LanguagePreferenceDataPoint point) : base(point)
        {
            // The referenced preference and password level are assigned straight from the source
            // point, while the state list goes through a deep clone.
            _referencedItem = point._referencedItem;
            _passwordLevel = point._passwordLevel;
            _renamedStatuses = point._renamedStatuses.Clone(eCloningMode.Deep);
        }

        internal LanguagePreferenceDataPoint(string name, IPreference refItem, ILevel pwdLevel,
            ObservableSet<ILanguagePreferenceStatus> statuses, DisplayApplication appl)
            : base(name, refItem, pwdLevel, null, appl)
        {
            // The base gets null for its states, because the slots live in _renamedStatuses
            // instead. They are filled in the order the given set enumerates them, and each
            // state's PointStatusChanged is wired to Point_ValueChanged so a rename or selection
            // change reaches this point. Each state must be a LogicStatus for that cast.
            _renamedStatuses = new ObservableSet<IEnumStatus>();
            foreach (ILanguagePreferenceStatus state in statuses)
            {
                _renamedStatuses.Add(state);
                (state as LogicStatus).PointStatusChanged += Point_ValueChanged;
            }
        }

        #endregion

        #region Languages

        public void SetMasterLanguage(IApplicationLanguage selectedLanguage)
        {
            // RenamedStatuses returns a new set, but its elements are the stored state objects, so
            // the assignments below change this point's states. Slot 0 must exist. Each Name
            // assignment also raises that state's change event.
            ObservableSet<ILanguagePreferenceStatus> lstStatus = this.RenamedStatuses;
            int numStates = lstStatus.Count;

            string oldID = lstStatus[0].AssociatedLanguage;
            string oldName = lstStatus[0].Name;


            lstStatus[0].AssociatedLanguage = selectedLanguage.LanguageID;

            // Slot 0's new name defaults to the language description. If another slot already
            // carries the selected language, that slot's name moves up instead.
            String defaultname = selectedLanguage.Description;

            for (int i = 1; i < numStates; i++)
            {
                string id = lstStatus[i].AssociatedLanguage;
                if (!String.IsNullOrEmpty(id) && id == selectedLanguage.LanguageID)
                {
                    defaultname = lstStatus[i].Name;
                    break;
                }
            }
            lstStatus[0].Name = defaultname;

            // The slot that held the selected language takes over slot 0's former language and
            // name, completing a swap. Example: slot 0 en/Yes and slot 2 de/Ja; selecting de
            // leaves slot 0 de/Ja and slot 2 en/Yes.
            for (int i = 1; i < numStates; i++)
            {
                string id = lstStatus[i].AssociatedLanguage;
                if (!String.IsNullOrEmpty(id) && id == selectedLanguage.LanguageID)
                {
                    lstStatus[i].AssociatedLanguage = oldID;
                    lstStatus[i].Name = oldName;
                }
            }
        }

        public void RemoveState(string languageId)
        {
            // Slots are never removed. Each one whose language equals languageId is overwritten by
            // shifting later slots down, and the count stays at size.
            int size = _renamedStatuses.Count;
            for (int j = 0; j < size; j++)
            {
                ILanguagePreferenceStatus tmpLP = _renamedStatuses[j] as ILanguagePreferenceStatus;

                if (tmpLP.AssociatedLanguage == languageId)
                {
                    _shiftStatesDown(j);
                }
            }
        }

        /// <summary>
        /// Shifts the names, selection and languages after slot j down one place; every slot keeps
        /// its own value and the last one gets an empty, unselected state with no language. New
        /// objects replace the shifted slots; each is subscribed to this point's change handler,
        /// as the states given at construction are.
        /// </summary>
        private void _shiftStatesDown(int j)
        {
            int size = _renamedStatuses.Count;
            for (int i = j; i < size - 1; i++)
            {
                // Names are read through the Name getter, so a slot tied to a text index hands on
                // the master-language text.
                _renamedStatuses[i] = new LanguagePreferenceStatus(_renamedStatuses[i + 1].Name,
                    _renamedStatuses[i].Value, _renamedStatuses[i + 1].IsSelected, _appl);
                (_renamedStatuses[i] as ILanguagePreferenceStatus).AssociatedLanguage =
                    (_renamedStatuses[i + 1] as ILanguagePreferenceStatus).AssociatedLanguage;
                (_renamedStatuses[i] as LogicStatus).PointStatusChanged += Point_ValueChanged;
            }
            // The freed last slot gets value size-1 rather than its old value; with four slots it
            // gets 3.
            _renamedStatuses[size - 1] = new LanguagePreferenceStatus("", size - 1,
                false, _appl);
            (_renamedStatuses[size - 1] as LogicStatus).PointStatusChanged += Point_ValueChanged;
        }


        public override int CountAssociatedStates
        {
            get
            {
                int count = 0;
                foreach (ILanguagePreferenceStatus stLang in RenamedStatuses)
                {
                    if (!String.IsNullOrEmpty(stLang.AssociatedLanguage))
                        count++;
                }
                return count;
            }
        }

        public ObservableSet<ILanguagePreferenceStatus> RenamedStatuses
        {
            get
            {
                // A new set is built on each call. Adding to or removing from it leaves the stored
                // slots unchanged, while changes to its states reach them.
                ObservableSet<ILanguagePreferenceStatus> collection
                    = new ObservableSet<ILanguagePreferenceStatus>();

                foreach (IEnumStatus status in _renamedStatuses)
                {
                    collection.Add(status as ILanguagePreferenceStatus);
                }

                return collection;
            }

            set
            {
                // Replaces all slots with the given states in order. Unlike the constructor, it
                // does not subscribe them to Point_ValueChanged.
                _renamedStatuses.Clear();
                foreach (IEnumStatus status in value)
                {
                    _renamedStatuses.Add(status);
                }
            }
        }
        #endregion

        #region Serialization

        protected internal override void InnerSerialize(System.Xml.XmlDocument doc, System.Xml.XmlNode dataPointNode)
        {
            // Writes the password level and preference IDs on the point node, then one State child
            // per slot under States.
            XmlUtility.AddAttribute(doc, dataPointNode, "PwdLevelId", this._passwordLevel.Id);
            XmlUtility.AddAttribute(doc, dataPointNode, "PreferenceId", this._referencedItem.Id);

            System.Xml.XmlElement nodeState = XmlUtility.AddNode(doc, dataPointNode, "States");

            foreach (IEnumStatus status in _renamedStatuses)
            {
                // Each slot must be a LanguagePreferenceStatus here, since NameUTId and
                // AssociatedLanguage are read from that type.
                LanguagePreferenceStatus tmpStatus = status as LanguagePreferenceStatus;
                System.Xml.XmlElement nodeValue = XmlUtility.AddNode(doc, nodeState, "State");

                XmlUtility.AddAttribute(doc, nodeValue, "Value", tmpStatus.Value);
                XmlUtility.AddAttribute(doc, nodeValue, "TextId", tmpStatus.NameUTId);
                XmlUtility.AddAttribute(doc, nodeValue, "LanguageId", tmpStatus.AssociatedLanguage);

                // IsDefault is written only for selected slots.
                if (status.IsSelected)
                    XmlUtility.AddAttribute(doc, nodeValue, "IsDefault", true);
            }
        }

        internal void CompactStates()
        {
            int size = _renamedStatuses.Count;
            int remaining = size;

            // Moves slots with a null language to the end. After a shift, j-- rechecks the slot
            // that moved into j, and remaining-- stops the scan before the filled-in tail.
            // Example: languages [en, null, de, null] become [en, de, null, null]. A language of
            // "" is not null, so such a slot stays in place.
            for (int j = 0; j < remaining; j++)
            {
                ILanguagePreferenceStatus tmpLP = _renamedStatuses[j] as ILanguagePreferenceStatus;

                if (tmpLP.AssociatedLanguage == null)
                {
                    _shiftStatesDown(j);
                    j--;
                    remaining--;
                }
            }

            // Every slot left without a language has its name blanked.
            for (int i = 0; i < size; i++)
            {
                ILanguagePreferenceStatus tmpLP = _renamedStatuses[i] as ILanguagePreferenceStatus;
                if (tmpLP.AssociatedLanguage == null)
                    tmpLP.Name = "";
            }
        }
        #endregion
    }
}
