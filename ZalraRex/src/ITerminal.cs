namespace ZalraRex
{
    /**
    * Implementing this interface will indicate to the TerminalController that you support accepting terminal
    * style commands.  These terminal commands become part of the TerminalController's repertoire.  Implementing classes
    * who have attainted a reference to the TerminalController may send messages to other devices that they in turn may
    * respond to.
    * **/

    public interface ITerminal
    {
        /// <summary>
        /// Receives a text command sent through the terminal.
        /// </summary>
        void SendTerminalCommand(string Command);
    }
}
