/*
 * Defines a LogicStatus built with no application, carrying a text ID fixed at construction and
 * exposed read-only through TextId.
 */
using System;

namespace JALBERIO.FX.Displays.Points
{
    [Serializable]
    public class PreferenceEnumStatus : LogicStatus
    {
        private int _textId;

        #region internal cnstr & dstr & methods

        internal PreferenceEnumStatus(string name, int value, bool selected, int textId) : base(name, value, selected)
        {
            _textId = textId;
        }

        internal int TextId { get { return _textId; } }

        #endregion
    }
}
