/*
 * Contract for a BACnet object the engine handles. It accepts a visitor, exposes a numeric
 * identifier, a unique id string, a name and an object type, and holds its owning controller, an
 * exploration flag, a failure flag and its properties, which can also be looked up by property
 * identifier. It extends IPollableItem, so every such object carries polling state.
 */
using System;
using JALBERIO.FXCommProBacNet.Engine.Network;
using JALBERIO.FXCommProBacNet.Engine.AsyncEngine;
using JALBERIO.BACnet.Core;

namespace JALBERIO.FXCommProBacNet.Engine.ObjectModel
{
    //---------------------------------------------------
    public interface ICommProObject : IPollableItem
    //---------------------------------------------------
    {
        //------------------------
        void Accept(IVisitor visitor);
        void SetData(int id, string pValue);
        bool FailureState { get; set; }
        //------------------------
        int     BACnetObjectIdentifier();
        string  UniqueIdentifier();
        //------------------------ 
        string  Name();
        eBACnetObjectTypes Type();
        //------------------------ 
        IController Owner
        {
            get;
            set;
        }
        bool    IsExplored { get; set; }
        //------------------------
        Utilities.Collections.Generics.VisitableList<BACnetProperty> Properties
        {
            get;
        }
        BACnetProperty this[eBACnetPropertyIdentifier id] { get; }
    }

    /// <summary>
    /// The read kind that IObjectRequestProvider.CreateObjectReadRequest receives.
    /// </summary>
    public enum ReadProcedureType
    {
        eAll,
        eOnPoll,
        eOnSelect,
    }
}
