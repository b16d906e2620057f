/*
 * Keys naming device operations: time sync, standard or FTP application download, upload,
 * commissioning, trend upload, forced status, subnet handling and firmware download.
 */
namespace JALBERIO.FXCommProN2.Client
{   
    public enum eKeyDeviceOperation
    {
        KEY_TIME_SYNC,
        KEY_STD_DOWNLOAD_APPLICATION,        
        KEY_FTP_DOWNLOAD_APPLICATION,
        KEY_UPLOAD_APPLICATION,
        KEY_GRAPHIC_COMMISSIONING,
        KEY_TREND_UPLOAD,
        KEY_FORCE_APPLICATION_STATUS,
        KEY_SUBNET_OPEN,
        KEY_SUBNET_CLOSE,
        KEY_SUBNET_ATTACH_DEVICE,
        KEY_SUBNET_DETACH_DEVICE,
        KEY_DOWNLOAD_FW,
    }
}
