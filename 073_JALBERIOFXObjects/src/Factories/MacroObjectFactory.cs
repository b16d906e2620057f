/*
 * Builds macro objects for the pool's Macro category, passing the object info's software id as
 * both MacroObject constructor arguments.
 */
using JALBERIO.Common.Objects;
 
namespace JALBERIO.FX.Objects.Factories
{
    internal class MacroObjectFactory : ObjectFactory
    {
        public MacroObjectFactory(string path)
            : base(path)
        {        
        }

        protected override JALBERIO.Common.Objects.IAppObject CreateAppObject(AppObjectInfo objInfo)
        {
            var appObj = new MacroObject(objInfo.SwId, objInfo.SwId);
            return appObj;
        }
    }
}
