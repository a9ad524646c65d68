using System;
using System.Drawing;
using System.Windows.Forms;
using MetroFramework.Controls;

namespace AlbeRia.Forms
{
    /// <summary>
    /// A label whose back colour either stays (Solid) or blinks on and off at a set interval (Flashing).
    /// </summary>
    public class FlashingMetroLabel : MetroLabel
    {
        public enum LabelFlashState
        {
            Solid,
            Flashing
        }

        private readonly Timer _flashTimer;
        private LabelFlashState _flashState;
        private Color _color;
        private bool _dark;

        public FlashingMetroLabel() : this(LabelFlashState.Solid, 500)
        {
        }

        public FlashingMetroLabel(LabelFlashState flashState, int intervalMs)
        {
            _color = base.BackColor;
            _flashTimer = new Timer { Interval = intervalMs };
            _flashTimer.Tick += FlashTimer_Tick;
            FlashState = flashState;
        }

        public LabelFlashState FlashState
        {
            get { return _flashState; }
            set
            {
                _flashState = value;
                _flashTimer.Enabled = value == LabelFlashState.Flashing;
                _dark = false;
                base.BackColor = _color;
            }
        }

        /// <summary>The colour shown; while flashing it alternates with the parent's colour.</summary>
        public override Color BackColor
        {
            get { return _color; }
            set
            {
                _color = value;
                if (!_dark) base.BackColor = value;
            }
        }

        private void FlashTimer_Tick(object sender, EventArgs e)
        {
            _dark = !_dark;
            base.BackColor = _dark ? (Parent?.BackColor ?? SystemColors.Control) : _color;
        }

        protected override void Dispose(bool disposing)
        {
            if (disposing) _flashTimer.Dispose();
            base.Dispose(disposing);
        }
    }
}
