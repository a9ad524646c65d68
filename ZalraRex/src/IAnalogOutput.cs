/*
 * Adds minimum, maximum and off voltages to IAnalog for output points.
 */
namespace ZalraRex
{
    public interface IAnalogOutput : IAnalog
    {
        double MinVoltage { get; }
        double MaxVoltage { get; }
        double OffVoltage { get; }
    }
}
