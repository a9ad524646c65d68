/*
 * A named analog point with an integer address, a read-write voltage and a voltage update event.
 */
namespace ZalraRex
{
    public interface IAnalog
    {
        string Name { get; }
        int Address { get; }
        double CurrentVoltage { get; set; }

        event UpdateAnalogVoltage UpdateAnalogValue;
    }
}
