/*
 * Singleton that turns objects into XML strings and back with DataContractSerializer. It holds no
 * state, and each call creates its own stream and serializer. Serializing writes into a memory
 * stream, rewinds it and reads it back as text. Deserializing puts the string's UTF-8 bytes into a
 * stream and reads the object of the requested type from it.
 */
using System.IO;
using System.Runtime.Serialization;
using System.Text;
using System.Xml.Serialization;

namespace Cimiratkitolto.Logic
{
    public class XmlSerializeTool
    {
        private static readonly object padlock = new object(); // only for Singleton


        private XmlSerializeTool() { }

        private static XmlSerializeTool instance;

        public static XmlSerializeTool Instance
        {
            get
            {
                // Every get takes the lock, so two threads that reach the null check together
                // cannot each create an instance.
                lock (padlock)
                {
                    if (instance == null)
                    {
                        instance = new XmlSerializeTool();
                    }
                    return instance;
                }
            }
        }


       



        public string SerializeToXmlString(object obj)
        {
            using (MemoryStream memoryStream = new MemoryStream())
            using (StreamReader reader = new StreamReader(memoryStream))
            {
                
                DataContractSerializer serializer = new DataContractSerializer(obj.GetType());                
                serializer.WriteObject(memoryStream, obj);
                // Without rewinding, ReadToEnd would start at the end of what was just written and
                // read no XML.
                memoryStream.Position = 0;
                return reader.ReadToEnd();
                
            }
        }

        public T DeserializeFromXmlString<T>(string xml)
        {
            using (Stream stream = new MemoryStream())
            {
                // UTF-8 is the encoding the serializer expects when reading XML that has no
                // declaration naming another one.
                byte[] data = System.Text.Encoding.UTF8.GetBytes(xml);
                stream.Write(data, 0, data.Length);
                stream.Position = 0;
                DataContractSerializer deserializer = new DataContractSerializer(typeof(T));
                return (T)deserializer.ReadObject(stream);
            }
        }
    }
}
