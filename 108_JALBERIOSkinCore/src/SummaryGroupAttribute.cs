/*
 * Property attribute carrying a single group caption in Text. It is inherited by overriding
 * properties and may be applied only once per property.
 */
using System;

namespace JALBERIO.Skin.Core
{
    [AttributeUsage(AttributeTargets.Property, AllowMultiple = false, Inherited = true)]
    public sealed class SummaryGroupAttribute : Attribute
    {
        #region implementation of member elements

        private string mText;

        #endregion implementation of member elements

        #region constructor(s)

        public SummaryGroupAttribute(string text)
        {
            mText = text;
        }

        #endregion constructor(s)

        #region interface

        public string Text
        {
            get { return mText; }
        }

        #endregion interface

    }
}
