/*
 * Holds the site's controllers in one VisitableList created at construction. Controllers returns
 * that same instance, so callers change the site's list directly.
 */
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.Utilities.Collections.Generics;

namespace JALBERIO.FXCommProBacNet.Engine.Core
{
    internal class Site : ISite
    {
        private VisitableList<IController> _controllerList;

        public Site()
        {
            _controllerList = new VisitableList<IController>();
        }

        public VisitableList<IController> Controllers()
        {
            return _controllerList;
        }
    }
}
