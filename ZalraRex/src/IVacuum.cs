/*
 * Vacuum contract: a timed or untimed start, a stop and a check returning bool. It exposes output
 * and input points and raises events for vacuum reached and vacuum complete.
 */
namespace ZalraRex
{
    public interface IVacuum
    {
        void StartVacuum(int VacuumTimeMS);
        void StartVacuum();
        void StopVacuum();
        bool CheckVacuum();
        string Name { get; }
        OutputPoint VacuumOutput { get; }
        InputPoint VacuumInput { get; }


        event EnhancedEventHandler VacuumReachedEvent;
        event EnhancedEventHandler VacuumCompleteEvent;
    }
}
