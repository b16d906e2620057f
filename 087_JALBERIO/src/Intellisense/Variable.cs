using System;

namespace Intellisense
{
	/// <summary>
	/// Variable - a composite that defines a variable name and an array of stings to be
	/// used as the variable values.
	/// </summary>
	[Serializable()]
	public class Variable
	{
        /// <summary>
        /// Both fields stay null after the parameterless constructor until set.
        /// </summary>
        private string m_Name;
        private string[] m_values;

        /// <summary>
        /// constructor - does nothing
        /// </summary>
        public Variable()
        {
        }

        /// <summary>
        /// costructor - used to initialize the composite
        /// </summary>
        public Variable(string name, string[] values)
        {
            m_Name = name;
            // The array is kept by reference, not copied, so later edits by the caller show up
            // here.
            m_values = values;
        }


        /// <summary>
        /// used to set/read the variable name
        /// </summary>
        public string Name
        {
            get { return m_Name; }
            set { m_Name = value; }
        }

        /// <summary>
        /// used to set/read the variable string values
        /// </summary>
        public string[] Values
        {
            // Returns the stored array itself; editing its elements changes this variable's
            // values.
            get { return m_values; }
            set { m_values = value; }
        }
	}
}
