/*
 * Describes a quantity by ID, name, dimensional flag and SI base unit, all fixed at construction.
 * UoMManager creates it after the base unit and then points that unit back at it, so the two refer
 * to each other.
 */
using System;

namespace JALBERIO.Common.UoM
{
    [Serializable]
    internal class Quantity : IQuantity
    {
        // Attributes
        private String _id;
        private String _name;
        private Boolean _isDimensional;
        private IPhysicalUnit _baseSIUnit;

        internal Quantity(String id, String name, Boolean isDimensional, IPhysicalUnit baseSIUnit)
        {
             // Estableix valors atributs
            _id             = id;
            _name           = name;
            _isDimensional  = isDimensional;
            _baseSIUnit     = baseSIUnit;
        }

        #region IQuantity Members

        public String ID
        {
            get { return _id; }
        }

        public String Name
        {
            get { return _name; }
        }

        public Boolean IsDimensional
        {
            get { return _isDimensional; }
        }

        public IPhysicalUnit SIBaseUnit
        {
            get { return _baseSIUnit; }
        }

        #endregion

    }
}
