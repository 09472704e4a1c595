// Stand-in of the bar-drawing program that receives 006_Earth's schedule hand-off (the program is
// not in the repo): it serves the named pipe "Earth.BarDraw.OutData" on this machine and records
// every list that arrives.
using System.Collections.Generic;
using System.IO.Pipes;
using System.Runtime.Serialization.Formatters.Binary;

namespace BarDraw
{
    public class OutDataReader
    {
        public readonly List<object> Received = new List<object>();

        /// <summary>
        /// Waits for one sender, reads what it sends and records it.
        /// </summary>
        public object ReceiveOne()
        {
            using (var pipe = new NamedPipeServerStream("Earth.BarDraw.OutData", PipeDirection.In))
            {
                pipe.WaitForConnection();
                object data = new BinaryFormatter().Deserialize(pipe);
                lock (Received) Received.Add(data);
                return data;
            }
        }
    }
}
