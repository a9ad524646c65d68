/*
 * Callback delegate that receives a single TestResult.
 */
namespace ZalraRex
{
    public delegate void TestResultEventHandler(TestResult Result);
}
