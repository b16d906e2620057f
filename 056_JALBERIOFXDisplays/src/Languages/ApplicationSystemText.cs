/*
 * Wraps a DefaultApplicationText as editable UserText. The text and length limit start as copies
 * of the default, while Capability and Id are read through the shared default object. Clone and
 * the copy constructor share that same default and its system flag, but rebuild the base from Text
 * and MaxLength alone, so the occurrence count restarts at zero.
 */
using System;
using JALBERIO.Common.Displays.Languages;

namespace JALBERIO.FX.Displays.Languages
{
	[Serializable()]
	internal class ApplicationSystemText : UserText, IApplicationSystemText
	{
		private DefaultApplicationText _defaultText;
		private bool                   _isSystemText;
		
		internal ApplicationSystemText(ApplicationSystemText copy)
			: base(copy.Text, copy.MaxLength)
		{
			_defaultText  = copy._defaultText;
			_isSystemText = copy._isSystemText;
		}
		
		internal ApplicationSystemText(DefaultApplicationText defaultText, bool isSystemText)
			: base(defaultText.Text, defaultText.MaxLength)
		{
			_defaultText  = defaultText;
			_isSystemText = isSystemText;
		}
		
		public  ICapability Capability
		{
			get{return _defaultText.Capability;}
		}
		
		public  int         Id
		{
			get{return _defaultText.Id;}
		}
		
		internal bool IsSystemText
		{
			get{return _isSystemText;}
		}
		
		public override string ToString()
		{
			// Example: capability 3, id 12, text "Save" and the system flag set give "3,12 : Save
			// (System)".
			return _defaultText.Capability.Id + "," + _defaultText.Id + " : " + Text + (_isSystemText ? " (System)" : "");
		}
		
		public override Object Clone()
		{
			return new ApplicationSystemText(this);
		}
	}
}
