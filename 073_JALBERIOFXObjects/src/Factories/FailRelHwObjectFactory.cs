/*
 * Turns an object description into a FailRelObject by taking the HWObject built by the hardware
 * factory and wrapping its fields again with the description's SwId.
 */
using JALBERIO.Common.Objects;
using JALBERIO.FX.Objects.Factories;

namespace JALBERIO.FX.Objects.Factories;

class FailRelHwObjectFactory : HwObjectFactory
{
    public FailRelHwObjectFactory(string path) : base(path)
    {
    }

    protected override IAppObject CreateAppObject(AppObjectInfo objInfo)
    {
        FailRelObject FailRelObj;
        // The cast holds because the base factory returns an HWObject.
        HWObject hwObj = (HWObject)base.CreateAppObject(objInfo);
        FailRelObj = new FailRelObject(hwObj.Name, hwObj.Description, hwObj.ObjIcon, 
            objInfo.SwId, hwObj.Category, hwObj.FwDimension, hwObj.FwID);

        return FailRelObj;
    }
}
