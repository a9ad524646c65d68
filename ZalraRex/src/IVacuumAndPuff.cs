/*
 * Extends IVacuum with vacuum-then-puff sequences that take optional timings, and exposes the
 * IPuffer.
 */
namespace ZalraRex
{
    public interface IVacuumAndPuff : IVacuum
    {
        void StartVacuumThenPuff();
        void StartVacuumThenPuff(int PuffTimeMS);
        void StartVacuumThenPuff(int VacuumTimeMS, int PuffTimeMS);
        IPuffer Puffer { get;  }
    }
}
