/*
 * A fixed record of a built-in application text holding its id, text, length limit, system flag
 * and owning capability, all set once by the constructor. ApplicationSystemText takes its starting
 * text and limit from this record and reads Capability and Id through it.
 */
using System;
using JALBERIO.Common.Displays.Languages;

namespace JALBERIO.FX.Displays.Languages
{
	[Serializable()]
	internal class DefaultApplicationText
	{
		private int            _id;
		private string         _text;
		private int            _maxLength;
		private bool           _isSystem;
		private ICapability _capability;
		
		public DefaultApplicationText(int id, string text, int maxLen, bool isSystem, ICapability capability)
		{
			_id         = id;
			_isSystem   = isSystem;
			_capability = capability;
			_maxLength  = maxLen;
			
			_text       = text;
		}

		public int Id {get{return _id;}}
		public string Text {get{return _text;}}
		public int MaxLength {get{return _maxLength;}}
		
		public ICapability Capability {get{return _capability;}}
		public bool IsSystem {get{return _isSystem;}}

		public override string ToString()
		{
			return _capability.Id + "," + _id + " : " + _text + (_isSystem ? " (System)" : "");
		}
	}
}
