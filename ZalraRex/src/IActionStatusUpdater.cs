/*
 * Extends IStatusUpdater with one parameterless method that runs a status-update action.
 */
namespace ZalraRex
{
    public interface IActionStatusUpdater : IStatusUpdater
    {
        void StatusUpdateAction();
    }
}
