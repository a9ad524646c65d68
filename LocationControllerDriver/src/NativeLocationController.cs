/*
 * Polls the platform location API on a BackgroundWorker thread and reports each reading to the
 * base class as an acquired or a lost fix. DoStart launches the polling loop and DoStop asks it to
 * end. LocationCheckInterval sets both how long the watcher may take to start and the pause
 * between polls.
 */
using System;
using System.Threading;
using System.Device.Location;
using System.ComponentModel;

namespace LocationControllerDriver
{
    public class NativeLocationController : LocationController
    {
        public const int DEFAULT_LOCATION_CHECK_INTERVAL = 1000; //ms

        BackgroundWorker _locationCheckWorker;

        private int _locationCheckInterval;

        public NativeLocationController(int bufferSize = DEFAULT_LOCATION_BUFFER_SIZE)
            : base(bufferSize)
        {
            _locationCheckWorker = new BackgroundWorker();
            _locationCheckWorker.DoWork += _locationCheckWorker_DoWork;
            _locationCheckWorker.WorkerSupportsCancellation = true;

            LocationCheckInterval = DEFAULT_LOCATION_CHECK_INTERVAL;
        }

        private void _locationCheckWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            while (!_locationCheckWorker.CancellationPending)
            {
                // Each pass creates, starts, reads and disposes its own watcher, so no watcher
                // state carries over from one poll to the next.
                GeoCoordinateWatcher locationFetcher = new GeoCoordinateWatcher();
                // TryStart waits up to one interval. With the 1000 ms default plus the sleep
                // below, one pass can take about 2 s, so the 101 unknown readings in a row needed
                // at the default threshold take at least 101 s.
                locationFetcher.TryStart(false, TimeSpan.FromMilliseconds(_locationCheckInterval));
                GeoCoordinate location = locationFetcher.Position.Location;
                locationFetcher.Stop();
                locationFetcher.Dispose();

                if (location.IsUnknown)
                {
                    OnLocationLost();
                }
                else
                {
                    // GPSTimeStamp stays 0 because this source supplies no GPS time of day.
                    DateStampedLocation dsl = new DateStampedLocation
                    {
                        DateTimeStamp = DateTime.Now,
                        latitude = location.Latitude,
                        longitude = location.Longitude
                    };
                    OnLocationAcquired(dsl);
                }
                // The interval is read again on every pass, so a change to LocationCheckInterval
                // applies from the next cycle.
                Thread.Sleep(_locationCheckInterval);
            }
        }

        public int LocationCheckInterval
        {
            get { return _locationCheckInterval; }
            set
            {
                if (value < 0)
                {
                    throw new Exception("LocationCheckInterval cannot be less than 0");
                }
                _locationCheckInterval = value;
            }
        }

        protected override void DoStart()
        {
            _locationCheckWorker.RunWorkerAsync();
        }

        protected override void DoStop()
        {
            // CancelAsync only sets CancellationPending. The loop exits at its next check, after
            // any TryStart and Sleep already running, so the worker can still be busy when Stop
            // returns, and RunWorkerAsync needs an idle worker.
            _locationCheckWorker.CancelAsync();
        }
    }
}
