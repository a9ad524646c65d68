/*
 * Dispenser contract: a millisecond-timed start, a stop, a name, an enable flag and an event.
 */
namespace ZalraRex
{
    public interface IDispenser
    {
        void StartDispense(int DispenseTimeMS);
        void StopDispense();

        string Name { get; }

        bool Enable { get; set; }

        event EnhancedEventHandler DispenserEvent;
    }
}
