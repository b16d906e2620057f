/*
 * Carries a display text for a field, which EnumStringConverter returns for enum members marked
 * with it.
 */
using System;

namespace JALBERIO.Common.Utilities
{
    public class EnumAttribute : Attribute
    {
        private string mText;

        public EnumAttribute(string text)
        {
            mText = text;
        }

        public string Text
        {
            get { return mText; }
        }

    }
}
