/*
 * Collects pending writes. One Add stores the simulable input itself, and passes the new value to
 * an input that is already listed. The other Add stores WriteEntry objects and drops any whose
 * input is already present. Entries are found by input object and removed by position.
 */
using System;
using JALBERIO.Common.Collections;
using JALBERIO.FX;
using System.Threading;
namespace FXSimulatorEngine
{
	public class DispatcherWriteList:SyncronizedCollection
	{
		public  Mutex wlWriteMtx = new  Mutex();
		public  void Add(JALBERIO.FX.ISimulableInput SimlInput)
		{

			int i = this.InnerList.IndexOf(SimlInput);

			if (i<0)
				this.InnerList.Add(SimlInput);		
			else
				((ISimulableInput)this.InnerList[i]).SetValue( ((ISimulableItem)SimlInput).GetValue());

		}
		public  void Add(WriteEntry we)
		{
			try
			{
				foreach( WriteEntry woe in this.InnerList)
				{
					if (woe.simInp == we.simInp)
					{
						return;
					}
				}
				this.InnerList.Add(we);
			}
			catch (Exception E)
			{
				System.Diagnostics.Debug.Print(E.Message);
			}
		}
		public int GetByInputbase(InputBase ib)
		{
			// Counts positions so that the zero-based index of the first entry whose InputObj is
			// ib is returned, or -1 when none matches.
			int c = 0;
			foreach(WriteEntry we in this.InnerList)
			{			
				if (we.InputObj == ib)
					return c;

				c++;
			}
			return -1;
		}
		public void Remove(int index)
		{
			this.InnerList.RemoveAt(index);	
		}
		public WriteEntry Item(int Index)
		{
			return (WriteEntry)this.InnerList[Index];
		}
	}
}
