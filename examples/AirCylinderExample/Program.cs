using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using LogixInterfaceDotNet;
using ZalraRex;

namespace AirCylinderExample
{
    /// <summary>
    /// A caller's program over parts 002 and 003: a clamp cylinder whose extend output and two position
    /// sensors are tags of the PLC at 127.0.0.1, extended and retracted once. With no air or cylinder
    /// here, the program plays the sensors itself: when the PLC's output tag changes it writes them.
    /// </summary>
    class Program
    {
        static int Main()
        {
            // The PLC side: its tags come into being when first written.
            LogixController plc = new LogixController("127.0.0.1");
            plc.OpenDevice();
            plc.WriteTag("Extend", false);
            plc.WriteTag("Extended", false);
            plc.WriteTag("Retracted", true);

            // The tag manager polls the tags; the IO points follow them, and the output writes its tag back.
            Tag extendTag = new Tag(1, "Extend"), extendedTag = new Tag(2, "Extended"), retractedTag = new Tag(3, "Retracted");
            InputPoint extended = new InputPoint(1, "Extended", IOPoint.GetInputLabel(1));
            InputPoint retracted = new InputPoint(2, "Retracted", IOPoint.GetInputLabel(2));
            OutputPoint extend = new OutputPoint { Address = 1, Name = "Extend", Label = IOPoint.GetOutputLabel(1) };
            LogixInterfaceTagManager tags = new LogixInterfaceTagManager();
            tags.Init("PLC", 20, new List<Tag> { extendTag, extendedTag, retractedTag }, new LogixController("127.0.0.1"));
            extend.WriteBack += (address, state, name) => tags.WriteTag(extendTag, state);
            extendTag.TagUpdateEvent += tag =>
            {
                extend.UpdateStateFromController(tag.On);
                plc.WriteTag("Retracted", !tag.On);   // the sensors, played by this program
                plc.WriteTag("Extended", tag.On);
            };
            extendedTag.TagUpdateEvent += tag => extended.UpdateStateFromController(tag.On);
            retractedTag.TagUpdateEvent += tag => retracted.UpdateStateFromController(tag.On);
            tags.Connect();

            // No safety system: the cylinder moves whenever asked; each move waits up to 3 s for its sensor.
            StateMachineAirCylinder clamp = new StateMachineAirCylinder("Clamp", extended, retracted, extend, 3000, 50, null);
            BlockingCollection<IEventArgs> done = new BlockingCollection<IEventArgs>();
            clamp.StateMachineCompleteEvent += done.Add;
            bool ok = Move("Extend", clamp.ExtendCylinder, done, plc) && Move("Retract", clamp.RetractCylinder, done, plc);
            tags.IsActive = false;
            tags.Disconnect();
            plc.CloseDevice();
            return ok ? 0 : 1;
        }

        private static bool Move(string move, Action start, BlockingCollection<IEventArgs> done, LogixController plc)
        {
            start();
            IEventArgs e;
            if (!done.TryTake(out e, 5000))
            {
                Console.WriteLine("{0}: no completion", move);
                return false;
            }
            Console.WriteLine("{0}: {1}{2} (Extended={3}, Retracted={4})", move, e.Description, e.IsError ? " with error" : "",
                plc.ReadBool("Extended"), plc.ReadBool("Retracted"));
            return !e.IsError;
        }
    }
}
