// Stand-in for MetroFramework's controls (outside UI library): each Metro control is a plain subclass of
// its Windows Forms control. Theme gives the back and text colours (MetroPaint); Style gives the accent
// colour of buttons' borders, grid headers and the form's top band. UseCustomBackColor/ForeColor keep the
// colours set on the control.
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using MetroFramework.Drawing;
using MetroFramework.Fonts;

namespace MetroFramework.Controls
{
    public class MetroLabel : Label, IMetroControl
    {
        MetroThemeStyle _theme; MetroColorStyle _style; MetroLabelSize _size = MetroLabelSize.Medium; MetroLabelWeight _weight;
        public MetroLabel() { Font = MetroFonts.Get((int)_size, (int)_weight); }
        public MetroThemeStyle Theme { get => _theme; set { _theme = value; Invalidate(); } }
        public MetroColorStyle Style { get => _style; set { _style = value; Invalidate(); } }
        public bool UseCustomBackColor { get; set; }
        public bool UseCustomForeColor { get; set; }
        public override Color BackColor { get => UseCustomBackColor ? base.BackColor : MetroPaint.BackColor(_theme); set => base.BackColor = value; }
        Color _foreColor; // a custom text colour is the label's own, not one taken from its themed parent
        public override Color ForeColor { get => UseCustomForeColor ? (_foreColor.IsEmpty ? DefaultForeColor : _foreColor) : MetroPaint.ForeColor(_theme); set => base.ForeColor = _foreColor = value; }
        public MetroLabelSize FontSize { get => _size; set { _size = value; Font = MetroFonts.Get((int)_size, (int)_weight); } }
        public MetroLabelWeight FontWeight { get => _weight; set { _weight = value; Font = MetroFonts.Get((int)_size, (int)_weight); } }
        public bool WrapToLine { get; set; }
        public MetroBackgroundImageAlignment BackgroundImageAlignment { get; set; }
    }

    public class MetroButton : Button, IMetroControl
    {
        MetroThemeStyle _theme; MetroColorStyle _style; MetroButtonSize _size; MetroButtonWeight _weight = MetroButtonWeight.Bold;
        public MetroButton() { FlatStyle = FlatStyle.Flat; Style = MetroColorStyle.Default; Font = MetroFonts.Get((int)_size, (int)_weight); }
        public MetroThemeStyle Theme { get => _theme; set { _theme = value; Invalidate(); } }
        public MetroColorStyle Style { get => _style; set { _style = value; FlatAppearance.BorderColor = MetroPaint.AccentColor(value); Invalidate(); } }
        public bool UseCustomBackColor { get; set; }
        public bool UseCustomForeColor { get; set; }
        public override Color BackColor { get => UseCustomBackColor ? base.BackColor : MetroPaint.BackColor(_theme); set => base.BackColor = value; }
        public override Color ForeColor { get => UseCustomForeColor ? base.ForeColor : MetroPaint.ForeColor(_theme); set => base.ForeColor = value; }
        public MetroButtonSize FontSize { get => _size; set { _size = value; Font = MetroFonts.Get((int)_size, (int)_weight); } }
        public MetroButtonWeight FontWeight { get => _weight; set { _weight = value; Font = MetroFonts.Get((int)_size, (int)_weight); } }
        public bool DisplayFocus { get; set; }
        public bool UseSelectable { get => GetStyle(ControlStyles.Selectable); set => SetStyle(ControlStyles.Selectable, value); }
    }

    public class MetroTextBox : TextBox, IMetroControl
    {
        MetroThemeStyle _theme; MetroColorStyle _style; MetroTextBoxSize _size; MetroTextBoxWeight _weight;
        public MetroTextBox() { Font = MetroFonts.Get((int)_size, (int)_weight); }
        public MetroThemeStyle Theme { get => _theme; set { _theme = value; Invalidate(); } }
        public MetroColorStyle Style { get => _style; set { _style = value; Invalidate(); } }
        public bool UseCustomBackColor { get; set; }
        public bool UseCustomForeColor { get; set; }
        public override Color BackColor { get => UseCustomBackColor ? base.BackColor : MetroPaint.BackColor(_theme); set => base.BackColor = value; }
        public override Color ForeColor { get => UseCustomForeColor ? base.ForeColor : MetroPaint.ForeColor(_theme); set => base.ForeColor = value; }
        public MetroTextBoxSize FontSize { get => _size; set { _size = value; Font = MetroFonts.Get((int)_size, (int)_weight); } }
        public MetroTextBoxWeight FontWeight { get => _weight; set { _weight = value; Font = MetroFonts.Get((int)_size, (int)_weight); } }
        public bool UseSelectable { get => GetStyle(ControlStyles.Selectable); set => SetStyle(ControlStyles.Selectable, value); }
        /// <summary>The button that the text box may show at its right (hidden unless made visible).</summary>
        [DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
        public MetroButton CustomButton { get; } = new MetroButton { Visible = false };
        public string PromptText { get; set; } = "";
        public string WaterMark { get => PromptText; set => PromptText = value; }
        public Color WaterMarkColor { get; set; } = Color.Gray;
        public Font WaterMarkFont { get; set; }
    }

    public class MetroCheckBox : CheckBox, IMetroControl
    {
        MetroThemeStyle _theme; MetroColorStyle _style; MetroCheckBoxSize _size; MetroCheckBoxWeight _weight;
        public MetroCheckBox() { Font = MetroFonts.Get((int)_size, (int)_weight); }
        public MetroThemeStyle Theme { get => _theme; set { _theme = value; Invalidate(); } }
        public MetroColorStyle Style { get => _style; set { _style = value; Invalidate(); } }
        public bool UseCustomBackColor { get; set; }
        public bool UseCustomForeColor { get; set; }
        public override Color BackColor { get => UseCustomBackColor ? base.BackColor : MetroPaint.BackColor(_theme); set => base.BackColor = value; }
        public override Color ForeColor { get => UseCustomForeColor ? base.ForeColor : MetroPaint.ForeColor(_theme); set => base.ForeColor = value; }
        public MetroCheckBoxSize FontSize { get => _size; set { _size = value; Font = MetroFonts.Get((int)_size, (int)_weight); } }
        public MetroCheckBoxWeight FontWeight { get => _weight; set { _weight = value; Font = MetroFonts.Get((int)_size, (int)_weight); } }
        public bool UseSelectable { get => GetStyle(ControlStyles.Selectable); set => SetStyle(ControlStyles.Selectable, value); }
        public MetroBackgroundImageAlignment BackgroundImageAlignment { get; set; }
    }

    public class MetroRadioButton : RadioButton, IMetroControl
    {
        MetroThemeStyle _theme; MetroColorStyle _style;
        public MetroThemeStyle Theme { get => _theme; set { _theme = value; Invalidate(); } }
        public MetroColorStyle Style { get => _style; set { _style = value; Invalidate(); } }
        public override Color BackColor { get => MetroPaint.BackColor(_theme); set => base.BackColor = value; }
        public override Color ForeColor { get => MetroPaint.ForeColor(_theme); set => base.ForeColor = value; }
        public bool UseSelectable { get => GetStyle(ControlStyles.Selectable); set => SetStyle(ControlStyles.Selectable, value); }
    }

    public class MetroComboBox : ComboBox, IMetroControl
    {
        MetroThemeStyle _theme; MetroColorStyle _style;
        public MetroThemeStyle Theme { get => _theme; set { _theme = value; Invalidate(); } }
        public MetroColorStyle Style { get => _style; set { _style = value; Invalidate(); } }
        public override Color BackColor { get => MetroPaint.BackColor(_theme); set => base.BackColor = value; }
        public override Color ForeColor { get => MetroPaint.ForeColor(_theme); set => base.ForeColor = value; }
        public bool UseSelectable { get => GetStyle(ControlStyles.Selectable); set => SetStyle(ControlStyles.Selectable, value); }
    }

    public class MetroListView : ListView, IMetroControl
    {
        MetroThemeStyle _theme; MetroColorStyle _style;
        // The Metro list view draws its own items when OwnerDraw is set: here the default drawing.
        protected override void OnDrawItem(DrawListViewItemEventArgs e) { e.DrawDefault = true; base.OnDrawItem(e); }
        protected override void OnDrawSubItem(DrawListViewSubItemEventArgs e) { e.DrawDefault = true; base.OnDrawSubItem(e); }
        protected override void OnDrawColumnHeader(DrawListViewColumnHeaderEventArgs e) { e.DrawDefault = true; base.OnDrawColumnHeader(e); }
        public MetroThemeStyle Theme { get => _theme; set { _theme = value; Invalidate(); } }
        public MetroColorStyle Style { get => _style; set { _style = value; Invalidate(); } }
        public override Color BackColor { get => MetroPaint.BackColor(_theme); set => base.BackColor = value; }
        public override Color ForeColor { get => MetroPaint.ForeColor(_theme); set => base.ForeColor = value; }
        public bool UseSelectable { get => GetStyle(ControlStyles.Selectable); set => SetStyle(ControlStyles.Selectable, value); }
    }

    public class MetroPanel : Panel, IMetroControl
    {
        MetroThemeStyle _theme; MetroColorStyle _style;
        public MetroThemeStyle Theme { get => _theme; set { _theme = value; Invalidate(); } }
        public MetroColorStyle Style { get => _style; set { _style = value; Invalidate(); } }
        public bool UseCustomBackColor { get; set; }
        public bool UseCustomForeColor { get; set; }
        public override Color BackColor { get => UseCustomBackColor ? base.BackColor : MetroPaint.BackColor(_theme); set => base.BackColor = value; }
        public override Color ForeColor { get => UseCustomForeColor ? base.ForeColor : MetroPaint.ForeColor(_theme); set => base.ForeColor = value; }
        public bool HorizontalScrollbarBarColor { get; set; } = true;
        public bool HorizontalScrollbarHighlightOnWheel { get; set; }
        public int HorizontalScrollbarSize { get; set; } = 10;
        public bool VerticalScrollbarBarColor { get; set; } = true;
        public bool VerticalScrollbarHighlightOnWheel { get; set; }
        public int VerticalScrollbarSize { get; set; } = 10;
    }

    public class MetroTabControl : TabControl, IMetroControl
    {
        MetroThemeStyle _theme; MetroColorStyle _style; MetroTabControlSize _size = MetroTabControlSize.Medium; MetroTabControlWeight _weight;
        public MetroTabControl() { Font = MetroFonts.Get((int)_size, (int)_weight); }
        public MetroThemeStyle Theme { get => _theme; set { _theme = value; Invalidate(); } }
        public MetroColorStyle Style { get => _style; set { _style = value; Invalidate(); } }
        public MetroTabControlSize FontSize { get => _size; set { _size = value; Font = MetroFonts.Get((int)_size, (int)_weight); } }
        public MetroTabControlWeight FontWeight { get => _weight; set { _weight = value; Font = MetroFonts.Get((int)_size, (int)_weight); } }
        public bool UseSelectable { get => GetStyle(ControlStyles.Selectable); set => SetStyle(ControlStyles.Selectable, value); }
    }

    public class MetroTabPage : TabPage, IMetroControl
    {
        MetroThemeStyle _theme; MetroColorStyle _style;
        // The tab control's header font is for the tabs alone: a page's controls keep the default font they are laid out for.
        public MetroTabPage() { Font = DefaultFont; }
        public MetroThemeStyle Theme { get => _theme; set { _theme = value; Invalidate(); } }
        public MetroColorStyle Style { get => _style; set { _style = value; Invalidate(); } }
        public override Color BackColor { get => MetroPaint.BackColor(_theme); set => base.BackColor = value; }
        public override Color ForeColor { get => MetroPaint.ForeColor(_theme); set => base.ForeColor = value; }
        public bool HorizontalScrollbarBarColor { get; set; } = true;
        public bool HorizontalScrollbarHighlightOnWheel { get; set; }
        public int HorizontalScrollbarSize { get; set; } = 10;
        public bool VerticalScrollbarBarColor { get; set; } = true;
        public bool VerticalScrollbarHighlightOnWheel { get; set; }
        public int VerticalScrollbarSize { get; set; } = 10;
    }

    public class MetroGrid : DataGridView, IMetroControl
    {
        MetroThemeStyle _theme; MetroColorStyle _style;
        public MetroGrid() { EnableHeadersVisualStyles = false; Theme = MetroThemeStyle.Default; Style = MetroColorStyle.Default; }
        public MetroThemeStyle Theme
        {
            get => _theme;
            set
            {
                _theme = value;
                BackgroundColor = DefaultCellStyle.BackColor = MetroPaint.BackColor(value);
                DefaultCellStyle.ForeColor = MetroPaint.ForeColor(value);
            }
        }
        public MetroColorStyle Style
        {
            get => _style;
            set
            {
                _style = value;
                ColumnHeadersDefaultCellStyle.BackColor = DefaultCellStyle.SelectionBackColor = MetroPaint.AccentColor(value);
                ColumnHeadersDefaultCellStyle.ForeColor = Color.White;
            }
        }
    }

    public class MetroUserControl : UserControl, IMetroControl
    {
        MetroThemeStyle _theme; MetroColorStyle _style;
        public MetroThemeStyle Theme { get => _theme; set { _theme = value; Invalidate(); } }
        public MetroColorStyle Style { get => _style; set { _style = value; Invalidate(); } }
        public bool UseCustomBackColor { get; set; }
        public bool UseCustomForeColor { get; set; }
        public override Color BackColor { get => UseCustomBackColor ? base.BackColor : MetroPaint.BackColor(_theme); set => base.BackColor = value; }
        public override Color ForeColor { get => UseCustomForeColor ? base.ForeColor : MetroPaint.ForeColor(_theme); set => base.ForeColor = value; }
        public bool UseSelectable { get => GetStyle(ControlStyles.Selectable); set => SetStyle(ControlStyles.Selectable, value); }
    }
}
