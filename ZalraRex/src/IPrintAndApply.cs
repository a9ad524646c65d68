/*
 * Print-and-apply device: takes print data, raises an event, has a name and exposes tamp-back and
 * offline inputs.
 */
using System;

namespace ZalraRex
{
    public interface IPrintAndApply
    {
        void PrintAndApply(String PrintData);

        event PrintAndApplyEventHandler PrintAndApplyEvent;

        string DeviceName { get;}

        InputPoint TampBack { get; }

        InputPoint Offline { get; }
    }
}
