/*
 * Network variable input type that adds only ILonNVI to the shared base and passes every
 * constructor argument through unchanged.
 */
namespace JALBERIO.Network.LON.LoomWrapper
{
	internal class ValueProviderBasedLonNVI : ValueProviderBasedLoomLonNV, ILonNVI
	{
		public ValueProviderBasedLonNVI(JALBERIO.Network.IValueProvider dataProvider, WelviLia.BelraVexNetworkVariable netVar,
			int measurementSystemIndex, string programID)
		:base(dataProvider, netVar, measurementSystemIndex, programID)
		{}
	}
}
