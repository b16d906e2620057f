/*
 * Turns one decoded box-flow test description into a set of network items, all built once in the
 * constructor. For each item info, _buildItems creates an item from its description and type id
 * and wraps it with its permanence flag and reference. It files the item under an enum key when
 * the description matches one of nine known names, and sorts it into the input or output list by
 * direction. Params and results start as fresh default objects; the params can later be replaced
 * through the setter, the results cannot.
 */
using System;
using System.Collections.Generic;
using JALBERIO.CommPro.Device.VMA;
using JALBERIO.CommPro.VMA.Interfaces;
using JALBERIO.Common.Items;

namespace JALBERIO.CommPro.VMA.ObjectModel
{
    class BoxFlowTestObject : IBoxFlowTestObject
    {
        private IBoxFlowTestInfo _boxFlowTestInfo;

        private IBoxFlowTestParams _BoxFlowTestParams;

        private IBoxFlowTestResults _BoxFlowTestResult;

        private List<IFxCustomNetworkItem> _inputs;
        
        private List<IFxCustomNetworkItem> _outputs;

        /// <summary>
        /// Only items whose description matches a known name get a key here; any other item is
        /// reachable only through Inputs or Outputs.
        /// </summary>
        private Dictionary<eBoxFlowTestItem, IFxCustomNetworkItem> _itemsMap;

        internal BoxFlowTestObject(IBoxFlowTestInfo boxFlowTestInfo)
        {
            this._boxFlowTestInfo = boxFlowTestInfo;
            this._BoxFlowTestParams = new BoxFlowTestParams();
            this._BoxFlowTestResult = new BoxFlowTestResults();
            this._inputs = new List<IFxCustomNetworkItem>();
            this._outputs = new List<IFxCustomNetworkItem>();
            this._itemsMap = new Dictionary<eBoxFlowTestItem,IFxCustomNetworkItem>();
            // Must run after the lists and the map exist, because it fills them.
            _buildItems();
        }

        public IList<IFxCustomNetworkItem> Inputs
        {
            get { return this._inputs; }
        }

        public IList<IFxCustomNetworkItem> Outputs
        {
            get { return _outputs; }
        }

        /// <summary>
        /// Throws KeyNotFoundException for an id that was never mapped, for example when the test
        /// info had no item with the matching description.
        /// </summary>
        public IFxCustomNetworkItem this[eBoxFlowTestItem id]
        {
            get { return this._itemsMap[id]; }
        }

        public IBoxFlowTestParams BoxFlowTestParams
        {
            get { return _BoxFlowTestParams; }
            set { _BoxFlowTestParams = value; }
        }

        public IBoxFlowTestResults BoxFlowTestResult
        { 
            get { return _BoxFlowTestResult; }
        }

        private void _buildItems()
        {
            IItem item = null;
            FxCustomNetworkItem fxCustomItem = null; 
            new ItemBuilder();
            foreach (IBoxFlowTestItemInfo info in this._boxFlowTestInfo.ItemsInfo)
            {
                // The item's data type is resolved from info.typeId through the shared TypeBuilder
                // instance.
                item = ItemBuilder.Build(info.Description, JALBERIO.Common.Types.TypeBuilder.GetInstance().Build(info.typeId));
                fxCustomItem = new FxCustomNetworkItem(item, info.IsPermanent, info.Reference);

                // Matching is exact and case-sensitive; if two infos carry the same known
                // description, Dictionary.Add throws ArgumentException on the second.
                if (info.Description.Equals("TestEnable"))
                    _itemsMap.Add(eBoxFlowTestItem.eTestEnable, fxCustomItem);

                if (info.Description.Equals("StartingMode"))
                    _itemsMap.Add(eBoxFlowTestItem.eStartingMode, fxCustomItem);

                if (info.Description.Equals("StepsRequired"))
                    _itemsMap.Add(eBoxFlowTestItem.eStepsRequired, fxCustomItem);

                if (info.Description.Equals("TestStrokeTime"))
                    _itemsMap.Add(eBoxFlowTestItem.eTestStrokeTime, fxCustomItem);

                if (info.Description.Equals("TestHysteresis"))
                    _itemsMap.Add(eBoxFlowTestItem.eTestHysteresis, fxCustomItem);

                if (info.Description.Equals("TestStatus"))
                    _itemsMap.Add(eBoxFlowTestItem.eTestStatus, fxCustomItem);

                if (info.Description.Equals("ErrorSummary"))
                    _itemsMap.Add(eBoxFlowTestItem.eErrorSummary, fxCustomItem);

                if (info.Description.Equals("SettlingTime"))
                    _itemsMap.Add(eBoxFlowTestItem.eSettlingTime, fxCustomItem);

                if (info.Description.Equals("RatedBoxFlow"))
                    _itemsMap.Add(eBoxFlowTestItem.eRatedBoxFlow, fxCustomItem);

                // An item whose direction is neither Input nor Output is still built and possibly
                // mapped, but appears in neither list.
                if (info.Direction == eDirection.Input)
                    _inputs.Add(fxCustomItem);
                else if (info.Direction == eDirection.Output)
                    _outputs.Add(fxCustomItem);
                
            }
        }   	

    }

}
