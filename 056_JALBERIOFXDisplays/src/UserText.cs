/*
 * Holds an editable text with a length limit, an occurrence count and an offset, and raises
 * TextChanged when the text actually changes. Equality, hashing and ordering all go through
 * ToString, so two instances match when their text and occurrence count match, whatever their
 * limit or offset.
 */
using System;
using System.Runtime.CompilerServices;
using JALBERIO.Common.UoM;
using JALBERIO.Common.Displays;
using JALBERIO.Common.Displays.Compilers;

namespace JALBERIO.FX.Displays
{
	[Serializable()]
	public class UserText : IUserText, IComparable, ICloneable, ICompile
	{
		private string           _text = "";
		private string           _offset;
		
		private int              _occurencies;
		private int              _maxLength;
		private int              _originalMaxLength;
		
		public UserText(UserText original)
		{
            _text              = original._text;
            _offset            = original._offset;
            _occurencies       = original._occurencies;
            _maxLength         = original._maxLength;
            _originalMaxLength = original._originalMaxLength;
		}
		
		internal UserText(string text, int maxLength)
			: this(text, maxLength, 0)
		{
		}
		
		internal UserText(string text, int maxLength, int n)
		{
			_text               = text;
			_occurencies        = n;
			_maxLength          = maxLength;
			_originalMaxLength  = maxLength;
		}
		
		/// <summary>
		/// Backing delegate for TextChanged; add and remove are synchronized on the instance, so
		/// concurrent subscriptions don't overwrite each other.
		/// </summary>
		private EventHandler dr;
		public event EventHandler TextChanged
		{
			[MethodImpl(MethodImplOptions.Synchronized)]
		  add    { dr += value; }
			[MethodImpl(MethodImplOptions.Synchronized)]
		  remove { dr -= value; }
		}
		
		public virtual string Text 
		{
			set 
            {
                // Assigning the current text raises nothing, and null is stored as empty, so
                // setting null while the text is already empty still raises TextChanged once.
                if (value != _text)
                {
                    _text = (value == null) ? "" : value;
                    if (dr != null)
                    {
                        dr(this, new EventArgs());
                    }
                }
			}
			
			get 
            { 
                return  (_text == null) ? "" : _text; 
            }
		}

		public virtual int MaxLength 
		{
			set 
			{
				_maxLength = value;
				// Lowering the limit cuts the stored text directly, bypassing the Text setter, so
				// no TextChanged is raised; for example, "Hello" with a limit of 3 becomes "Hel".
				if (_maxLength < _text.Length) 
				{
					_text = _text.Substring(0, _maxLength);
				}
			}
			
			get { return  _maxLength; }
		}

		public int Occurencies 
		{
			set { _occurencies = value; }
			
			get { return  _occurencies; }
		}
		
		public int MasterLength 
		{
			get { return _text.Length; }
		}

        public void ResetOriginalMaxLength()
        {
            // Restores only the limit, so text cut by an earlier MaxLength set stays cut.
            _maxLength = _originalMaxLength;
        }

		public string GetOffset(eDBTableType type)
		{
			return _offset;
		}
		
		public void SetOffset(eDBTableType type, string offset)
		{
			_offset = offset;
		}
		
		public override string ToString()
		{
			return _text + " (" + _occurencies + ")";
		}
		
		public override bool Equals(Object obj)
		{
			return this.ToString().Equals(obj.ToString());
		}
		
		public override int GetHashCode()
		{
			return this.ToString().GetHashCode();
		}
		
		public int CompareTo(Object obj)
		{
			return this.ToString().CompareTo(obj.ToString());
		}
		
		public virtual Object Clone()
		{
			return new UserText(this);
		}
	}
}
