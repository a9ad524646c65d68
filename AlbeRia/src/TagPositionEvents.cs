/*
 * Payloads for tag-lost, tag-acquired and tag-status events, carried in public fields. The lost
 * and acquired types each have a success constructor, which leaves error false and errorString
 * null, and an error constructor, which sets error to true. Callers should check error before
 * reading tag or location.
 */
using RenroVo.Zalrero.TagStructure.NApex;
using LocationControllerDriver;

namespace AlbeRia
{
    public class TagLostEventArgs
    {
        public NApexTag tag;
        public DateStampedLocation location;
        public bool error;
        public string errorString;

        public TagLostEventArgs(NApexTag inTag, DateStampedLocation inLocation)
        {
            tag = inTag;
            location = inLocation;
        }

        /// <summary>
        /// Keeps the tag but leaves location at its default.
        /// </summary>
        public TagLostEventArgs(NApexTag inTag, string inErrorString)
        {
            tag = inTag;
            error = true;
            errorString = inErrorString;
        }
    }

    public class TagAcquiredEventArgs
    {
        public NApexTag tag;
        public DateStampedLocation location;
        public bool error;
        public string errorString;

        public TagAcquiredEventArgs(NApexTag inTag, DateStampedLocation inLocation)
        {
            tag = inTag;
            location = inLocation;
        }

        /// <summary>
        /// No tag is stored, so tag and location stay at their defaults.
        /// </summary>
        public TagAcquiredEventArgs(string inErrorString)
        {
            error = true;
            errorString = inErrorString;
        }
    }

    public class AcquireTagStatusEventArgs
    {
        public string status;

        public AcquireTagStatusEventArgs(string inStatus)
        {
            status = inStatus;
        }
    }

    public class LoseTagStatusEventArgs
    {
        public string status;

        public LoseTagStatusEventArgs(string inStatus)
        {
            status = inStatus;
        }
    }
}
