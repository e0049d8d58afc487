/*
 * Reads and writes an object as an XML file with XmlSerializer, and reports Pattern.Xml through
 * IConfigurationPattern. LoadFromFile returns null when the file does not exist and otherwise
 * deserializes it into the requested type. SaveToFile serializes the object's runtime type with no
 * XML declaration and no namespace attributes. Neither method reads its parameter argument. Each
 * disposes its reader or writer in a finally block, so exceptions from the serializer or the
 * parser reach the caller only after the file handle is released.
 */
using System.IO;
using System.Xml;
using System.Xml.Serialization;
using System;


namespace Framework.Configuration
{
    /// <summary>
    /// Provides a configuration in XML format.
    /// </summary>
    public class XmlPattern : IConfigurationPattern
    {
        #region [IConfigurationPattern] - Property
        public Pattern Pattern { get; } = Pattern.Xml;
        #endregion

        #region Constructor
        public XmlPattern()
        {
        }
        #endregion
        #region Operations
        /// <summary>
        /// Create from XML file.
        /// </summary>
        /// <param name="fileName"></param>
        /// <param name="parameter"></param>
        /// <param name="type"></param>
        /// <returns></returns>
        public object LoadFromFile(string fileName, object parameter, Type type)
        {
            XmlSerializer xmlSerializer = default;
            bool result = default;
            object retValue = default;

            // A missing file is not an error: result stays false, and the method returns null.
            if (File.Exists(fileName))
            {
                XmlReader reader = default;

                try
                {
                    xmlSerializer = new XmlSerializer(type);

                    var settings = new XmlReaderSettings();
                    settings.IgnoreComments = true;
                    settings.IgnoreWhitespace = true;
                    settings.CloseInput = true;
                    // With CheckCharacters off, characters outside the legal XML ranges are
                    // accepted instead of causing an exception.
                    settings.CheckCharacters = false;
                    reader = XmlReader.Create(fileName, settings);
                   
                    retValue = xmlSerializer.Deserialize(reader);
                    result = true;
                }
                finally
                {
                    reader?.Dispose();
                }
            }

            // result is set only after Deserialize succeeds. An exception skips this check
            // entirely, so this branch handles only the missing-file case.
            if (!result)
            {
                retValue = null;
            }

            return retValue;
        }


        public void SaveToFile(string fileName, object parameter, object obj)
        {
            XmlSerializer xmlSerializer = default;

            XmlWriter writer = default;

            try
            {
                // The runtime type of obj is used, so a subclass is written with its own members.
                // A null obj throws here, before any file is created.
                xmlSerializer = new XmlSerializer(obj.GetType());

                var settings = new XmlWriterSettings();
                settings.OmitXmlDeclaration = true;
                settings.Indent = true;
                settings.CloseOutput = true;
                settings.CheckCharacters = false;
                writer = XmlWriter.Create(fileName, settings);

                // A namespaces object that holds one empty qualified name stops the serializer
                // from adding its default xsi and xsd declarations to the root element.
                xmlSerializer.Serialize(writer, obj, new XmlSerializerNamespaces(new[] { new XmlQualifiedName() }));
            }
            finally
            {
                writer?.Dispose();
            }
        }
        #endregion
    }
}
