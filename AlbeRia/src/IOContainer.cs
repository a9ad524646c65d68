/*
 * Collects the station's RFID reader, tag controller, location controller, database control, map
 * controller, boat tracker and internet monitor, which Init stores and the read-only properties
 * hand out. IsAllHardwareOk combines reader, internet and location state into one flag, and
 * ShutdownAll stops each part in a fixed order: tag operations, reader, GPS, core, boat tracker,
 * internet monitor, database. Until Init runs every reference is null, so the properties return
 * null and IsAllHardwareOk returns false.
 */
using ZalraRex;
using GoogleMapsHelper;
using LocationControllerDriver;
using RenleTro.ZalreRo.RFID;
using System;

namespace AlbeRia
{
    /// <summary>
    /// Holds the station's devices and services so they can be reached and shut down together.
    /// </summary>
    public class IOContainer
    { 
        private LLRPControl _rfidReader;
        private SmokerTagRFIDController _rfidControl;
        private LocationController _locationController;
        private CoreDatabaseControl _databaseControl;
        private GoogleDynamicMapAPIController _mapAPIController;
        private StateMachineBoatTracker _boatTracker;
        private InternetConnectivityMonitor _internetMonitor;

        public IOContainer()
        {
        }

        /// <summary>
        /// Only stores the references; nothing is started or checked here, and a second call
        /// replaces all seven, nulls included.
        /// </summary>
        public void Init(  SmokerTagRFIDController rfidControl,
                            LLRPControl rfidReader,
                            StateMachineBoatTracker boatTracker,
                            LocationController locationController,
                            CoreDatabaseControl databaseControl,
                            GoogleDynamicMapAPIController mapAPIController,
                            InternetConnectivityMonitor internetMonitor)
        {
            _rfidControl = rfidControl;
            _rfidReader = rfidReader;
            _boatTracker = boatTracker; 
            _locationController = locationController;
            _databaseControl = databaseControl;
            _mapAPIController = mapAPIController;
            _internetMonitor = internetMonitor;
        }

        /// <summary>
        /// Any exception, such as the internet monitor not being started, is reported as not OK.
        /// </summary>
        public bool IsAllHardwareOk()
        {
            try
            {
                // The && chain stops at the first false: with the reader disconnected the internet
                // monitor is never queried, but with the reader connected and the monitor stopped,
                // IsInternetConnected throws and the catch below turns that into false.
                return this.RFIDReader.IsConnected && this.InternetMonitor.IsInternetConnected && this.LocationController.LocationValid;
            }
            catch (Exception ex)
            {
                return false;
            }
        }

        /// <summary>
        /// Each step except ShutdownCore swallows its own exceptions. ShutdownCore is not guarded,
        /// so a null database control throws here and skips the monitor and database steps that
        /// follow.
        /// </summary>
        public void ShutdownAll()
        {
            this.ShutdownRFID();
            this.ShutdownLLRP();
            this.ShutdownGPS();
            this.ShutdownCore();
            this.ShutdownBoatTracker();
            this.ShutdownInternetMonitor();
            this.ShutdownDatabase();
        }

        private void ShutdownRFID()
        {
            try
            {
                if (this.RFIDTagControl != null)
                {
                    // Both cancels share one try, so if the first throws the lose-tag cancel is
                    // skipped.
                    this.RFIDTagControl.CancelAcquireTagAsync();
                    this.RFIDTagControl.CancelLoseTagAsync();
                }
            }
            catch (Exception ex)
            {
            }
        }

        private void ShutdownLLRP()
        {
            try
            {
                // Reads the field directly; it holds the same reference as RFIDReader.
                if (_rfidReader!=null)
                {
                    this._rfidReader.DisableRead();
                }
            }
            catch (Exception ex)
            {
            }
        }

        private void ShutdownGPS()
        {
            try
            {
                // A controller that was never started or is already stopped is left alone.
                if (this.LocationController != null && this.LocationController.IsStarted)
                {
                    this.LocationController.Stop();
                }
            }
            catch (Exception ex)
            {
            }
        }

        private void ShutdownCore()
        {
            // No null check or try here, so any exception goes straight to the caller of
            // ShutdownAll.
            _databaseControl.ShutdownCore();
        }

        private void ShutdownBoatTracker()
        {
            try
            {
                if (this.BoatTracker != null)
                {
                    // Stop is called only while the tracker reports busy.
                    if (this.BoatTracker.IsBusy)
                        this.BoatTracker.Stop();
                }
            }
            catch (Exception ex)
            {
            }
        }

        private void ShutdownInternetMonitor()
        {
            try
            {
                if (this.InternetMonitor != null)
                {
                    // The monitor's own Stop already returns when not started, so this check only
                    // skips a call that would do nothing.
                    if (this.InternetMonitor.IsStarted)
                        this.InternetMonitor.Stop();
                }
            }
            catch (Exception ex)
            {
            }
        }

        private void ShutdownDatabase()
        {
            try
            {
                if (this.DatabaseControl != null)
                {
                    // Only a busy control is asked to cancel.
                    if (this.DatabaseControl.IsBusy())
                        this.DatabaseControl.CancelAsync();
                }
            }
            catch (Exception ex)
            {
            }
        }

        /// <summary>
        /// Each property returns the reference Init stored, or null before Init.
        /// </summary>
        public GoogleDynamicMapAPIController MapAPIController
        {
            get { return _mapAPIController;  }
        }
        public SmokerTagRFIDController RFIDTagControl
        {
            get { return _rfidControl;  }
        }
        public LLRPControl RFIDReader
        {
            get { return _rfidReader;  }
        }
        public LocationController LocationController
        {
            get { return _locationController;  }
        }
        public CoreDatabaseControl DatabaseControl
        {
            get { return _databaseControl;  }
        }
        public StateMachineBoatTracker BoatTracker
        {
            get { return _boatTracker;  }
        }
        public InternetConnectivityMonitor InternetMonitor
        {
            get { return _internetMonitor;  }
        }
    }
}
