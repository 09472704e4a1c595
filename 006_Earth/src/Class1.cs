using System.Collections.Generic;
using System.IO;
using System.Runtime.Serialization.Formatters.Binary;

namespace Earth
{
    /// <summary>
    /// Shared static character-to-int table; every user of it sees the same instance.
    /// </summary>
    public class Class1
    {
        public static Dictionary<char, int> FUN=new Dictionary<char, int>();

        public static byte[] ObjectToBytes(object obj)
        {
            using (MemoryStream ms = new MemoryStream())
            {
                new BinaryFormatter().Serialize(ms, obj);
                return ms.ToArray();
            }
        }

        public static object BytesToObject(byte[] bytes)
        {
            using (MemoryStream ms = new MemoryStream(bytes))
                return new BinaryFormatter().Deserialize(ms);
        }
    }



}
