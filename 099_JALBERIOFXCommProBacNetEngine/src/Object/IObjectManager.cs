/*
 * Contract for operations on BACnet objects. It writes, relinquishes and reads a single property,
 * explores the profile of a list of objects, and queues read-on-poll requests for a list. It also
 * tracks the selected object and its controller, removes the profile, and exposes the timeout,
 * retry, polling and write-priority parameters. Changes are announced through UpdateObjectEvent
 * and ExploreObjectEvent.
 */
using System;
using System.Collections.Generic;
using JALBERIO.FXCommProBacNet.Engine.AsyncEngine;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.BACnet.Core;

namespace JALBERIO.FXCommProBacNet.Engine.Object
{
    //-----------------------------------------
    public interface IObjectManager
    //-----------------------------------------
    {
        event EventHandler<ObjectEventArgs> UpdateObjectEvent;
        event EventHandler<ObjectEventArgs> ExploreObjectEvent;
        //-------------------------------------------
        //****************** Object Operations
                
        bool WriteObjectProperty(ICommProObject obj, BACnetProperty property, string newValue);
        /// <summary>
        /// Takes no value, unlike WriteObjectProperty, which passes the new value as a string.
        /// </summary>
        bool RelinquishObjectProperty(ICommProObject obj, BACnetProperty property);
        bool ReadObjectProperty(ICommProObject obj, BACnetProperty property);
        /// <summary>
        /// Works on a list of objects and returns nothing. EnqueueReadOnPollRequest has the same
        /// shape.
        /// </summary>
        void ExploreObjectsProfile(List<ICommProObject> objList);
        void EnqueueReadOnPollRequest(List<ICommProObject> objList);
        void SelectObject(ICommProObject obj);
        //******************* Current Selected Object 
        ICommProObject CurrentObject();
        //**********************       
        IController CurrentController();
        void RemoveProfile();
        //-------------------------------------------
        IObjectParameters Parameters { get; }
    }   
}
