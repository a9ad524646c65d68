// Stand-in for the maker's RenleTro.RFID.EPCglobal library (not served by any registry): the SGTIN-96
// encoding, which part 007 only tests a tag against (TryCast). No factory here decodes it, so every
// tag is of another kind.
using RenleTro.RFID.EPCglobal.TDS;

namespace RenleTro.RFID.EPCglobal
{
    public class SGTIN96 : EPCMemory
    {
    }
}
