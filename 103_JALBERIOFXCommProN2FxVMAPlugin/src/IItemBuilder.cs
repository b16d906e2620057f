using System;
using System.Diagnostics;
using System.IO;
using JALBERIO.Common.Items;
using JALBERIO.Common.Types;

namespace JALBERIO.FxCommProN2.FxVMAPlugin
{
    /// <summary>
    /// Class to build IItems based on information passed
    /// in the Snvts.xml file.
    /// </summary>
    internal class IItemBuilder
    {

        #region Fields

        public const string snvtfileName = "Snvts.xml";

        private ITypeBuilder _snvttypeBuilder;
        private static IItemBuilder _instance;

        #endregion

        #region Constructors

        protected IItemBuilder()
        {
            //
            // Build the type system from the snvt file.
            //
            _snvttypeBuilder = TypeBuilder.GetInstance();

        }

        #endregion

        #region Methods

        /// <summary>
        /// The instance is created on the first call. The Debug.Assert that Snvts.xml exists in the
        /// current directory only acts in debug builds; release builds create the instance either
        /// way.
        /// </summary>
        public static IItemBuilder Instance()
        {

            if (null == _instance)
            {
                string[] files = Directory.GetFiles(Directory.GetCurrentDirectory(), snvtfileName);

                Debug.Assert(files.Length > 0);
                _instance = new IItemBuilder();
            }
            return _instance;

        }

        /// <summary>
        /// Build a IItem from the snvt Id
        /// </summary>
        public IItem BuildItem(string snvtId, string ItemName)
        {

            IItem item;

            try
            {

                IType itemType = _snvttypeBuilder.Build(snvtId);
                item = ItemBuilder.Build(ItemName, itemType);

            }
            catch (Exception)
            {
                item = null;
            }

            return item;

        }

        #endregion

    }

}
