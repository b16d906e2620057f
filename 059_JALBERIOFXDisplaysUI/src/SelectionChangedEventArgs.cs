/*
 * Event data that carries the AreaType given at construction; the value cannot be changed
 * afterwards.
 */
using System;

namespace JALBERIO.FX.Displays.UI
{
    public class SelectionChangedEventArgs : EventArgs
    {
        private AreaType mAreaType;

        public SelectionChangedEventArgs(AreaType areaType)
        {
            mAreaType = areaType;
        }

        public AreaType AreaType
        {
            get { return mAreaType; }
        }
    }
}
