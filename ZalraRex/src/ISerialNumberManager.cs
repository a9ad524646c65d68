/*
 * Gets and sets an integer serial number keyed by a part-number string.
 */
namespace ZalraRex
{
    public interface ISerialNumberManager
    {
        int GetSerialNumber(string partNumber);

        void SetSerialNumber(string partNumber, int serialNumber);
    }
}
