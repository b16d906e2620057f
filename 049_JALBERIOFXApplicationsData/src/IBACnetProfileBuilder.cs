using System;
using System.Collections.Generic;
using JALBERIO.Common.Application.Data;
using JALBERIO.Common.Types;
using JALBERIO.FX.Profiles.BACnet;
using JALBERIO.FX.Profiles.BACnet.Interfaces;
using JALBERIO.Common.UoM;

namespace JALBERIO.FX.Applications.Data
{
    /// <seealso cref="JALBERIO.Common.Application.Data.IUnknownBuilder" />
    public interface IBACnetProfileBuilder : IUnknownBuilder
    {
        /// <summary>
        /// Adds the bacnet profile.
        /// </summary>
        /// <param name="ms">The measure system.</param>
        void AddBACnetProfile(eMeasureSystem ms);

        /// <summary>
        /// Synchronizes the bacnet profile.
        /// </summary>
        void SynchronizeBACnetProfile();

        /// <summary>
        /// Adds the bacnet object.
        /// </summary>
        /// <param name="id">The id.</param>
        /// <returns></returns>
        IFXBACnetObject AddBACnetObject(string id);

        /// <summary>
        /// Sets the type of the bacnet profile value by.
        /// </summary>
        /// <param name="p">The FXBACnetProperty enum.</param>
        /// <param name="value">The value as string.</param>
        void SetPropertyValue(FXBACnetProperty p, string value);

        /// <summary>
        /// Sets the type of the bacnet profile value by.
        /// </summary>
        /// <param name="p">The IFXSwBACnetItemProperty enum.</param>
        /// <param name="commandable">True if the IFXSwBACnetItemProperty isCommandable else false.</param>
        void SetPropertyValue(IFXSwBACnetItemProperty p, Boolean commandable);

        /// <summary>
        /// Sets the type of the bacnet profile value by.
        /// </summary>
        /// <param name="p">The IFXBACnetDeviceProperty enum.</param>
        /// <param name="value">The value as string.</param>
        /// <param name="applicationOverride">if set to <c>true</c> [application override].</param>
        void SetPropertyValue(IFXBACnetDeviceProperty p, string value, bool applicationOverride);
        
        /// <summary>
        /// Sets the type of the bacnet profile value by.
        /// </summary>
        /// <param name="p">The IFXBACnetObjectProperty enum.</param>
        /// <param name="objId">The object id.</param>
        /// <param name="objType">The object type.</param>
        void SetPropertyValue(IFXBACnetObjectProperty p, string objId, string objType);
        
        /// <summary>
        /// Sets the type of the bacnet profile value by.
        /// </summary>
        /// <param name="p">The IFXBACnetStatesProperty enum.</param>
        /// <param name="states">The states list.</param>
        void SetPropertyValue(IFXBACnetStatesProperty p, List<IState> states);

        /// <summary>
        /// Gets the result.
        /// </summary>
        /// <returns></returns>
        IBACnetProfile GetResult();
    }
}
