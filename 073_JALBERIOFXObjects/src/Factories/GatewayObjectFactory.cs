/*
 * Builds gateway objects with the native factory's object creation, but attaches an empty profile:
 * empty input and output lists and null attributes, whatever the XML describes.
 */
using JALBERIO.Common.Objects;
using JALBERIO.FX.Objects.Factories;
using JALBERIO.FX.Objects.Items;

namespace JALBERIO.FX.Objects.Factories;

class GatewayObjectFactory : NativeObjectFactory
{
    // constructor
    public GatewayObjectFactory(string path): base(path)
    {
    }

    protected override void CreateProfile(JALBERIO.Common.Objects.IAppObject appObj, AppObjectInfo objInfo)
    {
        ObjectProfile prof = new ObjectProfile(new ObjectItemList<JALBERIO.Common.Items.IInput>(), 
            new ObjectItemList<JALBERIO.Common.Items.IOutput>(), null);

        (appObj as AppObject).AttachProfile(prof);
    }
}
