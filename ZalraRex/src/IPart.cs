using System.Collections.Generic;

namespace ZalraRex
{
    /// <summary>
    /// Interface definition for objects that represent a part.
    /// </summary>
    public interface IPart
    {
        /// <summary>
        /// PartNumber with defined getter and setter.
        /// </summary>
        string PartNumber { get; set; }

        /// <summary>
        /// Moves the part to a new station, which becomes its CurrentStation.
        /// </summary>
        void ChangeStations(Station NewStation);

        Station CurrentStation { get; }

        /// <summary>
        /// The full list can be replaced, not just appended to.
        /// </summary>
        List<TestResult> TestResults { get; set; }

        TestStatus OverallTestStatus { get; set; }

        PartStatus PartStatus { get; set; }
    }
}
