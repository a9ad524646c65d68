/*
 * Declares two delegate signatures that each take a MotionAxisParameterUpdateEventArgs for axis
 * parameter updates.
 */
namespace ZalraRex
{
    #region Delegates

    public delegate void MotionAxisParameterUpdateEventHandler(MotionAxisParameterUpdateEventArgs e);
    public delegate void UpdateMotionParamsDelegate(MotionAxisParameterUpdateEventArgs parameters); 

    #endregion
}
