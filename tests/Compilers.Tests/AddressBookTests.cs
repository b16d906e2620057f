using Xunit;

namespace Compilers.Tests
{
    // FactoryRepository builds its factories unsynchronized: tests that use it run one at a time.
    [Collection("FactoryRepository")]
    public class AddressBookTests
    {
        /// <summary>
        /// A contact with an e-mail address and an SMS number: both services of the FX15 export the address book, and
        /// the application compiles for a standalone device as it does without the contact.
        /// </summary>
        [Fact]
        public void AContactOfTheMailAndSmsServicesCompilesInTheStandardFormat()
        {
            string withContact = NetworkTableTests.Compile("<Services_Area><AddressBook><Contact><Name>Ann</Name><Properties>" +
                "<Property><ServiceID>F3</ServiceID><Address>ann@example.com</Address></Property>" +
                "<Property><ServiceID>F4</ServiceID><Address>5550100</Address></Property>" +
                "</Properties></Contact></AddressBook></Services_Area>").GetHexValue();

            Assert.Equal(NetworkTableTests.Compile("<Services_Area />").GetHexValue(), withContact);
        }
    }
}
