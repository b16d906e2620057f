#region Using Directives

using System;
using System.Collections;
using System.Collections.Generic;

using JALBERIO.FXCommProBacNet.Engine;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.Engine.Object;

#endregion

namespace JALBERIO.FXCommProBacNet.UI.Application.Profile
{
	/// <summary>
	/// ByNameComparer class allows comparison between object by their DISPLAY NAME
	/// </summary>
	class ByNameComparer : IComparer<ICommProObject>
	{
		public int Compare(ICommProObject x, ICommProObject y)
		{
			// Uses String.Compare, which is culture sensitive and case sensitive; null names sort
			// first.
			return String.Compare(x.Name(), y.Name());
		}
	}

	/// <summary>
	/// ByInstanceNumberComparer class allows comparison between object by their Instance index
	/// </summary>
	class ByInstanceNumberComparer : IComparer<ICommProObject>
	{
		public int Compare(ICommProObject x, ICommProObject y)
		{
			int ret = 0;

			// Only the instance number is compared, so objects of different types with equal
			// instances compare as equal.
			int Xobjinstance = CommProUtility.GetObjInstanceFromObjIdentifier(x.BACnetObjectIdentifier());
			int Yobjinstance = CommProUtility.GetObjInstanceFromObjIdentifier(y.BACnetObjectIdentifier());
			
			if (Xobjinstance > Yobjinstance)
				ret = 1;
			else if (Xobjinstance < Yobjinstance)
				ret = -1;
				
			return ret;
		}
	}
}
