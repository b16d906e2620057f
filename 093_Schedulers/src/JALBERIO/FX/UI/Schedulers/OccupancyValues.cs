/*
 * Occupancy states held as an int in an ExtendedAppointment's status.
 */
namespace JALBERIO.FX.UI.Schedulers
{
    public enum OccupancyValues : int
    {
        Occupied = 0,
        Unoccupied = 1,
        ByPass = 2,
        StandBy = 3,
        Invalid = 255
    };
}
