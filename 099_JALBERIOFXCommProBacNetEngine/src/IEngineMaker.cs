/*
 * Factory contract: its single method MakeEngine returns an IEngineManager.
 */
namespace JALBERIO.FXCommProBacNet.Engine
{
    //---------------------------------------------------------------
    public interface IEngineMaker
    //---------------------------------------------------------------
    {
        IEngineManager MakeEngine();
    }
}
