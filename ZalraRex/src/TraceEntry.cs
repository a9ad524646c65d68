/*
 * Records one log entry (message, creation time, level, caller type and device name) and writes it
 * to System.Diagnostics.Trace inside every constructor, so constructing an entry is itself the
 * logging call. The constructors differ only in how caller and device are filled. Given a caller
 * Type, the device defaults to that type's name; without one, the caller is TraceEntry itself.
 * Trace.WriteLine receives the object and writes its ToString, which is the comma-separated line
 * built below.
 */
using System;
using System.Diagnostics;
using System.Text;

namespace ZalraRex
{
    public class TraceEntry
    {
        public string Message => m_message;
        public DateTime CreatedOn => m_createdOn;
        public TraceLevel EntryLevel => m_entryLevel;
        public Type Caller => m_caller;
        public string Device => m_device;
        protected string m_message = string.Empty;
        /// <summary>
        /// Field initializers run before any constructor body, so the timestamp is taken as the
        /// object is created, before the message is assigned.
        /// </summary>
        protected DateTime m_createdOn = DateTime.Now;
        protected TraceLevel m_entryLevel = TraceLevel.Info;
        protected Type m_caller;
        protected string m_device;

        public TraceEntry(string message, TraceLevel entryLevel, Type caller)
        {
            m_message = message;
            m_entryLevel = entryLevel;
            m_caller = caller;
            // caller must not be null, because its Name is read here to fill the device.
            m_device = caller.Name;
            Trace.WriteLine(this);
        }

        public TraceEntry(string message, TraceLevel entryLevel, Type caller, string device)
        {
            m_message = message;
            m_entryLevel = entryLevel;
            m_caller = caller;
            m_device = device;
            Trace.WriteLine(this);
        }

        public TraceEntry(string message, TraceLevel entryLevel, string device)
        {
            m_message = message;
            m_entryLevel = entryLevel;
            m_caller = typeof(TraceEntry);
            m_device = device;
            Trace.WriteLine(this);
        }

        public TraceEntry(TraceLevel entryLevel, string device, string format, params object[] prms)
        {
            // Formats before logging. For example, the format "Axis {0} at {1}" with arguments 2
            // and 15 gives "Axis 2 at 15". A placeholder with no matching argument throws
            // FormatException, so nothing reaches Trace.
            m_message = string.Format(format, prms);
            m_entryLevel = entryLevel;
            m_caller = typeof(TraceEntry);
            m_device = device;
            Trace.WriteLine(this);
        }

        /// <summary>
        /// A call with exactly three arguments binds here rather than to the params overload,
        /// because C# prefers the normal form. Braces in the message are therefore kept as written.
        /// </summary>
        public TraceEntry(TraceLevel entryLevel, string device, string message)
        {
            m_message = message;
            m_entryLevel = entryLevel;
            m_caller = typeof(TraceEntry);
            m_device = device;
            Trace.WriteLine(this);
        }

        public override string ToString()
        {
            var sb = new StringBuilder();
            // DateTime's default text has no milliseconds, so they are appended separately; a time
            // of 10:15:30.250 is followed by " MS:250".
            sb.Append(m_createdOn + " MS:" + m_createdOn.Millisecond + ",");
            sb.Append(m_caller.Name + ",");
            sb.Append(m_device + ",");
            sb.Append(m_entryLevel + ",");
            // The line reads time MS:ms, caller, device, level, message, and the level prints as
            // its enum name, such as Info.
            sb.Append(m_message);
            return sb.ToString();
        }
    }
}
