using LocationControllerDriver;
using RenroVo.Zalrero.TagStructure.NApex;
using static RenleTro.Zalrero.Core.Observation;

namespace AlbeRia
{
    /// <summary>
    /// One move of a tagged unit to send to Core as an observation: what happened, the tag, where and when,
    /// and the antenna that read it.
    /// </summary>
    public class BoatInformation
    {
        public ObservationType UpdateType { get; set; }

        public NApexTag TagInformation { get; set; }

        public DateStampedLocation LastMoveInformation { get; set; }

        /// <summary>The station antenna that read the tag.</summary>
        public int Antenna { get; set; } = AppConfigManager.Configuration.RFIDReaderAntennaNumber;
    }
}
