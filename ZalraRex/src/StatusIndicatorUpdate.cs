/*
 * Delegate carrying StatusIndicatorUpdateArgs; IStatusUpdater declares its event with this type.
 */
namespace ZalraRex
{
    public delegate void StatusIndicatorUpdate(StatusIndicatorUpdateArgs e);
}
