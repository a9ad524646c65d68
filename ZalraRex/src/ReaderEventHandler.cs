/*
 * Callback delegate that receives a ReaderEventArgs.
 */
namespace ZalraRex
{
    public delegate void ReaderEventHandler(ReaderEventArgs e);
}
