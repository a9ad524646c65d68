/*
 * An RFID reader that can also write, with test and blank writes and a write event.
 */
namespace ZalraRex
{
    public interface IRFIDWriter : IRFIDReader, IReader
    {
        event WriterEventHandler WriteEvent;

        void TestWrite();

        void WriteBlank();
    }
}
