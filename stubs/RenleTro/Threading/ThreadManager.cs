// Stand-in for the maker's RenleTro.Threading library (not served by any registry): a class that runs
// its ThreadMain on one background thread until it is told to shut down.
using System.Threading;

namespace RenleTro.Threading
{
    public abstract class ThreadManager
    {
        private Thread _thread;

        /// <summary>Set when the thread is asked to stop; ThreadMain waits on it.</summary>
        protected ManualResetEvent ShutdownEvent { get; } = new ManualResetEvent(false);

        public abstract string Name { get; }

        protected abstract void ThreadMain();

        public bool IsRunning => _thread != null && _thread.IsAlive;

        public virtual void Start()
        {
            if (IsRunning) return;
            ShutdownEvent.Reset();
            _thread = new Thread(ThreadMain) { IsBackground = true, Name = Name };
            _thread.Start();
        }

        public virtual void Shutdown()
        {
            ShutdownEvent.Set();
        }

        public virtual bool ShutdownWithWait(int timeoutMs = Timeout.Infinite)
        {
            Shutdown();
            Thread thread = _thread;
            return thread == null || thread == Thread.CurrentThread || thread.Join(timeoutMs);
        }
    }
}
