/*
 * A custom point is a pollable BACnet object that holds a list of custom items. Each item has a
 * name, a reference key, raw reference bytes, a factor, the underlying IItem and a link back to
 * the point that owns it.
 */
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.FXCommProBacNet.Engine.ObjectModel
{
    //--------------------------------------------
    public interface IFxCustomItem
    //--------------------------------------------
    {
        string Name { get; }
        string ReferenceKey { get; }
        int Factor { get; }
        byte[] Reference { get; }
        JALBERIO.Common.Items.IItem IItem { get; }
        IFxCustomPoint Owner { get; }
    }

    //--------------------------------------------
    public interface IFxCustomPoint : ICommProObject, IPollableItem
    //--------------------------------------------
    {
        VisitableList<IFxCustomItem> FxCustomItems();
    }
}
