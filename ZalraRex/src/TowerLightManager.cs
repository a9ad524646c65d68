/*
 * Drives a tower light with amber, red and green outputs through named states. ChangeState stores
 * the new state, sets all three outputs and turns a 400 ms timer on or off. In the blinking
 * states, the timer's Elapsed handler toggles only the lamp that belongs to the current state, so
 * that lamp flips every 400 ms. StateChanged fires after the outputs are set and carries the old
 * and new state. Elapsed runs on a thread-pool thread, so _currentState and the lamp outputs are
 * read by that thread and written by whoever calls ChangeState.
 */
using System.Timers;

namespace ZalraRex
{
    /// <summary>
    /// Receives the state before and after a ChangeState call; the two are equal when a state is
    /// set again, because ChangeState does not skip repeats.
    /// </summary>
    public delegate void ChangingLightTowerState(TowerLightManager.States OldState, TowerLightManager.States NewState);

    public class TowerLightManager
    {
        public event ChangingLightTowerState StateChanged;

        /// <summary>
        /// Off is zero, so a default States value means all lamps off. SolidOrange has no lamp of
        /// its own: it lights amber and red together.
        /// </summary>
        public enum States
        {
            Off = 0,
            SolidGreen,
            BlinkyGreen,
            SolidRed,
            BlinkyRed,
            SolidAmber,
            BlinkyAmber,
            SolidOrange
        }
        private OutputPoint _towerAmberLight;
        private OutputPoint _towerGreenLight;
        private OutputPoint _towerRedLight;
        /// <summary>
        /// A System.Timers.Timer starts disabled; ChangeState enables it only for the three
        /// blinking states.
        /// </summary>
        private System.Timers.Timer _blinkyTimer;
        /// <summary>
        /// Read by the timer handler to decide which lamp to toggle, so it must be updated before
        /// the outputs in ChangeState.
        /// </summary>
        private States _currentState;
        
        /// <summary>
        /// Turns all three outputs off and leaves the timer stopped, so the lamps match the
        /// starting state Off. The parameters come in the order amber, red, green, which differs
        /// from the field order.
        /// </summary>
        public TowerLightManager(OutputPoint AmberTowerLight, OutputPoint RedTowerLight, OutputPoint GreenTowerLight)
        {
            _towerAmberLight = AmberTowerLight;
            _towerGreenLight = GreenTowerLight;
            _towerRedLight = RedTowerLight;
            _towerAmberLight.State = false;
            _towerGreenLight.State = false;
            _towerRedLight.State = false;
            // With a 400 ms interval, a blinking lamp is on for 400 ms and off for 400 ms, a full
            // cycle of 800 ms.
            _blinkyTimer = new Timer(400);
            _blinkyTimer.Elapsed += new ElapsedEventHandler(_blinkyTimer_Elapsed);
            _currentState = States.Off;
        }

        /// <summary>
        /// Runs on each timer tick and toggles the one lamp of the current blinking state. Solid
        /// and Off states match no case, so a tick that lands just after a switch to a solid state
        /// leaves the outputs alone.
        /// </summary>
        void _blinkyTimer_Elapsed(object sender, ElapsedEventArgs e)
        {
            switch (_currentState)
            {
                case States.BlinkyAmber:
                    if (_towerAmberLight.State == true)
                        _towerAmberLight.State = false;
                    else
                        _towerAmberLight.State = true;
                    break;

                case States.BlinkyRed:
                    if (_towerRedLight.State == true)
                        _towerRedLight.State = false;
                    else
                        _towerRedLight.State = true;
                    break;

                case States.BlinkyGreen:
                    if (_towerGreenLight.State == true)
                        _towerGreenLight.State = false;
                    else
                        _towerGreenLight.State = true;
                    break;
            }
        }

        public States CurrentState
        {
            get { return _currentState; }
        }

        public void ChangeState(States NewState)
        {
            var oldState = _currentState;

            // The state is stored before any output is written, so a tick that fires during the
            // rest of this method already acts on the new state.
            _currentState = NewState;
            switch (NewState)
            {
                // Each blinking state starts with its lamp on and the other two off, then lets the
                // timer flip that lamp. For example, BlinkyRed gives red on at 0 ms, off at 400 ms
                // and on again at 800 ms.
                case States.BlinkyAmber:
                    _towerGreenLight.State = false;
                    _towerRedLight.State = false;
                    _towerAmberLight.State = true;
                    _blinkyTimer.Enabled = true;
                    break;

                case States.BlinkyGreen:
                    _towerAmberLight.State = false;
                    _towerRedLight.State = false;
                    _towerGreenLight.State = true;
                    _blinkyTimer.Enabled = true;
                    break;

                case States.BlinkyRed:
                    _towerAmberLight.State = false;
                    _towerGreenLight.State = false;
                    _towerRedLight.State = true;
                    _blinkyTimer.Enabled = true;
                    break;

                // Solid states stop the timer before setting the lamps; a tick already in progress
                // sees the solid state and does nothing.
                case States.SolidAmber:
                    _blinkyTimer.Enabled = false;
                    _towerGreenLight.State = false;
                    _towerRedLight.State = false;
                    _towerAmberLight.State = true;
                    break;

                case States.SolidGreen:
                    _blinkyTimer.Enabled = false;
                    _towerAmberLight.State = false;
                    _towerRedLight.State = false;
                    _towerGreenLight.State = true;
                    break;

                case States.SolidRed:
                    _blinkyTimer.Enabled = false;
                    _towerAmberLight.State = false;
                    _towerGreenLight.State = false;
                    _towerRedLight.State = true;
                    break;

                // Orange is shown as amber plus red with green off.
                case States.SolidOrange:
                    _blinkyTimer.Enabled = false;
                    _towerAmberLight.State = true;
                    _towerGreenLight.State = false;
                    _towerRedLight.State = true;
                    break;

                // Off shares the default branch, so any value outside the enum, such as
                // (States)42, also stops the timer and turns every lamp off.
                case States.Off:

                default:
                    _blinkyTimer.Enabled = false;
                    _towerAmberLight.State = false;
                    _towerGreenLight.State = false;
                    _towerRedLight.State = false;
                    break;
            }

            // Raised on the caller's thread after the outputs are set; the null-conditional call
            // skips it when there are no subscribers.
            StateChanged?.Invoke(oldState, NewState);
        }
    }
}
