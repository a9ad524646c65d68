/*
 * Debounces a digital input by sampling it on a timer and changing the reported state only after a
 * run of matching readings. The run length can differ for turning on and for turning off. On each
 * tick, a reading that differs from the stored run restarts it. Otherwise the reading is added
 * until the run reaches the length for the current direction. A run length of 1 is handled by the
 * raw input's change event, because the timer acts only on lengths above 1. Both paths share the
 * sample list and state, and raise NewState with the raw input's address.
 */
using System;
using System.Timers;

namespace ZalraRex
{
    public class DebouncedInputPoint
    {
        private InputPoint _input;
        /// <summary>
        /// Run of consecutive identical readings; a reading that differs clears it, so its elements
        /// always agree with each other.
        /// </summary>
        private ItemList<bool> _sampleList;
        /// <summary>
        /// Debounced state, seeded from the raw input at construction, so no event is raised for
        /// the starting level.
        /// </summary>
        private bool _state;
        private int _samplesToSwitchToOn;        
        private int _samplesToSwitchToOff;
        private System.Timers.Timer _sampleTimer;

        public event UpdateIOPoint NewState;
        
        public DebouncedInputPoint(InputPoint input, int SamplesToSwitchStateToOn, int SamplesToSwitchStateToOff, int SampleFrequencyMS)
        {
            _input = input;
            _state = input.State;
            _sampleList = new ItemList<bool>();            
            _samplesToSwitchToOn = SamplesToSwitchStateToOn;
            _samplesToSwitchToOff = SamplesToSwitchStateToOff;
            // Subscribes when either direction uses 1 sample; the handler checks which direction
            // applies, so a change in the other direction is still left to the timer.
            if((_samplesToSwitchToOff == 1) || (_samplesToSwitchToOn == 1))
            {
                _input.NewState += new UpdateIOPoint(_input_NewState);                
            }
            
            _sampleTimer = new System.Timers.Timer(SampleFrequencyMS);
            _sampleTimer.Elapsed += new System.Timers.ElapsedEventHandler(_sampleTimer_Elapsed);
            _sampleTimer.Enabled = true;            
        }

        private void _input_NewState(int address, bool state)
        {
            int numberOfSamplesToTest = 0;
            if (_state == true)
                numberOfSamplesToTest = _samplesToSwitchToOff;
            else
            {
                numberOfSamplesToTest = _samplesToSwitchToOn;
            }
            // Acts only when the length for the current direction is 1. Example: on=1, off=3,
            // state OFF; a raw change to ON switches at once, while in ON a raw change to OFF is
            // ignored here and left to the timer.
            if (numberOfSamplesToTest == 1)
            {
                if (state != _state)
                {
                    // Clearing drops readings taken under the old state so they cannot count
                    // toward the next switch.
                    _sampleList.Clear();
                    new TraceEntry("Changing State for debounced input " + Name + " to : " + (state == true ? "ON" : "OFF"), System.Diagnostics.TraceLevel.Info, "IO");
                    if (NewState != null)
                        NewState(_input.Address, state);
                    // Updated after raising NewState, so a handler that reads State during the
                    // event still sees the previous value.
                    _state = state;
                }                
            }
        }

        /// <summary>
        /// Uses one sample count for both directions; a count of 1 is driven by the raw change
        /// event, since the timer never switches on counts of 1 or less.
        /// </summary>
        public DebouncedInputPoint(InputPoint input, int SamplesToSwitchState, int SampleFrequencyMS)
        {
            _input = input;
            _state = input.State;
            _sampleList = new ItemList<bool>();
            _samplesToSwitchToOn = SamplesToSwitchState;
            _samplesToSwitchToOff = SamplesToSwitchState;
            if (SamplesToSwitchState == 1)
            {
                _input.NewState += new UpdateIOPoint(_input_NewState);
            }
            _sampleTimer = new System.Timers.Timer(SampleFrequencyMS);
            _sampleTimer.Elapsed += new System.Timers.ElapsedEventHandler(_sampleTimer_Elapsed);
            _sampleTimer.Enabled = true;

        }

        private void _sampleTimer_Elapsed(object sender, System.Timers.ElapsedEventArgs e)
        {
            // Stopped for the duration of the tick and restarted at the end, so ticks do not
            // overlap on the shared sample list.
            _sampleTimer.Enabled = false;
            bool anySampleDiffers = false;
            bool inputState = _input.State;
            int numberOfSamplesToTest = 0;
            if(_state == true)
                numberOfSamplesToTest = _samplesToSwitchToOff;
            else
            {
                numberOfSamplesToTest = _samplesToSwitchToOn;
            }
            


            // Lengths of 1 or less are skipped; a length of 1 is served by the change handler
            // instead.
            if (numberOfSamplesToTest > 1)
            {
                foreach (bool state in _sampleList)
                {
                    if (inputState != state)
                    {
                        // A stored sample that differs from the current reading restarts the run
                        // with this reading alone.
                        anySampleDiffers = true;
                        break;
                    }
                }
                if (anySampleDiffers)
                {
                    _sampleList.Clear();
                    _sampleList.Add(inputState);
                }
                else
                {
                    // The list stops growing at the run length, so a steady input leaves it full
                    // without ever exceeding that length.
                    if (_sampleList.Count < numberOfSamplesToTest)
                    {
                        _sampleList.Add(_input.State);
                    }

                    if (_state != inputState)
                    {
                        // Example with on length 3 and state OFF: three ON ticks give counts 1, 2
                        // and 3, and the third raises NewState(ON). The list still holds those ON
                        // readings, so the first OFF reading afterwards clears it and starts the
                        // run toward the off length.
                        if (_sampleList.Count == numberOfSamplesToTest)
                        {
                            new TraceEntry("Changing State for debounced input " + Name + " to : " + (inputState == true ? "ON" : "OFF"), System.Diagnostics.TraceLevel.Info, "IO");
                            if (NewState != null)
                                NewState(_input.Address, inputState);
                            _state = inputState;
                        }                        
                    }
                }
            }
            _sampleTimer.Enabled = true;
        }

        public bool State
        {
            get { return _state; }
        }

        public string Name
        {
            get { return _input.Name; }
        }

        public InputPoint Input
        {
            get { return _input; }
        }
    }
}
