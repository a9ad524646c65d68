/*
 * A write-only TraceEntry sink plus a designation string.
 */
namespace ZalraRex
{
    public interface IDebug
    {
        TraceEntry Log { set; }
        string Designation { get; }
    }
}
