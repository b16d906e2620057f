/*
 * Holds the network items of one box-flow test, built once in the constructor from its test info.
 * Each item info becomes an FxCustomNetworkItem whose IItem comes from the shared IItemBuilder.
 * The item is filed into the input or output list by its direction. When its description is one of
 * nine known names, it is also indexed by eBoxFlowTestItem for the indexer. Params and results
 * start as new objects; params can be replaced later, while results can only be read.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using JALBERIO.CommPro.Device;
using JALBERIO.CommPro.Device.VMA;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;

namespace JALBERIO.FxCommProN2.FxVMAPlugin.ObjectModel
{
    class BoxFlowTestObject : IBoxFlowTestObject
    {

        #region Fields

        private IBoxFlowTestInfo _boxFlowTestInfo;
        private IBoxFlowTestParams _BoxFlowTestParams;
        private IBoxFlowTestResults _BoxFlowTestResult;

        private List<IFxCustomNetworkItem> _inputs;
        private List<IFxCustomNetworkItem> _outputs;

        private Dictionary<eBoxFlowTestItem, IFxCustomNetworkItem> _itemsMap;

        #endregion

        #region Constructors

        /// <summary>
        /// Builds the items at once, so the test info must already list them; an exception from
        /// building escapes the constructor.
        /// </summary>
        public BoxFlowTestObject(IBoxFlowTestInfo boxFlowTestInfo)
        {

            _boxFlowTestInfo = boxFlowTestInfo;

            _BoxFlowTestParams = new BoxFlowTestParams();
            _BoxFlowTestResult = new BoxFlowTestResults();

            _inputs = new List<IFxCustomNetworkItem>();
            _outputs = new List<IFxCustomNetworkItem>();

            _itemsMap = new Dictionary<eBoxFlowTestItem, IFxCustomNetworkItem>();
            _buildItems();

        }

        #endregion

        #region Properties

        public IList<IFxCustomNetworkItem> Inputs
        {
            get { return _inputs; }
        }

        public IList<IFxCustomNetworkItem> Outputs
        {
            get { return _outputs; }
        }

        /// <summary>
        /// Throws KeyNotFoundException when no item info had the matching description.
        /// </summary>
        public IFxCustomNetworkItem this[eBoxFlowTestItem id]
        {
            get
            { return _itemsMap[id]; }
        }

        public IBoxFlowTestParams BoxFlowTestParams
        {
            set { _BoxFlowTestParams = value; }
            get { return _BoxFlowTestParams; }

        }

        public IBoxFlowTestResults BoxFlowTestResult
        {

            get { return _BoxFlowTestResult; }

        }

        #endregion

        #region Methods

        private void _buildItems()
        {

            IItem item = null;
            FxCustomNetworkItem fxitem = null;

            // Every test object shares the one lazily created builder.
            IItemBuilder itembuilder = IItemBuilder.Instance();

            foreach (IBoxFlowTestItemInfo itemInfo in _boxFlowTestInfo.ItemsInfo)
            {

                // BuildItem returns null when the type cannot be built, so the wrapper may hold a
                // null Item, yet it is still listed and mapped.
                item = itembuilder.BuildItem(itemInfo.typeId, itemInfo.Description);

                fxitem = new FxCustomNetworkItem(item, itemInfo.IsPermanent, itemInfo.Reference);

                // Matches are exact and case-sensitive; a second info with the same known
                // description makes Dictionary.Add throw and ends the constructor.
                if (itemInfo.Description.Equals("TestEnable"))
                    _itemsMap.Add(eBoxFlowTestItem.eTestEnable, (IFxCustomNetworkItem)fxitem);

                if (itemInfo.Description.Equals("StartingMode"))
                    _itemsMap.Add(eBoxFlowTestItem.eStartingMode, (IFxCustomNetworkItem)fxitem);

                if (itemInfo.Description.Equals("StepsRequired"))
                    _itemsMap.Add(eBoxFlowTestItem.eStepsRequired, (IFxCustomNetworkItem)fxitem);

                if (itemInfo.Description.Equals("TestStrokeTime"))
                    _itemsMap.Add(eBoxFlowTestItem.eTestStrokeTime, (IFxCustomNetworkItem)fxitem);

                if (itemInfo.Description.Equals("TestHysteresis"))
                    _itemsMap.Add(eBoxFlowTestItem.eTestHysteresis, (IFxCustomNetworkItem)fxitem);

                if (itemInfo.Description.Equals("TestStatus"))
                    _itemsMap.Add(eBoxFlowTestItem.eTestStatus, (IFxCustomNetworkItem)fxitem);

                if (itemInfo.Description.Equals("ErrorSummary"))
                    _itemsMap.Add(eBoxFlowTestItem.eErrorSummary, (IFxCustomNetworkItem)fxitem);


                if (itemInfo.Description.Equals("SettlingTime"))
                    _itemsMap.Add(eBoxFlowTestItem.eSettlingTime, (IFxCustomNetworkItem)fxitem);

                if (itemInfo.Description.Equals("RatedBoxFlow"))
                    _itemsMap.Add(eBoxFlowTestItem.eRatedBoxFlow, (IFxCustomNetworkItem)fxitem);

                // An item with any other direction goes into neither list, though it may still be
                // mapped above.
                if (itemInfo.Direction == eDirection.Input)
                    _inputs.Add(fxitem);
                else if (itemInfo.Direction == eDirection.Output)
                    _outputs.Add(fxitem);

            }

        }

        #endregion

    }

}
