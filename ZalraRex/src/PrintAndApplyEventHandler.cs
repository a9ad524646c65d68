/*
 * Callback delegate that receives a PrintAndApplyEventArgs.
 */
namespace ZalraRex
{
    public delegate void PrintAndApplyEventHandler(PrintAndApplyEventArgs e);
}
