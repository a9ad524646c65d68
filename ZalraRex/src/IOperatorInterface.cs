/*
 * Two parameterless hooks, one for a page being shown and one for a page being hidden.
 */
namespace ZalraRex
{
    public interface IOperatorInterface
    {
        void ShowingPage();
        void HidingPage();
    }
}
