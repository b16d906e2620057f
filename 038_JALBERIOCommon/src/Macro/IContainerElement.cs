/*
 * Extends IApplicationElement into an element that holds child elements, graphic objects,
 * interface points, continuations and statistics. Children, graphics and interface points change
 * through paired Add and Remove methods, while the Load methods take a whole continuations object,
 * graphic list or statistics object at once. Because a container is itself an IApplicationElement,
 * containers can sit inside other containers to any depth.
 */
using System.Collections.Generic;

using JALBERIO.Common.Drawing;
using JALBERIO.Common.Items;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.Common.Macro
{
    public interface IContainerElement : IApplicationElement
    {
        JALBERIO.Utilities.Collections.Generics.IReadOnlyList<IApplicationElement> AppElements
        { get; }
        
        // Graphic objects collection contains the list of objects to paint
        IList<IGraphicObject> GraphicElements
        { get; }
        
        IContinuations Continuations
        { get; }

        void AddGraphicObject(IGraphicObject obj);

        void RemoveGraphicObject(IGraphicObject obj);

        void AddInternalObject(IApplicationElement obj);

        void RemoveInternalObject(IApplicationElement obj);

        void AddInterfacePoint(IApplicationItem item);

        void RemoveInterfacePoint(IApplicationItem item);

        void LoadContinuations(IContinuations oContinuations);

        void LoadGraphicObjects(IList<IGraphicObject> oGraphicObjectList);

        IContainerElementStatistics Statistics
        { get; }

        void LoadStatistics(IContainerElementStatistics oStatistics);
    }
}
