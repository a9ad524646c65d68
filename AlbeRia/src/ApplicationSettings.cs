/*
 * Declares a delegate type for handlers that receive an Antenna.
 */
using ZalraRex;

namespace AlbeRia
{
    /// <summary>
    /// Handlers get only the Antenna, with no sender or event-args parameter.
    /// </summary>
    public delegate void AntennaConfigEventHandler(Antenna e);
}
