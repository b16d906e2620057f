using JALBERIO.FxCommProBACnet.Driver;
using JALBERIO.FxCommProBACnet.Driver.BACnetServices;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel;
using JALBERIO.FXCommProBacNet.Engine.ObjectModel.Controllers;


namespace JALBERIO.FXCommProBacNet.Engine.AsyncEngine.Procedure
{
    /// <summary>
    /// Procedure parameters for reeading a single custom item
    /// </summary>
    /// <remarks>
    /// This procedure parameter only have a reference to a custom item
    /// </remarks>
    internal class ReadCustomItemProcedureParams : ProcedureParams
    {
        #region DATA MEMBERS

        /// <summary>
        /// Custom ITem attribute
        /// </summary>
        private IFxCustomItem _customItem;

        #endregion

        #region CONSTRUCTION

        /// <summary>
        /// Constructor with single argument
        /// </summary>
        /// <param name="obj">Custom Item</param>
        public ReadCustomItemProcedureParams(IFxCustomItem obj)
        {
            this._customItem = obj;
        }
        #endregion

        #region PROPERTIES

        /// <summary>
        /// Get the custom Item reference
        /// </summary>
        public IFxCustomItem FxCustomItem
        {
            get { return this._customItem; }
        }
        #endregion

        /// <summary>
        /// Keyed on the hash of the owner's identifier, so items with the same owner share an ID.
        /// </summary>
        public override int UniqueID()
        {
            return this._customItem.Owner.UniqueIdentifier().GetHashCode();
        }
    }
}
