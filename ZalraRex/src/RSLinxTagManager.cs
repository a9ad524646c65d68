using System;
using System.Collections.Generic;
using System.Linq;
using OPCAutomation;
using System.Threading;
using System.Diagnostics;

namespace ZalraRex
{
    public class RSLinxTagManager : TagManagerBase
    {
        private OPCServer _rsLinxOPCServer;
        private OPCGroup _LinxOPCGroup;
        private string _topicName;

        /// <summary>
        /// Writes are queued and drained on a timer every TagWriteIntervalMS. The given tags are
        /// appended to the base list, not copied as a new list.
        /// </summary>
        public RSLinxTagManager(string Name, string TopicName, int TagWriteIntervalMS, List<Tag> TagList)
        {
            _queueTagWrite = new System.Collections.Concurrent.ConcurrentQueue<NewTagValue>();

            _tmrTagWrite = new System.Timers.Timer();
            _name = Name;
            _tmrTagWrite.Interval = TagWriteIntervalMS;

            // add to list
            foreach (Tag item in TagList)
            {
                _tagList.Add(item);
            }   
  
            _topicName = TopicName;      
        }

        /// <summary>
        /// Connects the RSLinx OPC server and adds a subscribed group with an item "[topic]name" per
        /// tag, whose client handle is the tag's Handle; then starts the write timer.
        /// </summary>
        public override void Connect()
        {
            try
            {
                _rsLinxOPCServer = new OPCServer();
                _rsLinxOPCServer.Connect("RSLinx OPC Server", "");
                _LinxOPCGroup = _rsLinxOPCServer.OPCGroups.Add(Name);
                _LinxOPCGroup.IsSubscribed = true;
                foreach (Tag item in _tagList)
                {
                    new TraceEntry(string.Format("Adding Tag: {0} int val: {1}", item.Name, item.Handle), TraceLevel.Verbose, Name);
                    _LinxOPCGroup.OPCItems.AddItem(string.Format("[{0}]{1}", _topicName, item.Name), item.Handle);
                }
                _LinxOPCGroup.DataChange += _LinxOPCGroup_DataChange;

                _tmrTagWrite.Elapsed += _tmrTagWrite_Elapsed;
                _tmrTagWrite.Start();
            }
            catch (Exception ex)
            {
                new TraceEntry(string.Format("Error Initializing OPC Server: {0}", ex.Message), TraceLevel.Error, Name);
                RaiseExceptionEvent(ex.HResult, ex.Message, ex);
            }
        }

        public override void Disconnect()
        {
            try
            {
                _tmrTagWrite.Stop();
                _tmrTagWrite.Elapsed -= _tmrTagWrite_Elapsed;
                _LinxOPCGroup.DataChange -= _LinxOPCGroup_DataChange;
                _rsLinxOPCServer.OPCGroups.RemoveAll();
                _rsLinxOPCServer.Disconnect();
            }
            catch (Exception ex)
            {
                new TraceEntry(string.Format("Error Disconnecting OPC Server: {0}", ex.Message), TraceLevel.Error, Name);
                RaiseExceptionEvent(ex.HResult, ex.Message, ex);
            }
        }

        /// <summary>
        /// Returns null on any failure, including an unset group, so callers must tell null from a
        /// real value.
        /// </summary>
        public override object ReadTag(Tag TagItem)
        {
            try
            {
                int handle = TagItem.Handle;

                // this updated code auto converts to a .Net type!
                object lclValue = 0;
                object lclQuality = 0;
                object lclTimeStamp;

                // the first parameter is the data source of the read:
                //
                // OPCCache   = 1   -- Refreshes data from the local OPC server cache
                // OPCDevice  = 2   -- Reads from the PLC

                new TraceEntry("Starting Read", TraceLevel.Verbose, Name);  // too verbose for the log file!, only used for diagnostics
                // Source 2 reads from the device, not the cache. It is slower, but it gives the
                // current PLC value.
                _LinxOPCGroup.OPCItems.Item(handle).Read(2, out lclValue, out lclQuality, out lclTimeStamp);
                new TraceEntry("Read Succeeded", TraceLevel.Verbose, Name); // too verbose for the log file!, only used for diagnostics

                return lclValue;
            }
            catch (Exception ex)
            {
                new TraceEntry(string.Format("Error in OPC Server Read Tag: {0}", ex.Message), TraceLevel.Error, Name);
            }

            return null;
        }
        
        /// <summary>
        /// Bundles the DataChange callback arguments so they can travel as one object to
        /// HandlePLCTagDataChangeEvent.
        /// </summary>
        class TagDataChange
        {
            private int _transactionID;
            private int _numItems;
            private Array _clientHandles;
            private Array _itemValues;
            private Array _qualities;
            private Array _timeStamps;

            public int TransactionID
            {
                get { return _transactionID; }
                set { _transactionID = value; }
            }
            public int NumItems
            {
                get { return _numItems; }
                set { _numItems = value; }
            }
            public Array ClientHandles
            {
                get { return _clientHandles; }
                set { _clientHandles = value; }
            }
            public Array ItemValues
            {
                get { return _itemValues; }
                set { _itemValues = value; }
            }
            public Array Qualities
            {
                get { return _qualities; }
                set { _qualities = value; }
            }
            public Array TimeStamps
            {
                get { return _timeStamps; }
                set { _timeStamps = value; }
            }

            public TagDataChange(int TransactionID, int NumItems, Array ClientHandles, Array ItemValues,
                Array Qualities, Array TimeStamps)
            {
                _transactionID = TransactionID;
                _numItems = NumItems;
                _clientHandles = ClientHandles;
                _itemValues = ItemValues;
                _qualities = Qualities;
                _timeStamps = TimeStamps;
            }
        }

        // handler for DataChange event (callback)
        private void _LinxOPCGroup_DataChange(int TransactionID, int NumItems, ref Array ClientHandles, ref Array ItemValues, ref Array Qualities, ref Array TimeStamps)
        {
            // Only the references to the arrays are kept here.
            OnDataChange(new TagDataChange(TransactionID, NumItems, ClientHandles, ItemValues, Qualities, TimeStamps));
        }


        protected override void WriteTagFromQueue(NewTagValue Tag)
        {
            // this is more general for write to tag in a queue.
            try
            {
                //Write tagindexes
                new TraceEntry("Starting Write", TraceLevel.Verbose, Name); // too verbose for the log file!, only used in development
                // Tag.Item is used as the OPC item handle. A failed write is logged and dropped,
                // not re-queued.
                _LinxOPCGroup.OPCItems.Item(Tag.Item).Write(Tag.Value);
                new TraceEntry("Write Succeeded", TraceLevel.Verbose, Name); // too verbose for the log file!, only used in development
            }
            catch (Exception ex)
            {
                new TraceEntry(string.Format("Error in OPC Server Write Tag: {0}", ex.Message), TraceLevel.Error, Name);
            }
        }

        protected override void HandlePLCTagDataChangeEvent(object data)
        {
            TagDataChange td = (TagDataChange)data;

            try
            {
                // this function must update the TagValue object for all
                // tags in the list that have changed
                for (int i = 1; i < td.NumItems + 1; i++)
                {
                    int item = Convert.ToInt32(td.ClientHandles.GetValue(i));
                    
                    new TraceEntry(string.Format("PLC Data Change Item: {0} String Value: {1}", item, td.ItemValues.GetValue(i)), TraceLevel.Verbose, Name); // too verbose for the log file!, only used in development
                    
                    // update all tags in the list
                    foreach (Tag lclTag in _tagList)
                    {
                        // Only the first tag with a matching handle is updated. Handles not in the
                        // list are ignored.
                        if (lclTag.Handle == item)
                        {
                            lclTag.Value = td.ItemValues.GetValue(i);
                            break;
                        }
                    }
                }

                // now send an event to update the displays
                SendTagListUpdate();
            }
            catch (Exception ex)
            {
                new TraceEntry(string.Format("Error in OPC Server DataChange Event: {0}", ex.Message), TraceLevel.Error, Name);
            }
        }
    }
}
