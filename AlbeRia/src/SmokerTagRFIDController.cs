/*
 * Drives an RFID reader through two background operations: acquiring a tag once it has been
 * re-read enough times, and waiting until a held tag is reported lost. Each public Async method
 * packs its arguments and starts a worker. That worker's DoWork calls SetupTagRead, which stores
 * the arguments, resets the shared state, subscribes a response handler and enables reading, then
 * polls a manual-reset event every 50 ms while checking for cancellation. The response handler
 * classifies each reader response under a lock, updates the shared tag, location and counter,
 * raises status events, and sets the event when the operation is done. On completion the handler
 * is unsubscribed and a TagAcquired or TagLost event carries the result.
 */
using System;
using System.Collections.Generic;
using System.Data.Common;
using System.Linq;
using System.Threading;
using System.ComponentModel;

using RenroVo.Zalrero.TagStructure;
using RenroVo.Zalrero.TagStructure.NApex;

using RenleTro.ZalreRo.RFID;
using RenleTro.RFID.EPCglobal.TDS;

using RFIDResponse = RenleTro.ZalreRo.RFID.LLRPControl.RFIDResponse;

namespace AlbeRia
{
    public class SmokerTagRFIDController
    {

        #region members
        /// <summary>
        /// Reader whose RFIDCommandResponse event delivers batches of responses to whichever
        /// handler SetupTagRead subscribed.
        /// </summary>
        LLRPControl _rfidReader;
        /// <summary>
        /// Supplies the LastKnownLocation snapshot taken when a tag is first recorded or when it is
        /// seen lost.
        /// </summary>
        LocationControllerDriver.LocationController _locationController;

        /// <summary>
        /// Both workers are wired to this controller's handlers in the constructor and share the
        /// fields below, so their runs are coordinated through the common interlock predicate.
        /// </summary>
        LockedBackgroundWorker _acquireTagAsyncWrapper;
        LockedBackgroundWorker _loseTagAsyncWrapper;

        /// <summary>
        /// Manual-reset, so once a response handler sets it, it stays signaled until SetupTagRead
        /// resets it for the next run; the DoWork loops poll it.
        /// </summary>
        EventWaitHandle _tagWaitEvent;
        /// <summary>
        /// Message of the OperationCanceledException thrown on cancellation; the acquire completion
        /// handler compares the result's errorString to it to tell a cancel from other failures.
        /// </summary>
        string _cancelledExceptionString = "Cancelled";
        /// <summary>
        /// Tag currently accepted by the active operation, or null when none is held; written by
        /// both response handlers and read by both DoWork methods.
        /// </summary>
        NApexTag _goodTag;
        /// <summary>
        /// During acquire, counts batches in which the held tag was re-read since it was first
        /// seen; during lose, only a read count shown in status text.
        /// </summary>
        int _debounceCounter;

        /// <summary>
        /// Location captured when the tag was first recorded (acquire) or seen lost (lose); set to
        /// null by SetupTagRead and by any error response.
        /// </summary>
        LocationControllerDriver.DateStampedLocation _goodTagLocation;

        /// <summary>
        /// Serializes the response handlers, so one batch is processed completely before the next
        /// touches the shared tag, location and counter.
        /// </summary>
        private object _rfidCommandResponseLock;

        /// <summary>
        /// Arguments of the operation in progress, stored by SetupTagRead; each handler casts it to
        /// the type it expects.
        /// </summary>
        private object _commandArgs;

        #endregion members

        #region Public function

        public delegate void AcquireTagStatusEventHandler(object sender, AcquireTagStatusEventArgs args);
        public delegate void LoseTagStatusEventHandler(object sender, LoseTagStatusEventArgs args);
        public delegate void TagAcquiredEventHandler(object sender, TagAcquiredEventArgs args);
        public delegate void TagLostEventHandler(object sender, TagLostEventArgs args);
        public event TagAcquiredEventHandler TagAcquiredEvent;
        public event AcquireTagStatusEventHandler AcquireTagStatusEvent;
        public event TagLostEventHandler TagLostEvent;
        public event LoseTagStatusEventHandler LoseTagStatusEvent;

        #endregion Public function

        #region Constructor function

        /// <summary>
        /// Both workers support cancellation and report through their own completion handlers; no
        /// reading starts until AcquireTagAsync or LoseTagAsync is called.
        /// </summary>
        public SmokerTagRFIDController(LLRPControl rfidReader, LocationControllerDriver.LocationController locationController)
        {

            _rfidReader = rfidReader;
            _locationController = locationController;

            // Created unsignaled, so a DoWork loop keeps waiting until a handler signals it.
            _tagWaitEvent = new EventWaitHandle(false, EventResetMode.ManualReset);

            // setup tag Acquire async wrapper
            _acquireTagAsyncWrapper = new LockedBackgroundWorker("Acquire Tag");
            _acquireTagAsyncWrapper.WorkerSupportsCancellation = true;
            _acquireTagAsyncWrapper.DoWork += new DoWorkEventHandler(this._tagAcquireWorker_DoWork);
            _acquireTagAsyncWrapper.RunWorkerCompleted += new RunWorkerCompletedEventHandler(this._tagAcquireWorker_RunWorkerCompleted);

            // setup tag lose async wrapper
            _loseTagAsyncWrapper = new LockedBackgroundWorker("Lose Tag");
            _loseTagAsyncWrapper.WorkerSupportsCancellation = true;
            _loseTagAsyncWrapper.DoWork += new DoWorkEventHandler(this._loseTagWorker_DoWork);
            _loseTagAsyncWrapper.RunWorkerCompleted += new RunWorkerCompletedEventHandler(this._loseTagWorker_RunWorkerCompleted);

            // Both wrappers receive the same predicate, which is true while either worker is busy.
            Func<bool> interlock = () => (_acquireTagAsyncWrapper.IsWorkerBusy || _loseTagAsyncWrapper.IsWorkerBusy);
            _acquireTagAsyncWrapper.InterlockFunction = interlock;
            _loseTagAsyncWrapper.InterlockFunction = interlock;

            _goodTag = null;
            // This placeholder location is replaced with null by SetupTagRead at the start of
            // every run.
            _goodTagLocation = new LocationControllerDriver.DateStampedLocation();
            _rfidCommandResponseLock = new object();
        }

        #endregion Constructor function

        #region Public drivers


        // helper funciton to setup antenna config
        public void SetAntennaConfig(int antenna, double power, int antennaSensitivity, bool enabled = true)
        {
            // If either worker is running, reading is paused (waiting up to 500) and resumed
            // afterwards, so the antenna set is not changed while the reader is enabled.
            bool wasReading = _acquireTagAsyncWrapper.IsBusy || _loseTagAsyncWrapper.IsBusy;
            if(wasReading)
            {
                _rfidReader.DisableReadWithWait(500);
            }
            // Clearing first means only the antenna given here stays configured; any antenna set
            // before is dropped.
            _rfidReader.ClearAntennaConfiguration();
            _rfidReader.SetAntennaConfiguration(antenna, enabled, power, antennaSensitivity);
            if(wasReading)
            {
                _rfidReader.EnableRead(LLRPControl.CtrlEventId.EnableRead);
            }
        }

        // tag acquisition drivers
        public void AcquireTagAsync(Antenna antenna, Func<NApexTag, NApexTag, bool> tagComparator, int debounceCount)
        {
            // debounceCount is the number of later batches that must contain a re-read of the held
            // tag; with 3, a TagRead_New followed by three such batches completes the acquire.
            AcquireTagEventArgs args = new AcquireTagEventArgs(antenna, tagComparator, debounceCount);
            _acquireTagAsyncWrapper.RunWorkerAsync(args);
        }

        public void LoseTagAsync(Antenna antenna, NApexTag tag, Func<NApexTag, NApexTag, bool> tagComparator, int debounceTime)
        {
            // debounceTime is passed through as given; LoseTagEventArgs derives its own count from
            // it.
            LoseTagEventArgs args = new LoseTagEventArgs(antenna, tag, tagComparator, debounceTime);
            _loseTagAsyncWrapper.RunWorkerAsync(args);
        }


        // Cancel driver
        public void CancelAcquireTagAsync()
        {
            // Only flags the request; the acquire DoWork loop sees it within one 50 ms wait and
            // ends with the cancelled message.
            _acquireTagAsyncWrapper.CancelAsync();
        }

        public void CancelLoseTagAsync()
        {
            // Flags the request for the lose DoWork loop, which checks it every 50 ms.
            _loseTagAsyncWrapper.CancelAsync();
        }

        #endregion Public drivers

        #region Background Worker functions
        // function to run when the background worker completes - should transmit message asynchronously to button press
        private void _tagAcquireWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // Removing with a new delegate for the same method and target matches the one added in
            // SetupTagRead, so later batches no longer reach the acquire handler.
            _rfidReader.RFIDCommandResponse -= new LLRPControl.RFIDCommandResponseDelegate(_rfidReader_RFIDCommandResponseForAcquireTag);
            // DoWork catches every exception and stores a TagAcquiredEventArgs, so Result holds
            // one on both paths; reading is switched off here only after a cancel, and stays
            // enabled after a successful acquire.
            if (((TagAcquiredEventArgs)e.Result).errorString == _cancelledExceptionString)
            {
                // cancel just couldn't tell us cancelled, so we did tell us...
                _rfidReader.DisableRead();
            }
            // Subscribers get either the acquired tag with its location or an error message.
            if (TagAcquiredEvent != null)
            {
                TagAcquiredEvent(this, (TagAcquiredEventArgs)e.Result);
            }
        }
        private void _loseTagWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            // Unhooking the lose handler first stops further batches from changing the shared tag
            // or location while the result is delivered.
            _rfidReader.RFIDCommandResponse -= new LLRPControl.RFIDCommandResponseDelegate(_rfidReader_RFIDCommandResponseForLoseTag);
            // Unlike acquire, the lose operation always switches reading off when it ends, whether
            // it succeeded, was cancelled or failed.
            _rfidReader.DisableRead();
            if (TagLostEvent != null)
            {
                TagLostEvent(this, (TagLostEventArgs)e.Result);
            }
        }

        // background worker is this function - threaded operation
        //  - Must be the last function setting up hardware because we need to wait for a response - (not the _Completed function)
        private void _loseTagWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            // Read before the try so the failure result can still name the tag that was being
            // watched.
            NApexTag tag = ((LoseTagEventArgs)e.Argument).tag;

            try
            {
                // Passes false, so the lose run keeps the antenna configuration already in place
                // instead of applying the one in its arguments.
                SetupTagRead(_rfidReader_RFIDCommandResponseForLoseTag, e.Argument, false);
                // wait until the event is set - this will be set when the response is received from the LLRPControl
                while (!_tagWaitEvent.WaitOne(50))
                {
                    // here we should check cancellation while waiting
                    if (_loseTagAsyncWrapper.CancellationPending)
                    {
                        throw new OperationCanceledException(_cancelledExceptionString);
                    }
                }
                // _goodTag and _goodTagLocation were set by the lose handler when it matched a
                // TagReadLost response.
                e.Result = new TagLostEventArgs(_goodTag, _goodTagLocation);
            }
            catch (Exception ex)
            {
                // Cancellation lands here as well, carrying the cancelled message together with
                // the watched tag.
                e.Result = new TagLostEventArgs(tag, ex.Message);
            }
        }

        private void _rfidReader_RFIDCommandResponseForLoseTag(object sender, List<RFIDResponse> RFIDRspList)
        {
            // Casting requires that the current run was started by LoseTagAsync, since
            // SetupTagRead stores the arguments in _commandArgs.
            LoseTagEventArgs args = (LoseTagEventArgs)_commandArgs;
            lock (_rfidCommandResponseLock)
            {
                string sStatus = "";

                // An empty batch changes nothing and raises no status.
                if (RFIDRspList.Count == 0)
                {
                    return;
                }
                foreach (RFIDResponse rsp in RFIDRspList)
                {
                    sStatus = "";
                    // A response with neither tag type is reported and skipped; the remaining
                    // responses in the batch are still processed.
                    if (rsp.SmokerTag == null && rsp.SmokerTrlTag == null)
                    {
                        LoseTagStatusEvent?.Invoke(this, new LoseTagStatusEventArgs($"ERR: Not a ZalreRo tag"));
                        continue;
                    }
                    // Read outcomes (Success, TagRead_New, TagRead_ReRead, TagReadLost) leave
                    // sStatus empty; every listed error and any unlisted code copy the reader's
                    // message.
                    switch (rsp.ErrCode)
                    {
                        case RFIDResponse.ErrorCode.ReaderFailure:
                        case RFIDResponse.ErrorCode.InvalidRequest:
                        case RFIDResponse.ErrorCode.WriteFailure:
                        case RFIDResponse.ErrorCode.MultipleTags:
                        case RFIDResponse.ErrorCode.ReaderControlIsBusy:
                        case RFIDResponse.ErrorCode.ReadVerificationFail:
                        case RFIDResponse.ErrorCode.WrongTagRead:
                        case RFIDResponse.ErrorCode.NoRecentTags:
                        case RFIDResponse.ErrorCode.Timeout:
                        case RFIDResponse.ErrorCode.InvalidTagTypeRead:
                        case RFIDResponse.ErrorCode.TagReadNotRaw:
                        case RFIDResponse.ErrorCode.NoTag:
                        case RFIDResponse.ErrorCode.WeakTag:
                            sStatus = rsp.ErrMsg;
                            break;
                        case RFIDResponse.ErrorCode.Success:
                        case RFIDResponse.ErrorCode.TagRead_New:
                        case RFIDResponse.ErrorCode.TagRead_ReRead:
                        case RFIDResponse.ErrorCode.TagReadLost:
                            // do nothing
                            break;
                        default:
                            sStatus = rsp.ErrMsg;
                            break;
                    }   // switch (rsp.ErrCode)
                    // An error clears the held tag, so a later TagReadLost in this run has no tag
                    // to match against until one is recorded again.
                    if (sStatus != string.Empty)
                    {
                        // specific Error occured - report it up.
                        _goodTagLocation = null;
                        _goodTag = null;
                        LoseTagStatusEvent?.Invoke(this, new LoseTagStatusEventArgs($"ERR: {sStatus}"));
                        continue;
                    }

                    // otherwise this is a good tag, so update status and store the tag and tagLocation
                    string program;
                    if (rsp.SmokerTag != null)
                    {
                        program = $"{rsp.SmokerTag}";
                    }
                    else
                    {
                        // Keeps only the text after the last dot of the tag URI: "x.y.z" gives
                        // "z"; with no dot, LastIndexOf returns -1 and Substring(0) keeps the
                        // whole string.
                        program = rsp.SmokerTrlTag.GetTagUriString() ?? "";
                        int endOfPrefix = program.LastIndexOf('.');
                        program = program.Substring((endOfPrefix + 1));
                    }
                    string s = rsp.ErrMsg + " - " + program;

                    // if the tag is no longer detected in the tirgge
                    //   we should get it from the response list, so we don't have to configure an antenna in tag identification
                    //   and monitoring modes (i.e. separate antennae).
                    if (rsp.ErrCode == RFIDResponse.ErrorCode.TagReadLost)
                    {
                        // The lost tag counts as the held one only when both are the same type and
                        // their HIN (hull tag) or VIN (trailer tag) values are equal.
                        bool isHullLoaded = rsp.SmokerTag != null   && _goodTag is Zalrero128 && rsp.SmokerTag.HIN == ((Zalrero128)_goodTag).HIN;
                        bool isTrlLoaded =  rsp.SmokerTrlTag != null && _goodTag is ZalreroTrl128 && rsp.SmokerTrlTag.VIN == ((ZalreroTrl128)_goodTag).VIN;
                        bool isTagLoaded = isHullLoaded || isTrlLoaded;

                        if(isTagLoaded)
                        {
                            // The loss location is captured before signaling so the lose DoWork
                            // finds it set; the break leaves any remaining responses in this batch
                            // unprocessed.
                            _goodTagLocation = _locationController.LastKnownLocation;
                            _tagWaitEvent.Set();
                            break;
                        }
                    }

                    if (s != string.Empty)
                    {
                        // The count is shown before incrementing; after 998 it wraps to 1, so the
                        // first message reads 0 and later values stay between 1 and 998.
                        LoseTagStatusEvent?.Invoke(this, new LoseTagStatusEventArgs($"{s} - Reads: {_debounceCounter}"));

                        _debounceCounter++;
                        if(_debounceCounter == 999)
                        {
                            _debounceCounter = 1;
                        }
                    }
                }   // foreach (RFIDResponse rsp in RFIDRspList)
            }
        }

        private void SetupTagRead(LLRPControl.RFIDCommandResponseDelegate eventHandler, object args, bool setAntennaConfig)
        {
            // Only the two argument types supply an antenna; it is needed only when
            // setAntennaConfig is true.
            Antenna antenna = null;
            if (args is AcquireTagEventArgs)
            {
                antenna = ((AcquireTagEventArgs)args).antenna;
            }
            else if (args is LoseTagEventArgs)
            {
                antenna = ((LoseTagEventArgs)args).antenna;
            }

            // Stored before the handler is subscribed, so the first batch already sees this run's
            // arguments.
            _commandArgs = args;
            if(setAntennaConfig)
            {
                SetAntennaConfig(antenna.AntennaNumber, antenna.AntennaPower, antenna.AntennaSensitivity, true);
            }

            // initialize tag and tag location to be captured
            _debounceCounter = 0;
            _goodTagLocation = null;
            _tagWaitEvent.Reset();

            // Subscribing before EnableRead ensures responses to this read reach the handler.
            _rfidReader.RFIDCommandResponse += eventHandler;
            _rfidReader.EnableRead(LLRPControl.CtrlEventId.EnableRead);
        }

        // background worker is this function - threaded operation
        //  - Must be the last function setting up hardware because we need to wait for a response - (not the _Completed function)
        private void _tagAcquireWorker_DoWork(object sender, DoWorkEventArgs e)
        {
            try
            {
                SetupTagRead(_rfidReader_RFIDCommandResponseForAcquireTag, e.Argument, true);
                // wait until the event is set - this will be set when the response is received from the LLRPControl
                while (!_tagWaitEvent.WaitOne(50))
                {
                    // here we should check cancellation while waiting
                    if (_acquireTagAsyncWrapper.CancellationPending)
                    {
                        throw new OperationCanceledException(_cancelledExceptionString);
                    }
                }
                // The location here is the one taken when the tag was first recorded, not when
                // debouncing finished.
                e.Result = new TagAcquiredEventArgs(_goodTag, _goodTagLocation);
            }
            catch (Exception ex)
            {
                // Cancellation and failures produce a result carrying only the message, with no
                // tag.
                e.Result = new TagAcquiredEventArgs(ex.Message);
            }
        }   // _tagAcquireWorker_DoWork(object sender, DoWorkEventArgs e)

        // event handler when we are doing a tag acquire
        private void _rfidReader_RFIDCommandResponseForAcquireTag(object sender, List<RFIDResponse> RFIDRspList)
        {
            // Casting requires that the current run was started by AcquireTagAsync.
            AcquireTagEventArgs args = (AcquireTagEventArgs)_commandArgs;

            lock (_rfidCommandResponseLock)
            {
                string sStatus = "";

                if(RFIDRspList.Count == 0)
                {
                    return;
                }

                // first, if we already have a good tag (debounceCounter > 0) then check to see if the tag is in the list
                bool goodTagPresent = RFIDRspList.Exists(x => x.ErrCode == RFIDResponse.ErrorCode.TagRead_ReRead);
                if (goodTagPresent)
                {
                    if(_goodTag != null)
                    {
                        bool isHullLoaded = RFIDRspList.Exists(x => x.SmokerTag != null && _goodTag is Zalrero128 && x.SmokerTag.HIN == ((Zalrero128)_goodTag).HIN);
                        bool isTrlLoaded = RFIDRspList.Exists(x => x.SmokerTrlTag != null && _goodTag is ZalreroTrl128 && x.SmokerTrlTag.VIN == ((ZalreroTrl128)_goodTag).VIN);
                        bool isGoodTagPresent = isHullLoaded || isTrlLoaded;

                        if (isGoodTagPresent)
                        {
                            _debounceCounter++;
                            string status = $"ACQ: {_goodTag}: {_debounceCounter}/{args.debounceCount}";
                            AcquireTagStatusEvent?.Invoke(this, new AcquireTagStatusEventArgs(status));
                        }
                    }
                }

                // we look for all errors
                foreach (RFIDResponse rsp in RFIDRspList)
                {
                    sStatus = "";
                    if (rsp.SmokerTag == null && rsp.SmokerTrlTag == null)
                    {
                        AcquireTagStatusEvent?.Invoke(this, new AcquireTagStatusEventArgs($"ERR: Not a ZalreRo tag"));
                        // Only this response is skipped; the rest of the batch and the debounce
                        // check at the end still run.
                        continue;
                    }

                    // Same classification as the lose handler: read outcomes leave sStatus empty,
                    // while listed errors and unknown codes copy the reader's message.
                    switch (rsp.ErrCode)
                    {
                        case RFIDResponse.ErrorCode.ReaderFailure:
                        case RFIDResponse.ErrorCode.InvalidRequest:
                        case RFIDResponse.ErrorCode.WriteFailure:
                        case RFIDResponse.ErrorCode.MultipleTags:
                        case RFIDResponse.ErrorCode.ReaderControlIsBusy:
                        case RFIDResponse.ErrorCode.ReadVerificationFail:
                        case RFIDResponse.ErrorCode.WrongTagRead:
                        case RFIDResponse.ErrorCode.NoRecentTags:
                        case RFIDResponse.ErrorCode.Timeout:
                        case RFIDResponse.ErrorCode.InvalidTagTypeRead:
                        case RFIDResponse.ErrorCode.TagReadNotRaw:
                        case RFIDResponse.ErrorCode.NoTag:
                        case RFIDResponse.ErrorCode.WeakTag:
                            sStatus = rsp.ErrMsg;
                            break;
                        case RFIDResponse.ErrorCode.TagRead_New:
                        case RFIDResponse.ErrorCode.TagRead_ReRead:
                        case RFIDResponse.ErrorCode.TagReadLost:
                        case RFIDResponse.ErrorCode.Success:
                            // do nothing
                            break;
                        default:
                            sStatus = rsp.ErrMsg;
                            break;
                    }

                    // specific Error occured - report it up.
                    //  - clear the tag acquisition
                    if (sStatus != string.Empty)
                    {
                        _debounceCounter = 0;
                        _goodTagLocation = null;
                        _goodTag = null;
                        AcquireTagStatusEvent?.Invoke(this, new AcquireTagStatusEventArgs($"ERR: {sStatus}"));
                        continue;
                    }

                    // otherwise this is a good tag, so update status and store the first tag and tagLocation
                    string program;
                    if(rsp.SmokerTag != null)
                    {
                        program = $"{rsp.SmokerTag}";
                    }
                    else
                    {
                        program = rsp.SmokerTrlTag.GetTagUriString() ?? "";
                    }
                    string s = rsp.ErrMsg + " - " + program;

                    // if this tag was new (i.e. not already recorded) - then record it
                    if(rsp.ErrCode == RFIDResponse.ErrorCode.TagRead_New)
                    {
                        if(rsp.SmokerTag != null)
                        {
                            _goodTag = rsp.SmokerTag;
                        }
                        else
                        {
                            _goodTag = rsp.SmokerTrlTag;
                        }

                        // the tag location should have been set by all we do here
                        if(_goodTagLocation == null)
                        {
                            _goodTagLocation = _locationController.LastKnownLocation;
                        }

                        // we've got a new tag, so start the debounce counter here
                        _debounceCounter = 0;
                    }
                    else if (rsp.ErrCode == RFIDResponse.ErrorCode.TagRead_ReRead)
                    {
                        // check the tag is the same as first collected tag
                        if (_goodTag == null)
                        {
                            if (rsp.SmokerTag != null)
                            {
                                _goodTag = rsp.SmokerTag;
                            }
                            else
                            {
                                _goodTag = rsp.SmokerTrlTag;
                            }
                            // the tag location should have been set by all we do here
                            if (_goodTagLocation == null)
                            {
                                _goodTagLocation = _locationController.LastKnownLocation;
                            }
                        }
                        else
                        {
                            // For an already held tag the status text becomes progress, e.g. "ACQ:
                            // tag: 2/3".
                            s = $"ACQ: {program}: {_debounceCounter}/{args.debounceCount}";
                        }
                    }
                    else if (rsp.ErrCode == RFIDResponse.ErrorCode.TagReadLost)
                    {
                        // if we are collecting the Good tag, but it is gone again
                        //  the acquisition is not stable, so reset
                        if (_goodTag != null)
                        {
                            // current tag is gone - reset - easy, no partially complete issues here...
                            if ((!(rsp.SmokerTag == null) && args.tagComparator(_goodTag, rsp.SmokerTag)) ||
                                 (!(rsp.SmokerTrlTag == null) && args.tagComparator(_goodTag, rsp.SmokerTrlTag)))
                            {
                                _debounceCounter = 0;
                                _goodTagLocation = null;
                                _goodTag = null;
                            }
                        }
                    }

                    // The status text always contains " - " or the ACQ prefix, so each response
                    // that reaches here raises one status event.
                    if (s != string.Empty)
                    {
                        AcquireTagStatusEvent?.Invoke(this, new AcquireTagStatusEventArgs($"{s}"));
                    }
                }   // all RFIDResponses

                // if _debounceCounter is big enough, then set the result to be collected by _tagAcquireWorker_RunWorkerCompleted()
                if (_debounceCounter >= args.debounceCount)
                {
                    _tagWaitEvent.Set();
                }
            }   // locked region
        }   // _rfidReader_RFIDCommandResponseForAcquireTag(object sender, List<RFIDResponse> RFIDRspList)

        #endregion Background Worker functions

        /// <summary>
        /// Arguments for one acquire run, captured by AcquireTagAsync and read back through
        /// _commandArgs.
        /// </summary>
        internal class AcquireTagEventArgs
        {
            internal int debounceCount;
            internal Func<NApexTag, NApexTag, bool> tagComparator;
            internal Antenna antenna;
            public AcquireTagEventArgs(Antenna inAntenna, Func<NApexTag, NApexTag, bool> inTagComparator, int inDebounceCount)
            {
                debounceCount = inDebounceCount;
                tagComparator = inTagComparator;
                antenna = inAntenna;
            }
        }

        /// <summary>
        /// Arguments for one lose run, captured by LoseTagAsync and read back through _commandArgs.
        /// </summary>
        internal class LoseTagEventArgs
        {
            internal Antenna antenna;
            internal NApexTag tag;
            internal Func<NApexTag, NApexTag, bool> tagComparator;
            internal int debounceTime;
            internal int debounceCount;
            public LoseTagEventArgs(Antenna inAntenna, NApexTag inTag, Func<NApexTag, NApexTag, bool> inTagComparator, int inDebounceTime)
            {
                antenna = inAntenna;
                tag = inTag;
                tagComparator = inTagComparator;
                debounceTime = inDebounceTime;
                // Integer division: a debounceTime of 2500 gives 2, and anything below 1000 gives
                // 0.
                debounceCount = inDebounceTime / 1000;
            }
        }
    }
}
