/*
 * Extends IReader with antenna selection, with or without a power level; both calls return a bool.
 */
namespace ZalraRex
{
    public interface IRFIDReader : IReader
    {
        bool SetAntenna(int Antenna);

        bool SetAntennaAndPower(int Antenna, double Power);
    }
}
