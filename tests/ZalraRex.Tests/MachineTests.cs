using System;
using System.Collections.Concurrent;
using System.Collections.Generic;
using System.Linq;
using Xunit;
using static ZalraRex.Tests.Kit;

namespace ZalraRex.Tests
{
    /// <summary>Actuator state machines, IO points, counting and timing, machine parts.</summary>
    public class MachineTests
    {
        private static SafetySystem EnabledSafety(InputPoint enable)
        {
            var safety = new SafetySystem("Safety", false, null, enable, null);
            enable.UpdateStateFromController(true);
            WaitUntil(() => !safety.Cancel);
            return safety;
        }

        private static IEventArgs Await(ConcurrentQueue<IEventArgs> events)
        {
            WaitUntil(() => events.Count > 0);
            events.TryDequeue(out var e);
            return e;
        }

        [Fact]
        public void ActuatorMachinesMoveTheirPointsAndComplete()
        {
            var safety = EnabledSafety(new InputPoint(0, "Enable", "I:0"));
            var extended = new InputPoint(1, "Extended", "I:1");
            var retracted = new InputPoint(true, 2, "Retracted", "I:2", 0);
            var cylinder = new StateMachineAirCylinder("Clamp", extended, retracted,
                Wire(1, "Extend", (extended, true), (retracted, false)), 2000, 10, safety);
            var done = new ConcurrentQueue<IEventArgs>();
            cylinder.StateMachineCompleteEvent += done.Enqueue;

            cylinder.ExtendCylinder();
            Assert.False(Await(done).IsError);
            Assert.True(extended.On && retracted.Off && cylinder.ExtendOutput.On);
            cylinder.RetractCylinder();
            Assert.False(Await(done).IsError);
            Assert.True(retracted.On && cylinder.ExtendOutput.Off);
            var gate = new StateMachineAirCylinder("Gate", new InputPoint(11, "GateOut", "I:11"), null, Wire(3, "Gate"), 2000, 0, safety);
            gate.StateMachineCompleteEvent += done.Enqueue;
            gate.RetractCylinder(); // no retracted sensor, and the extended input already reads off
            Assert.False(Await(done).IsError);

            var timer = new StateMachineTimer("Dwell", safety) { TimerIntervalTimeMS = 50, NextTask = StateMachineTimer.Tasks.WaitOnTimer };
            timer.StateMachineCompleteEvent += done.Enqueue;
            timer.Go();
            Assert.Equal("Dwell Completed", Await(done).Description);

            var tag = new Tag(1, "Ready", 0);
            var waiter = new StateMachineTagManager(new LogixInterfaceTagManager()) { CurrentTag = tag, ReadValue = 1, NextTask = StateMachineTagManager.Tasks.Read };
            waiter.StateMachineCompleteEvent += done.Enqueue;
            waiter.Go();
            System.Threading.Thread.Sleep(100);
            Assert.True(waiter.IsBusy);
            tag.Value = 1;
            Assert.False(Await(done).IsError);
            tag.Off = true;
            Assert.True(tag.Off && !tag.On);

            var closed = new InputPoint(true, 3, "Closed", "I:3", 0);
            var locked = new InputPoint(4, "Locked", "I:4");
            var lockOutput = Wire(2, "Lock", (locked, true));
            var door = new StateMachineLockingDoor("Door", closed, locked, lockOutput, 2000, safety);
            door.StateMachineCompleteEvent += done.Enqueue;
            door.LockDoor();
            Assert.False(Await(done).IsError);
            Assert.True(locked.On);
            lockOutput.UpdateStateFromController(false); // the output reads off while the feedback still reads locked
            door.LockDoor();
            Assert.False(Await(done).IsError);
            WaitUntil(() => lockOutput.On); // the output follows its write-back

            var servoOn = new InputPoint(5, "ServoOn", "I:5");
            var homeEnd = new InputPoint(6, "HomeEnd", "I:6");
            var slide = new StateMachineIA("Slide", 2000, safety, new List<InputPoint> { new InputPoint(7, "Bit0", "I:7") },
                new InputPoint(8, "Move", "I:8"), new InputPoint(9, "PositionEnd", "I:9"), servoOn, homeEnd, new InputPoint(true, 10, "Alarm", "I:10", 0),
                new List<OutputPoint> { Wire(30, "Position0") }, Wire(31, "Servo", (servoOn, true)), Wire(32, "Reset"), Wire(33, "Trigger"),
                Wire(34, "Stop"), Wire(35, "Home", (homeEnd, true)), new List<int>());
            slide.StateMachineCompleteEvent += done.Enqueue;
            slide.Init();
            Assert.False(Await(done).IsError);
            slide.MoveHome();
            WaitUntil(() => { homeEnd.UpdateStateFromController(homeEnd.State); return done.Count > 0; }); // the PLC's scans
            Assert.False(Await(done).IsError);
            Assert.True(servoOn.On);
            slide.ResetFromAlarm(); // the alarm input already reads cleared
            Assert.False(Await(done).IsError);
        }

        [Fact]
        public void ActuatorTimesOutAndSafetyDropCancels()
        {
            var enable = new InputPoint(0, "Enable", "I:0");
            var safety = EnabledSafety(enable);
            var extended = new InputPoint(1, "Extended", "I:1");
            var cylinder = new StateMachineAirCylinder("Clamp", extended, null, Wire(1, "Extend"), 200, 0, safety);
            var done = new ConcurrentQueue<IEventArgs>();
            cylinder.StateMachineCompleteEvent += done.Enqueue;

            cylinder.ExtendCylinder();
            var timeout = Await(done);
            Assert.True(timeout.IsError);
            Assert.Equal("Timeout executing Cylinder Extend", timeout.Description);

            cylinder = new StateMachineAirCylinder("Clamp", extended, null, Wire(2, "Extend"), 5000, 0, safety);
            cylinder.StateMachineCompleteEvent += done.Enqueue;
            cylinder.ExtendCylinder();
            WaitUntil(() => cylinder.IsBusy);
            enable.UpdateStateFromController(false);
            var cancel = Await(done);
            Assert.True(cancel.IsError);
            Assert.Equal("Safety System Not Enabled", cancel.Description);
        }

        [Fact]
        public void SafetyEnabledAtStartRunsAndDisabledRefuses()
        {
            var done = new ConcurrentQueue<IEventArgs>();
            foreach (var enabled in new[] { true, false })
            {
                var extended = new InputPoint(1, "Extended", "I:1");
                var safety = new SafetySystem("Safety", false, null, new InputPoint(enabled, 0, "Enable", "I:0", 0), null);
                var cylinder = new StateMachineAirCylinder("Clamp", extended, null, Wire(1, "Extend", (extended, true)), 2000, 0, safety);
                cylinder.StateMachineCompleteEvent += done.Enqueue;
                cylinder.ExtendCylinder();
                Assert.Equal(enabled ? "Clamp Completed" : "Safety System Not Enabled", Await(done).Description);
            }

            var guards = new ItemList<InputPoint>(new InputPoint(true, 2, "Left Guard", "I:2", 0), new InputPoint(true, 3, "Right Guard", "I:3", 0));
            var guarded = new SafetySystem("Guarded", false, guards, new InputPoint(true, 0, "Enable", "I:0", 0), null);
            var reports = new ConcurrentQueue<SafetySystemEventArgs>();
            guarded.SafetySystemEvent += reports.Enqueue;
            guards[0].UpdateStateFromController(false);   // one guard opens, the other stays closed
            WaitUntil(() => reports.Count > 0);
            Assert.True(reports.Single().SystemViolated);
            Assert.Equal("Left Guard", reports.Single().Violator);
        }

        [Fact]
        public void InvertedInputShowsItsForceAndReturnsToTheControllerState()
        {
            var input = new InputPoint(5, "Guard", "I:5", true);
            var shown = new ConcurrentQueue<bool>();
            input.NewState += (address, state) => shown.Enqueue(state);
            input.UpdateStateFromController(true);
            Assert.False(input.State);
            Assert.True(input.NonInvertedState);

            input.ForceOn();
            Assert.True(input.State && input.IsForced);
            input.UpdateStateFromController(false);
            Assert.True(input.State);
            input.CancelForce();
            Assert.False(input.IsForced);
            Assert.True(input.State);

            input.ForceOff();
            input.CancelForce();
            Assert.True(input.State);

        }

        [Fact]
        public void ReforcedPointsReturnToTheSensorAndProgramStates()
        {
            var input = new InputPoint(5, "Guard", "I:5", true);
            input.UpdateStateFromController(false);
            input.ForceState(true);
            input.ForceState(false);
            Assert.False(input.State);
            input.CancelForce();
            Assert.True(input.State);

            var plc = false;
            var output = Wire(6, "Horn");
            output.WriteBack += (address, on, name) => plc = on;
            output.ForceOn();
            WaitUntil(() => plc);
            output.ForceOn();
            output.CancelForce();
            WaitUntil(() => !plc && output.Off);
        }

        [Fact]
        public void CountersTimersAndSwitchesFollowTheirInputs()
        {
            var batch = new BatchCounter("Batch");
            var reached = new List<string>();
            batch.BatchCountReachedEvent += e => reached.Add(e.Description);
            batch.SetPresetCount(2);
            batch.Increment();
            Assert.Equal("1/2", batch.ToString());
            batch.Increment();
            Assert.Equal(new[] { "Batch Count: 2 Reached" }, reached);
            Assert.Equal(0, batch.CurrentCount);

            var counts = new List<int>();
            var counter = new ResetableCounter("Parts", 5);
            counter.NewCountEvent += counts.Add;
            counter.Increment();
            counter.StatusUpdateAction();
            Assert.Equal(0, counter.CurrentCount);
            Assert.Equal(6, counts[0]);

            var sensor = new InputPoint(7, "Part", "I:7");
            var trigger = new InputTriggerTimer(sensor, 50, true, true, false, "Jam");
            int fired = 0;
            trigger.TimerDoneEvent += (s, e) => fired++;
            sensor.UpdateStateFromController(true);
            WaitUntil(() => fired > 0 && trigger.IsTimeElapsed);   // the flag is set before the event is raised
            trigger.Reset();
            Assert.False(trigger.IsTimeElapsed);
            trigger.Quit();

            var debounced = new DebouncedInputPoint(sensor, 3, 10);
            sensor.UpdateStateFromController(false);
            WaitUntil(() => !debounced.State);
            var direct = new DebouncedInputPoint(sensor, 1, 10);
            sensor.UpdateStateFromController(true);
            WaitUntil(() => direct.State);

            var one = new InputPoint(8, "One", "I:8");
            var two = new InputPoint(9, "Two", "I:9");
            var selector = new FourPositionRotarySwitch(one, two, "Auto", "Off", "Manual", "Setup");
            two.UpdateStateFromController(true);
            WaitUntil(() => selector.Position3.Selected);
            Assert.False(selector.Position2.Selected);

            var cycle = new CycleTimer("Cycle");
            var shown = new List<string>();
            cycle.StatusIndicatorUpdateEvent += e => shown.Add(e.ButtonLabelText);
            cycle.Start();
            System.Threading.Thread.Sleep(20);
            cycle.Stop();
            Assert.NotEmpty(shown);
        }

        private class PartMachine : StateMachine
        {
            public PartMachine() { _name = "Test"; _timeoutMS = 1000; }
            protected override void Cleanup() { }
            public override void AutoMode() => StartSMTask(_ =>
            {
                RaiseTestResultEvent(new TestResult("Leak", TestStatus.GO, 0.5, DateTime.Now));
                RaiseCompleteEvent();
            });
        }

        [Fact]
        public void MachinePartsDriveTheirOutputs()
        {
            var vacuumSensor = new InputPoint(10, "VacOK", "I:10");
            var vacuum = new VacuumAndPuff(new Puffer(), "Cup", vacuumSensor, Wire(10, "Vac", (vacuumSensor, true)), 20);
            var events = new ConcurrentQueue<IEventArgs>();
            vacuum.VacuumCompleteEvent += events.Enqueue;
            vacuum.StartVacuumThenPuff(50, 10);
            Assert.Equal("Vacuum Complete", Await(events).Description);
            WaitUntil(() => vacuum.Puffer.PuffOutput.On && vacuum.VacuumOutput.Off);

            var ready = new InputPoint(11, "Ready", "I:11");
            var shot = Wire(11, "Shot", (ready, false));
            var dispenser = new Dispenser("Glue", ready, shot, Wire(12, "Enable"), false, 2000);
            dispenser.DispenserEvent += events.Enqueue;
            Assert.Throws<TraceException>(() => dispenser.StartDispense(1));
            dispenser.Enable = true;
            WaitUntil(() => dispenser.Enable);
            dispenser.StartDispense(2);
            Assert.Equal("Dispense Complete", Await(events).Description);

            var amber = Wire(13, "Amber");
            var red = Wire(14, "Red");
            var green = Wire(15, "Green");
            var tower = new TowerLightManager(amber, red, green);
            tower.ChangeState(TowerLightManager.States.SolidOrange);
            WaitUntil(() => amber.On && red.On && green.Off);
            tower.ChangeState(TowerLightManager.States.BlinkyGreen);
            WaitUntil(() => green.On);
            WaitUntil(() => green.Off);
            tower.ChangeState(TowerLightManager.States.Off);

            var station = new Station("Leak", 3, new PartMachine());
            var part = new PartBase("P-1");
            part.ChangeStations(station);
            var complete = new ConcurrentQueue<IEventArgs>();
            station.StationCompleteEvent += (s, e) => complete.Enqueue(e);
            station.Run(part);
            Assert.False(Await(complete).IsError);
            Assert.Equal(3, Assert.Single(part.TestResults).StationNumber);
            Assert.False(station.Status.Flag);
        }

        [Fact]
        public void DoorlessStackerMovesToTheBottom()
        {
            var overTravel = new InputPoint(2, "OverTravel", "I:2");
            var down = Wire(2, "Down");
            var stacker = new StateMachineStacker("Stacker", null, new InputPoint(1, "Empty", "I:1"), overTravel, Wire(1, "Up"),
                down, Wire(3, "Clockwise"), Wire(4, "Slow"), 2000, 2000);
            var done = new ConcurrentQueue<IEventArgs>();
            stacker.MoveToBottomComplete += done.Enqueue;
            stacker.MoveToBottom();
            WaitUntil(() => down.On);
            overTravel.UpdateStateFromController(true);
            Assert.Equal("At Bottom", Await(done).Description);
        }

        [Fact]
        public void FailedSlideMoveIsRetried()
        {
            var bit0 = new InputPoint(true, 7, "Bit0", "I:7", 0); // the slide stands at 1
            var end = new InputPoint(true, 9, "PositionEnd", "I:9", 0);
            var trigger = Wire(33, "Trigger", (end, false));
            int moves = 0;
            trigger.WriteBack += (address, on, name) => { if (on) moves++; };
            var slide = new StateMachineIA("Slide", 2000, EnabledSafety(new InputPoint(0, "Enable", "I:0")), new List<InputPoint> { bit0 },
                new InputPoint(8, "Move", "I:8"), end, new InputPoint(true, 5, "ServoOn", "I:5", 0), new InputPoint(6, "HomeEnd", "I:6"),
                new InputPoint(true, 10, "Alarm", "I:10", 0), new List<OutputPoint> { Wire(30, "Position0") }, Wire(31, "Servo"),
                Wire(32, "Reset"), trigger, Wire(34, "Stop"), Wire(35, "Home"), new List<int>());
            var done = new ConcurrentQueue<IEventArgs>();
            slide.StateMachineCompleteEvent += done.Enqueue;
            slide.Init();
            Assert.False(Await(done).IsError);
            foreach (var (position, fails) in new[] { (0, true), (0, true), (1, false) }) // 0 is not reached; 1 is where it stands
            {
                slide.SetPosition(position);
                slide.MoveToPosition();
                Assert.Equal(fails, Await(done).IsError);
            }
            Assert.Equal(2, moves);
        }

        [Fact]
        public void EmptyStationCompletesWithAPart()
        {
            var station = new Station("Unload", 4, true);
            var complete = new ConcurrentQueue<IEventArgs>();
            station.StationCompleteEvent += (s, e) => complete.Enqueue(e);
            station.Run(new PartBase("P-2"));
            Assert.Equal("Empty Station -- Already done", Await(complete).Description);
        }
    }
}
