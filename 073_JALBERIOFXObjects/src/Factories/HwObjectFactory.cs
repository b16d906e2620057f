/*
 * Wraps the native factory's result as an HWObject. The base parses name, description, icon,
 * category, firmware dimension and ID from the XML, and this code copies them over with the
 * description's SwId.
 */
using JALBERIO.Common.Objects;
using JALBERIO.Common.Utilities;

namespace JALBERIO.FX.Objects.Factories
{
    class HwObjectFactory : NativeObjectFactory
    {
        public HwObjectFactory(string path) : base(path) 
        {
        }

        protected override IAppObject CreateAppObject(AppObjectInfo objInfo)
        {
            HWObject hwObj;
            NativeObject natObj = (NativeObject)base.CreateAppObject(objInfo);
            hwObj = new HWObject(natObj.Name, natObj.Description, natObj.ObjIcon, 
                objInfo.SwId, natObj.Category, natObj.FwDimension, natObj.FwID);
            
            return hwObj;
        }
    }    
}
