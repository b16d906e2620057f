/*
 * Contract for adding one profile item from its key, name, item type, snvt ID, permanence flag,
 * value and type override, all but permanence given as strings.
 */
using System.Windows.Forms;

using JALBERIO.FX.Trends;
using JALBERIO.FX.Events;
using JALBERIO.FX.Devices;
using JALBERIO.FX.Profiles;
using JALBERIO.FX.Objects;
using JALBERIO.FX.Common;
using JALBERIO.FX.Applications;
using JALBERIO.FX.Application.Data;

using JALBERIO.Common.Items;
using JALBERIO.Common.UoM;
using JALBERIO.Common.Utilities;

namespace JALBERIO.FX.UI.AppPointPlugIn
{
	public interface IProfileItems
	{
		void Add(string strKey, 
				 string strName,
				 string strItemType, 
				 string strSnvtID, 
				 bool bPermanent, 
				 string strValue,
				 string strTypeOverride);
	}
}
