/*
 * Pairs a simulable output with its dispatch state, taken from the constructor's second argument.
 * The output base object and list type start at their defaults and are filled in later through
 * their setters.
 */
using JALBERIO.FX;
namespace FXSimulatorEngine
{
	public  class WatchEntry
	{
		private ISimulableOutput moSimOut;
		private eListEntryState poState;
		private Outputbase moOutputBase= null;
		private eListableType moListType;
		public  WatchEntry(JALBERIO.FX.ISimulableOutput simOut, eListEntryState AlRead)
		{
			moSimOut = simOut;
			poState = AlRead;
		}

		#region PUBLIC properties
		public eListableType ListType
		{
			get{ return moListType;}
			set{moListType =value;}
		}
		public eListEntryState State
		{
			get{ return poState;}
			set {poState = value;}
		}
		public JALBERIO.FX.ISimulableOutput SimOutput
		{
			get{ return moSimOut;}
			set { moSimOut = value;}
		}
		public Outputbase OutputObj
		{
			get {return moOutputBase;}
			set {moOutputBase = value;}
		}
		#endregion
		
		}
}
