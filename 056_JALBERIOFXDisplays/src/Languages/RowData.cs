/*
 * Collects the data for one sheet row: a type label and, per language ID, that language's text,
 * plus the text id, MaxLength, CapId and SwId taken from the text added last.
 */
using System;

namespace JALBERIO.FX.Displays.Languages
{
    class RowData
    {
        private string _type;
        private int _capId;
        private int _swId;
        private int _txtId;
        private System.Collections.Generic.Dictionary<string, JALBERIO.Common.Displays.IUserText> _texts;
        private int _maxLength;

        internal RowData(string type)
        {
            _type = type;
            _txtId = 0;
            _texts = new System.Collections.Generic.Dictionary<string, JALBERIO.Common.Displays.IUserText>();
        }

        /// <summary>
        /// Each call replaces the row-level values, so they come from the last language added. A
        /// system text sets CapId from its capability and SwId from its id; any other text sets
        /// CapId to -1 and leaves SwId as it was, 0 for user rows. A repeated langID replaces that
        /// language's text.
        /// </summary>
        internal void AddText(string langID, int txtId, JALBERIO.Common.Displays.IUserText t)
        {
            _texts[langID] = t;
            _txtId = txtId;
            _maxLength = t.MaxLength;
            JALBERIO.Common.Displays.Languages.IApplicationSystemText sysText = t as JALBERIO.Common.Displays.Languages.IApplicationSystemText;
            if (sysText != null)
            {
                _capId = sysText.Capability.Id;
                _swId = sysText.Id;
            }
            else
            {
                _capId = -1;
            }
        }

        internal string Type
        {
            get { return _type; }
        }

        internal int ID
        {
            get { return _txtId; }
        }

        internal int CapId
        {
            get { return _capId; }
        }

        internal int SwId
        {
            get { return _swId; }
        }

        internal System.Collections.Generic.Dictionary<string, JALBERIO.Common.Displays.IUserText> Texts
        {
            get { return _texts; }
        }

        internal int MaxLength
        {
            get{return _maxLength;}
        }
    }
}
