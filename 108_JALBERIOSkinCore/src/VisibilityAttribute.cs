/*
 * Marks a property or enum field as shown or hidden according to a named condition; the condition
 * name must be neither null nor empty.
 */
using System;

namespace JALBERIO.Skin.Core
{
	[AttributeUsage(AttributeTargets.Property | AttributeTargets.Field, AllowMultiple = false, Inherited = true)]
	public sealed class VisibilityAttribute : Attribute
	{
		#region implementation of member elements

		private string mConditionName;

		private bool mHideMode;

		#endregion implementation of member elements

		#region construction(s)

		public VisibilityAttribute(string conditionName, bool hideMode)
		{
			if ((conditionName == null) || (conditionName.Length == 0))
			{
				throw new ArgumentException("conditionName cannot be null or zero lengt string.", "conditionName");
			}
			mConditionName = conditionName;
			mHideMode = hideMode;
		}

		#endregion construction(s)

		#region interface

		public string Condition
		{
			get { return mConditionName; }
		}

		public bool IsHideMode
		{
			get { return mHideMode; }
		}

		#endregion interface

		#region private area

		/// <summary>
		/// With hide mode, the item is included only while the condition is not signaled. Without
		/// hide mode, it is included only while the condition is signaled. For example, hideMode
		/// true with a signaled condition returns false.
		/// </summary>
		internal bool Include(bool conditionState)
		{
			if (this.IsHideMode && !conditionState)
			{
				return true;
			}

			if (!this.IsHideMode)
			{
				if (conditionState)
				{
					return true;
				}
			}

			return false;
		}

		#endregion private area
	}
}
