// Stand-in for the OPC Automation COM library through which the RSLinx OPC server (a host program) is
// reached: an in-process server holding its items' values in memory, shared by every OPCServer of the
// process. An item reads back the last value written to it (null before); a write raises DataChange on
// a subscribed group with one-based arrays, as the callers read them. Quality is always good (192).
using System;
using System.Collections.Concurrent;
using System.Collections.Generic;

namespace OPCAutomation
{
    public delegate void DataChangeEventHandler(int TransactionID, int NumItems, ref Array ClientHandles, ref Array ItemValues, ref Array Qualities, ref Array TimeStamps);

    public class OPCServer
    {
        internal static readonly ConcurrentDictionary<string, object> Values = new ConcurrentDictionary<string, object>();

        public OPCServer()
        {
            OPCGroups = new OPCGroups();
        }

        public string ServerName { get; private set; }

        public OPCGroups OPCGroups { get; private set; }

        public void Connect(string ProgID, object Node = null)
        {
            if (string.IsNullOrEmpty(ProgID))
            {
                throw new ArgumentException("No OPC server named");
            }
            ServerName = ProgID;
        }

        public void Disconnect()
        {
            OPCGroups.RemoveAll();
            ServerName = null;
        }
    }

    public class OPCGroups
    {
        private readonly List<OPCGroup> _groups = new List<OPCGroup>();

        public OPCGroup Add(string Name)
        {
            var group = new OPCGroup(Name);
            _groups.Add(group);
            return group;
        }

        public void RemoveAll()
        {
            _groups.Clear();
        }
    }

    public class OPCGroup
    {
        internal OPCGroup(string name)
        {
            Name = name;
            OPCItems = new OPCItems(this);
        }

        public string Name { get; private set; }

        public bool IsSubscribed { get; set; }

        public OPCItems OPCItems { get; private set; }

        public event DataChangeEventHandler DataChange;

        internal void OnDataChange(OPCItem item)
        {
            if (!IsSubscribed || DataChange == null)
            {
                return;
            }
            Array handles = OneItem(item.ClientHandle);
            Array values = OneItem(ValueOf(item.ItemID));
            Array qualities = OneItem(OPCItem.GOOD_QUALITY);
            Array timeStamps = OneItem(DateTime.Now);
            DataChange(0, 1, ref handles, ref values, ref qualities, ref timeStamps);
        }

        private static object ValueOf(string itemID)
        {
            object value;
            OPCServer.Values.TryGetValue(itemID, out value);
            return value;
        }

        private static Array OneItem(object value)
        {
            Array array = Array.CreateInstance(typeof(object), new[] { 1 }, new[] { 1 });
            array.SetValue(value, 1);
            return array;
        }
    }

    public class OPCItems
    {
        private readonly OPCGroup _group;
        private readonly List<OPCItem> _items = new List<OPCItem>();

        internal OPCItems(OPCGroup group)
        {
            _group = group;
        }

        public OPCItem AddItem(string ItemID, int ClientHandle)
        {
            var item = new OPCItem(_group, ItemID, ClientHandle);
            _items.Add(item);
            return item;
        }

        /// <summary>
        /// Finds the item by the client handle it was added with.
        /// </summary>
        public OPCItem Item(object ItemSpecifier)
        {
            int handle = Convert.ToInt32(ItemSpecifier);
            OPCItem item = _items.Find(i => i.ClientHandle == handle);
            if (item == null)
            {
                throw new ArgumentException("No item with client handle " + handle);
            }
            return item;
        }
    }

    public class OPCItem
    {
        internal const short GOOD_QUALITY = 192;

        private readonly OPCGroup _group;

        internal OPCItem(OPCGroup group, string itemID, int clientHandle)
        {
            _group = group;
            ItemID = itemID;
            ClientHandle = clientHandle;
        }

        public string ItemID { get; private set; }

        public int ClientHandle { get; private set; }

        /// <summary>
        /// Source (cache or device) makes no difference here: both give the held value.
        /// </summary>
        public void Read(short Source, out object Value, out object Quality, out object TimeStamp)
        {
            OPCServer.Values.TryGetValue(ItemID, out Value);
            Quality = GOOD_QUALITY;
            TimeStamp = DateTime.Now;
        }

        public void Write(object Value)
        {
            OPCServer.Values[ItemID] = Value;
            _group.OnDataChange(this);
        }
    }
}
