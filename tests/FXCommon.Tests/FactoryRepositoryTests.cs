using System.Reflection;
using JALBERIO.Common.Events;
using JALBERIO.Common.Types;
using JALBERIO.FX.Common;
using Xunit;

namespace FXCommon.Tests
{
    public class FactoryRepositoryTests
    {
        /// <summary>
        /// The events factory lives in JALBERIO.FX.Events.dll beside JALBERIO.FX.Common.dll; the repository
        /// finds it there and hands out one shared instance.
        /// </summary>
        [Fact]
        public void GetFactoryReturnsTheSharedImplementerFoundInTheFXAssemblies()
        {
            IEventFactory factory = FactoryRepository.GetFactory<IEventFactory>();

            Assert.NotNull(factory);
            Assert.StartsWith("JALBERIO.FX.", factory.GetType().Assembly.GetName().Name);
            Assert.Same(factory, FactoryRepository.GetFactory<IEventFactory>());
        }

        [Fact]
        public void GetFactoryRejectsATypeWithoutTheFactoryAttribute()
        {
            Assert.Throws<TargetException>(() => FactoryRepository.GetFactory<IType>());
        }
    }
}
