/*
 * Adds an extension that treats only TagState.On as true, every other state as false.
 */
using LogixInterfaceDotNet;

namespace ZalraRex
{
    internal static class EnumUtils  
    {
        public static bool ToBoolean(this TagState value)  { return value == TagState.On; }            
    }  
}
