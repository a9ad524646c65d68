/*
 * Guards a one-time initialization: Init sets Initialized under a lock and throws on any later
 * call, so only the first caller succeeds.
 */
using System;

namespace ZalraRex
{
    public class InitializedResource
    {
        object _initLock;
        public InitializedResource()
        {
            _initLock = new object();
        }

        public void Init()
        {
            lock (_initLock)
            {
                if(Initialized)
                {
                    throw new Exception("Item has already been initialized");
                }
                Initialized = true; 
            }
        }

        public bool Initialized { get; private set; }
    }
}
