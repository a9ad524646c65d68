/*
 * Delegate carrying StatusIndicatorUpdateEventArgs, a different type from
 * StatusIndicatorUpdateArgs.
 */
namespace ZalraRex
{
    public delegate void StatusIndicatorUpdateEventHandler(StatusIndicatorUpdateEventArgs e);
}
