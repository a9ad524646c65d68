// Stand-in for the maker's RenleTro.RFID.EPCglobal.TDS library (not served by any registry): tags whose
// PC toggle bit is set (an ISO AFI instead of an EPCglobal header) and the registry of the sub-factories
// that decode them.
using System;
using System.Collections.Generic;

namespace RenleTro.RFID.EPCglobal.TDS
{
    /// <summary>A tag coded under an AFI rather than an EPCglobal scheme.</summary>
    public abstract class NonEPCTag : EPCMemory
    {
        protected NonEPCTag() { }

        protected NonEPCTag(int numBits, byte afi) : base(numBits, afi) { }
    }

    /// <summary>Decodes one kind of NonEPCTag from memory or from its tag URI.</summary>
    public abstract class NonEPCTagSubFactory
    {
        public abstract bool IsValidAFI(byte afi);

        public abstract bool IsValidTagEncoding(string uri);

        /// <summary>The tag, or Nothing when the data is not of this kind.</summary>
        public abstract NonEPCTag Create(ushort gen2PC, ushort[] epcData);

        public abstract NonEPCTag Create(int numBits, ushort gen2PC, ushort[] epcData);

        public abstract NonEPCTag ParseTagEncodingUri(string uri);
    }

    /// <summary>The registered sub-factories, asked in the order they were registered.</summary>
    public static class NonEPCTagFactory
    {
        private static readonly List<NonEPCTagSubFactory> SubFactories = new List<NonEPCTagSubFactory>();

        /// <summary>Adds the sub-factory once; registering it again changes nothing.</summary>
        public static void Register(NonEPCTagSubFactory subFactory)
        {
            lock (SubFactories)
                if (!SubFactories.Contains(subFactory)) SubFactories.Add(subFactory);
        }

        private static NonEPCTagSubFactory[] Registered()
        {
            lock (SubFactories) return SubFactories.ToArray();
        }

        /// <summary>The first tag a sub-factory for the PC's AFI makes of the data (one that throws makes none), or Nothing.</summary>
        internal static NonEPCTag Create(ushort gen2PC, ushort[] epcData)
        {
            byte afi = Functions.GetAFIFromPC(gen2PC);
            foreach (NonEPCTagSubFactory sub in Registered())
            {
                if (!sub.IsValidAFI(afi)) continue;
                try
                {
                    NonEPCTag tag = sub.Create(gen2PC, epcData);
                    if (tag != null) return tag;
                }
                catch (Exception) { }
            }
            return null;
        }

        /// <summary>The tag of the first sub-factory that takes the tag URI, or Nothing.</summary>
        internal static NonEPCTag ParseTagEncodingUri(string uri)
        {
            foreach (NonEPCTagSubFactory sub in Registered())
                if (sub.IsValidTagEncoding(uri)) return sub.ParseTagEncodingUri(uri);
            return null;
        }
    }
}
