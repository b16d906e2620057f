namespace JALBERIO.FX.Devices.Gateway
{
   /// <summary>
   /// Kinds of gateway attribute bindings.
   /// </summary>
   public enum BindingTypes
   {
      /// <summary>
      /// The numeric values may be persisted, so keep them stable.
      /// </summary>
      Input = 0,
      Output = 1,
      Attribute = 2,
   }

   /// <summary>
   /// Kinds of devices the gateway communicates with.
   /// </summary>
   public enum DeviceTypes
   {
      /// <summary>
      /// The numeric values may be persisted, so keep them stable.
      /// </summary>
      N2Open = 0,
      Sys91 = 1,
   }
}
