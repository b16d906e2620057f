/*
 * Describes one language with an id, a description, a default-master flag and a settable in-use
 * flag, plus two lists of default texts that callers fill through the internal properties.
 * Application texts are looked up in the first list by capability id and text id.
 */
using System;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Languages;
using JALBERIO.Common.Utilities;


using System.Collections.Generic;

namespace JALBERIO.FX.Displays.Languages
{
    [Serializable]
    public class Language : ILanguage
    {
        private string _id;
        private string _description;
        private bool _isDefaultmaster;
        private bool _inUse;


        private IList<DefaultApplicationText> _availableAppText;
        private IList<DefaultApplicationText> _availableSysText;
        /// <summary>
        /// Both lists start empty and InUse starts false.
        /// </summary>
        public Language(string id, string description, bool isDefaultMaster)
        {
            _id = id;
            _description = description;
            _isDefaultmaster = isDefaultMaster;
            _inUse = false;

            _availableAppText = new List<DefaultApplicationText>();
            _availableSysText = new List<DefaultApplicationText>();
        }
        #region ILanguage Members

        public string Description
        {
            get
            {
                return _description;
            }
        }

        public string Id
        {
            get
            {
                return _id;
            }
        }

        public bool IsDefaultMaster
        {
            get
            {
                return _isDefaultmaster;
            }
        }

        public bool InUse
        {
            get
            {
                return _inUse;
            }
            set
            {
                _inUse = value;
            }
        }

        /// <summary>
        /// Returns the first application text whose capability id and text id both match, or null
        /// if none does. The cast works because the constructor creates the list as a List.
        /// </summary>
        internal DefaultApplicationText GetDefaultApplicationText(int capabilityId, int apptextId)
        {
            DefaultApplicationText resp = ((List<DefaultApplicationText>)_availableAppText).Find(delegate(DefaultApplicationText text)
            {
                return text.Capability.Id == capabilityId && text.Id == apptextId;
            });
            return resp;
        }
        /// <summary>
        /// Throws DisplayException both when no text matches and when the match has an empty Text,
        /// so a text found with "" is reported as missing.
        /// </summary>
        internal string GetApplicationTextString(int capabilityId, int apptextId)
        {
            string resp = "";
            DefaultApplicationText txt = GetDefaultApplicationText(capabilityId, apptextId);
            if (txt != null)
            {
                resp = txt.Text;
            }
            if (resp == "")
            {
                throw new DisplayException("The Application Text capability: " + capabilityId + " Id: " + apptextId + " is missing.");
            }
            return resp;
        }

        /// <summary>
        /// Returns the list itself, not a copy, so entries callers add are stored in this language.
        /// </summary>
        internal IList<DefaultApplicationText> AvailableApplicationTexts
        {
            get
            {
                return this._availableAppText;
            }
        }

        internal IList<DefaultApplicationText> AvailableSystemTexts
        {
            get
            {
                return this._availableSysText;
            }
        }
        #endregion
    }
}
