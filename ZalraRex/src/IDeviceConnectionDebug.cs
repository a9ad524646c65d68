/*
 * Adds running a command identified by an enum, with a parameter string.
 */
using System;

namespace ZalraRex
{
    public interface IDeviceConnectionDebug : IDeviceConnection
    {
        void RunCommand(Enum Command, string Params);
    }
}
