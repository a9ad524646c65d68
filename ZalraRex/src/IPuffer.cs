/*
 * Puffer contract: a timed or untimed start, a stop, a name, its output point and an event.
 */
namespace ZalraRex
{
    public interface IPuffer
    {
        void StartPuff(int PuffTimeMS);
        void StartPuff();
        void StopPuff();
        string Name { get; }
        OutputPoint PuffOutput { get; }

        event EnhancedEventHandler PufferEvent;
    }
}
