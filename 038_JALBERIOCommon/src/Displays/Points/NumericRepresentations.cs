/*
 * Selects between the primary and secondary numeric representation that GetRepresentation returns.
 */
namespace JALBERIO.Common.Displays.Points
{
    public enum NumericRepresentations
    {
        Primary,
        Secondary,
    }
}
