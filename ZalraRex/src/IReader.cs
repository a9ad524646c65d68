/*
 * Reader contract: a millisecond-timed scan start, a stop, a name and a reader event.
 */
using System;

namespace ZalraRex
{
    public interface IReader
    {
        void StartScan(Int32 ScanTimeMS);

        void StopScan();

        string Name { get; }


        event ReaderEventHandler ReaderEvent;
    }
}
