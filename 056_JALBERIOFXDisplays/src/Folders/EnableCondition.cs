/*
 * Ties a folder to a control-application item and a set of selected states of that item. The
 * constructor wraps the given item in a ControlApplicationItem, or leaves the link null when no
 * item is given, and starts with no state selected. ReplaceLinkedItem moves the condition to
 * another item and keeps a selected state only when the new item's enum type has a state of the
 * same value, while Clone gives the copy its own item wrapper and state set.
 */
using System;
using JALBERIO.Common.Displays.Folders;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.FX.Displays.Points;

namespace JALBERIO.FX.Displays.Folders
{
    /// <summary>
    /// Enables a folder while a control-application item holds one of the selected states.
    /// </summary>
    [Serializable]
    public class EnableCondition : IEnableCondition, IApplicationRelatedItem
    {
        private string _name;
        private IControlApplicationItem _relatedItem;
        private IFolder _relatedFolder;
        private ObservableSet<IState> _states;
        private DisplayApplication _appl;

        internal EnableCondition(string name, IApplicationItem item, DisplayApplication appl)
        {
            _name = name;
            _appl = appl;
            // With a null item the condition has no link, and ItemKey then returns an empty
            // string.
            _relatedItem = item != null ? new ControlApplicationItem(appl, item) : null;
            _states = new ObservableSet<IState>();
        }

        private EnableCondition(EnableCondition original)
        {
            _name = original._name;
            _appl = original._appl;
            // The item wrapper is cloned, but the folder and the IState objects are shared with
            // the original; only the set holding them is new.
            _relatedItem = original._relatedItem != null ? (IControlApplicationItem)original._relatedItem.Clone() : null;
            _relatedFolder = original._relatedFolder;
            _states = new ObservableSet<IState>();
            foreach (IState state in original._states)
            {
                _states.Add(state);
            }
        }

        public string Name
        {
            get { return _name; }
            set { _name = value; }
        }

        public IControlApplicationItem RelatedApplicationItem
        {
            get { return _relatedItem; }
            set { _relatedItem = value; }
        }

        public IFolder RelatedFolder
        {
            get { return _relatedFolder; }
            set { _relatedFolder = value; }
        }

        public ObservableSet<IState> States
        {
            get { return _states; }
            set { _states = value; }
        }

        /// <summary>
        /// The condition follows the new item; the selected states are kept only where the new
        /// item's type still has a state with the same value.
        /// </summary>
        public void ReplaceLinkedItem(IApplicationItem item)
        {
            // With no link yet a wrapper is created; otherwise the existing wrapper is retargeted
            // in place, so anyone holding it sees the new item.
            if (_relatedItem == null)
            {
                _relatedItem = new ControlApplicationItem(_appl, item);
            }
            else
            {
                _relatedItem.ReferencedItem = item;
            }
            // Example: with selected values 1 and 3 and a new enum type holding values 1 and 2,
            // only the new type's state for value 1 is kept; a null item or a type that is not an
            // IEnumType clears the selection.
            IEnumType enumType = item != null ? item.Type as IEnumType : null;
            ObservableSet<IState> kept = new ObservableSet<IState>();
            foreach (IState state in _states)
            {
                IState newState = enumType != null ? enumType.States.GetStateByValue(state.Value) : null;
                if (newState != null)
                {
                    kept.Add(newState);
                }
            }
            _states = kept;
        }

        public string ItemKey
        {
            get { return _relatedItem != null ? _relatedItem.ItemKey : String.Empty; }
        }

        public object Clone()
        {
            return new EnableCondition(this);
        }

        public override string ToString()
        {
            return _name;
        }
    }
}
