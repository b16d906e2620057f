/*
 * A physical LED of a display model, with a numeric id, a name and an icon id.
 */
namespace JALBERIO.Common.Displays.Leds
{
    public interface ILed
    {
        int Id
        {
            get;
        }

        string Name
        {
            get;
        }

        int IconId
        {
            get;
        }
    }
}
