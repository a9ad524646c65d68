namespace ZalraRex
{
    public class FourPositionRotarySwitch : ThreePositionRotarySwitch
    {
        

        public FourPositionRotarySwitch(InputPoint Input1, InputPoint Input2, string Position1, string Position2, string Position3, string Position4) : 
            base(Input1, Input2)
        {

            // The base constructor used here does not subscribe, so this is the only handler and
            // the base decoding is not run twice.
            _input1.NewState += new UpdateIOPoint(_inputNewState);
            _input2.NewState += new UpdateIOPoint(_inputNewState);

            _positions= new SwitchPosition[4];
            _positions[0] = new SwitchPosition(Position1);
            _positions[1] = new SwitchPosition(Position2);
            _positions[2] = new SwitchPosition(Position3);
            _positions[3] = new SwitchPosition(Position4);
            // The fourth array slot must exist before this call, since the handler writes
            // _positions[3].
            _inputNewState(0, false);
        }

        /// <summary>
        /// Added a handler that checks to see if the control is _input1 AND _input2
        /// all other switch positions remain the same
        /// </summary>
        /// <param name="address">Input address</param>
        /// <param name="state">Bool</param>
        protected void _inputNewState(int address, bool state)
        {
            // base class implementation of input changed
            _input_NewState(address, state);

            // The fourth position is the both-on combination that the three-position decode leaves
            // unselected.
            _positions[3].Selected = _input1.On & _input2.On;
        }

        public SwitchPosition Position4
        {
            get { return _positions[3]; }
        }
        
    }

}
