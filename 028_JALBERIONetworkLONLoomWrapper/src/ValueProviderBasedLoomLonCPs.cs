using System;
using System.Collections;
using WelviLia;
using JALBERIO.Network;

namespace JALBERIO.Network.LON.LoomWrapper
{
	/// <summary>
	/// Collection of the configuration points of a device.
	/// </summary>
	internal class ValueProviderBasedLoomLonCPs : ILonCPs
	{
		ILonCP[] cps;
		Hashtable cpTable = null;
		public ValueProviderBasedLoomLonCPs(JALBERIO.Network.IValueProvider dataProvider, WelviLia.BelraVexConfigurations[] confs, string programId, int measurementSystemIndex,
			int nvLonIndex, int nvTypeIndex)
		{
			// compute dimension
			int tot = 0;
			// First pass only sizes the array so the second pass can fill it without resizing.
			for(int i = 0; i < confs.Length; i++)
			{
				tot += ((WelviLia._BelraVexConfigurations)confs[i]).count;
			}
			cps = new ILonCP[tot];
			
			int j = 0;
			WelviLia.BelraVexConfiguration conf;
			for(int i = 0; i < confs.Length; i++)
			{
				for( int k = 0; k < ((WelviLia._BelraVexConfigurations)confs[i]).count; k++)
				{
					// The collection is indexed from 1, so k+1 maps the zero-based loop to it.
					conf = ((WelviLia._BelraVexConfigurations)confs[i]).get_item(k+1);
					cps[j] = new ValueProviderBasedLonCP(dataProvider, conf, programId, measurementSystemIndex, nvLonIndex, nvTypeIndex);
                    // Each COM item is released as soon as the wrapper is built, so the wrapper
                    // must not keep using conf.
                    if (System.Runtime.InteropServices.Marshal.IsComObject(conf)) System.Runtime.InteropServices.Marshal.ReleaseComObject(conf);
                    conf = null;
                    j++;
				}
			}
		}

		internal ValueProviderBasedLoomLonCPs()
		{
			cpTable = new Hashtable();
			cps = new ILonCP[0];
		}

		internal void Add(ValueProviderBasedLoomLonCPs cps)
		{
			foreach(ValueProviderBasedLonCP cp in cps)
				Add(cp);

		}
			
		internal void Add(ValueProviderBasedLonCP cp)
		{
			// Only the default constructor creates the table, so Add on an array-built instance
			// always throws.
			if(cpTable == null) throw new InvalidOperationException("Add can be used only if the object has been created with the default constructor!");
			// A duplicate uniqueID is not added twice; its NVs are merged into the existing entry.
			if(cpTable.ContainsKey(cp.uniqueID))
			{
				ValueProviderBasedLonCP existentCp = (ValueProviderBasedLonCP)cpTable[cp.uniqueID];
				((ValueProviderBasedLonNVs)existentCp.NVs).Add(cp.NVs as ValueProviderBasedLonNVs);
			}
			else
			{
				cpTable.Add(cp.uniqueID, cp);
			}
		}

		/// <summary>
		/// Copies the Add entries into the array when new ones are present; otherwise the
		/// current array is kept.
		/// </summary>
		private void synchArray()
		{
			if(cpTable != null && cpTable.Count != cps.Length)
			{
				cps = new ILonCP[cpTable.Values.Count];
				int i = 0;
				foreach(ILonCP cp in cpTable.Values)
				{
					cps[i] = cp;
					i++;
				}
				// The table is kept whole, so later Adds still merge duplicates and a later sync
				// rebuilds the array from all entries.
			}
		}

		//----------
		// ICPs members
		//----------
		public int Count
		{
			get
			{
				synchArray();
				return cps.Length;
			}
		}

		public ILonCP this[int index]
		{
			get
			{
				synchArray();
				return cps[index];
			}
		}

		public IEnumerator GetEnumerator()
		{
			synchArray();
			return cps.GetEnumerator();
		}
	}
}
