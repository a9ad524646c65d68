namespace ZalraRex
{
    /// <summary>
    /// Which of two inputs confirms that the target is extended.
    /// </summary>
    public enum TargetExtendInput
    {
        First = 0,//1st input comes on first, 2nd input comes on second
        Second,
        Either
    }
}
