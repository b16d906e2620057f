using System;
using System.Collections.Generic;
using JALBERIO.Utilities.Collections.Generics;
using JALBERIO.Utilities.DesignByContract;
using JALBERIO.BACnet.Core;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
namespace JALBERIO.FXCommProBacNet.Engine.ObjectModel.Controllers
{
    /// <summary>
    /// Holds all the Objects for the controller.
    /// </summary>
    class ObjectRepository : IObjectRepository
    {
        #region private members
        VisitableList<ICommProObject> _listObject = new VisitableList<ICommProObject>();
        #endregion

        #region public methods
        /// <summary>
        /// Constructor.
        /// Note: default constructor.
        /// </summary>
        public ObjectRepository()
        {
        }

        /// <summary>
        /// Adds the object to the db.
        /// </summary>
        /// <param name="obj">Object to be added.</param>
        public void Add(ICommProObject obj)
        {
            // Duplicates are allowed, so the same object or identifier may be present more than
            // once.
            Check.Require(null != obj);
            _listObject.Add(obj);
        }

        /// <summary>
        /// Removes the object from the DB.
        /// </summary>
        /// <param name="obj">Object to remove.</param>
        /// <returns>Returns whether Object was removed from DB successfully.</returns>
        public bool Remove(ICommProObject obj)
        {
            Check.Require(null != obj);
            return _listObject.Remove(obj);
        }

        /// <summary>
        /// Gets an object at a specific index of the ObjectRepository collection.
        /// </summary>
        /// <param name="index">Index which is used to specify the object.</param>
        /// <returns>Returns an object from the repository.</returns>
        public ICommProObject Object(int index)
        {
            Check.Require(index < Count());
            Check.Require(index >= 0);
            return this._listObject[index];
        }

        /// <summary>
        /// Returns an object in the repository if found using the specified object identifier.
        /// </summary>
        /// <param name="objId">Object Identifier of the object being retrieved.</param>
        /// <returns>Returns an object in the repository of found, otherwise null is returned.</returns>
        public ICommProObject GetObjectById(int objId)
        {
            ICommProObject retObj = null;
            // Returns the first object whose identifier matches, or null when none does.
            retObj = _listObject.Find(delegate(ICommProObject o)
                {
                    if (o.BACnetObjectIdentifier() != objId)
                        return false;
                    return true;
                });
            return retObj;
        }

        /// <summary>
        /// Clears out the ObjectRepository collection.
        /// </summary>
        public void Clear()
        {
            _listObject.Clear();
        }

        /// <summary>
        /// Gets the count of the number of objects in this repository.
        /// </summary>
        /// <returns>Returns an integer value on the number of objects in this repository.</returns>
        public int Count()
        {
            return _listObject.Count;
        }

        /// <summary>
        /// Gets a list of objects in the repository based on the specified object type.
        /// </summary>
        /// <param name="objtype">Object Type to be used to search objects being retrieved.</param>
        /// <returns>Returns a List of objects in the repository.</returns>
        public List<ICommProObject> GetObjectsByType(eBACnetObjectTypes objtype)
        {
            List<ICommProObject> objectList = new List<ICommProObject>();
            foreach (ICommProObject obj in this._listObject)
            {
                if (obj.Type() == objtype)
                {
                    objectList.Add(obj);
                }
            }
            return objectList;
        }
        #endregion

        #region internal function
        /// <summary>
        /// Hands out the live list, so changes made through it bypass the null check in Add.
        /// </summary>
        internal VisitableList<ICommProObject> ObjectList()
        {
            return _listObject;
        }
        #endregion
    }
}
