/*
 * Event handler signatures in the sender-plus-arguments pattern, one per argument type: general,
 * settings, point and device operations, and item selection; each takes the sender first.
 */
namespace JALBERIO.FXCommProN2.UI
{
    #region UI EVENT HANDLERS
    public delegate void UIOperationHandler(object sender, UIOperationEventArgs uioea);
    public delegate void UISettingsOperationHandler(object sender, UISettingsOperationEventArgs uisoea);
    public delegate void UIPointOperationHandler(object sender, UIPointOperationEventArgs uipoea);
    public delegate void UIDeviceOperationHandler(object sender, UIDeviceOperationEventArgs uidoea);
    public delegate void SelectedItemHandler(object sender, SelectedItemEventArgs e);

    #endregion
}
