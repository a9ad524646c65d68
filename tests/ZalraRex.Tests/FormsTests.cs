using System;
using System.Collections.Generic;
using System.Diagnostics;
using System.Drawing;
using System.Linq;
using System.Reflection;
using System.Windows.Forms;
using Xunit;
using ZalraRex;

[assembly: CollectionBehavior(DisableTestParallelization = true)]

namespace ZalraRex.Tests
{
    /// <summary>Windows Forms tests: run under a display (xvfb-run -a).</summary>
    public class FormsTests
    {
        private static T Field<T>(object owner, string name) =>
            (T)owner.GetType().GetField(name, BindingFlags.NonPublic | BindingFlags.Instance).GetValue(owner);

        private static void PumpUntil(Func<bool> done)
        {
            var watch = Stopwatch.StartNew();
            while (!done() && watch.ElapsedMilliseconds < 5000)
                Application.DoEvents();
            Assert.True(done());
        }

        [Fact]
        public void PasswordDialogRefusesEmptyPassword()
        {
            using (var dialog = new MetroPasswordDialog())
            {
                dialog.Show();
                var messages = new List<string>();
                var closer = new Timer { Interval = 100 };
                closer.Tick += (s, e) =>
                {
                    foreach (Form box in Application.OpenForms.Cast<Form>().Where(f => f != dialog).ToList())
                    {
                        messages.Add(box.Text);
                        box.Close();
                    }
                };
                closer.Start();
                Field<Button>(dialog, "btnOk").PerformClick();
                closer.Stop();

                Assert.Equal(new[] { "Input Error" }, messages);
                Assert.Equal(DialogResult.None, dialog.DialogResult);

                Field<TextBox>(dialog, "lblPassword").Text = "abc123";
                Field<Button>(dialog, "btnOk").PerformClick();
                Assert.Equal(DialogResult.OK, dialog.DialogResult);
                Assert.Equal("abc123", dialog.GetPassword());
            }
        }

        [Fact]
        public void StatusIndicatorShowsOutputStateChange()
        {
            var output = new OutputPoint(3, "Horn", "Horn", false);
            using (var form = new Form())
            {
                var indicator = new StatusIndicator(output);
                form.Controls.Add(indicator);
                form.Show();
                Assert.Equal(StatusIndicator.Colors.Red, indicator.ColorSelected);

                output.UpdateStateFromController(true);
                PumpUntil(() => indicator.ColorSelected == StatusIndicator.Colors.Green);
                Assert.Equal("ON", indicator.ButtonLabelText);
            }
        }

        [Fact]
        public void OnScreenKeyboardRaisesKeyPressed()
        {
            using (var form = new Form())
            {
                var keyboard = new OnScreenKeyboardcontrol { Size = new Size(993, 282) };
                var keys = new List<string>();
                keyboard.UserKeyPressed += (s, e) => keys.Add(e.KeyboardKeyPressed);
                form.Controls.Add(keyboard);
                form.Show();
                Button Key(string text) => keyboard.Controls.OfType<Button>().Single(b => b.Text == text);

                Key("q").PerformClick();
                Key("Shift").PerformClick();
                Key("A").PerformClick();
                Key("Enter").PerformClick();

                Assert.Equal(new[] { "q", "A", "{ENTER}" }, keys);
            }
        }
    }
}
