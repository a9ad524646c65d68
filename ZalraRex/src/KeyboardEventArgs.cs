using System;

namespace ZalraRex
{
    /// <summary>
    /// The key pressed on the on-screen keyboard, in SendKeys syntax (e.g. "a", "{ENTER}").
    /// </summary>
    public class KeyboardEventArgs : EventArgs
    {
        public KeyboardEventArgs(string keyboardKeyPressed)
        {
            KeyboardKeyPressed = keyboardKeyPressed;
        }

        public string KeyboardKeyPressed { get; private set; }
    }
}
