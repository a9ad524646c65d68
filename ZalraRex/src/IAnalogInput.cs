namespace ZalraRex
{
    /// <summary>
    /// An analog point that is read from the hardware.
    /// </summary>
    public interface IAnalogInput : IAnalog
    {
    }
}
