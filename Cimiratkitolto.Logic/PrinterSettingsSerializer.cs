/*
 * Converts PrinterSettings into a lowercase hex string and back, using BinaryFormatter for the
 * object graph and a restricting binder when reading. Both directions return null instead of
 * throwing, whether the input is null or empty or serialization fails. One shared instance is
 * handed out through Instance.
 */
#region

using System;
using System.Drawing.Printing;
using System.IO;
using System.Runtime.Serialization;
using System.Runtime.Serialization.Formatters.Binary;
using System.Text;

#endregion

namespace Cimiratkitolto.Logic
{
    public class PrinterSettingsSerializer
    {
        private static readonly object padlock = new object();
        private static PrinterSettingsSerializer instance;

        private PrinterSettingsSerializer()
        {
        }

        /// <summary>
        /// Gets the instance.
        /// </summary>
        /// <value>
        /// The instance.
        /// </value>
        public static PrinterSettingsSerializer Instance
        {
            get
            {
                // The lock makes the first creation happen only once, even when several threads
                // read Instance at the same time.
                lock (padlock)
                {
                    if (instance == null)
                    {
                        instance = new PrinterSettingsSerializer();
                    }

                    return instance;
                }
            }
        }

        public string ToString(PrinterSettings printerSettings)
        {
            if (printerSettings == null)
            {
                return null;
            }
            MemoryStream memoryStream = null;
            try
            {
                memoryStream = new MemoryStream();
                var serializer = new BinaryFormatter();
                // Any serialization error goes to the catch below and yields null; the stream is
                // disposed in finally either way.
                serializer.Serialize(memoryStream, printerSettings);
                return ByteArrayToString(memoryStream.ToArray());
            }
            catch
            {
                return null;
            }
            finally
            {
                if (memoryStream != null)
                {
                    memoryStream.Dispose();
                }
            }
        }

        public PrinterSettings ToPrinterSettings(string printerSettings)
        {
            if (string.IsNullOrEmpty(printerSettings))
            {
                return null;
            }
            MemoryStream memoryStream = null;
            try
            {
                memoryStream = new MemoryStream(StringToByteArray(printerSettings));
                var serializer = new BinaryFormatter();
                // The binder is attached before Deserialize, so every type named in the data
                // passes its check. A rejected type raises SerializationException, which the catch
                // turns into null.
                serializer.Binder = new PrinterSettingsBinder();
                return (PrinterSettings)serializer.Deserialize(memoryStream);
            }
            catch
            {
                return null;
            }
            finally
            {
                if (memoryStream != null)
                {
                    memoryStream.Dispose();
                }
            }
        }

        private static byte[] StringToByteArray(string hex)
        {
            // Reads two hex digits per byte, so "0aff" gives {0x0A, 0xFF}. An odd length makes the
            // last Substring throw, and inside ToPrinterSettings that also ends in null.
            int numberChars = hex.Length;
            var bytes = new byte[numberChars / 2];
            for (int i = 0; i < numberChars; i += 2)
            {
                bytes[i / 2] = Convert.ToByte(hex.Substring(i, 2), 16);
            }
            return bytes;
        }

        // Converts a byte array to string
        private static string ByteArrayToString(byte[] ba)
        {
            var hex = new StringBuilder(ba.Length * 2);
            foreach (byte b in ba)
            {
                // x2 pads each byte to two lowercase digits, so {10, 255} gives "0aff", the form
                // StringToByteArray reads back.
                hex.AppendFormat("{0:x2}", b);
            }
            return hex.ToString();
        }

        // Only the printing types and simple values may be read back
        private sealed class PrinterSettingsBinder : SerializationBinder
        {
            public override Type BindToType(string assemblyName, string typeName)
            {
                // Accepts types from the assembly that defines PrinterSettings, primitives, enums,
                // string and arrays of primitives. A name that cannot be resolved gives null and
                // is rejected too.
                Type type = Type.GetType(typeName + ", " + assemblyName, false);
                if (type != null
                    && (type.Assembly == typeof(PrinterSettings).Assembly
                        || type.IsPrimitive
                        || type.IsEnum
                        || type == typeof(string)
                        || (type.IsArray && type.GetElementType().IsPrimitive)))
                {
                    return type;
                }
                throw new SerializationException("Unexpected type: " + typeName);
            }
        }
    }
}
