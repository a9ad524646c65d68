using System;
using System.Diagnostics;
using System.Reflection;
using System.Threading;
using System.Windows.Forms;
using Xunit;

namespace ZalraRex.Tests
{
    /// <summary>Helpers shared by the tests: waiting, private fields, and a plant that answers outputs.</summary>
    internal static class Kit
    {
        private const BindingFlags Private = BindingFlags.NonPublic | BindingFlags.Instance;

        /// <summary>The first base class (from the object's own type up) that holds the member.</summary>
        private static M Find<M>(object owner, Func<Type, M> member) where M : class
        {
            for (var type = owner.GetType(); ; type = type.BaseType)
                if (member(type) is M found) return found;
        }

        public static T Field<T>(object owner, string name) => (T)Find(owner, t => t.GetField(name, Private)).GetValue(owner);

        public static void Invoke(object owner, string method, params object[] args) =>
            Find(owner, t => t.GetMethod(method, Private)).Invoke(owner, args);

        /// <summary>Waits (pumping the UI when a form is open) until done holds, then asserts it.</summary>
        public static void WaitUntil(Func<bool> done, int ms = 5000)
        {
            var watch = Stopwatch.StartNew();
            while (!done() && watch.ElapsedMilliseconds < ms)
            {
                Application.DoEvents();
                Thread.Sleep(5);
            }
            Assert.True(done());
        }

        /// <summary>The controller: each write to an output comes back as its state, and moves the given inputs.</summary>
        /// <remarks>Built without an initial write, which the pool could hand on after a later one.</remarks>
        public static OutputPoint Wire(int address, string name, params (InputPoint input, bool whenOn)[] inputs)
        {
            var output = new OutputPoint { Address = address, Name = name, Label = "O:" + address };
            output.WriteBack += (address, state, name) =>
            {
                output.UpdateStateFromController(state);
                foreach (var (input, whenOn) in inputs)
                    input.UpdateStateFromController(state == whenOn);
            };
            return output;
        }

        public static Form Show(Control control)
        {
            var form = new Form { Width = 900, Height = 700 };
            control.Dock = DockStyle.Fill;
            form.Controls.Add(control);
            form.Show();
            Application.DoEvents();
            return form;
        }
    }

    /// <summary>A caller's puffer: puffing turns its output on.</summary>
    internal class Puffer : IPuffer
    {
        public OutputPoint PuffOutput { get; } = Kit.Wire(20, "Puff");
        public string Name => "Puffer";
        public event EnhancedEventHandler PufferEvent;
        public void StartPuff(int ms) { PuffOutput.On = true; PufferEvent?.Invoke(new EventParams(Name, "Puff")); }
        public void StartPuff() => StartPuff(0);
        public void StopPuff() => PuffOutput.On = false;
    }
}
