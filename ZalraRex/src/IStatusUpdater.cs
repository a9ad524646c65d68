/*
 * A status indicator update event plus an UpdateInfo property holding StatusIndicatorUpdateArgs.
 */
namespace ZalraRex
{
    public interface IStatusUpdater
    {
        event StatusIndicatorUpdate StatusIndicatorUpdateEvent;

        StatusIndicatorUpdateArgs UpdateInfo { get; }
    }
}
