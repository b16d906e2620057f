using System;

namespace JALBERIO.Skin.Core
{
	/// <summary>
	/// Holds a value as a string or a float, according to its type name, and compares other objects
	/// against it by that type.
	/// </summary>
	internal class SkinType
	{
		private string mType;
		private object mValue;

		public SkinType (string type)
		{
			mType = type;
		}

		public object Value
		{
			get {return mValue;}
			set
			{
				// Converts on assignment: "numeric" stores a float through Convert.ToSingle and
				// "string" casts; any other type name throws.
				switch (mType)
				{
					case "string":
						mValue = (string)value;
						break;
					case "numeric":
						mValue = Convert.ToSingle(value);
						break;
					default:
						throw new NotImplementedException(string.Format("{0} type not supported by SkinType.", mType));
				}
			}
		}

		public override bool Equals(object obj)
		{
			bool result;

			// A numeric comparison whose argument cannot be parsed returns false instead of
			// throwing, while other conversion errors propagate; for "string", the argument must
			// be a string.
			switch (mType)
			{
				case "string":
					result = ((string)obj).Equals(mValue);
					break;
				case "numeric":
					try
					{
						float actual = Convert.ToSingle(obj);
						float defined = Convert.ToSingle(mValue);
						result = (actual.Equals(defined));
					}
					catch (FormatException)
					{
						result = false;
					}
					catch
					{
						throw;
					}
					break;
				default:
					throw new NotImplementedException(string.Format("{0} type not supported by SkinType.", mType));
			}
			return result;
		}

		public override int GetHashCode()
		{
			// Returns the identity hash, which does not depend on Value.
			return base.GetHashCode ();
		}

		/// <summary>
		/// The == operator calls Equals and so shares its rules; a null on either side is compared
		/// by reference, so Condition's "entry == null" tests find a missing entry.
		/// </summary>
		public static bool operator == (SkinType a, object b)
		{
			if ((object)a == null || b == null) return (object)a == b;
			return a.Equals(b);
		}

		public static bool operator != (SkinType a, object b)
		{
			return !(a == b);
		}
	}

	/// <summary>
	/// A table-condition entry: a data reference, a combining operation, and accepted values that
	/// IsValid checks against the current Value.
	/// </summary>
	internal class ConditionSkinType : SkinType
	{
		private string mReference;
		/// <summary>
		/// Entries added without an operation combine by AND.
		/// </summary>
		private string mOperation = "and";
		private object[] mCondition;
		private string mVarName;
		
		public ConditionSkinType(string reference, string condition, string type) : base(type)
		{
			mReference = reference;
			// Accepted values are split on commas with no trimming; for example, "1,2" gives "1"
			// and "2".
			mCondition = condition.Split(',');
		}

		public ConditionSkinType(string reference, string condition, string type, string operation):this(reference, condition, type)
		{
			mOperation = operation;
		}

		/// <summary>
		/// Variable entries have no type, accepted values or operation; only Reference and
		/// VariableName carry data.
		/// </summary>
		public ConditionSkinType(string reference, string variableName) : base (null)
		{
			mReference = reference;
			mVarName = variableName;
			mOperation = null;
		}

		public string Reference
		{
			get {return mReference;}
		}

		public bool IsValid
		{
			get
			{
				foreach (object value in mCondition)
				{
					// This calls Equals with each accepted value, and the first match wins; for
					// example, a numeric Value of 2 checked against "1,2" fails on "1" and matches
					// "2".
					if (this == value)
					{
						return true;
					}
				}
				return false;
			}
		}

		public string Operation
		{
			get {return mOperation;}
		}

		public string VariableName
		{
			get {return mVarName;}
		}
	}
}
