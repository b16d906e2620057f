/*
 * Enumerates wizard page outcomes, with explicit int values from 0 to 4.
 */
namespace JALBERIO.CommPro.VMA.UI
{
    public enum PageResult : int { eBack = 0, eNext = 1, eCancel = 2, eFinish = 3, eResult = 4 }

}
