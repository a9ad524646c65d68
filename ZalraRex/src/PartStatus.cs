/*
 * Part processing status: None, Complete or InProcess.
 */
namespace ZalraRex
{
    public enum PartStatus
    {
        None,
        Complete,
        InProcess
    }
}
