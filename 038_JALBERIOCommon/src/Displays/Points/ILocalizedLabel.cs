/*
 * A cloneable label with a string value, a current location and a Move by x and y.
 */
using System;


namespace JALBERIO.Common.Displays.Points
{
    public interface ILocalizedLabel : ICloneable
    {
        Location CurrentLocation { get; }
        void Move(int x, int y);
        string Value { get; }
    }
}
