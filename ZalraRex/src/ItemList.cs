using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;

namespace ZalraRex
{
    /// <summary>
    /// Generic enhanced list - kind of a dumb name, aye?!
    /// Can be used to add elements programmatically to container objects like GroupBox, ListBox, Datagrid, etc...
    /// Can also be used to iterate through elements in a foreach loop
    /// </summary>
    /// <typeparam name="T"></typeparam>
    public class ItemList<T> : IEnumerable<T>
    {
        /// <summary>
        /// Untyped storage; the element type is kept only because Add and the params constructor
        /// accept T.
        /// </summary>
        ArrayList Items;

        public ItemList()
        {
            Items = new ArrayList();
        }
        /// <summary>
        /// Called with no arguments this gives an empty list; a null array makes AddRange throw
        /// ArgumentNullException.
        /// </summary>
        public ItemList(params T[] array)
            : this()
        {
            /// A constructor that takes params T[]
            /// allows you to pass in an array of T and it will be
            /// converted to an ArrayList
            /// 
            Items.AddRange(array);
        }
        /// <summary>
        /// return the index at which the item was added to the list
        /// </summary>
        /// <param name="data"></param>
        /// <returns></returns>
        public int Add(T data)
        {
            return Items.Add(data);
        }
        /// <summary>
        /// Enumeration is lazy; changing the list during a foreach over it makes the ArrayList
        /// enumerator throw on the next step.
        /// </summary>
        public IEnumerator<T> GetEnumerator()
        {
            /// Iterate through the ItemList
            foreach (T child in Items)
            {
                // Have to use the yield return - so that we can iterate through it
                yield return child;
            }
        }
        IEnumerator IEnumerable.GetEnumerator()
        {
            /// Iterate through the arrayList
            foreach (T child in Items)
            {
                //Have to use the yield return - so that we can iterate through it
                yield return child;
            }
        }
        /// <summary>
        /// Removes only the first element equal to item. A null item throws NullReferenceException
        /// at the Equals call.
        /// </summary>
        public void Remove(T item)
        {
            // Iterate through each item in the list
            foreach (T listItem in Items)
            {
                /// If the item means the equality test...
                if (item.Equals(listItem))
                {
                    //Remove the item and break from loop...
                    Items.Remove(listItem);
                    // The break is required: continuing the foreach after Items.Remove would make
                    // the enumerator throw.
                    break;
                }
            }
        }
        /// <summary>
        /// Read-only indexer. A bad index throws TraceException, which also writes an error trace
        /// entry.
        /// </summary>
        public T this[int index]
        {
            /// Get at an item in the list by its index
            get 
            {
                // Aah.. the illegal stuff... any time an illegal path exists a helpful exception should be raised!
                if (index < 0 || index >= Items.Count)
                {
                    throw new TraceException("IO", string.Format("Index: {0} in Itemlist of type {1} is not a valid index.", index, typeof(T)));
                }
                // Return the list item
                return (T) Items[index]; 

            }
        }
        /// <summary>
        /// No-op on an empty list.
        /// </summary>
        public void RemoveFirst()
        {
            /// remove the first element from the collection

            if (Items.Count > 0)
            {
                Items.RemoveAt(0);
            }
        }
        public void Clear()
        {
            /// clears the collection
            Items.Clear();
        }
        public int Count
        {
            /// Allow the client to find out how many items are in the collection
            get { return Items.Count; }
        }
        /// <summary>
        /// Returns a new array; later changes to the list do not affect it.
        /// </summary>
        public T[] ToArray()
        {
            /// Get a fully typed copy array of items from the collection
            return (T[])Items.ToArray(typeof(T)); 
        }
    }
}
