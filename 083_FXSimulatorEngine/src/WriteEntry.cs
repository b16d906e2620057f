/*
 * Wraps a simulable input for the write list together with a write state. Each new entry starts
 * Unwritten, and its input object stays null until assigned.
 */
using JALBERIO.FX;

namespace FXSimulatorEngine
{
	public class WriteEntry
	{
		private ISimulableInput moSimInp;
		private eWriteState poState;
		private InputBase moInputBase = null;

		public ISimulableInput simInp
		{
			get{ return moSimInp;}
			set{ moSimInp = value;}
		}
		public InputBase InputObj
		{
			get {return moInputBase;}
			set{moInputBase = value;}
		}
		public eWriteState State
		{
			get{ return poState;}
			set{poState = value;}
		}

		public  WriteEntry (JALBERIO.FX.ISimulableInput ISimulIn)
		{
			moSimInp = ISimulIn;
			poState = eWriteState.Unwritten;
		}
	}
}
