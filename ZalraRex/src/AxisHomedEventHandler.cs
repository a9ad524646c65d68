/*
 * Declares a callback delegate whose only argument is an Axis.
 */
namespace ZalraRex
{
    public delegate void AxisHomedEventHandler(Axis Axis);
}
