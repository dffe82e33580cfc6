using System.IO;
using System.Text;
using System.Xml.Serialization;

namespace SerializeExtensions
{
    /// <summary>XML serialization of settings objects to strings and files.</summary>
    public static class Serializer
    {
        public static string ToXML<T>(T value)
        {
            using (StringWriter writer = new StringWriter())
            {
                new XmlSerializer(typeof(T)).Serialize(writer, value);
                return writer.ToString();
            }
        }

        /// <summary>Throws when the text is not a serialized T.</summary>
        public static T FromXML<T>(T defaultValue, string xml)
        {
            using (StringReader reader = new StringReader(xml))
                return (T)new XmlSerializer(typeof(T)).Deserialize(reader);
        }

        /// <summary>False when the file cannot be written.</summary>
        public static bool ToXMLFile<T>(T value, string path)
        {
            try
            {
                // Serialized in memory first, so a failure leaves the file as it was.
                using (MemoryStream buffer = new MemoryStream())
                {
                    using (StreamWriter writer = new StreamWriter(buffer, Encoding.UTF8))
                        new XmlSerializer(typeof(T)).Serialize(writer, value);
                    File.WriteAllBytes(path, buffer.ToArray());
                }
                return true;
            }
            catch
            {
                return false;
            }
        }

        /// <summary>Gives defaultValue when the file does not exist; throws when it cannot be read.</summary>
        public static T FromXMLFile<T>(T defaultValue, string path)
        {
            if (!File.Exists(path))
                return defaultValue;
            using (StreamReader reader = new StreamReader(new FileStream(path, FileMode.Open, FileAccess.Read, FileShare.ReadWrite)))
                return (T)new XmlSerializer(typeof(T)).Deserialize(reader);
        }
    }
}
