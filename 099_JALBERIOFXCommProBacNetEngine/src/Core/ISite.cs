/*
 * Internal contract for a holder that returns its controllers as a VisitableList of IController.
 */
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;

namespace JALBERIO.FXCommProBacNet.Engine.Core
{
    //--------------------------------------------------------
    internal interface ISite
    //--------------------------------------------------------
    {
        VisitableList<IController> Controllers();
    }
}
