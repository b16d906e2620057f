/*
 * Base for true/false expressions over named variables: subclasses implement Evaluate and read
 * variables as doubles through GetValue, and Condition feeds values in through SetValue, which
 * overwrites, while AddVariable keeps an existing value.
 */
using System;
using System.Collections;

namespace JALBERIO.Skin.Core
{
	public abstract class ExpressionBase
	{
		private Hashtable mVariables = new Hashtable();

		public void AddVariable(string name, object value)
		{
			if (!mVariables.ContainsKey(name))
			{
				mVariables.Add(name, value);
			}
		}

		public abstract bool Evaluate();
		protected double GetValue(string variableName)
		{
			return System.Convert.ToDouble(mVariables[variableName]);
		}
		public void SetValue(string variableName, object value)
		{
			mVariables[variableName] = value;
		}
	}
}
