/*
 * Codes for vendor service requests, numbered 0 to 7, and their acknowledgements; eINVALID is 255.
 */
namespace JALBERIO.FXCommProBacNet.Engine.Services.FxJoBProtocol
{
    /// <summary>
    /// Defines the services the vendor supports
    /// </summary>
    internal enum eJALBERIOFxServiceType
    {
        eINVALID = 255,
        eSTART_FILE_DOWNLOAD = 0,
        eEND_FILE_DOWNLOAD,
        eSTART_FILE_UPLOAD,
        eEND_FILE_UPLOAD,
        eWRITE_RAW_DATA,
        eREAD_RAW_DATA,
        eSEQ_DOWNLOAD,
        eSEQ_UPLOAD,

        /// <summary>
        /// Each acknowledgement equals its request plus 0x80, e.g. eSEQ_UPLOAD 7 and
        /// eSEQ_UPLOAD_ACK 0x87, so both lists must keep one order.
        /// </summary>
        eSTART_FILE_DOWNLOAD_ACK = eSTART_FILE_DOWNLOAD + 0x80,
        eEND_FILE_DOWNLOAD_ACK,
        eSTART_FILE_UPLOAD_ACK,
        eEND_FILE_UPLOAD_ACK,
        eWRITE_RAW_DATA_ACK,
        eREAD_RAW_DATA_ACK,
        eSEQ_DOWNLOAD_ACK,
        eSEQ_UPLOAD_ACK,
    };
}
