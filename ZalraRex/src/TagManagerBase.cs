/*
 * An abstract base for tag managers. It keeps a concurrent bag of known tags, queues writes for a
 * timer to send one at a time, and raises its events on thread-pool threads. The public WriteTag
 * overloads only enqueue a NewTagValue. _tmrTagWrite_Elapsed stops the timer, takes at most one
 * entry, passes it to the subclass's WriteTagFromQueue and restarts the timer. The constructor
 * neither attaches that handler nor starts the timer, so a subclass must do both, and also fill
 * _tagList and set _name. The update, exception and status events are each queued to the thread
 * pool, so handlers run off the caller's thread in no fixed order.
 */
using System.Timers;

namespace ZalraRex
{
    public abstract class TagManagerBase : ITagManager
    {
        #region - Members -

        protected System.Timers.Timer _tmrTagWrite;
        /// <summary>
        /// A FIFO queue shared by the writers and the timer handler, so enqueueing needs no lock.
        /// </summary>
        protected System.Collections.Concurrent.ConcurrentQueue<NewTagValue> _queueTagWrite;
        protected object _lockQueue = new object();
        protected object _lockTagList = new object();
        /// <summary>
        /// A ConcurrentBag has no defined order, and TagList copies it in whatever order it
        /// enumerates.
        /// </summary>
        protected System.Collections.Concurrent.ConcurrentBag<Tag> _tagList;
        protected string _name;

        /// <summary>
        /// An immutable write request: Name is used for tracing, Item is the handle a subclass uses
        /// to find the tag, and Value is the data to write.
        /// </summary>
        protected class NewTagValue
        {
            private string _name;
            private object _value;
            private object _item;

            public string Name
            {
                get
                {
                    return _name;
                }
            }
            public object Value
            {
                get
                {
                    return _value;
                }
            }
            public object Item
            {
                get
                {
                    return _item;
                }
            }

            /// <summary>
            /// The constructor takes the item before the value, which matters to callers that pass
            /// positional arguments.
            /// </summary>
            public NewTagValue(string name, object item, object value)
            {
                _name = name;
                _item = item;
                _value = value;
            }
        }
        #endregion

        #region - Constructors -

        public TagManagerBase()
        {
            _queueTagWrite = new System.Collections.Concurrent.ConcurrentQueue<NewTagValue>();
            _tmrTagWrite = new System.Timers.Timer();
            _tagList = new System.Collections.Concurrent.ConcurrentBag<Tag>();

        }

        #endregion

        #region - Public Methods -

        public abstract void Connect();
        public abstract void Disconnect();
        public object ReadTag(System.Enum TagEnum)
        {
            return ReadTag(GetTag(TagEnum));
        }
        public abstract object ReadTag(Tag TagItem);
        public void WriteTag(Tag tag, object value)
        {
            // The Tag's Handle is passed as the item, so WriteTagFromQueue receives the handle
            // rather than the Tag object.
            WriteTag(tag.Name, tag.Handle, value);
        }
        public void WriteTag(System.Enum TagEnum, object value)
        {
            WriteTag(GetTag(TagEnum), value);
        }
        /// <summary>
        /// Builds a temporary Tag from the enum and returns the first stored tag with the same
        /// Handle, e.g. an enum member with value 5 finds the tag whose Handle is 5. If nothing
        /// matches, it throws with the member's name.
        /// </summary>
        public Tag GetTag(System.Enum TagEnum)
        {
            Tag TagTarget = ConvertEnumToTag(TagEnum);
            foreach (Tag Item in _tagList)
            {
                if (TagTarget.Handle == Item.Handle)
                {
                    return Item;
                }
            }

            throw new System.Exception(string.Format("Tag not found in internal tag list!\n\nTag: {0}", TagTarget.Name));
        }
        #endregion

        #region - Protected Methods -

        protected Tag ConvertEnumToTag(System.Enum TagEnum)
        {
            // The enum member's integer value becomes the handle and its declared name becomes the
            // tag name.
            return new Tag((int)System.Convert.ChangeType(TagEnum, typeof(int)), System.Enum.GetName(TagEnum.GetType(), TagEnum));
        }

        protected void SendTagListUpdate()
        {
            // TagList builds a fresh List at this moment, so handlers receive a copy taken when
            // the update was sent.
            System.Threading.ThreadPool.QueueUserWorkItem(new System.Threading.WaitCallback(SendTagListUpdateBackgroundWorker), TagList);
        }

        protected void WriteTag(string name, object item, object value)
        {
            new TraceEntry(string.Format("Enqueue Tag To Write Tag {0} to value {1}", name, value), System.Diagnostics.TraceLevel.Verbose, Name);
            _queueTagWrite.Enqueue(new NewTagValue(name, item, value));
        }
        protected abstract void WriteTagFromQueue(NewTagValue Tag);

        protected void _tmrTagWrite_Elapsed(object sender, System.Timers.ElapsedEventArgs e)
		{
			try
			{
				// System.Timers.Timer raises Elapsed on pool threads, so stopping first keeps
				// ticks from overlapping while a write is in progress. At most one queued write
				// goes out per tick.
				_tmrTagWrite.Stop();
				if (_queueTagWrite.Count > 0)
				{
                    bool bSuccess;
                    NewTagValue Tag;
                    // The success flag is still checked, so a failed dequeue skips the write
                    // instead of using a null entry.
                    bSuccess = _queueTagWrite.TryDequeue(out Tag); // NOTE: Since _queueTagWrite.Count > 0 this "should" always return a non-null Tag
                    if (bSuccess)
                    {
                        new TraceEntry(string.Format("Dequeue Tag To Write Tag: {0}", Tag.Name, Tag.Value), System.Diagnostics.TraceLevel.Verbose, Name);
                        WriteTagFromQueue(Tag);
                    }
                }

                _tmrTagWrite.Start();
			}
			catch (System.Exception ex)
			{
				new TraceEntry(string.Format("Error in Dequeue Tag: {0}", ex.Message), System.Diagnostics.TraceLevel.Error, Name);
				// The timer is restarted on the error path as well, so an exception from
				// WriteTagFromQueue doesn't halt later writes.
				_tmrTagWrite.Start();
			}
		}
        protected abstract void HandlePLCTagDataChangeEvent(object data);
        protected virtual void OnDataChange(object data)
        {
            // A data change is handed to the subclass on a pool thread, so the caller returns at
            // once.
            System.Threading.ThreadPool.QueueUserWorkItem(new System.Threading.WaitCallback(HandlePLCTagDataChangeEvent), data);
        }
        #endregion

        #region - Exception Handling - 

        protected void RaiseExceptionEvent(int errorCode, string errorString, System.Exception Ex)
        {
            RaiseExceptionEvent(new ExceptionInfo(errorCode, errorString, Ex));
        }
        /// <summary>
        /// Handlers are invoked on a pool thread, not on the thread that hit the error.
        /// </summary>
        protected void RaiseExceptionEvent(ExceptionInfo e)
        {
            System.Threading.ThreadPool.QueueUserWorkItem(new System.Threading.WaitCallback(SendExceptionEventBackgroundWorker), e);
        }
        #endregion

        #region - Events -

        #region - Raise Events -

        protected void RaiseTagManagerStatusEvent(IEventArgs e)
        {
            // Status events are delivered on a pool thread, like the other two events.
            System.Threading.ThreadPool.QueueUserWorkItem(new System.Threading.WaitCallback(SendTagManagerStatusEventBackgroundWorker), e);
        }


        #endregion

        #region - Background Events -

        private void SendTagListUpdateBackgroundWorker(object tags)
        {
            if (UpdateTagStatusEvent != null)
            {
                // The queued object is always the List built by TagList, so this cast holds for
                // calls made through SendTagListUpdate.
                UpdateTagStatusEvent((System.Collections.Generic.List<Tag>)tags);
            }
        }
        public event UpdateTagStatusEventDelegate UpdateTagStatusEvent;

        private void SendExceptionEventBackgroundWorker(object exceptionInfo)
        {
            if (ExceptionEvent != null)
            {
                ExceptionEvent((ExceptionInfo)exceptionInfo);
            }
        }
        public event ExceptionEventDelegate ExceptionEvent;

        private void SendTagManagerStatusEventBackgroundWorker(object data)
        {
            if (TagManagerStatusEvent != null)
            {
                TagManagerStatusEvent((IEventArgs)data);
            }
        }
        public event EnhancedEventHandler TagManagerStatusEvent;
        #endregion
        #endregion

        #region - Properties -
        public System.Collections.Generic.List<Tag> TagList
        {
            get
            {
                // Each read copies the bag into a new List, so callers can change the result
                // without changing the manager's tags.
                System.Collections.Generic.List<Tag> tList = new System.Collections.Generic.List<Tag>();
                foreach (Tag tag in _tagList)
                {
                    tList.Add(tag);
                }
                return tList;
            }
        }
        public string Name
        {
            get
            {
                return _name;
            }
        }
        #endregion
    }
}
