namespace FxBuilderHost
{
    public static partial class Program
    {
        /// <summary>
        /// 016 SplashInterop: the splash FX Builder shows while it starts, closed by the host when it is ready.
        /// </summary>
        private static int Splash(string[] args)
        {
            JALBERIO.FX.UI.SplashInterop splash = new JALBERIO.FX.UI.SplashInterop();
            splash.Launch("FX Builder", args.Length > 0 ? args[0] : "5.0.0.0", "Copyright", "All rights reserved", false);
            splash.CloseSplash();
            return 0;
        }
    }
}
