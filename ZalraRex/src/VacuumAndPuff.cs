/*
 * Extends Vacuum so that each stop starts the puffer if the vacuum input was on just before the
 * stop. This covers a stop from the run timer, from a failed check or from a direct call.
 * StartVacuumThenPuff records the puff time and starts the vacuum.
 */
namespace ZalraRex
{
    public class VacuumAndPuff : Vacuum, IVacuumAndPuff
    {
        private IPuffer _puffer;
        private int _puffTimeMS;

        #region IVacuumAndPuff Members

        public VacuumAndPuff(IPuffer Puffer, string Name, InputPoint VacuumInput, OutputPoint VacuumOutput,
            int DelayVacuumSettleInputSwitchMS)
            :base(Name,VacuumInput,VacuumOutput,DelayVacuumSettleInputSwitchMS)
        {
            _puffer = Puffer;
        }

        public VacuumAndPuff(IPuffer Puffer, string Name, InputPoint VacuumInput, OutputPoint VacuumOutput)
            :base(Name,VacuumInput,VacuumOutput)
        {
            _puffer = Puffer;
        }

        public void StartVacuumThenPuff()
        {
            // A vacuum time of 0 means no run timer, so both the stop and the puff wait for an
            // explicit StopVacuum. A puff time of -1 selects the untimed StartPuff.
            StartVacuumThenPuff(0,-1);
        }

        public void StartVacuumThenPuff(int PuffTimeMS)
        {
            StartVacuumThenPuff(0,PuffTimeMS);
        }

        public void StartVacuumThenPuff(int VacuumTimeMS, int PuffTimeMS)
        {
            new TraceEntry(string.Format("Starting Vacuum for: {0} MS and Puffer for: {1} MS after vacuum completes", 
                (VacuumTimeMS > 0 ? VacuumTimeMS.ToString() : "Infinity"),
                PuffTimeMS), System.Diagnostics.TraceLevel.Info, _name);

            _puffTimeMS = PuffTimeMS;
            StartVacuum(VacuumTimeMS); //this starts the vacuum, and when it completes, the Vacuum Stops and on that event, we start the puffer.

            

        }

        public override void StopVacuum()
        {
            // Read before the base stop switches the output off. After a failed check the input is
            // off, so no puff follows.
            bool WasOn = _vacuumInput.On;
            base.StopVacuum();
            new TraceEntry(string.Format("Vacuum Stopped {0}Starting Puffer",
                (WasOn == true ? "" : "NOT ")), System.Diagnostics.TraceLevel.Info, _name);
            if (WasOn == true)
            {
                // _puffTimeMS is 0 if StartVacuumThenPuff was never called, so a plain StopVacuum
                // with the input on calls StartPuff(0).
                if (_puffTimeMS >= 0)
                    _puffer.StartPuff(_puffTimeMS);
                else
                    _puffer.StartPuff(); //no need to turn off the puffer, thats the puffers job.
            }
        }

        public IPuffer Puffer
        {
            get { return _puffer; }
        }
        #endregion
    }
}
