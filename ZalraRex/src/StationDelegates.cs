/*
 * Station event delegates; each takes an IStation followed by completion args, status indicator
 * args or a TestResult.
 */
namespace ZalraRex
{
    public delegate void StationCompleteEventHandler(IStation Station, IEventArgs e);
    public delegate void StationStatusIndicatorEventHandler(IStation Station, StatusIndicatorUpdateEventArgs e);
    public delegate void StationTestResultEventHandler(IStation Station, TestResult TestResult);
}
