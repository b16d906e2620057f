/*
 * Describes a configurable application item with a typed value read through GetValue. It also
 * carries a property type, a display-changeable flag, and settable reference and global key
 * strings.
 */
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;
using System.Collections.Generic;


namespace JALBERIO.Common.Services
{
    public interface IParameter : IApplicationItem
    {
        #region Properties

        bool DisplayChangeable { get; }
        #endregion

        #region Methods

        /// <summary>
        /// Gets the value.
        /// </summary>
        /// <typeparam name="T"> parameter</typeparam>
        /// <returns></returns>
        T GetValue<T>();
        #endregion

     
        ePropertyType ParameterType { get; }

        /// <summary>
        /// Each child is itself an IParameter, so parameters can nest to any depth.
        /// </summary>
        IList<IParameter> NestedParameters { get; }

        string Reference { get; set; }
        
        string GlobalKey { get; set; }

       
    }
}
