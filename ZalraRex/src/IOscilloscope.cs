/*
 * Oscilloscope contract. It sets, reads or measures parameters per channel, where a value can be
 * numeric or text, and it sends raw commands. Every method returns void; the events carry numeric
 * data, string data and command completion.
 */
namespace ZalraRex
{
    public interface IOscilloscope
    {
        string ScopeName { get; }
        IScopeDriver ScopeDriver { get; }
        void SetParameter(string Parameter, double Value, int Channel);
        void SetParameter(string Parameter, string Value, int Channel);

        void MeasureCommand(string Command, int Channel);
        void GetParameter(string Parameter, int Channel);
        void SendCommand(string Command);

        event ScopeDataNumberEventDelegate ScopeDataNumberEvent;
        event ScopeDataStringEventDelegate ScopeDataStringEvent;
        event EnhancedEventHandler ScopeCommandCompleteEvent;
    }
}
