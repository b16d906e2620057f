/*
 * Represents a numbered state with a selection flag and a name that can be backed by a user text
 * in the application's language set. Name and IsSelected changes raise PointStatusChanged. Once a
 * text index is set, Name reads from the master language and caches the result in _name. Offsets
 * come from that text when indexed, and otherwise from a locally stored value.
 */
using System;

using JALBERIO.Common.Types;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Points;
using JALBERIO.Common.Displays.Languages;
using JALBERIO.Common.Displays.Compilers;
using JALBERIO.FX.Displays.Languages;
using JALBERIO.Utilities.Generics;

namespace JALBERIO.FX.Displays.Points
{
    [Serializable]
    public class LogicStatus : NameValueCouple<int, string>, IEnumStatus, ICompile, IApplicationDependentItem
    {
        #region attributes

        protected string _name;
        protected bool _selected;
        protected int _nameUTId;
        protected DisplayApplication _appl;
        protected string _textOffset;

        #endregion

        #region cnstrs & dstr

        internal LogicStatus(string name, int value, bool selected, DisplayApplication appl)
            : this(null, value, selected)
        {
            _appl = appl;
            Name = name;
        }

        internal LogicStatus(string name, int value, bool selected)
            : this(name, value)
        {
            Name = name;
            _selected = selected;
            _appl = null;
            _nameUTId = 0;
            // The offset starts at "FFFF" and is what GetOffset returns until a text index is set.
            _textOffset = "FFFF";
        }

        internal LogicStatus(string name, int value) : base(name, value)
        { }

        internal LogicStatus(LogicStatus copy) : base(copy._name, copy.Value)
        {
            _name = copy._name;
            _selected = copy._selected;
            _appl = copy._appl;
            // The copy is not tied to any text index, so its Name returns the copied _name until a
            // new one is set.
            _nameUTId = 0;
        }

        #endregion

        #region IEnumStatus Members

        public virtual bool IsSelected
        {
            get { return _selected; }
            set
            {
                // The event is raised on every assignment, even when the value is unchanged.
                _selected = value;
                if (PointStatusChanged != null)
                    PointStatusChanged(this, new EventArgs());
            }
        }

        public override string Name
        {
            get
            {
                String text = _name;
                if (_nameUTId > 0)
                {
                    text = _appl.Languages.GetMasterLanguage()[_nameUTId].Text;
                    _name = text;
                }
                return text;
            }
            set
            {
                // Renaming to the current text does nothing and raises no event.
                if (value != _name)
                {
                    _name = value;
                    if (_appl != null)
                    {
                        (_appl.Languages as ApplicationLanguageSet).RemoveTextByIndex(_nameUTId, value);
                        _nameUTId = (_appl.Languages as ApplicationLanguageSet).AddTextAndGetIndex(value, _appl);
                    }
                    if (PointStatusChanged != null)
                        PointStatusChanged(this, new EventArgs());
                }
            }
        }

        public String GetOffset(eDBTableType type)
        {
            // With a text index, the master-language text supplies the offset, always asked for
            // USERTEXTS_DBV1 whatever type is passed. Otherwise the stored offset is returned for
            // any type.
            if (_nameUTId > 0)
            {
                IApplicationLanguage masterLanguage = _appl.Languages.GetMasterLanguage();

                IUserText nameText = masterLanguage[_nameUTId];

                ICompile nameTextAsCompiled = nameText as ICompile;

                return nameTextAsCompiled.GetOffset(eDBTableType.USERTEXTS_DBV1);
            }
            else
                return _textOffset;
        }

        public void SetOffset(eDBTableType type, String offset)
        {
            // Offsets for any other table type are ignored.
            if (type == eDBTableType.USERTEXTS_DBV1)
                _textOffset = offset;
        }

        public event EventHandler PointStatusChanged;

        protected void OnPointStatusChanged()
        {
            if (PointStatusChanged != null)
                PointStatusChanged(this, new EventArgs());
        }
        #endregion

        #region Languages

        internal int NameUTId { get { return _nameUTId; } }

        internal void SetNameUTId(int id)
        {
            // Sets the index directly, without touching the language set or raising an event. Any
            // value above 0 makes Name read the master-language text.
            _nameUTId = id;
        }


        #endregion

        #region ICloneable Members

        public virtual object Clone()
        {
            return new LogicStatus(this);
        }

        #endregion

        internal void ChangeOccurences(bool incr)
        {
            // Adjusts the usage count of this state's text in every language that holds it as a
            // UserText; decrements stop at 0.
            if (_nameUTId > 0)
            {
                UserText nameText;
                foreach (ApplicationLanguage lang in _appl.Languages)
                {
                    nameText = lang[_nameUTId] as UserText;
                    if (nameText != null)
                        if (incr)
                            nameText.Occurencies += 1;
                        else if (nameText.Occurencies > 0)
                            nameText.Occurencies -= 1;
                }
            }
        }



        #region ICompile Members

        public void SetApplication(IDisplayApplication app)
        {
            // An application that is not a DisplayApplication leaves _appl null.
            _appl = app as DisplayApplication;
        }

        #endregion


    }
}
