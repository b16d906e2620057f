/*
 * Extends LogicStatus with the ID of the application language a state belongs to. Clone builds
 * this type, so the ID survives cloning.
 */
using System;

using JALBERIO.Common.Displays.Points;

namespace JALBERIO.FX.Displays.Points
{
    [Serializable]
    public class LanguagePreferenceStatus : LogicStatus, ILanguagePreferenceStatus
    {
        private string _associatedLanguageId;

        #region cnstrs & dstr

        internal LanguagePreferenceStatus(string name, int value, bool selected, DisplayApplication appl)
            :
            base(name, value, selected, appl)
        {
            // A new state starts with no language, which CompactStates treats as a slot to push to
            // the end.
            _associatedLanguageId = null;
        }

        internal LanguagePreferenceStatus(LanguagePreferenceStatus copy)
            : base(copy)
        {
            _associatedLanguageId = copy._associatedLanguageId;
        }

        #endregion

        public string AssociatedLanguage
        {
            get { return _associatedLanguageId; }
            set
            { _associatedLanguageId = value; }
        }

        #region ICloneable Members

        public override object Clone()
        {
            return new LanguagePreferenceStatus(this);
        }

        #endregion
    }
}
