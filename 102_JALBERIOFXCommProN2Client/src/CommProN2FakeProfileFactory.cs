using JALBERIO.Common.Items;
using JALBERIO.Common.Network.N2;
using JALBERIO.Common.Types;
using JALBERIO.FX.Common;

namespace JALBERIO.FXCommProN2.Client
{
    /// <summary>
    /// Builds profile items through the factories registered in FactoryRepository; both lookups
    /// happen once, in the constructor.
    /// </summary>
    public sealed class CommProN2FakeProfileFactory
    {
        private IProfileFactory _profileFactory;
        private IN2Factory _n2Factory;

        /// <summary>
        /// Constructeur CommProN2FakeProfileFactory
        /// </summary>
        public CommProN2FakeProfileFactory()
        {
            _profileFactory = FactoryRepository.GetFactory<IProfileFactory>();
            _n2Factory = FactoryRepository.GetFactory<IN2Factory>();
        }

        /// <summary>
        /// Méthode pour créer NetworkItem
        /// </summary>
        /// <param name="isPermanent"></param>
        /// <param name="name"></param>
        /// <param name="type"></param>
        /// <param name="direction"></param>
        /// <param name="key"></param>
        /// <param name="exportIndex"></param>
        /// <returns></returns>
        public INetworkItem CreateNetworkItem(bool isPermanent, string name, IType type, eDirection direction, string key, short exportIndex)
        {
            INetworkItem _item;
            if (isPermanent)
            {
                _item = _profileFactory.CreateNetworkItem(eStorageType.Permanent, name, type, direction);
            }
            else
            {
                _item = _profileFactory.CreateNetworkItem(eStorageType.Volatile, name, type, direction);
            }
            _item.Key = key;
            _item.ExportIndex = exportIndex;
            return _item;
        }

        /// <summary>
        /// Méthode pour créer N2Point
        /// </summary>
        /// <param name="linkedRegion"></param>
        /// <param name="lName"></param>
        /// <param name="sName"></param>
        /// <param name="numObj"></param>
        /// <param name="item"></param>
        /// <returns></returns>
        public IN2Point CreateN2Point(IN2Region linkedRegion, string lName, string sName, ushort numObj, INetworkItem item)
        {
            IN2Point _n2Point = _n2Factory.CreateN2Point(linkedRegion, lName, sName, numObj, item);
            return _n2Point;
        }

        /// <summary>
        /// Méthode pour créer CustomPoint
        /// </summary>
        /// <param name="recordID"></param>
        /// <param name="item"></param>
        /// <returns></returns>
        public ICustomPoint CreateCustomPoint(string recordID, INetworkItem item)
        {
            ICustomPoint _customPoint = _n2Factory.CreateCustomPoint(item);
            _customPoint.RecordID = recordID;
            // Custom points are always marked as on the network.
            _customPoint.OnTheNetwork = true; // default value for CommProExplorerApplication

            return _customPoint;
        }

        /// <summary>
        /// Méthode pour créer IN2Region
        /// </summary>
        /// <param name="type"></param>
        /// <returns></returns>
        public IN2Region CreateN2Region(eN2Type type)
        {
            IN2Region _region = _n2Factory.CreateN2Region(type);
            return _region;
        }

        /// <summary>
        /// Méthode pour créer IN2Profile
        /// </summary>
        /// <returns></returns>
        public IN2Profile CreateN2Profile()
        {
            IN2Profile _profile = _n2Factory.CreateN2Profile();
            return _profile;
        }

        /// <summary>
        /// Méthode pour créer IN2FXProfile
        /// </summary>
        /// <returns></returns>
        public IN2FXProfile CreateN2FxProfile()
        {
            IN2FXProfile _fxProfile = _n2Factory.CreateN2FxProfile();
            return _fxProfile;
        }
    }
}
