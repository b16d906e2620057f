// Stand-in for SoftwareFX ChartFX: the licence entry point, which the stand-in neither checks nor needs.
namespace SoftwareFX.ChartFX
{
    public sealed class ChartWinForms
    {
        private ChartWinForms()
        {
        }

        public static void SetLicenseString(string license)
        {
        }
    }
}
