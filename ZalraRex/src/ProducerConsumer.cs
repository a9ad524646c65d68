/*
 * Blocking string queue: Produce enqueues under a lock and pulses one waiter, and Consume waits on
 * the same lock until an item is available, then dequeues it. Release sets a quit flag and
 * enqueues "QUIT". A waiting consumer then wakes and receives that string after any items queued
 * ahead of it.
 */
using System;
using System.Collections.Generic;
using System.Collections;
using System.Diagnostics;

namespace ZalraRex
{
    public class ProducerConsumer
    {
        readonly Object listLock = new Object();
        Queue<string> queue = new Queue<string>();
        bool _quit = false;

        public void Produce(string str)
        {
            try
            {
                lock (listLock)
                {
                    queue.Enqueue(str);
                    
                    System.Threading.Monitor.Pulse(listLock);
                }
            }
            catch (Exception ex)
            {
                new TraceEntry(string.Format("Socket Messaging Error: {0}", ex.Message), System.Diagnostics.TraceLevel.Error, "System");
            }
        }

        public void Release()
        {
            _quit = true;
            Produce("QUIT");
        }

        /// <summary>
        /// Blocks while the queue is empty. On an exception it traces the error and returns an
        /// empty string.
        /// </summary>
        public string Consume()
        {
            try
            {
                lock (listLock)
                {
                    
                    while (queue.Count == 0)
                    {
                        System.Threading.Monitor.Wait(listLock);
                        if(_quit)
                        {
                            break;
                        }
                    }
                    return queue.Dequeue();
                }
            }
            catch (Exception ex)
            {
                new TraceEntry(string.Format("Socket Messaging Error: {0}", ex.Message), System.Diagnostics.TraceLevel.Error, "System");
                return string.Empty;
            }

        }
    }
}
