/*
 * Marks a property for the unit grid: EditableUnit reads and writes the property through
 * Reference, shows Text as the row name and starts the row read-only if ReadOnly is set. When
 * Condition names a store condition, each later descriptor refresh sets read-only to that
 * condition's signal, inverted when EnabledOn is true.
 */
using System;

namespace JALBERIO.Skin.Core
{
    /// <summary>
    /// Indicates details about property and visualization in the Grid.
    /// </summary>
    [AttributeUsage(AttributeTargets.Property)]
    public class DisplayDetailsAttribute : Attribute
    {
        private string mText;
        private string mCondition;
        private string mReference;
        private bool mReadOnly;
        private bool mEnabledOn;

        public DisplayDetailsAttribute(string reference, string text, bool readOnly, string condition, bool enabledOn)
        {
            this.mReference = reference;
            this.mText = text;
            this.mReadOnly = readOnly;
            this.mCondition = condition;
            this.mEnabledOn = enabledOn;
        }

        /// <summary>
        /// Leaves Text and Reference null, since they have no setters; a null Condition skips the
        /// condition refresh.
        /// </summary>
        public DisplayDetailsAttribute()
        { }

        public string Text { get { return mText; } }
        public bool ReadOnly { get { return mReadOnly; } set { mReadOnly = value; } }
        public string Condition { get { return mCondition; } set { mCondition = value; } }
        public bool EnabledOn { get { return mEnabledOn; } set { mEnabledOn = value; } }
        public string Reference { get { return mReference; } }
    }
}
