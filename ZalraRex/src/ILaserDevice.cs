/*
 * Declares a callback that receives a byte count as an int.
 */
namespace ZalraRex
{
    public delegate void MessageSent(int bytes);
}
