/*
 * Static fields that alias the two TagState values, On and Off.
 */
namespace ZalraRex
{
    public static class TagStates
    {
        public static TagState On = TagState.On;
        public static TagState Off = TagState.Off;
    }
}
