/*
 * Holds four integer values (CDB, DDB, SDB, ShDB) as a serializable IFwDimension. Shorter
 * constructors chain to the four-argument one and fill omitted trailing values with zero, and
 * every value stays writable through its property.
 */
using System;
using System.Runtime;
using JALBERIO.Common.Items;
using JALBERIO.Common.Objects;
using JALBERIO.Common.Utilities;

namespace JALBERIO.FX.Common
{
	#region FwDimension
	[Serializable()]
	public class FwDimension: JALBERIO.Common.Objects.IFwDimension
	{
		#region Private Propeties
		int miCDB;
		int miDDB;
		int miSDB;
		int miShDB;

		#endregion
		#region constructor

		/// <summary>
		/// Leaves all four fields at the int default of zero.
		/// </summary>
		public FwDimension()
		{
		}

		/// <summary>
		/// For example, new FwDimension(5) gives CDB 5 and DDB, SDB and ShDB 0.
		/// </summary>
		public FwDimension(int CDB)
			: this(CDB, 0, 0, 0)
		{
		}

		public FwDimension(int CDB, int DDB)
			: this(CDB, DDB, 0, 0)
		{
		}

		public FwDimension(int CDB, int DDB, int SDB)
			: this(CDB, DDB, SDB, 0)
		{
		}

		public FwDimension(int CDB, int DDB, int SDB, int shDB)
		{
			miCDB = CDB;
			miDDB = DDB;
			miSDB = SDB;
			miShDB = shDB;
		}
		#endregion
		#region Public Properties
		public int CDB
		{
			get
			{
				return miCDB;
			}
			set
			{
				miCDB = value;
			}
		}

		public int DDB
		{
			get
			{
				return miDDB;
			}
			set
			{
				miDDB = value;
			}
		}

		public int SDB
		{
			get
			{
				return miSDB;
			}
			set
			{
				miSDB = value;
			}
		}
		/// <summary>
		/// Setters store any int unchecked, negatives included.
		/// </summary>
		public int ShDB
		{
			get
			{
				return miShDB;
			}
			set
			{
				miShDB = value;
			}
		}
		#endregion
	}
	#endregion

}
