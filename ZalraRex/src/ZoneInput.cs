/*
 * Pairs an input point with an Active flag that starts false and changes only when a caller sets
 * it; the class itself never reads the input.
 */
namespace ZalraRex
{
    public class ZoneInput
    {
        private bool _active;
        private InputPoint _input;

        public ZoneInput(InputPoint Zone)
        {
            _input = Zone;
            _active = false;
        }

        public bool Active
        {
            get { return _active; }
            set { _active = value; }
        }

        public InputPoint Zone
        {
            get { return _input; }
            set { _input = value; }
        }
    }
}
