/*
 * Declares the shared callback signatures used across the library: event handlers built on
 * IEventArgs, motion completion, flags, keyboard input, tags, analog values, tracing, message
 * boxes, laser power, connection status, counters, exceptions, state machines and writers. Several
 * of them carry WinForms types such as MessageBoxButtons and MessageBoxIcon, so those delegates
 * tie their users to System.Windows.Forms.
 */
using System.Collections.Generic;
using System.Windows.Forms;

namespace ZalraRex
{
    #region Delegates
    public delegate void EnhancedEventHandler(IEventArgs e);
    public delegate void MotionCompleteEventHandler(MotionCompleteEventArgs e);
    public delegate void SignalFlagEventDelegate();
    public delegate void SignalFlagEventWithMessageDelegate(string Message);

    public delegate void KeyboardDelegate(object sender, KeyboardEventArgs e);


    public delegate void TagUpdateDelegate(Tag tag);
    public delegate void UpdateStatusIndicatorButtonDelegate(string text, bool Enable);

    public delegate void LogDebugWindowDelegate(TraceEntry trace);

    public delegate void UpdateAnalogVoltage(IAnalog analog);

    public delegate void ShowAxisManualControlMessageBoxDelegate(string motion, bool isError);

    public delegate void ShowMessageBoxDelegate(string text, string caption, MessageBoxButtons buttons, MessageBoxIcon icon);

    public delegate void UpdateLaserPowerEventHandlerDelegate(double Power);

    public delegate void Connected(bool connected);
    public delegate void ConnectedStatusEventHandler(ConnectedEventArgs e);
    public delegate void CountChangedEvent(int NewCount);
    public delegate void DebugLoggerNewDataEventHandler(string message);
    public delegate void ExceptionEventDelegate(ExceptionInfo exceptionInfo);
    /// <summary>
    /// Returning IEnumerable&lt;WaitFor&gt; lets a method be written as a C# iterator that yields
    /// one WaitFor state at a time, with each yield resuming where the previous one stopped.
    /// </summary>
    public delegate IEnumerable<WaitFor> StateMachineMethod();
    /// <summary>
    /// One state of a state machine: starts the state and returns its name. It sets quitBeforeExecute
    /// when there is nothing to wait for, or writes an error into error.
    /// </summary>
    public delegate string WaitFor(ref string error, ref bool quitBeforeExecute);
    public delegate void UpdateTagStatusEventDelegate(List<Tag> e);
    public delegate void WriterEventHandler(WriteEventArgs e);
    #endregion Delegates
}
