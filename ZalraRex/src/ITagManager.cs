/*
 * Tag manager contract: connect and disconnect, and read or write tags either through a Tag object
 * or by enum key. It also looks tags up, lists them, and raises events for tag status, manager
 * status and exceptions.
 */
using System;
using System.Collections.Generic;

namespace ZalraRex
{
    public interface ITagManager
    {
        void Connect();

        void Disconnect();

        object ReadTag(Tag TagItem);

        void WriteTag(Tag tag, object value);

        void WriteTag(Enum TagEnum, object value);

        Tag GetTag(Enum TagEnum);

        List<Tag> TagList { get; }

        string Name { get; }

        event UpdateTagStatusEventDelegate UpdateTagStatusEvent;

        event EnhancedEventHandler TagManagerStatusEvent;

        event ExceptionEventDelegate ExceptionEvent;
    }
}
