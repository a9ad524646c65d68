/*
 * Static helpers that write an object of type T to an XML file with XmlSerializer and read one
 * back. Serialize creates or overwrites the file, and Deserialize opens it read-only and casts the
 * result to T.
 */
using System.IO;
using System.Xml.Serialization;

namespace ZalraRex
{
    public class XmlSerializationController
    {
        public static bool Serialize<T>(T t, string fileName)
        {
            using (TextWriter sw = new StringWriter())
            {
                using (StreamWriter writer = new StreamWriter(fileName))
                {
                    var serializer = new XmlSerializer(typeof (T));
                    serializer.Serialize(writer, t);
                    writer.Flush();
                }

                // Returns true whenever it reaches this point; any failure surfaces as an
                // exception, never as false.
                return true;
            }
        }

        public static T Deserialize<T>(string fileName)
        {
            using (var fileStream = File.OpenRead(fileName))
            {
                var serializer = new XmlSerializer(typeof (T));
                // XmlSerializer throws InvalidOperationException when the file's XML cannot be
                // read as T.
                return (T) serializer.Deserialize(fileStream);
            }
        }
    }
}
