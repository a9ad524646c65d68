/*
 * Decodes two input points into three switch positions. The five-argument constructor chains to
 * the two-argument one to store the inputs, subscribes _input_NewState to both NewState events,
 * builds the positions and then calls the handler once so the positions start from the inputs'
 * current states. Every NewState event recomputes all positions from the inputs' On and Off values
 * and ignores its arguments.
 */
namespace ZalraRex
{
    public class ThreePositionRotarySwitch
    {
        protected InputPoint _input1;
        protected InputPoint _input2;
        protected SwitchPosition[] _positions;

        public ThreePositionRotarySwitch(InputPoint Input1, InputPoint Input2, string Position1, string Position2, string Position3)
            : this(Input1, Input2)
        {
                      
            _input1.NewState += new UpdateIOPoint(_input_NewState);
            _input2.NewState += new UpdateIOPoint(_input_NewState);

            _positions = new SwitchPosition[3];
            _positions[0] = new SwitchPosition(Position1);
            _positions[1] = new SwitchPosition(Position2);
            _positions[2] = new SwitchPosition(Position3);

            _input_NewState(0, false);            
        }

        /// <summary>
        /// Stores the inputs only. A subclass that uses this constructor must fill _positions
        /// before the handler runs, as FourPositionRotarySwitch does.
        /// </summary>
        public ThreePositionRotarySwitch(InputPoint Input1, InputPoint Input2)
        {
            _input1 = Input1;
            _input2 = Input2;
        }
        
        protected void _input_NewState(int address, bool state)
        {
            // Input1 On with input2 Off selects position 1, both Off selects position 2, and
            // input1 Off with input2 On selects position 3. Each assignment raises that position's
            // update event.
            _positions[0].Selected = _input1.On & _input2.Off;
            _positions[1].Selected = _input1.Off & _input2.Off;
            _positions[2].Selected = _input1.Off & _input2.On;
        }

        public SwitchPosition Position1
        {
            get { return _positions[0]; }
        }
        public SwitchPosition Position2
        {
            get { return _positions[1]; }
        }
        public SwitchPosition Position3
        {
            get { return _positions[2]; }
        }
        
    }

}
