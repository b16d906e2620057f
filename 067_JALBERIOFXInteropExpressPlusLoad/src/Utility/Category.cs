/*
 * A named group holding a mutable list of model names. ToString returns the name, so displaying
 * the object shows its name.
 */
using System.Collections.Generic;

namespace JALBERIO.FX.Interop.ExpressPlusLoader.ApplicationSelector.Utility
{
    public class Category
    {
        string m_Name;
        IList<string> m_Models;

        public Category(string name)
        {
            m_Name = name;
            m_Models = new List<string>();
        }

        /// <summary>
        /// Returns the list itself, so callers add models to it in place.
        /// </summary>
        public IList<string> Models
        {
            get { return m_Models; }
        }

        public string Name
        {
            get { return m_Name; }
        }

        public override string ToString()
        {
            return m_Name;
        }
    }
}
