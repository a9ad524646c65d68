// Stand-in for MetroFramework's form, style manager and message box (outside UI library): MetroForm is a
// plain Form painted in its theme's colours with a band of its style's accent colour along the top;
// MetroStyleManager hands its theme and style to every Metro control of its owner; MetroMessageBox shows
// the Windows Forms message box.
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace MetroFramework.Forms
{
    public enum MetroFormBorderStyle { None, FixedSingle }
    public enum MetroFormShadowType { None, Flat, DropShadow, SystemShadow, AeroShadow }

    public class MetroForm : Form, IMetroControl
    {
        MetroThemeStyle _theme; MetroColorStyle _style;
        public MetroThemeStyle Theme { get => _theme; set { _theme = value; Invalidate(); } }
        public MetroColorStyle Style { get => _style; set { _style = value; Invalidate(); } }
        public override Color BackColor { get => MetroPaint.BackColor(_theme); set => base.BackColor = value; }
        public override Color ForeColor { get => MetroPaint.ForeColor(_theme); set => base.ForeColor = value; }
        public MetroFormBorderStyle BorderStyle { get; set; }
        public MetroFormShadowType ShadowType { get; set; }
        public bool DisplayHeader { get; set; } = true;
        public bool Resizable { get; set; } = true;

        protected override void OnPaint(PaintEventArgs e)
        {
            base.OnPaint(e);
            using (var accent = new SolidBrush(MetroPaint.AccentColor(_style)))
                e.Graphics.FillRectangle(accent, 0, 0, ClientSize.Width, 5);
        }
    }
}

namespace MetroFramework.Components
{
    public class MetroStyleManager : Component, ISupportInitialize
    {
        MetroThemeStyle _theme = MetroThemeStyle.Light; MetroColorStyle _style = MetroColorStyle.Blue; Control _owner;
        public MetroStyleManager() { }
        public MetroStyleManager(IContainer container) { container?.Add(this); }
        public Control Owner { get => _owner; set { _owner = value; Update(); } }
        public MetroThemeStyle Theme { get => _theme; set { _theme = value; Update(); } }
        public MetroColorStyle Style { get => _style; set { _style = value; Update(); } }
        public void Update() { if (_owner != null) MetroPaint.ApplyTree(_owner, _theme, _style); }
        public void BeginInit() { }
        public void EndInit() { Update(); }
    }
}

namespace MetroFramework
{
    public static class MetroMessageBox
    {
        public static DialogResult Show(IWin32Window owner, string text, string caption = "",
            MessageBoxButtons buttons = MessageBoxButtons.OK, MessageBoxIcon icon = MessageBoxIcon.None)
            => MessageBox.Show(owner, text, caption, buttons, icon);
    }
}
