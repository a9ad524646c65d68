using System;
using System.Diagnostics;

namespace ZalraRex
{
    /// <summary>
    /// Routes TraceEntry objects that pass the level and device filters to the parent's Log
    /// property.
    /// </summary>
    public class DebugTraceListener : TraceListener
    {
        IDebug _parent;
        /// <summary>
        /// Defaults to Error, so only error entries get through until CurrentLevel is raised. For
        /// example, at Info, Error, Warning and Info pass but Verbose does not.
        /// </summary>
        TraceLevel _currentLevel = TraceLevel.Error;
        string _device = string.Empty;


        /// <summary>
        /// The trace listener ensures that only messages aimed at IDebug based
        /// processed get through to the log entry queue.   Note that a given log entry
        /// (WriteLine call) may end up in none ore more LogEntryListener - this
        /// relies upon tagging each log entry appropriately (see TraceEntry constructor)
        /// </summary>
        /// <param name="Parent"></param>
        /// <param name="Device"></param>
        public DebugTraceListener(IDebug Parent, string Device)
        {
            _parent = Parent;
            _device = Device;
            // Named after the device so the listener can be found by name in a listener
            // collection.
            this.Name = Device;
        }

        public override void WriteLine(object o)
        {
            /// This has to be pointing to a TraceEntry object because we're overriding
            /// the method on the base object which means the signature of the overidden
            /// method has to match...
            if (o is TraceEntry)
            {
                TraceEntry entry = o as TraceEntry;

                if (entry.EntryLevel <= _currentLevel)
                {
                    // Contains is case-sensitive and matches any device name that includes this
                    // one, e.g. "Pump" matches "Pump1". A "System" parent takes every entry that
                    // passes the level check. The Equals clause adds only case-insensitive exact
                    // matches.
                    if ( (entry.Device.Contains(_device) || _parent.Designation == "System")  /// Subortdinate log entries are logged for System objects 
                        || entry.Device.Equals(_device, StringComparison.CurrentCultureIgnoreCase))  /// otherwise only the excat device match is logged to the device
                    {
                        /// The property updates the actual list
                        _parent.Log = entry;
                    }
                }
            }
        }

        public TraceLevel CurrentLevel
        {
            set
            {
                _currentLevel = value;
            }
            get
            {
                return _currentLevel;
            }
        }

        /// Overridden to provide unused default functionality
        public override void Write(string message)
        { }
        /// <summary>
        /// Plain string writes are dropped; only TraceEntry objects through WriteLine(object) reach
        /// the log.
        /// </summary>
        public override void WriteLine(string message)
        { }
    }
}
