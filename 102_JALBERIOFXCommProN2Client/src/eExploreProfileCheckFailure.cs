namespace JALBERIO.FXCommProN2.Client
{
    /// <summary>
    /// NoProfile means no profile exists at all, unlike an ID mismatch.
    /// </summary>
    public enum eExploreProfileCheckFailure
    {
        ApplicationID_Mismatch,
        NoProfile,

        // Members the callers use under these names.
        MismatchedFamilyTypeAndId = 2
    }
}
