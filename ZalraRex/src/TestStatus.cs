/*
 * Three test outcomes; TestResult starts at None and marks results GO unless a status is given.
 */
namespace ZalraRex
{
    public enum TestStatus
    {
        None,
        GO,
        NG
    }
}
