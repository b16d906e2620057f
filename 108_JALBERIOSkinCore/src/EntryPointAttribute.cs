/*
 * Assembly-level attribute that names a class, readable back through Name; only one may be applied
 * per assembly.
 */
using System;

namespace JALBERIO.Skin.Core
{
    [AttributeUsage(AttributeTargets.Assembly, AllowMultiple = false)]
    public class EntryPointAttribute : Attribute
    {
        private string mName;

        // This is a positional argument
        public EntryPointAttribute(string className)
        {
            mName = className;
        }

        public string Name
        {
            get { return mName; }
        }
    }
}
