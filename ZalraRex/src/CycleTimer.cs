/*
 * Measures the duration of a work cycle and streams it to a status indicator. Start restarts a
 * stopwatch from zero, and Stop freezes it and records the time as the last cycle. A 10 ms timer,
 * started in the constructor, repeatedly raises the update with the running time.
 */
using System;
using System.Diagnostics;
using System.Timers;

namespace ZalraRex
{
    public class CycleTimer : IStatusUpdater
    {
        Stopwatch _stopWatch;
        Timer _timer;
        string _name;
        string _lastCycleTime;

        public event StatusIndicatorUpdate StatusIndicatorUpdateEvent;
        public StatusIndicatorUpdateArgs UpdateInfo
        {
            get
            {
                // Milliseconds times .001 give seconds, so 1234 ms shows as "1.234". Until Stop
                // first runs, the last-cycle part is empty.
                return new StatusIndicatorUpdateArgs(String.Format("Current Cycle: {0:###0.000}\nLast Cycle: {1}", (_stopWatch.ElapsedMilliseconds * .001), _lastCycleTime), _name, StatusIndicator.Colors.None);
            }
        }

        public CycleTimer(string Name)
        {
            _name = Name;
            _stopWatch = new Stopwatch();
            _timer = new Timer(10);
            _timer.Elapsed += new ElapsedEventHandler(_timer_Elapsed);
            _timer.Enabled = true;
        }
        public void Start()
        {
            _stopWatch.Restart();
        }

        public void Stop()
        {
            _stopWatch.Stop();
            _lastCycleTime = String.Format("{0:###0.000}", (_stopWatch.ElapsedMilliseconds * .001));
            if (StatusIndicatorUpdateEvent != null) StatusIndicatorUpdateEvent(UpdateInfo);
        }

        /// <summary>
        /// System.Timers.Timer raises Elapsed on a thread-pool thread, so handlers must marshal to
        /// the UI thread themselves.
        /// </summary>
        private void _timer_Elapsed(object sender, ElapsedEventArgs e)
        {
            if (StatusIndicatorUpdateEvent != null) StatusIndicatorUpdateEvent(UpdateInfo);
        }

    }
}
