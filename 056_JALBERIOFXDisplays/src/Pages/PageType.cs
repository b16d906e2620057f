/*
 * Describes one kind of display page as a fixed set of values given to the internal constructor:
 * its enum id, a separate integer firmware code, a name, a default icon id and entry state,
 * whether a page of this kind can be removed, and whether it can be linked to a button or an LED,
 * each with an association name. Every property only reads back its field, and ToString returns
 * the name so lists show it.
 */
using System;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Pages;
using JALBERIO.Common.Types;

namespace JALBERIO.FX.Displays.Pages
{
    /// <summary>This class represents the concrete implementation of a 'IPageType'</summary>
    [Serializable]
    public class PageType : IPageType, IFirmwareItem
    {
        /// <summary>
        /// The enum id and the firmware code are passed in separately; nothing here derives one
        /// from the other.
        /// </summary>
        private PageTypeEnum _id;
        private int _firmwareCode;
        private string _name;
        private int _defaultIconId;
        private IState _defaultEntryState;
        private bool _canBeRemoved;
        /// <summary>
        /// Each link flag comes with its own association name; the class stores both as given and
        /// does not check that a name is present when the flag is set.
        /// </summary>
        private bool _canBeLinkedToButton;
        private string _buttonAssociationName;
        private bool _canBeLinkedToLed;
        private string _ledAssociationName;

        internal PageType(PageTypeEnum id, int FirmwareCode, string name, int defaultIconId, IState defaultEntryState, bool canBeRemoved,
                          bool canBeLinkedToButton, string buttonAssociationName, bool canBeLinkedToLed, string ledAssociationName)
        {
            _id = id;
            _firmwareCode = FirmwareCode;
            _name = name;
            _defaultIconId = defaultIconId;
            _defaultEntryState = defaultEntryState;
            _canBeRemoved = canBeRemoved;
            _canBeLinkedToButton = canBeLinkedToButton;
            _buttonAssociationName = buttonAssociationName;
            _canBeLinkedToLed = canBeLinkedToLed;
            _ledAssociationName = ledAssociationName;
        }

        public PageTypeEnum Id
        {
            get { return _id; }
        }

        public string Name
        {
            get { return _name; }
        }

        public int FirmwareCode
        {
            get { return _firmwareCode; }
        }

        public int DefaultIconId
        {
            get { return _defaultIconId; }
        }

        public IState DefaultEntryState
        {
            get { return _defaultEntryState; }
        }

        public bool CanBeRemoved
        {
            get { return _canBeRemoved; }
        }

        public bool CanBeLinkedToButton
        {
            get { return _canBeLinkedToButton; }
        }

        public string ButtonAssociationName
        {
            get { return _buttonAssociationName; }
        }

        public bool CanBeLinkedToLed
        {
            get { return _canBeLinkedToLed; }
        }

        public string LedAssociationName
        {
            get { return _ledAssociationName; }
        }

        public override string ToString()
        {
            return _name;
        }
    }
}
