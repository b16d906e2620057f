/*
 * Declares a string key that placeholder datapoints expose for reading and writing.
 */
using System;

namespace JALBERIO.FX.Displays.Points
{
    internal interface IPlaceHolderDatapoint
    {
        String PlaceHolderKey
        {
            get;
            set;
        }
    }
}
