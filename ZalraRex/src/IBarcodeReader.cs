/*
 * Extends IReader with a parameterless scan start and the most recent barcode string.
 */
namespace ZalraRex
{
    public interface IBarcodeReader : IReader
    {
        void StartScan();

        string MostRecentBarcode { get; }
    }
}
