using System;
using System.Diagnostics;
using System.IO;
using System.Text;

namespace ZalraRex
{
    /// <summary>
    /// Shared by the connection classes: reads a link's stream on the caller's (own) thread, buffers
    /// the text and hands on each message that the end-of-transmission marker closes, trimmed; an
    /// unfinished message stays in the buffer. With no marker, each received piece is a message.
    /// </summary>
    internal static class StreamText
    {
        /// <summary>
        /// Returns when the stream ends or fails; a read timeout goes round again while running holds.
        /// </summary>
        internal static void Read(Stream stream, Encoding encoding, StringBuilder buffer, Func<string> endOfTransmission, Action<string> onMessage, Func<bool> running, string name)
        {
            byte[] data = new byte[4096];
            try
            {
                while (true)
                {
                    int count;
                    try
                    {
                        count = stream.Read(data, 0, data.Length);
                    }
                    catch (TimeoutException)
                    {
                        if (running()) continue;
                        break;
                    }
                    if (count <= 0) break;
                    Split(buffer, encoding.GetString(data, 0, count), endOfTransmission(), onMessage);
                }
            }
            catch (Exception ex)
            {
                new TraceEntry("Connection closed: " + ex.Message, TraceLevel.Verbose, name);
            }
        }

        internal static void Split(StringBuilder buffer, string text, string endOfTransmission, Action<string> onMessage)
        {
            buffer.Append(text);
            string all = buffer.ToString();
            string eot = endOfTransmission ?? string.Empty;
            int start = 0;
            int end;
            while (start < all.Length && (end = eot.Length == 0 ? all.Length : all.IndexOf(eot, start, StringComparison.Ordinal)) >= 0)
            {
                string message = all.Substring(start, end - start).Trim();
                start = end + eot.Length;
                if (message.Length > 0)
                {
                    onMessage(message);
                }
            }
            buffer.Remove(0, start);
        }

        /// <summary>
        /// A failed write (no link, closed peer) is traced, not thrown, since senders may be pool threads.
        /// </summary>
        internal static void Write(Func<Stream> stream, Encoding encoding, string data, string name)
        {
            try
            {
                byte[] bytes = encoding.GetBytes(data);
                stream().Write(bytes, 0, bytes.Length);
            }
            catch (Exception ex)
            {
                new TraceEntry("Could not send \"" + data + "\": " + ex.Message, TraceLevel.Error, name);
            }
        }
    }
}
