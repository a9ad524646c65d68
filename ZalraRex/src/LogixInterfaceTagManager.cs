/*
 * Polls a Logix controller for tag values and pushes queued writes to it, on top of the shared
 * TagManagerBase plumbing. Init must run first to store the tag list, write interval and
 * controller. Connect then opens the device, records each tag's CIP type, seeds the last-value and
 * name maps with an initial read, and starts the read and write timers. Each read-timer tick runs
 * ReadTagsCallback, which compares fresh values with the last ones seen and raises
 * LogixControllerTagManager_DataChangeEvent for each change; the class handles that event itself
 * and forwards it to OnDataChange as a TagDataChange. Every controller call made by the poll,
 * ReadTag and WriteTagFromQueue is serialized on _ioLock.
 */
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Timers;
using MetroFramework.Drawing;
using System.Diagnostics;
using System.Threading;
using LogixInterfaceDotNet;

namespace ZalraRex
{
    public class LogixInterfaceTagManager : TagManagerBase
    {
        /// <summary>
        /// Pairs a tag name with its new value; it is the object handed to OnDataChange and cast
        /// back in HandlePLCTagDataChangeEvent.
        /// </summary>
        internal class TagDataChange
        {
            public TagDataChange(string tagName, object newValue)
            {
                TagName = tagName;
                NewValue = newValue;
            }

            public string TagName { get; set; }
            public object NewValue { get; set; }
        }

        private const int LOCK_TIMEOUT = 50;
        private LogixController _plc;
        /// <summary>
        /// Last value read for each tag name. ReadTagsCallback compares against it to decide what
        /// changed, and Connect seeds it so the first poll reports only real changes.
        /// </summary>
        private Dictionary<string, object> _tagValueTracker;
        /// <summary>
        /// Tag objects by name, filled in Connect. WriteTagFromQueue looks up the target's CIP type
        /// here, so a write needs Connect to have added that tag.
        /// </summary>
        private Dictionary<string, Tag> _tagMap;
        private System.Timers.Timer _tmrTagRead;

        // lock io access
        private object _ioLock;

        public delegate void LogixControllerTagManager_DataChangeEventHandler(string tagName, object newValue);
        /// <summary>
        /// Connect subscribes this class's own _LogixController_DataChange to this event, so each
        /// change found by a poll is also routed to OnDataChange.
        /// </summary>
        public event LogixControllerTagManager_DataChangeEventHandler LogixControllerTagManager_DataChangeEvent;

        public LogixInterfaceTagManager() : base()
        {
            _queueTagWrite = new ConcurrentQueue<NewTagValue>();
            _tagValueTracker = new Dictionary<string, object>();
            _tagList = new ConcurrentBag<Tag>();
            _tagMap = new Dictionary<string, Tag>();

            _tmrTagWrite = new System.Timers.Timer();
            _tmrTagRead = new System.Timers.Timer();

            _ioLock = new object();
        }

        /// <summary>
        /// Must be called before Connect, which uses the controller stored here. Tags are added to
        /// the existing bag, so calling this twice keeps the earlier tags as well.
        /// </summary>
        public void Init(string Name, int TagWriteIntervalMS, List<Tag> TagList, LogixController PLC)
        {
            _name = Name;
            _tmrTagWrite.Interval = TagWriteIntervalMS;
            foreach (Tag item in TagList)
            {
                _tagList.Add(item);
            }
            _plc = PLC;

        }

        /// <summary>
        /// Any failure here is traced and passed to RaiseExceptionEvent instead of being thrown.
        /// The timers are started only at the end, so a failure before that point leaves them
        /// stopped.
        /// </summary>
        public override void Connect()
        {
            try
            {
                _plc.OpenDevice();
                foreach (var item in _tagList)
                {
                    new TraceEntry(string.Format("Adding Tag: {0} int val: {1}", item.Name, item.Handle), TraceLevel.Verbose, Name);
                }

                LogixControllerTagManager_DataChangeEvent += new LogixControllerTagManager_DataChangeEventHandler(_LogixController_DataChange);
                _tmrTagWrite.Elapsed += new ElapsedEventHandler(_tmrTagWrite_Elapsed);
                _tmrTagRead.Elapsed += new ElapsedEventHandler(_tmrTagRead_Elapsed);

                // record data types

                foreach (var item in _tagList)
                {
                    // Types are fetched before the first read because the controller's ReadTag
                    // takes each tag's CIP type.
                    item.CIPType = _plc.GetTagType(item.Name);
                }

                foreach (var item in _tagList)
                {
                    var val = _plc.ReadTag(item.Name, item.CIPType);
                    _tagValueTracker[item.Name] = val;
                    _tagMap[item.Name] = item;
                    item.Value = val;
                }

                // Sets the read timer interval to 200 ms; IsActive then enables that timer, and
                // the write timer is started last.
                UpdateRate = 200;

                IsActive = true;
                _tmrTagWrite.Start();
            }
            catch (Exception Ex)
            {
                new TraceEntry(string.Format("Error Initializing LogixController Server: {0}", Ex.Message), TraceLevel.Error, Name);
                this.RaiseExceptionEvent(Ex.HResult, Ex.Message, Ex);
            }
        }

        /// <summary>
        /// System.Timers.Timer raises Elapsed on a thread-pool thread and can raise it again while
        /// a handler is still running. The timer is therefore stopped for the whole poll and
        /// restarted afterwards, which keeps polls from overlapping.
        /// </summary>
        public void _tmrTagRead_Elapsed(object sender, ElapsedEventArgs args)
        {
            _tmrTagRead.Stop();
            _tmrTagRead.Enabled = false;
            ReadTagsCallback();
            _tmrTagRead.Enabled = true;
            _tmrTagRead.Start();
        }

        /// <summary>
        /// Copies the tag list under _ioLock, then reads tags one at a time, taking the lock for
        /// each read so queued writes can run between reads. A tag counts as changed when the boxed
        /// value fails Equals against the tracked one: a tracked 5 followed by a read of 6 updates
        /// the tracker and queues the tag. Change events fire only after every tag has been read,
        /// outside the lock.
        /// </summary>
        public void ReadTagsCallback()
        {
            try   //this callback is the workhorse of this class
            {
                List<Tag> updatedSignals = new List<Tag>();
                List<Tag> signalList = new List<Tag>();
                lock (_ioLock)
                {
                    foreach (Tag sig in _tagList)
                    {
                        signalList.Add(sig);
                    }
                }
                //look for any plc signals that changed value since last poll
                foreach (Tag sig in signalList)
                {
                    object val = null;
                    lock (_ioLock)
                    {
                        val = _plc.ReadTag(sig.Name, sig.CIPType);
                    }
                    object prev = _tagValueTracker[sig.Name];
                    object convertedVal = Convert.ChangeType(val, sig.CIPType);
                    object convertedPrev = Convert.ChangeType(prev, sig.CIPType);
                    sig.Value = val;
                    if (!(val.Equals(prev)))
                    {
                        _tagValueTracker[sig.Name] = val;
                        updatedSignals.Add(sig);
                    }
                }

                foreach (Tag sig in updatedSignals)
                {
                    LogixControllerTagManager_DataChangeEvent?.Invoke(sig.Name, sig.Value);
                }
            }

            catch (Exception Ex)
            {
                new TraceEntry(string.Format("Exception caught in LogixController ReadTagsCallback: {0}", Ex.Message), TraceLevel.Error, Name);
                this.RaiseExceptionEvent(Ex.HResult, Ex.Message, Ex);
            }
        }

        /// <summary>
        /// Detaches the handlers Connect attached and closes the device. Errors are traced and
        /// reported through RaiseExceptionEvent.
        /// </summary>
        public override void Disconnect()
        {
            try
            {
                LogixControllerTagManager_DataChangeEvent -= new LogixControllerTagManager_DataChangeEventHandler(_LogixController_DataChange);
                _tmrTagWrite.Elapsed -= _tmrTagWrite_Elapsed;
                _tmrTagRead.Elapsed -= _tmrTagRead_Elapsed;

                _plc.CloseDevice();
            }
            catch (Exception Ex)
            {
                new TraceEntry(string.Format("Error Disconnecting LogixController: {0}", Ex.Message), TraceLevel.Error, Name);
                this.RaiseExceptionEvent(Ex.HResult, Ex.Message, Ex);
            }
        }

        /// <summary>
        /// Reads one tag on demand under _ioLock, using its recorded CIP type. On failure it
        /// reports the exception and returns null instead of throwing.
        /// </summary>
        public override object ReadTag(Tag TagItem)
        {
            try
            {
                int handle = TagItem.Handle;
                object val = 0;
                new TraceEntry("Starting Read", TraceLevel.Verbose, Name);
                lock (_ioLock)
                {
                    val = _plc.ReadTag(TagItem.Name, TagItem.CIPType);
                }

                new TraceEntry("Read Succeeded", TraceLevel.Verbose, Name);
                return val;
            }
            catch (Exception Ex)
            {
                new TraceEntry(string.Format("Error in LogixController Read Tag: {0}", Ex.Message), TraceLevel.Error, Name);
                this.RaiseExceptionEvent(Ex.HResult, Ex.Message, Ex);
            }

            return null;
        }

        private void _LogixController_DataChange(string tagName, object newValue)
        {
            OnDataChange(new TagDataChange(tagName, newValue));
        }

        /// <summary>
        /// Runs the whole write under _ioLock so it cannot interleave with a poll read. Strings
        /// longer than 82 characters are cut down, so a 100-character value is sent as its first 82
        /// characters. Other values are converted to the tag's CIP type, so "12" becomes 12 for an
        /// Int32 tag. A name missing from _tagMap throws KeyNotFoundException, which is traced and
        /// reported.
        /// </summary>
        protected override void WriteTagFromQueue(NewTagValue newTagValue)
        {
            try
            {
                lock (_ioLock)
                {
                    new TraceEntry("Starting Write", TraceLevel.Verbose, Name);
                    Tag tagItem = _tagMap[newTagValue.Name];

                    if (tagItem.CIPType == typeof(string))
                    {
                        string tempStr = (string)newTagValue.Value;
                        if(tempStr.Length > 82)
                        {
                            tempStr = tempStr.Substring(0, 82);
                        }
                        // Only the string path updates the cached Tag value, and _tagValueTracker
                        // is left alone. If the controller now holds something other than the
                        // tracked value, the next poll reports it as a change.
                        tagItem.Value = tempStr;
                        _plc.WriteTag(newTagValue.Name, tempStr);
                    }
                    else
                    {
                        _plc.WriteTag(newTagValue.Name, Convert.ChangeType(newTagValue.Value, _tagMap[newTagValue.Name].CIPType));
                    }
                    new TraceEntry("Write Succeeded", TraceLevel.Verbose, Name);
                }
            }
            catch (Exception Ex)
            {
                new TraceEntry(string.Format("Error in LogixController Write Tag: {0}", Ex.Message), TraceLevel.Error, Name);
                this.RaiseExceptionEvent(Ex.HResult, Ex.Message, Ex);
            }
        }

        /// <summary>
        /// Sets Value on the first tag in the bag whose name matches, then calls SendTagListUpdate.
        /// The cast runs before the try, so an argument of another type throws to the caller
        /// instead of being traced.
        /// </summary>
        protected override void HandlePLCTagDataChangeEvent(object data)
        {
            TagDataChange P = (TagDataChange)data;

            try
            {
                new TraceEntry(string.Format("PLC Data Change Item: {0} String Value: {1}",
                                              P.TagName, P.NewValue), TraceLevel.Verbose, Name);

                foreach (Tag t in _tagList)
                {
                    if (t.Name == P.TagName)
                    {
                        t.Value = P.NewValue;
                        break;
                    }
                }
                SendTagListUpdate();
            }
            catch (Exception Ex)
            {
                new TraceEntry(string.Format("Error in LogixController DataChange Event: {0}", Ex.Message), TraceLevel.Error, Name);
                this.RaiseExceptionEvent(Ex.HResult, Ex.Message, Ex);
            }
        }

        /// <summary>
        /// Read-timer interval in milliseconds; System.Timers.Timer rejects zero or negative
        /// intervals with ArgumentException.
        /// </summary>
        public double UpdateRate
        {
            get { return _tmrTagRead.Interval; }
            set { _tmrTagRead.Interval = value; }
        }

        /// <summary>
        /// Mirrors the read timer's Enabled flag. Because the Elapsed handler disables the timer
        /// during each poll, this reads false while a poll is running.
        /// </summary>
        public bool IsActive
        {
            get { return _tmrTagRead.Enabled; }
            set 
            { 
                _tmrTagRead.Enabled = value;
                if (_tmrTagRead.Enabled)
                {
                    _tmrTagRead.Start();
                }
                else
                {
                    _tmrTagRead.Stop();
                }
                
            }
        }
    }
}
