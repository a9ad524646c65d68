using System;
using System.IO;
using System.Text;
using System.Xml;
using System.Xml.Serialization;

namespace ZalraRex
{
    /// <summary>
    /// Provides methods for serializing objects to XML strings or documents.
    /// </summary>
    public sealed class ObjectSerializer
    {
        /// <summary>
        /// Serializes an object to an XML string.
        /// </summary>
        /// <param name="obj">The object to serialize.</param>
        /// <param name="XMLOverrides">Provides a collection of XmlAttributeOverrides objects to override how this class is serialized.</param>
        /// <returns>The XML string.</returns>
        public static string XMLSerialize(object obj, XmlAttributeOverrides XMLOverrides)
        {
            // The whole document is built in memory, and ToString returns it as one string.
            StringWriterWithEncoding stringWriter = new StringWriterWithEncoding(Encoding.UTF8);
            // The serializer is built for the runtime type of obj, not its declared type. A null
            // obj throws NullReferenceException here, and a derived object is written under its
            // own root element.
            XmlSerializer xmlSerializer = new XmlSerializer(obj.GetType(), XMLOverrides);
            xmlSerializer.Serialize(stringWriter, obj);
            return stringWriter.ToString();
        }

        /// <summary>
        /// Serializes an object to an XML string.
        /// </summary>
        /// <param name="obj">The object to serialize.</param>
        /// <param name="types">An array of derived user-defined types that are included when serializing the object.</param>
        /// <returns>The XML string.</returns>
        public static string XMLSerialize(object obj, Type[] types)
        {
            StringWriterWithEncoding stringWriter = new StringWriterWithEncoding(Encoding.UTF8);
            // Without an entry here for a derived type held in a base-typed member, Serialize
            // throws InvalidOperationException.
            XmlSerializer xmlSerializer = new XmlSerializer(obj.GetType(), types);
            xmlSerializer.Serialize(stringWriter, obj);
            return stringWriter.ToString();
        }

        /// <summary>
        /// Serializes an object to an XML string.
        /// </summary>
        /// <param name="obj">The object to serialize.</param>
        /// <returns>The XML string.</returns>
        public static string XMLSerialize(object obj)
        {
            StringWriterWithEncoding stringWriter = new StringWriterWithEncoding(Encoding.UTF8);
            XmlSerializer xmlSerializer = new XmlSerializer(obj.GetType());
            xmlSerializer.Serialize(stringWriter, obj);
            return stringWriter.ToString();
        }

        /// <summary>
        /// Deserializes an object at the supplied specific type (T) from an XML encoded UTF8 string.
        /// </summary>
        /// <typeparam name="T">The type to return the deserialized object as.</typeparam>
        /// <param name="UTF8encodedString">A string encoded using the UTF-8 Unicode standard that represents XML-serialized object.</param>
        /// <returns>The deserialized object.</returns>
        public static T XMLDeserialize<T>(string UTF8encodedString)
        {
            // A StringReader supplies characters, so the encoding named in any XML declaration
            // does not change how the text is read.
            StringReader textReader = new StringReader(UTF8encodedString);
            // The root element must match how T is mapped, otherwise Deserialize throws
            // InvalidOperationException.
            XmlSerializer xmlSerializer = new XmlSerializer(typeof(T));
            return (T)xmlSerializer.Deserialize(textReader);
        }

        /// <summary>
        /// Deserializes an object at the supplied specific type (T) from an XML encoded UTF8 string.
        /// </summary>
        /// <typeparam name="T">The type to return the deserialized object as.</typeparam>
        /// <param name="UTF8encodedString">A string encoded using the UTF-8 Unicode standard that represents XML-serialized object.</param>
        /// <param name="XMLOverrides">A XmlAttributeOverrides object that was used to override the current behavior of an XML serializer.</param>
        /// <returns>The deserialized object.</returns>
        public static T XMLDeserialize<T>(string UTF8encodedString, XmlAttributeOverrides XMLOverrides)
        {
            StringReader textReader = new StringReader(UTF8encodedString);
            // The overrides need to match those used when writing, or element and attribute names
            // will not line up.
            XmlSerializer xmlSerializer = new XmlSerializer(typeof(T),XMLOverrides);
            return (T)xmlSerializer.Deserialize(textReader);
        }

        /// <summary>
        /// Deserializes an object at the supplied specific type (T) from an XML encoded UTF8 string.
        /// </summary>
        /// <typeparam name="T">The type to return the deserialized object as.</typeparam>
        /// <param name="UTF8encodedString">A string encoded using the UTF-8 Unicode standard that represents XML-serialized object.</param>
        /// <param name="types">An array of derived user-defined types that are included when serializing the object.</param>
        /// <returns>The deserialized object.</returns>
        public static T XMLDeserialize<T>(string UTF8encodedString, Type[] types)
        {
            StringReader textReader = new StringReader(UTF8encodedString);
            // types lists extra types that may appear where a base type is declared. Leaving one
            // out makes Deserialize throw when it meets that element.
            XmlSerializer xmlSerializer = new XmlSerializer(typeof(T), types);
            return (T)xmlSerializer.Deserialize(textReader);
        }

        /// <summary>
        /// Serializes an object to an XML file.
        /// </summary>
        /// <param name="obj">The object to serialize.</param>
        /// <param name="path">The file path of the XML file to serialize to.</param>
        public static void WriteToXMLDocument(object obj, string path)
        {
            XmlDocument xDoc = new XmlDocument();
            // Routing through XmlDocument means the string must parse as XML, or LoadXml throws
            // XmlException. Save creates the file or overwrites an existing one.
            xDoc.LoadXml(XMLSerialize(obj));
            xDoc.Save(path);

        }

        /// <summary>
        /// Serializes an object to an XML file.
        /// </summary>
        /// <param name="obj">The object to serialize.</param>
        /// <param name="path">The file path of the XML file to serialize to.</param>
        /// <param name="XMLOverrides">Provides a collection of XmlAttributeOverrides objects to override how this class is serialized.</param>
        public static void WriteToXMLDocument(object obj, string path, XmlAttributeOverrides XMLOverrides)
        {
            XmlDocument xDoc = new XmlDocument();
            xDoc.LoadXml(XMLSerialize(obj, XMLOverrides));
            xDoc.Save(path);
        }

        /// <summary>
        /// Serializes an object to an XML file.
        /// </summary>
        /// <param name="obj">The object to serialize.</param>
        /// <param name="path">The file path of the XML file to serialize to.</param>
        /// <param name="types">An array of derived user-defined types that are included when serializing the object.</param>
        public static void WriteToXMLDocument(object obj, string path, Type[] types)
        {
            XmlDocument xDoc = new XmlDocument();
            xDoc.LoadXml(XMLSerialize(obj, types));
            xDoc.Save(path);
        }

        /// <summary>
        /// Reads an XML file and returns it's contents as a string.
        /// </summary>
        /// <param name="docpath">The path to the XML document.</param>
        /// <returns>The contents of the document.</returns>
        public static String ReadFromXMLDocument(String docpath)
        {
            // StreamReader uses a byte order mark if one is present and otherwise reads UTF-8.
            StreamReader sr = new StreamReader(docpath);
            // Starts as null, so an empty file returns null rather than an empty string.
            String text = null;
            while (!sr.EndOfStream)
            {
                // ReadLine drops line breaks, so a line break is put back between lines to keep
                // text that spanned lines intact.
                text = text == null ? sr.ReadLine() : text + Environment.NewLine + sr.ReadLine();
            }
            sr.Close();
            return text;
        }

        /// <summary>
        /// A string writer that keeps an encoding supplied when it is created.
        /// </summary>
        private sealed class StringWriterWithEncoding : StringWriter
        {
            private Encoding _encoding;
            public StringWriterWithEncoding(Encoding encode)
            {
                this._encoding = encode;
            }

            /// <summary>
            /// Gets the encoding supplied to the constructor, which the XML declaration names.
            /// </summary>
            public override Encoding Encoding
            {
                get { return this._encoding; }
            }
        }
    }
}
