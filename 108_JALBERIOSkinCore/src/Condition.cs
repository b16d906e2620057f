/*
 * Keeps a named true/false state that is worked out from values read through a DataProxy, in one
 * of two modes picked by the constructor. In table mode, each entry made by Add holds a reference,
 * a comma-separated list of accepted values and a combining operation, and Refresh folds the
 * IsValid results of the entries. In syntax mode, AddVariable binds references to variable names
 * of an ExpressionBase, and Refresh pushes each value it reads into the expression before calling
 * Evaluate. Both paths end in SetState, which raises Update only when the signaled flag flips. A
 * failed read forces the state to false and records the exception that Invalid reports.
 */
using System;
using System.Collections;

namespace JALBERIO.Skin.Core
{
	public class Condition
	{
		/// <summary>
		/// Entries are kept in insertion order and refreshed in that order; GetConditionSkinType
		/// returns the first entry whose reference matches, so a lookup only ever finds the
		/// earliest of several entries with the same reference.
		/// </summary>
		private ArrayList mTable = new ArrayList();
		private EventHandler mUpdateHandler;
		private string mName;
		/// <summary>
		/// Set as soon as any entry is added with an operation other than exactly "and", and never
		/// cleared; it switches the table refresh from stopping at the first failing entry to
		/// folding every entry through ApplyOperator.
		/// </summary>
		private bool mHasCustomOperation;
		private bool mSignaled;
		private ExpressionBase mExpression;
		/// <summary>
		/// True only when an expression was given to the constructor; it selects RefreshInternal
		/// over RefreshInternalOld.
		/// </summary>
		private bool mSyntaxMode;
		/// <summary>
		/// ValidateRead clears and resets this on every read, so it reflects only the latest read.
		/// </summary>
		private Exception mInvalidException;
		

		public Condition(string name)
		{
			mName = name;
		}

		public Condition(string name, ExpressionBase evaluator) : this(name)
		{
			if (name == null || name == string.Empty)
			{
				throw new ArgumentException("name cannot be null or empty.");
			}

			if (evaluator == null)
			{
				throw new ArgumentException("evaluator cannot be null");
			}

			mSyntaxMode = true;
			mExpression = evaluator;
		}
	
		/// <summary>
		/// Entries made here carry a variable name and no accepted values or operation; syntax-mode
		/// refresh passes their VariableName to the expression.
		/// </summary>
		public void AddVariable (string reference, string variableName)
		{
			if (reference == null || reference == string.Empty)
			{
				throw new ArgumentNullException("Reference cannot be null or zero length string");
			}

			if (variableName == null || variableName == string.Empty)
			{
				throw new ArgumentNullException("variableName cannot be null or zero length string");
			}

			ConditionSkinType conditionType = new ConditionSkinType(reference, variableName);
			mTable.Add(conditionType);
		}

		public string Name
		{
			get {return mName;}
		}

		public void Add(string reference, string condition, string type)
		{
			if (reference == null || reference.Length == 0)
			{
				throw new ArgumentNullException("Reference cannot be null or zero length string");
			}

			if (condition == null || condition.Length == 0)
			{
				throw new ArgumentNullException("Condition cannot be null or zero length string");
			}

			if (type == null || type.Length == 0)
			{
				throw new ArgumentNullException("Type cannot be null or zero length string");
			}

			ConditionSkinType conditionType = new ConditionSkinType(reference, condition, type);
			mTable.Add(conditionType);
		}

		public void Add(string reference, string condition, string type, string operation)
		{
			if (reference == null || reference.Length == 0)
			{
				throw new ArgumentNullException("Reference cannot be null or zero length string");
			}

			if (condition == null || condition.Length == 0)
			{
				throw new ArgumentNullException("Condition cannot be null or zero length string");
			}

			if (type == null || type.Length == 0)
			{
				throw new ArgumentNullException("Type cannot be null or zero length string");
			}

			ConditionSkinType conditionType = new ConditionSkinType(reference, condition, type, operation);
			mTable.Add(conditionType);
			// The comparison is case-sensitive, so "AND" also sets the flag, while ApplyOperator
			// lower-cases it and still treats it as and.
			if (operation != "and") mHasCustomOperation = true;
		}

		public int Count
		{
			get {return mTable.Count;}
		}

		/// <summary>
		/// ConditionStore uses this to refresh only the conditions that mention a changed
		/// reference.
		/// </summary>
		public bool UseReference (string reference)
		{
			return GetConditionSkinType(reference) != null;
		}
		
		public bool Refresh (DataProxy channel)
		{
			if (!mSyntaxMode)
			{	
				return RefreshInternalOld(channel);
			}
			return RefreshInternal(channel);
		}

		public bool Refresh (DataProxy channel, string reference)
		{
			if (!mSyntaxMode)
			{
				return RefreshInternalOld(channel, reference);
			}
			return RefreshInternal(channel, reference);
		}

		/// <summary>
		/// Folds one entry into the running state and does not short-circuit. For example, starting
		/// from true, an (and, valid) entry gives true &amp; true = true, then an (or, invalid)
		/// entry gives true | false = true. Any operation other than and/or throws.
		/// </summary>
		private bool ApplyOperator (ConditionSkinType condType, bool actualState)
		{
			string operation = condType.Operation.ToLower();
			switch (operation)
			{
				case "and":
					actualState &= condType.IsValid;
					break;
				case "or":
					actualState |= condType.IsValid;
					break;
				default:
					throw new ApplicationException(string.Format("{0} is a unsupported condition operation.", operation));
			}
			return actualState;
		}

		public bool Signaled
		{
			get {return mSignaled;}
		}

		public bool Invalid
		{
			get {return InvalidException != null;}
		}

		public Exception InvalidException
		{
			get {return mInvalidException;}
		}

		/// <summary>
		/// Update fires only on a change, so repeated refreshes with the same result raise nothing;
		/// listeners run after mSignaled is set, so they read the new value.
		/// </summary>
		private void SetState (bool newState)
		{
			if (newState != mSignaled)
			{
				mSignaled = newState;
				if (mUpdateHandler != null)
				{
					mUpdateHandler(this, EventArgs.Empty);
				}
			}
		}

		/// <summary>
		/// Returns true when the read failed, either because the proxy recorded an exception or
		/// because the value itself is an exception, which is how DataProxy returns a cached
		/// failure. The value's exception wins because it is assigned last.
		/// </summary>
		private bool ValidateRead (DataProxy channel, object value)
		{
			mInvalidException = null;

			if (channel.Failed)
			{
				mInvalidException = channel.Exception;
			}
			if (value is Exception)
			{
				mInvalidException = (Exception)value;
			}

			return Invalid;
		}

		private ConditionSkinType GetConditionSkinType (string reference)
		{
			foreach (ConditionSkinType type in mTable)
			{
				if (type.Reference == reference)
				{
					return type;
				}
			}

			return null;
		}

		/// <summary>
		/// Reads only the given reference and stores the value in its entry, then re-checks every
		/// entry using the values left from earlier reads. An unknown reference returns false and
		/// leaves the state unchanged.
		/// </summary>
		private bool RefreshInternalOld (DataProxy channel, string reference)
		{
			ConditionSkinType conditionType = GetConditionSkinType(reference);
			if (conditionType == null)
			{
				return false;
			}

			bool actualState = true;	

			object read = channel.Read(conditionType.Reference, null);
			if (ValidateRead(channel, read))
			{
				actualState = false;
			}
			else
			{
				conditionType.Value = read;

				foreach(ConditionSkinType type in mTable)
				{
					// Without custom operations the state is the AND of all entries, and the loop
					// stops at the first entry whose value is not in its accepted list.
					if (!mHasCustomOperation)
					{
						if (type.IsValid)
						{
							continue;
						}
						actualState = false;
						break;
					}
					actualState = ApplyOperator(type, actualState);
				}
			}

			SetState(actualState);
			return mSignaled;
		}

		/// <summary>
		/// Reads every entry in turn; the first failed read sets the state to false and skips the
		/// rest, so their values stay as they were.
		/// </summary>
		private bool RefreshInternalOld (DataProxy channel)
		{
			bool actualState = true;

			foreach(ConditionSkinType type in mTable)
			{
				object read = channel.Read(type.Reference, null);
				if (ValidateRead(channel, read))
				{
					actualState = false;
					break;
				}
				type.Value = read;

				if (!mHasCustomOperation)
				{
					if (type.IsValid)
					{
						continue;
					}
					actualState = false;
					break;
				}
				actualState = ApplyOperator(type, actualState);
			}

			SetState(actualState);

			return mSignaled;
		}

		/// <summary>
		/// Only the changed variable is set; the other variables keep their earlier values or the
		/// defaults from the expression's AddVariable.
		/// </summary>
		private bool RefreshInternal (DataProxy channel, string reference)
		{
			ConditionSkinType conditionType = GetConditionSkinType(reference);
			if (conditionType == null)
			{
				return false;
			}

			bool actualState = true;	

			object read = channel.Read(conditionType.Reference, null);
			if (ValidateRead(channel, read))
			{
				actualState = false;
			}
			else
			{
				mExpression.SetValue(conditionType.VariableName, read);
				actualState = mExpression.Evaluate();
			}

			SetState(actualState);
			return mSignaled;
		}

		private bool RefreshInternal (DataProxy channel)
		{
			bool actualState = true;
			bool failed = false;
			foreach(ConditionSkinType type in mTable)
			{
				// Each read briefly switches the proxy to the mode matching where this reference
				// is already held (expiring cache, plain cache or neither), and the caller's mode
				// is restored before validation.
				ProxyMode backupMode = channel.Mode;
				channel.Mode = channel.GetProxyMode(type.Reference);
				object read = channel.Read(type.Reference, null);
				channel.Mode = backupMode;
				if (ValidateRead(channel, read))
				{
					actualState = false;
					failed = true;
					break;
				}
				mExpression.SetValue(type.VariableName, read);
			}
			// Evaluate runs only when every read succeeded; after a failure the state stays false.
			if (!failed)
			{
				actualState = mExpression.Evaluate();
			}
			SetState(actualState);

			return mSignaled;
		}

		public event EventHandler Update
		{
			add {mUpdateHandler = (EventHandler)Delegate.Combine(mUpdateHandler, value);}
			remove {mUpdateHandler = (EventHandler)Delegate.Remove(mUpdateHandler, value);}

		}
	}
}
