using System.Collections.Generic;
using System.Threading;
using Xunit;
using ZalraRex;

namespace ZalraRex.Tests
{
    public class StateMachineTests
    {
        /// <summary>Two states: the first is signalled from another thread; the second only if asked.</summary>
        private class TwoStateMachine : StateMachine
        {
            public readonly List<IEventArgs> Completed = new List<IEventArgs>();

            public TwoStateMachine()
            {
                _name = "TwoStates";
                _timeoutMS = 300;
                StateMachineCompleteEvent += Completed.Add;
            }

            protected override void Cleanup() { }

            public bool Run(bool secondSignals) => CallStateMachine(() => States(secondSignals), true);

            private IEnumerable<WaitFor> States(bool secondSignals)
            {
                yield return Signalled;
                yield return secondSignals ? Signalled : (WaitFor)NeverSignalled;
            }

            private string Signalled(ref string error, ref bool quitBeforeExecute)
            {
                ThreadPool.QueueUserWorkItem(_ => SetMRE());
                return "Signalled";
            }

            private string NeverSignalled(ref string error, ref bool quitBeforeExecute) => "NeverSignalled";
        }

        [Fact]
        public void WaitForSequenceRunsToCompletionAndTimesOutOnSilentState()
        {
            var machine = new TwoStateMachine();
            Assert.True(machine.Run(true));
            Assert.False(Assert.Single(machine.Completed).IsError);

            machine.Completed.Clear();
            Assert.False(machine.Run(false));
            var error = Assert.Single(machine.Completed);
            Assert.True(error.IsError);
            Assert.Equal("Timeout executing NeverSignalled", error.Description);
            Assert.False(machine.IsBusy);
        }
    }
}
